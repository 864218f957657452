' Starts the accounting program from the command line. GetConfiguracionGeneral loads the shared
' configuration and checks that both databases open, and only then does Main read the user,
' password and optional version code from the arguments. A valid login stores the user and
' configuration in the global module fields. The version code then chooses which form is shown
' modally, and the form is disposed at the end.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Namespace ZALBENO.CONTABILIDAD
Module SUB_MAIN
    <STAThread>
    Sub Main(ByVal aArrgs() As String)
        Dim frm As System.Windows.Forms.Form
        Dim VersionCode As String = String.Empty
        Dim Usuario As String
        Dim Password As String
        Try
            ' The configuration and both databases must be available before any credentials are
            ' checked; on failure the process ends at once.
            If Not GetConfiguracionGeneral() Then
                End
            End If

            ' Sets a fixed en-US culture on this thread, so number and date formatting does not
            ' depend on the machine's regional settings.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CLAVE_SISTEMA = "ESTUDER"
            ' At least a user and a password are required. With exactly two arguments, VersionCode
            ' stays empty, matches no Case and leaves frm Nothing, so no form is shown.
            If aArrgs.Length > 1 Then
                Usuario = aArrgs(0)
                Password = aArrgs(1)
                If aArrgs.Length > 2 Then
                    VersionCode = aArrgs(2)
                End If

                If LORVAVEX.PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(Usuario, Password) Then
                    LORVAVEX.ESPIRIT.MOD_GLOBAL.gUSUARIO = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(Usuario)
                    ' After login the system connection string is replaced with
                    ' SystemConnectionString, whereas GetConfiguracionGeneral had set it to
                    ' EstuderConnectionString.
                    LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
                    LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG = LORVAVEX.PROCNASA.GLOBAL.CONFIG
                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            Else
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
            ' Trimming and upper-casing let a code such as " 91 " select NI910010; any unlisted
            ' code leaves frm Nothing.
            Select Case VersionCode.ToUpper.Trim
                Case "90"
                    frm = New NI900010
                Case "91"
                    frm = New NI910010
                Case "92"
                    frm = New NI920010
                Case "93"
                    frm = New NI930010()
                ' NI930012 no está en el repositorio: la clave 94 queda sin pantalla (frm Nothing).
                'Case "94"
                '    frm = New NI930012
            End Select
            If frm IsNot Nothing Then
                frm.ShowDialog()
            End If
        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            ' Runs whether the dialog closed normally or an exception was caught, so the form is
            ' always disposed once created.
            If frm IsNot Nothing Then
                frm.Dispose()
            End If
        End Try
    End Sub






    ''' <summary>
    ''' Returns True only when both connection strings open. Each failed probe shows its own message
    ''' and returns False, and the outer Catch falls through to the Boolean default, False.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean
        Dim cnn As SqlClient.SqlConnection
        Try
            ' The "Lorvavex" settings are read first; the "Espirit" settings are used only when those
            ' give an empty server name.
            gCONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")
            gCONFIG.Read()
            If gCONFIG.Server = String.Empty Then
                gCONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Espirit")
                gCONFIG.Read()
            End If
            gCONFIG.CONN_STRING_SIST = gCONFIG.EstuderConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString
            ' Publishes the same configuration object to the other module, so later changes
            ' through either reference are seen by both.
            LORVAVEX.PROCNASA.GLOBAL.CONFIG = gCONFIG
            Try
                ' Opening and closing at once serves only as a reachability check; no query is
                ' run.
                cnn = New SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
                cnn.Open()
                cnn.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Finally
                cnn.Dispose()
            End Try
            Try
                cnn = New SqlClient.SqlConnection(gCONFIG.PassConnectionString)
                cnn.Open()
                cnn.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Finally
                cnn.Close()
            End Try
            Return True
        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try
    End Function

End Module
End Namespace
