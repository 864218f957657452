' Starts the desktop program by loading the general configuration, checking that two databases
' answer, then choosing a main form from the first command-line argument and showing it modally.
' GetConfiguracionGeneral fills the shared configuration in MOD_GLOBAL and assigns the same object
' to PROCNASA.Global, so both libraries read one instance. Main sets CLAVE_SISTEMA only after that
' call, so the value lands on the loaded configuration.
#Region "Directices"
Imports System.Data.SqlClient
Imports System.Threading

Imports LORVAVEX.ZALBENO
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.PROCNASA
Imports System.Globalization

#End Region
Module SUB_MAIN
    <STAThread()>
    Public Sub Main(aArrgs() As String)
        Dim fPrincipal As Form
        Dim strSistema As String = String.Empty

        Try
            ' A False result ends the process at once with End, so no form is built when either
            ' database cannot be opened.
            If GetConfiguracionGeneral() = False Then End

            ' Dates and numbers in the forms shown later are formatted for es-MX.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
            LORVAVEX.PROCNASA.Global.CONFIG.CLAVE_SISTEMA = "ESTUDER"

            ' With no arguments strSistema stays empty and matches no Case.
            If aArrgs.Length > 0 Then
                strSistema = aArrgs(0)
            End If

            ' The key is upper-cased and then trimmed, so " nr15" becomes "NR15" and selects
            ' NR150010.
            Select Case strSistema.ToUpper.Trim
                Case "8D1"
                    fPrincipal = New NR8D0011
                Case "8D2"
                    ' NR8D0012 no está en ninguna parte: la clave no abre nada.
                Case "8M"
                    fPrincipal = New NR8M0010
                Case "9K"
                    fPrincipal = New NR9K0011
                Case "15"
                    ' NR850010 no está en ninguna parte: la clave no abre nada.
                Case "16"
                    ' NR860010 no está en ninguna parte: la clave no abre nada.
                Case "NR15"
                    fPrincipal = New NR150010
            End Select
            ' ShowDialog blocks until the form closes, so Main and the program end when it does.
            fPrincipal.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            If Not fPrincipal Is Nothing Then fPrincipal.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when both the system and the user connection strings open. Each failed
    ''' check shows a warning and returns False. Any other exception shows its message, and the
    ''' function returns the default False.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean
        Dim sqlcnSistema As SqlConnection

        Try
            ' The "Lorvavex" settings are tried first. An empty Server means they were not found,
            ' so "Zalbeno" is read instead.
            LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")
            gCONFIG.Read() 'Lee registro con solo el campo clave relleno en class
            If gCONFIG.Server = String.Empty Then
                LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Zalbeno")
                gCONFIG.Read()
            End If

            LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST = LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.SystemConnectionString
            LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.CONN_STRING_PASS = LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.PassConnectionString
            ' CONN_STRING_BOOK gets the same system connection string as CONN_STRING_SIST.
            LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK = LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.SystemConnectionString

            ' Both names refer to one object, so later changes made through either one are seen by
            ' both.
            LORVAVEX.PROCNASA.Global.CONFIG = LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG

            'Checa conexión al servidor
            Try
                sqlcnSistema = New SqlConnection(gCONFIG.SystemConnectionString)
                ' The connection is opened and closed straight away only to test that the server
                ' can be reached. It is not kept open.
                sqlcnSistema.Open()
                sqlcnSistema.Close()

            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                sqlcnSistema.Dispose()
            End Try


            Try 'Checa seguridad
                ' This check is reached only after the system database opened, and it tests the
                ' user database through PassConnectionString.
                sqlcnSistema = New SqlConnection(gCONFIG.PassConnectionString)
                sqlcnSistema.Open()
                sqlcnSistema.Close()

            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                sqlcnSistema.Close()
            End Try
            Return True

        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try

    End Function
End Module
