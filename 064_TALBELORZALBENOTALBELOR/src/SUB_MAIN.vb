' Starts the program by loading the shared configuration and checking that both databases answer,
' then opens one form chosen by the first command-line argument. GetConfiguracionGeneral must
' return True before any form is built, because it copies the connection strings into the ESPIRIT
' and PROCNASA configuration objects. The key is trimmed and upper-cased, so " a1 " matches "A1".
Imports System.Data.SqlClient

Module SUB_MAIN

    Public Sub Main(ByVal aArrgs As String())

        Dim frmMenu As System.Windows.Forms.Form
        Dim strNivelReporte As String = String.Empty

        Try

            If GetConfiguracionGeneral() = False Then
                End
            End If

            ' With no arguments the key stays empty and falls through to Case Else.
            If aArrgs.Length > 0 Then
                strNivelReporte = aArrgs(0)
            End If

            Select Case strNivelReporte.ToUpper().Trim()
                Case "15"
                    ' NR850010 no está en ninguna parte: la clave no abre nada.
                Case "8B"
                    frmMenu = New NR8B0010()
                Case "A1"
                    frmMenu = New NRA10010()
                Case "9O"
                    frmMenu = New NR9O0011()
                Case "9V"
                    frmMenu = New NR9V0010()
                Case Else
            End Select

            ' frmMenu is still Nothing for "15", an empty key or an unknown key, so nothing is
            ' shown and Main returns.
            If Not frmMenu Is Nothing Then
                ' ShowDialog blocks until the user closes the form, and then the program ends.
                frmMenu.ShowDialog()
            End If

        Catch excError As Exception
            MessageBox.Show("Main : " & excError.Message)
        Finally

            If Not frmMenu Is Nothing Then
                frmMenu.Dispose()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when both test connections open. A failure at either step shows a message
    ''' and returns False. An unexpected error reaches the outer Catch and leaves without Return,
    ''' which yields the Boolean default False.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean

        Dim cncBase As SqlConnection

        Try

            'Modificado 2013.03.13
            LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.Read()

            LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString
            LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_PASS = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.PassConnectionString
            ' CONN_STRING_BOOK receives the system string, not a separate one.
            LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString

            ' The PROCNASA configuration gets the same three values as ESPIRIT.
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_PASS = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.PassConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString
            'Modificado 2013.03.13


            Try
                cncBase = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
                ' Opening and closing only proves the server accepts the connection; no query
                ' runs.
                cncBase.Open()
                cncBase.Close()
            Catch excError As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Finally
                If Not cncBase Is Nothing Then
                    cncBase.Dispose()
                End If
            End Try

            'Modificado 2013.03.13
            Try
                ' This check runs only when the system database check has passed.
                cncBase = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.PassConnectionString)
                cncBase.Open()
                cncBase.Close()
            Catch excError As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Finally
                cncBase.Close()
            End Try
            'Modificado 2013.03.13

            Return True

        Catch excError As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & excError.Message)
        End Try

    End Function

End Module
