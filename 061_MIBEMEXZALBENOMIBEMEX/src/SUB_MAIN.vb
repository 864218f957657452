' Arranque de MIBEMEX.exe, como el de sus hermanos (008 TELVIZO, 068 REPORTES):
' configuración -> prueba de conexión -> usuario -> pantalla. Tiene una sola pantalla (ETIQUETASBASICAS) y
' ningún renglón de menú le da clave: "MIBEMEX.exe <usuario> <contraseña>".
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT

Module SUB_MAIN

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment on the thread that shows the form and the
    ''' message boxes.
    ''' </summary>
    <STAThread()>
    Public Sub Main(ByVal aArrgs() As String)
        Dim frm As Form
        Try
            ' End stops the process at once when the configuration or the connection test fails,
            ' before any login check.
            If Not GetConfiguracionGeneral() Then End

            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CLAVE_SISTEMA = "ESTUDER"

            ' Requires at least the user and the password. Any further arguments are ignored.
            If aArrgs.Length > 1 Then
                If LORVAVEX.PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(aArrgs(0), aArrgs(1)) Then
                    gUSUARIO = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(aArrgs(0))
                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            Else
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

            ' The form is modal. When it closes, Main continues to Finally and the program ends.
            frm = New ETIQUETASBASICAS
            frm.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Main: " & ex.Message)
        Finally
            ' frm is still Nothing if the exception came before the form was created.
            If frm IsNot Nothing Then frm.Dispose()
        End Try
    End Sub

    Private Function GetConfiguracionGeneral() As Boolean
        Dim lConn As SqlConnection
        Try
            gCONFIG.Read()
            gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            ' The BOOK string reuses the system connection string.
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG = gCONFIG

            ' Opens and closes a connection only to prove the database is reachable. Any exception
            ' becomes the warning and a False result.
            lConn = New SqlConnection(gCONFIG.SystemConnectionString)
            lConn.Open()
            lConn.Close()
            Return True
        Catch ex As Exception
            MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function
End Module
