' Starts the reporting application. Main first calls GetConfiguracionGeneral, which loads the
' shared configuration, copies its connection strings into two global configuration holders and
' test-opens both databases. Only if that returns True does Main set the thread culture, choose a
' form from the first command-line argument, hook an idle handler and show the form modally,
' disposing it afterwards.
Imports REP_ALLETIX.ESPIRIT.REP_ALLETIX
Imports System.Globalization
Imports System.Threading
Imports LORVAVEX.ZALBENO
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Namespace Global.REP_ALLETIX.ESPIRIT.REP_ALLETIX
Module SUB_MAIN
    Public Sub Main(ByVal aArrgs() As String)
        Dim lAppCurrent As Windows.Forms.Form
        Dim lstrOption As String = String.Empty
        Try

            ' End stops the process at once, so a failed configuration or database check never
            ' reaches form creation.
            If GetConfiguracionGeneral() = False Then
                End
            End If

            ' This is set after the configuration load, so only the form and later code run under
            ' es-MX formatting.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")

            If (aArrgs.Length > 0) Then
                lstrOption = aArrgs(0)
            End If

            ' Upper-casing and trimming make " 9k" match "9K". With no arguments the option stays
            ' empty, and an empty or unknown option opens RC350010, the same form as "35".
            Select Case lstrOption.ToUpper.Trim
                Case "35"

                    lAppCurrent = New REP_ALLETIX.RC350010

                Case "9A"

                    ' NR9A0010 no está en ninguna parte: la clave no abre nada.

                Case "9K"

                    lAppCurrent = New REP_ALLETIX.NR9K0011

                Case "8D"

                    lAppCurrent = New REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NR8D0011

                Case "98"

                    lAppCurrent = New REP_ALLETIX.NR980010

                Case "9X"

                    lAppCurrent = New REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NR9X0010

                Case "9A11"

                    lAppCurrent = New REP_ALLETIX.NR9A0011

                Case "8W1"

                    lAppCurrent = New REP_ALLETIX.NR8W0011

                Case Else

                    lAppCurrent = New REP_ALLETIX.RC350010

            End Select
            ' This is registered before ShowDialog so that RevisaRejillas runs each time the modal
            ' dialog's message loop goes idle.
            AddHandler Application.Idle, AddressOf Global.LORVAVEX.ESPIRIT.MOD_REJILLAS.RevisaRejillas
            lAppCurrent.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            ' Dispose runs whether the dialog closed normally or Main caught an exception.
            If lAppCurrent IsNot Nothing Then
                lAppCurrent.Dispose()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when both databases accept a connection. A failed connection shows a
    ''' warning and returns False. Any other exception is reported, and the function then ends with
    ''' the default False.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean
        Dim lconSession As System.Data.SqlClient.SqlConnection
        Try
            gCONFIG.Read()

            gCONFIG.CONN_STRING_SIST = LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.SystemConnectionString
            gCONFIG.CONN_STRING_PASS = LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.PassConnectionString
            ' The BOOK string reuses the system connection string, here and in the PROCNASA copy
            ' below.
            gCONFIG.CONN_STRING_BOOK = LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.SystemConnectionString

            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST = LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.SystemConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_PASS = LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.PassConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK = LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.SystemConnectionString

            Try
                ' Opening and closing at once only proves the server is reachable. The system
                ' database is checked before the user database, and the first failure ends the
                ' checks.
                lconSession = New System.Data.SqlClient.SqlConnection(LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.SystemConnectionString)
                lconSession.Open()
                lconSession.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                lconSession.Dispose()
            End Try


            Try
                lconSession = New System.Data.SqlClient.SqlConnection(LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.PassConnectionString)
                lconSession.Open()
                lconSession.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                lconSession.Close()
            End Try

            Return True
        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try
    End Function

End Module
End Namespace
