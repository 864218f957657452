' Starts a Windows Forms tool. It loads the configuration and checks that both the system and user
' databases can be opened. It then checks a login and password passed on the command line, and
' opens a dialog chosen by an optional third argument. GetConfiguracionGeneral must succeed first,
' because it fills the shared CONFIG connection strings before any user lookup. Each failure shows
' a message and ends the process.
Imports LORVAVEX.PROCNASA
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.GLOBAL.CONFIG

Namespace ZALBENO.TELVIZO
Module SUB_MAIN

    <STAThread()>
    Public Sub Main(ByVal aArrgs() As String)
        Dim frm As Windows.Forms.Form
        Dim strFRM As String = String.Empty
        Dim nLogin As String
        Dim nPass As String

        Try

            If Not GetConfiguracionGeneral() Then
                End
            End If

            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CLAVE_SISTEMA = "ESTUDER"

            ' Arguments are read by position: login, password, then an optional form code. With
            ' fewer than two arguments, a message is shown and the process ends.
            If aArrgs.Length > 1 Then
                nLogin = aArrgs(0)
                nPass = aArrgs(1)

                If aArrgs.Length > 2 Then
                    strFRM = aArrgs(2)
                End If
                ' The user record is loaded into gUSUARIO only when the login and password pair is
                ' accepted.
                If LORVAVEX.PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(nLogin, nPass) Then
                    gUSUARIO = PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(nLogin)
                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            Else
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

            ' The code is trimmed and upper-cased before matching, so " pro01" selects Productos.
            Select Case strFRM.ToUpper.Trim
                Case "PRO01"
                    frm = New Productos
                Case "BAR01"
                    frm = New Bar
                Case "REP01"
                    frm = New Imprimir
            End Select
            frm.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Main: " & ex.Message)
        Finally
            ' Disposal sits in Finally, so the dialog is released whether ShowDialog returns or
            ' throws.
            If Not frm Is Nothing Then
                frm.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the configuration and copies the connection strings into both gCONFIG and the CONFIG
    ''' fields. It then test-opens the system database and then the user database, returning False
    ''' at the first one that fails.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean
        Dim myConexion As SqlConnection
        Try

            gCONFIG.Read()


            gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            ' BOOK takes the system connection string, so both settings name the same database.
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            'Sistema
            Try
                ' The connection is opened and closed at once only to prove it can be reached;
                ' none is kept.
                myConexion = New SqlConnection(gCONFIG.SystemConnectionString)
                myConexion.Open()
                myConexion.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Finally
                If Not myConexion Is Nothing Then
                    myConexion.Dispose()
                End If
            End Try

            Try
                myConexion = New SqlConnection(gCONFIG.PassConnectionString)
                myConexion.Open()
                myConexion.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Finally
                myConexion.Close()
            End Try

            Return True
        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try
    End Function

End Module
End Namespace
