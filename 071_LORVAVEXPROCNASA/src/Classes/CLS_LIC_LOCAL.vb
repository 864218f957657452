' Holds one local license record and writes it to dbLIC_LOCAL in the database given by
' ConnectionString. The caller fills the properties and then calls SaveLicInfo, which replaces any
' row with the same IdLicencia. Nothing here reads the table back.
Imports System.Data.SqlClient

Namespace Classes

    ''' <summary>
    ''' Datos de licencia locales que el asistente de configuración (024 CLS_DbSTRUCTURE.InitDatosLicencia) deja
    ''' en la base del sistema al revisar su estructura: un registro por IdLicencia en dbLIC_LOCAL. Sólo se guarda.
    ''' </summary>
    Public Class CLS_LIC_LOCAL

        ''' <summary>
        ''' Must be set before SaveLicInfo. It is the only property that is not written as a column.
        ''' </summary>
        Public Property ConnectionString As String
        Public Property IdLicencia As String
        Public Property IdCliente As String
        Public Property TipoCliente As String
        Public Property IdProyecto As String
        Public Property NombreProyecto As String
        Public Property FechaCaducidad As Date
        Public Property MaxProyectos As String
        Public Property MaxUsuarios As String
        Public Property EstatusLicencia As String
        Public Property FechaUltimaVerificacion As Date
        Public Property TipoLicencia As String
        Public Property ObjectId As String
        Public Property isLibrary As String

        ''' <summary>Inserta o reemplaza el registro de IdLicencia.</summary>
        Public Sub SaveLicInfo()
            Using cn As New SqlConnection(ConnectionString)
                cn.Open()
                ' The delete runs before the insert in one batch on one command, which makes the
                ' save an upsert keyed on IDLICENCIA: saving the same license twice leaves one row
                ' holding the latest values.
                Using cmd As New SqlCommand("DELETE FROM dbLIC_LOCAL WHERE IDLICENCIA = @IDLICENCIA; " &
                        "INSERT INTO dbLIC_LOCAL (IDLICENCIA, IDCLIENTE, TIPOCLIENTE, IDPROYECTO, NOMBREPROYECTO, FECHACADUCIDAD, MAXPROYECTOS, " &
                        "MAXUSUARIOS, ESTATUSLICENCIA, FECHAULTIMAVERIFICACION, TIPOLICENCIA, OBJECTID, ISLIBRARY) VALUES (@IDLICENCIA, @IDCLIENTE, " &
                        "@TIPOCLIENTE, @IDPROYECTO, @NOMBREPROYECTO, @FECHACADUCIDAD, @MAXPROYECTOS, @MAXUSUARIOS, @ESTATUSLICENCIA, " &
                        "@FECHAULTIMAVERIFICACION, @TIPOLICENCIA, @OBJECTID, @ISLIBRARY)", cn)
                    With cmd.Parameters
                        .AddWithValue("@IDLICENCIA", IdLicencia)
                        .AddWithValue("@IDCLIENTE", IdCliente)
                        .AddWithValue("@TIPOCLIENTE", TipoCliente)
                        .AddWithValue("@IDPROYECTO", IdProyecto)
                        .AddWithValue("@NOMBREPROYECTO", NombreProyecto)
                        ' Date properties are value types, so an unset one is sent as
                        ' Date.MinValue and not as NULL.
                        .AddWithValue("@FECHACADUCIDAD", FechaCaducidad)
                        .AddWithValue("@MAXPROYECTOS", MaxProyectos)
                        .AddWithValue("@MAXUSUARIOS", MaxUsuarios)
                        .AddWithValue("@ESTATUSLICENCIA", EstatusLicencia)
                        .AddWithValue("@FECHAULTIMAVERIFICACION", FechaUltimaVerificacion)
                        .AddWithValue("@TIPOLICENCIA", TipoLicencia)
                        .AddWithValue("@OBJECTID", ObjectId)
                        .AddWithValue("@ISLIBRARY", isLibrary)
                    End With
                    ' One call runs both statements, and the returned row count is not used.
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

    End Class

End Namespace
