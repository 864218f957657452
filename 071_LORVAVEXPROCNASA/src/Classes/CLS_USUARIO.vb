Imports System.Data.SqlClient

Namespace Classes
    ''' <summary>
    ''' Permisos que el código consulta con CLS_USUARIO.Permiso; el número es el de la columna
    ''' PERMISO de dbTABPERMIT.
    ''' </summary>
    Public Enum PERMISOS As Integer
        COLABORADORES_EVALUACIONES = 1
    End Enum

    ''' <summary>
    ''' Usuario del suite: un renglón de dbTABPASS en la base de passwords (DbPass): LOGIN, PASET
    ''' (contraseña), NOMBREPW, INICPW (iniciales) y NIVEL. Las comparaciones ignoran mayúsculas como
    ''' SQL Server.
    ''' </summary>
    Public Class CLS_USUARIO

        Public Property ID As Integer
        Public Property Login As String = ""
        Public Property Password As String = ""
        Public Property Nombre As String = ""
        Public Property Iniciales As String = ""
        Public Property Nivel As Integer

        Public Sub New()
        End Sub

        ''' <summary>La conexión a la base de usuarios: la que asignó el programa o la de la configuración.</summary>
        Private Shared Function Conexion_() As String
            With [GLOBAL].CONFIG
                If .CONN_STRING_PASS.Trim <> "" Then Return .CONN_STRING_PASS
                Return .PassConnectionString
            End With
        End Function

        ''' <summary>True si existe un usuario con ese login y esa contraseña.</summary>
        Public Shared Function ExistUsuario_(ByVal cLOGIN As String, ByVal cPASSWORD As String) As Boolean
            If cLOGIN Is Nothing OrElse cLOGIN.Trim = "" OrElse cPASSWORD Is Nothing Then Return False
            Using cn As New SqlConnection(Conexion_())
                Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbTABPASS WHERE LOGIN = @LOGIN AND PASET = @PASET", cn)
                    cmd.Parameters.AddWithValue("@LOGIN", cLOGIN.Trim)
                    cmd.Parameters.AddWithValue("@PASET", cPASSWORD.Trim)
                    cn.Open()
                    Return CInt(cmd.ExecuteScalar()) > 0
                End Using
            End Using
        End Function

        ''' <summary>El usuario con ese login, o Nothing si no existe.</summary>
        Public Shared Function GetUsuaurioByLogin_(ByVal cLOGIN As String) As CLS_USUARIO
            If cLOGIN Is Nothing Then Return Nothing
            Using cn As New SqlConnection(Conexion_())
                Using cmd As New SqlCommand("SELECT ID, LOGIN, PASET, NOMBREPW, INICPW, NIVEL FROM dbTABPASS WHERE LOGIN = @LOGIN", cn)
                    cmd.Parameters.AddWithValue("@LOGIN", cLOGIN.Trim)
                    cn.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        If Not dr.Read() Then Return Nothing
                        Return New CLS_USUARIO With {
                            .ID = CInt(dr("ID")),
                            .Login = Texto_(dr("LOGIN")),
                            .Password = Texto_(dr("PASET")),
                            .Nombre = Texto_(dr("NOMBREPW")),
                            .Iniciales = Texto_(dr("INICPW")),
                            .Nivel = If(IsDBNull(dr("NIVEL")), 0, CInt(dr("NIVEL")))}
                    End Using
                End Using
            End Using
        End Function

        Private Shared Function Texto_(ByVal valor As Object) As String
            If IsDBNull(valor) Then Return ""
            Return CStr(valor).Trim
        End Function

        ''' <summary>True si el usuario tiene el permiso en dbTABPERMIT.</summary>
        Public Function Permiso(ByVal nPERMISO As PERMISOS) As Boolean
            Using cn As New SqlConnection(Conexion_())
                Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbTABPERMIT WHERE CVEUSER = @CVEUSER AND PERMISO = @PERMISO", cn)
                    cmd.Parameters.AddWithValue("@CVEUSER", ID)
                    cmd.Parameters.AddWithValue("@PERMISO", CInt(nPERMISO))
                    cn.Open()
                    Return CInt(cmd.ExecuteScalar()) > 0
                End Using
            End Using
        End Function

        ''' <summary>Guarda la nueva contraseña del usuario.</summary>
        Public Sub SetPassword(ByVal cPASSWORD As String)
            Using cn As New SqlConnection(Conexion_())
                Using cmd As New SqlCommand("UPDATE dbTABPASS SET PASET = @PASET WHERE LOGIN = @LOGIN", cn)
                    cmd.Parameters.AddWithValue("@PASET", cPASSWORD)
                    cmd.Parameters.AddWithValue("@LOGIN", Login)
                    cn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Password = cPASSWORD
        End Sub

    End Class
End Namespace
