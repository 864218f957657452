' Starts REPRH: it loads the shared configuration, checks that both databases open, validates the
' user and password from the command line, and then shows the report form chosen by the third
' argument as a modal dialog. GetConfiguracionGeneral must run first because it fills gCONFIG and
' [GLOBAL].CONFIG before the user lookups and forms run. Any exception in Main is reported in a
' message box.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading
Imports LORVAVEX.ESPIRIT.REPRH
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace ZALBENO.REPRH
''' <summary>
''' Entrada de REPRH.exe: REPRH.exe usuario contraseña clave (las claves de los renglones de menú de 014).
''' </summary>
Module SUB_MAIN

    <STAThread()>
    Public Sub Main(ByVal aArrgs() As String)
        Dim LRF As Form
        Try
            ' End stops the process right here, so no argument check or form runs without a
            ' reachable configuration.
            If Not GetConfiguracionGeneral() Then End
            Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
            ' Only user and password are required. A missing third argument makes the key empty,
            ' so no Case matches and the program closes without a form or a message.
            If aArrgs.Length < 2 Then
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If Not CLS_USUARIO.ExistUsuario_(aArrgs(0), aArrgs(1)) Then
                MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
            gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(aArrgs(0))
            ' This runs after the user lookups. From here on CONN_STRING_SIST holds
            ' SystemConnectionString instead of the EstuderConnectionString set in
            ' GetConfiguracionGeneral, and gCONFIG is set to that same configuration.
            [GLOBAL].CONFIG.CONN_STRING_SIST = [GLOBAL].CONFIG.SystemConnectionString
            gCONFIG = [GLOBAL].CONFIG

            ' The key is upper-cased and trimmed, so "17a " selects NR170010 and "nr12" selects
            ' NR120010. An unknown key leaves LRF as Nothing.
            Select Case If(aArrgs.Length > 2, aArrgs(2), "").ToUpper.Trim
                Case "00" : LRF = New NR000010
                Case "10" : LRF = New NR100010
                Case "17A" : LRF = New NR170010
                Case "20" : LRF = New NR200010
                Case "25" : LRF = New NR250010
                Case "30" : LRF = New NR300010
                Case "40" : LRF = New NR400010
                Case "50" : LRF = New NR500010
                Case "60" : LRF = New NR600010
                Case "61" : LRF = New NR610010
                Case "80" : LRF = New NR800010
                Case "8F" : LRF = New NR8F0012
                Case "8G" : LRF = New NR8G0010
                Case "8I" : LRF = New NR8I0011
                Case "91" : LRF = New NR910010
                Case "9F" : LRF = New NR9F0010
                Case "9I" : LRF = New NR9I0010
                Case "9X" : LRF = New REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NR9X0010
                Case "NR12" : LRF = New NR120010
                    ' 9A, 9A11 (su forma está en 052), 70 y NR16 (NR160010, en 068, que refiere a este programa) no tienen forma aquí.
            End Select
            If LRF IsNot Nothing Then LRF.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            ' A form shown with ShowDialog is not disposed when it closes, so it is released here
            ' whether it returned normally or threw.
            If LRF IsNot Nothing Then LRF.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Lee la configuración y prueba las bases del sistema y de usuarios; False si alguna no responde.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean
        Try
            ' The "Lorvavex" configuration is tried first; "Zalbeno" is read only when the first
            ' one yields an empty Server.
            gCONFIG = New CLS_Config99("Lorvavex")
            gCONFIG.Read()
            If gCONFIG.Server = String.Empty Then
                gCONFIG = New CLS_Config99("Zalbeno")
                gCONFIG.Read()
            End If
            gCONFIG.CONN_STRING_SIST = gCONFIG.EstuderConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString
            [GLOBAL].CONFIG = gCONFIG
            [GLOBAL].CONFIG.CLAVE_SISTEMA = "ESTUDER"
            ' Each pair holds a connection string and the label used in the warning. The first
            ' base that fails to open returns False. EstuderConnectionString is not opened in this
            ' loop.
            For Each Base In {({gCONFIG.SystemConnectionString, "del Sistema"}), ({gCONFIG.PassConnectionString, "de Usuarios"})}
                Try
                    Using Cone As New SqlConnection(Base(0))
                        Cone.Open()
                    End Using
                Catch ex As Exception
                    MessageBox.Show("No se encuentra disponible la Base de Datos " & Base(1) & ". Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End Try
            Next
            Return True
        Catch ex As Exception
            ' Leaving this Catch returns False, the default Boolean, so Main ends too.
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try
    End Function

End Module
End Namespace
