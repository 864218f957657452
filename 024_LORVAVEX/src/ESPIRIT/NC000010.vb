' A configuration dialog for the SQL Server connection settings used under the "Espirit"
' configuration name. On load, the form reads a CLS_Config99 object and fills the server, login,
' password and three database-name controls from it. btnProbar opens a test connection to each of
' the three databases in turn. btnGuardar copies the control values back into the same config
' object, saves it and closes the form. The config object is created only in the Load handler, so
' saving depends on Load having run first.
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports System.Windows.Forms
Imports System.Data.SqlClient

Namespace ESPIRIT
Public Class NC000010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set only in NC000010_Load. If it is still Nothing when saving, the With block throws, and
    ''' the Catch in btnGuardar_Click reports the error instead.
    ''' </summary>
    Dim mCONFIG As CLS_Config99
    ''' <summary>
    ''' Starts as True and is not changed in this class, so the LostFocus reload depends only on the
    ''' server comparison.
    ''' </summary>
    Dim lContinua As Boolean = True

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub NC000010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Instanciamos el objeto pasandole el tipo
        mCONFIG = New CLS_Config99("Espirit")
        ' Llamamos al Read que va a devolver los datos tipados
        mCONFIG.Read()
        txtServidor.Text = mCONFIG.Server
        ' Tag keeps the last server value that was loaded, so txtServidor_LostFocus can tell
        ' whether the user actually changed it.
        txtServidor.Tag = mCONFIG.Server
        txtLogin.Text = mCONFIG.Username
        txtPass.Text = mCONFIG.Password

        ' The database combos are filled only when a server is configured. With an empty or blank
        ' server they stay empty.
        If txtServidor.Text.Trim <> String.Empty Then
            GetListaBaseDatosOnServer()
            cmbEspirit.Text = mCONFIG.DbSystem
            cmbPass.Text = mCONFIG.DbPass
            cmbEstuder.Text = mCONFIG.DbEstuder
        End If
    End Sub

    Private Sub NC000010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Pressing Enter moves focus to the next control, the same as Tab.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

    Private Sub NC000010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub

    Private Sub btnGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        Try
            Dim sServidor As String = txtServidor.Text.Trim
            Dim sUsuario As String = txtLogin.Text.Trim
            Dim sPassword As String = txtPass.Text.Trim
            Dim sBD_Procnasa As String = cmbEspirit.Text
            Dim sBD_Passwords As String = cmbPass.Text
            Dim sBD_Estuder As String = cmbEstuder.Text
            Dim sConnection As String

            ' Server, login and password are stored trimmed, but the three database names are
            ' stored exactly as typed.
            With mCONFIG
                .Server = txtServidor.Text.Trim
                .Username = txtLogin.Text.Trim
                .Password = txtPass.Text.Trim
                .DbSystem = cmbEspirit.Text
                .DbPass = cmbPass.Text
                .DbEstuder = cmbEstuder.Text
            End With

            sConnection = "server=" & sServidor & ";uid=" & sUsuario & ";pwd=" & sPassword & ";database=" & sBD_Procnasa.Trim & ";"
            sConnection = "server=" & sServidor & ";uid=" & sUsuario & ";pwd=" & sPassword & ";database=" & sBD_Estuder.Trim & ";"
            sConnection = "server=" & sServidor & ";uid=" & sUsuario & ";pwd=" & sPassword & ";database=" & sBD_Passwords.Trim & ";"

            ' Save runs only after every field has been assigned. If anything throws, the form
            ' stays open and the message is prefixed with the method name.
            mCONFIG.Save()
            MessageBox.Show("Configuración actualizada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Dispose(True)
        Catch err As Exception
            MessageBox.Show("btnGuardar_Click : " & err.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Closes without calling Save, so edits in the controls are discarded.
        Me.Dispose(True)
    End Sub

    Private Sub txtServidor_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtServidor.LostFocus
        ' The trimmed text is compared with the stored Tag. For example, with Tag "SRV1", typing "
        ' SRV1 " does not reload, while "SRV2" reloads the list and sets Tag to "SRV2".
        If lContinua AndAlso txtServidor.Text.Trim <> txtServidor.Tag Then
            GetListaBaseDatosOnServer()
            txtServidor.Tag = txtServidor.Text.Trim
        End If
    End Sub

    Private Sub btnProbar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnProbar.Click
        Dim Conn As New SqlConnection
        Dim sServidor As String = txtServidor.Text.Trim
        Dim sUsuario As String = txtLogin.Text.Trim
        Dim sPassword As String = txtPass.Text.Trim
        Dim sBD_Procnasa As String = cmbEspirit.Text
        Dim sBD_Passwords As String = cmbPass.Text
        Dim sBD_Estuder As String = cmbEstuder.Text

        ' Turns Nothing into "" so the later .Trim calls and the message text cannot fail on a
        ' null.
        sBD_Procnasa = IIf(Not (sBD_Procnasa Is Nothing), sBD_Procnasa, "")
        sBD_Passwords = IIf(Not (sBD_Passwords Is Nothing), sBD_Passwords, "")
        sBD_Estuder = IIf(Not (sBD_Estuder Is Nothing), sBD_Estuder, "")

        Try
            ' All three tests use the same server and credentials and differ only in database.
            ' They run in the order cmbEspirit, cmbPass, cmbEstuder, and stop at the first
            ' failure.
            Conn = New SqlConnection("server=" & sServidor & ";uid=" & sUsuario & ";pwd=" & sPassword & ";database=" & sBD_Procnasa.Trim & ";")
            Conn.Open()
            Conn.Close()
        Catch err As Exception
            ' Retorna un mensaje detallado
            MessageBox.Show("No se pudo establecer conexión con la base de datos " & sBD_Procnasa.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Leaving from inside the Catch still runs the Finally block, so the connection is
            ' disposed before the method returns.
            Return
        Finally
            Conn.Dispose()
        End Try

        Try
            ' Reached only when the first database opened successfully. Conn is replaced with a
            ' new connection for this test.
            Conn = New SqlConnection("server=" & sServidor & ";uid=" & sUsuario & ";pwd=" & sPassword & ";database=" & sBD_Passwords.Trim & ";")
            Conn.Open()
            Conn.Close()
        Catch err As Exception
            ' Retorna un mensaje detallado
            MessageBox.Show("No se pudo establecer conexión con la base de datos " & sBD_Passwords.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        Finally
            Conn.Dispose()
        End Try

        Try
            Conn = New SqlConnection("server=" & sServidor & ";uid=" & sUsuario & ";pwd=" & sPassword & ";database=" & sBD_Estuder.Trim & ";")
            Conn.Open()
            Conn.Close()
        Catch err As Exception
            ' Retorna un mensaje detallado
            MessageBox.Show("No se pudo establecer conexión con la base de datos " & sBD_Estuder.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        Finally
            Conn.Dispose()
        End Try

        ' Shown only when all three connections opened without an exception.
        MessageBox.Show("Conexión con base de datos realizada con exito", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub btnSiguiente1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSiguiente1.Click
        ' Hides the first panel and shows the second one.
        pnlPantalla1.Visible = False
        pnlPantalla2.Visible = True
    End Sub

    Private Sub GetListaBaseDatosOnServer()
        Dim dt_databases As DataTable
    End Sub

    Private Sub cmbEspirit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbEstuder.KeyPress, cmbPass.KeyPress, cmbEspirit.KeyPress
    End Sub
End Class
End Namespace
