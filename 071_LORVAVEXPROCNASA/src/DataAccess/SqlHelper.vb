' Static wrappers over ADO.NET for SQL Server. Each call opens its own connection, runs one
' command and disposes both in Using blocks, so no connection or transaction survives between
' calls. Conexion_ picks the connection string and Comando_ builds the command with its timeout.
' The stored-procedure methods fill parameters from Hashtables through AgregaParametros_ and
' NombreParametro_, and ExecuteStoredProcedure copies output values back into the caller's table.
Imports System.Data.SqlClient

Namespace DataAccess
    ''' <summary>
    ''' Acceso a SQL Server con cadenas de conexión: cada llamada abre y cierra su conexión. Sin
    ''' conexión se usa la del sistema ([GLOBAL].CONFIG.SystemConnectionString); sin tiempo límite,
    ''' 30000 segundos como en el resto del suite.
    ''' </summary>
    Public Class SqlHelper

        ''' <summary>
        ''' A caller that passes 0 for nTIEMPO gets no time limit, since SqlCommand treats a
        ''' CommandTimeout of 0 as waiting indefinitely.
        ''' </summary>
        Private Const TIEMPO_DEFAULT As Integer = 30000

        ''' <summary>Las conexiones/transacciones que un proceso largo (ReciboNET) registra mientras corre.</summary>
        Public Shared Property CHKConnections As Object

        ''' <summary>
        ''' Returns cCONN unchanged unless it is Nothing, empty or only blanks; for example "   "
        ''' falls back to the system connection string, which is why the methods routed through here
        ''' accept Nothing.
        ''' </summary>
        Private Shared Function Conexion_(ByVal cCONN As String) As String
            If cCONN Is Nothing OrElse cCONN.Trim = "" Then Return [GLOBAL].CONFIG.SystemConnectionString
            Return cCONN
        End Function

        ''' <summary>
        ''' The command is returned without parameters. Callers dispose it in their own Using, and
        ''' its connection must be open before it runs.
        ''' </summary>
        Private Shared Function Comando_(ByVal cSQL As String, ByVal cn As SqlConnection, ByVal nTIEMPO As Integer) As SqlCommand
            Dim cmd As New SqlCommand(cSQL, cn)
            cmd.CommandTimeout = nTIEMPO
            Return cmd
        End Function

        Public Shared Function ExecuteNonQuery(ByVal cSQL As String, Optional ByVal cCONN As String = Nothing, Optional ByVal nTIEMPO As Integer = TIEMPO_DEFAULT) As Integer
            Using cn As New SqlConnection(Conexion_(cCONN))
                cn.Open()
                Using cmd As SqlCommand = Comando_(cSQL, cn, nTIEMPO)
                    ' Returns the rows affected; statements that report no count, for example
                    ' under SET NOCOUNT ON, give -1.
                    Return cmd.ExecuteNonQuery()
                End Using
            End Using
        End Function

        Public Shared Function ExecuteDatatable(ByVal cSQL As String, Optional ByVal cCONN As String = Nothing, Optional ByVal nTIEMPO As Integer = TIEMPO_DEFAULT) As DataTable
            Using cn As New SqlConnection(Conexion_(cCONN))
                cn.Open()
                Using cmd As SqlCommand = Comando_(cSQL, cn, nTIEMPO)
                    Dim dt As New DataTable
                    Using da As New SqlDataAdapter(cmd)
                        ' Fill leaves an already open connection open, so the outer Using is what
                        ' closes it.
                        da.Fill(dt)
                    End Using
                    Return dt
                End Using
            End Using
        End Function

        Public Shared Function ExecuteScalar(ByVal cSQL As String, Optional ByVal cCONN As String = Nothing, Optional ByVal nTIEMPO As Integer = TIEMPO_DEFAULT) As Object
            Using cn As New SqlConnection(Conexion_(cCONN))
                cn.Open()
                Using cmd As SqlCommand = Comando_(cSQL, cn, nTIEMPO)
                    ' Gives the first column of the first row: Nothing when there are no rows and
                    ' DBNull.Value when that cell is NULL, so callers must check both before
                    ' converting.
                    Return cmd.ExecuteScalar()
                End Using
            End Using
        End Function

        ''' <summary>Ejecuta el procedimiento con los parámetros de la tabla (nombre con o sin @) y regresa su primer resultado.</summary>
        Public Shared Function GetTableFromStoredProcedure(ByVal cPROCEDIMIENTO As String, ByVal htPARAMETROS As Hashtable, ByVal cCONN As String, Optional ByVal nTIEMPO As Integer = TIEMPO_DEFAULT) As DataTable
            Using cn As New SqlConnection(Conexion_(cCONN))
                cn.Open()
                Using cmd As SqlCommand = Comando_(cPROCEDIMIENTO, cn, nTIEMPO)
                    ' Makes the name run as a procedure call, with the added parameters bound to
                    ' its arguments by name.
                    cmd.CommandType = CommandType.StoredProcedure
                    AgregaParametros_(cmd, htPARAMETROS, ParameterDirection.Input)
                    Dim dt As New DataTable
                    Using da As New SqlDataAdapter(cmd)
                        ' Only the first result set the procedure returns is loaded into dt.
                        da.Fill(dt)
                    End Using
                    Return dt
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Ejecuta el procedimiento con parámetros de entrada y de salida; al terminar, los valores de
        ''' salida quedan en htSALIDA con la misma llave. Las salidas numéricas van como float.
        ''' </summary>
        Public Shared Sub ExecuteStoredProcedure(ByVal cPROCEDIMIENTO As String, ByVal htENTRADA As Hashtable, ByVal htSALIDA As Hashtable, ByVal cCONN As String, Optional ByVal nTIEMPO As Integer = TIEMPO_DEFAULT)
            Using cn As New SqlConnection(Conexion_(cCONN))
                cn.Open()
                Using cmd As SqlCommand = Comando_(cPROCEDIMIENTO, cn, nTIEMPO)
                    cmd.CommandType = CommandType.StoredProcedure
                    AgregaParametros_(cmd, htENTRADA, ParameterDirection.Input)
                    AgregaParametros_(cmd, htSALIDA, ParameterDirection.Output)
                    cmd.ExecuteNonQuery()
                    If htSALIDA IsNot Nothing Then
                        ' The keys are copied first because assigning into htSALIDA while
                        ' enumerating its own Keys would invalidate the enumerator.
                        For Each llave As Object In New ArrayList(htSALIDA.Keys)
                            ' Looks up the key with the same @ rule used when adding it, so key
                            ' "total" reads "@total"; a NULL output comes back as DBNull.Value.
                            htSALIDA(llave) = cmd.Parameters(NombreParametro_(llave)).Value
                        Next
                    End If
                End Using
            End Using
        End Sub

        Private Shared Function NombreParametro_(ByVal llave As Object) As String
            Dim nombre As String = CStr(llave).Trim
            If Not nombre.StartsWith("@") Then nombre = "@" & nombre
            Return nombre
        End Function

        Private Shared Sub AgregaParametros_(ByVal cmd As SqlCommand, ByVal ht As Hashtable, ByVal direccion As ParameterDirection)
            ' A Nothing table adds no parameters, so either Hashtable may be Nothing.
            If ht Is Nothing Then Return
            For Each par As DictionaryEntry In ht
                Dim p As SqlParameter
                If direccion = ParameterDirection.Output Then
                    ' For outputs, the value already stored under the key only picks the SQL type:
                    ' a String gives NVarChar(4000), and anything else, Nothing included, gives
                    ' Float, so an integer output comes back as a Double.
                    If TypeOf par.Value Is String Then
                        p = New SqlParameter(NombreParametro_(par.Key), SqlDbType.NVarChar, 4000)
                    Else
                        p = New SqlParameter(NombreParametro_(par.Key), SqlDbType.Float)
                    End If
                    p.Direction = ParameterDirection.Output
                Else
                    ' A Nothing input becomes DBNull.Value so the procedure receives SQL NULL;
                    ' otherwise the SQL type is inferred from the value's .NET type.
                    p = New SqlParameter(NombreParametro_(par.Key), If(par.Value, DBNull.Value))
                End If
                cmd.Parameters.Add(p)
            Next
        End Sub

        ''' <summary>True si el procedimiento existe en la base del sistema.</summary>
        Public Shared Function StoreProcedureExists(ByVal cPROCEDIMIENTO As String) As Boolean
            Using cn As New SqlConnection(Conexion_(Nothing))
                ' Always checks the system database. ROUTINES also lists functions, and the name
                ' is compared in upper case with no schema, so a function of that name or a
                ' routine in any schema counts.
                Using cmd As New SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.ROUTINES WHERE UPPER(ROUTINE_NAME) = UPPER(@NOMBRE)", cn)
                    cmd.Parameters.AddWithValue("@NOMBRE", cPROCEDIMIENTO)
                    cn.Open()
                    Return CInt(cmd.ExecuteScalar()) > 0
                End Using
            End Using
        End Function

        ''' <summary>True si la tabla existe en la base de la conexión.</summary>
        Public Shared Function TableExists(ByVal cTABLA As String, Optional ByVal cCONN As String = Nothing) As Boolean
            Using cn As New SqlConnection(Conexion_(cCONN))
                ' TABLES also lists views, so a view with that name also returns True; UPPER on
                ' both sides makes the match case-insensitive under any collation.
                Using cmd As New SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE UPPER(TABLE_NAME) = UPPER(@NOMBRE)", cn)
                    cmd.Parameters.AddWithValue("@NOMBRE", cTABLA)
                    cn.Open()
                    Return CInt(cmd.ExecuteScalar()) > 0
                End Using
            End Using
        End Function

        ''' <summary>True si la base responde (abre y cierra una conexión).</summary>
        Public Shared Function VerifyDatabaseConnection(ByVal cCONN As String) As Boolean
            ' A blank string returns False without trying, whereas the other methods would fall
            ' back to the system connection.
            If cCONN Is Nothing OrElse cCONN.Trim = "" Then Return False
            ' Any exception, including a malformed string rejected by the SqlConnection
            ' constructor, becomes False instead of reaching the caller.
            Try
                Using cn As New SqlConnection(cCONN)
                    cn.Open()
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class
End Namespace
