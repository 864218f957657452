' Launches one calculation screen from the command line (login, password, key).
' GetConfiguracionGeneral must run first: it fills the shared gCONFIG and CONFIG settings and
' opens a test connection. Main then checks the user, sets gUSUARIO, maps the key to a form and
' shows it modally. Every failure shows a message box, and most of them end the process.
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace ESPIRIT.CALCULO
Module SUB_MAIN

    'Menu: SUB_MAIN de CALCULO.exe
    'Objetivo: CALCULO.exe <login> <password> <clave>; abre la pantalla de la clave (renglones de menú de 014)
    <STAThread>
    Public Sub Main(aArrgs() As String)
        Dim frm As System.Windows.Forms.Form = Nothing
        Dim ls_Clave As String = String.Empty
        Try
            ' When the configuration or the test connection fails, the message has already been
            ' shown, so the process just ends.
            If Not GetConfiguracionGeneral() Then End
            ' The culture is set before any form is built, so those forms format dates and numbers
            ' as es-MX.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")
            If aArrgs.Length > 1 Then
                ' Two arguments are enough to log in. Without a third, the key stays empty and
                ' ends up in Case Else as an invalid key.
                If aArrgs.Length > 2 Then ls_Clave = aArrgs(2)
                If CLS_USUARIO.ExistUsuario_(aArrgs(0), aArrgs(1)) Then
                    gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(aArrgs(0))
                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            Else
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

            ' Upper-casing lets "desacumula" match in any letter case.
            Select Case ls_Clave.ToUpper.Trim
                Case "51" : frm = New NC510011          'Cálculo General
                Case "52" : frm = New NC520011          'Cálculo Individual
                Case "59" : frm = New NC590010          'Sueldos Netos
                Case "28" : frm = New NC280010          'Conceptos Supervisor
                Case "61" : frm = New NC610010          'Ajuste Anual de ISR
                Case "DESACUMULA" : frm = New NC570010  'Desacumula
                Case Else
                    MessageBox.Show("Clave no válida: " & ls_Clave, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
            End Select
            ' frm is set here, because every branch that leaves it Nothing ends the process first.
            frm.ShowDialog()
        Catch a_Ex As Exception
            MessageBox.Show("Main : " & a_Ex.Message)
        Finally
            If frm IsNot Nothing Then frm.Dispose()
        End Try
    End Sub

    '--------------------------------------- GetConfiguracionGeneral
    Private Function GetConfiguracionGeneral() As Boolean
        Try
            gCONFIG = New CLS_Config99("Lorvavex")
            gCONFIG.Read()
            ' An empty Server means the first settings set gave nothing, so the second name is
            ' read instead.
            If gCONFIG.Server = String.Empty Then
                gCONFIG = New CLS_Config99("Zalbeno")
                gCONFIG.Read()
            End If
            gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString
            CONFIG = gCONFIG
            ' The connection is opened only to prove the database is reachable. Any failure in
            ' this function returns False.
            Using a_Cnn As New SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
                a_Cnn.Open()
            End Using
            Return True
        Catch a_Ex As Exception
            MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function

End Module
End Namespace
