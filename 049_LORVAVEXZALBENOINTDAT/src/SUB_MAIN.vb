' Arranque de INTDAT.exe: el más corto como el de sus hermanos (006, 062):
' configuración -> prueba de conexión -> login -> la única pantalla, INTDAT.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.Classes

''' <summary>
''' Startup for INTDAT: check both databases, sign in with the first two arguments, then show the
''' INTDAT form modally.
''' </summary>
Module SUB_MAIN

    Sub Main(ByVal aArrgs() As String)
        Dim Form As Form = Nothing
        Try
            ' End stops the process at once, so a False from the configuration check ends the
            ' program before any sign-in.
            If Not SUB_MAIN.GetConfiguracionGeneral() Then End

            ' The system key is set before the user lookup.
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CLAVE_SISTEMA = "ESTUDER"

            ' At least two arguments are needed: aArrgs(0) is the login and aArrgs(1) the
            ' password. For example, "INTDAT.exe usr pwd" passes, while a single argument gets
            ' "Argumentos invalidos".
            If aArrgs.Length > 1 Then
                If CLS_USUARIO.ExistUsuario_(aArrgs(0), aArrgs(1)) Then
                    ' The user is loaded by login only, after ExistUsuario_ has accepted the login
                    ' and password pair.
                    gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(aArrgs(0))
                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            Else
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

            Form = New INTDAT()
            ' ShowDialog blocks until the form closes, and the Finally block then disposes it.
            Form.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            If Form IsNot Nothing Then Form.Dispose()
        End Try
    End Sub

    Private Function GetConfiguracionGeneral() As Boolean
        Try
            gCONFIG.Read()
            ' The book connection string reuses the system string, so books are read from the
            ' system database.
            gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            ' Each Using opens a test connection and closes it at once. A failure shows its own
            ' warning and returns False, so Main ends.
            Using conn As New SqlConnection(gCONFIG.SystemConnectionString)
                Try
                    conn.Open()
                Catch ex As Exception
                    MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End Try
            End Using
            Using conn As New SqlConnection(gCONFIG.PassConnectionString)
                Try
                    conn.Open()
                Catch ex As Exception
                    MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End Try
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
            Return False
        End Try
    End Function
End Module
