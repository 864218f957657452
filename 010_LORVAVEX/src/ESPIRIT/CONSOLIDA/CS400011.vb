' A form that shows, edits and saves one registered SQL Server instance record, with a connection
' test and a folder picker for the log path. On load the fields are cleared, and when Operacion is
' "E" the row for RegID is read through CLS_GENERAL and copied into the controls. The loaded
' instance and database names are kept as originals, so Accept can tell whether the duplicate
' check is needed before saving and writing an audit entry. Loading a record also writes an audit
' entry, and audit text always shows a fixed mask instead of the password. Operacion and RegID
' must be set before the form loads, because Load reads them.
Imports System.Data.SqlClient
Namespace ESPIRIT.CONSOLIDA
Partial Public Class CS400011

    ''' <summary>
    ''' Replaced by the query in TomaDatos, and only its first row is read.
    ''' </summary>
    Private dtINSTANCIASSQL As New DataTable

    ''' <summary>
    ''' "E" makes Load fill the controls from the stored row. In audit text "A" reads ALTA and any
    ''' other value reads EDITAR.
    ''' </summary>
    Public Property Operacion As String
    Public Property RegID As Integer

    ''' <summary>
    ''' Built by TomaDatos or btnAceptar_Click just before CreaBitacora reads it. CreaBitacora cuts
    ''' it to 2000 characters.
    ''' </summary>
    Dim _descripcionBITA As String
    ''' <summary>
    ''' These stay empty when no record is loaded. A new entry therefore runs the duplicate check
    ''' unless both instance and base are left blank.
    ''' </summary>
    Private _InstanciaOriginal As String
    Private _BaseOriginal As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub CS400011_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' The form is shown first so that the later Focus call on the server box can take
            ' effect.
            Me.Show()
            SetCatalogosGenerales()
            Me.VisibleRuta()

            Me.txtNombreServidor.Focus()
        Catch ex As Exception
            MessageBox.Show("CS400011_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(sender As System.Object, e As System.EventArgs) Handles btnCerrar.Click
        ' Close y no Dispose: en Mono, desechar el diálogo dentro de su ShowDialog deja deshabilitada la forma que lo abrió.
        Me.Close()
    End Sub

    Private Sub SetCatalogosGenerales()
        lblConectado.Visible = False

        cmbTipoBase.SelectedIndex = 0
        txtNombreServidor.Text = ""
        txtInstanciaSQL.Text = ""
        txtUsuario.Text = ""
        txtPassword.Text = ""
        txtBaseEspirit.Text = ""


        ' Originals are reset before TomaDatos so that edit mode overwrites them with the loaded
        ' values.
        _InstanciaOriginal = ""
        _BaseOriginal = ""

        If Operacion = "E" Then
            TomaDatos()
        End If
    End Sub
    Private Sub TomaDatos()
        Dim tipoBase As String
        Dim creaLog As String

        ' Rows(0) throws if the query returns no row, and Load's Try turns that into a message
        ' box.
        dtINSTANCIASSQL = CLS_GENERAL.GetInstanciasSql(_RegID)


        With dtINSTANCIASSQL.Rows(0)
            txtNombreServidor.Text = If(IsDBNull(.Item("NOMBRE_SERVIDOR")) = False, Trim(.Item("NOMBRE_SERVIDOR")), "")
            txtInstanciaSQL.Text = If(IsDBNull(.Item("INSTANCIA_SQL")) = False, Trim(.Item("INSTANCIA_SQL")), "")
            txtUsuario.Text = If(IsDBNull(.Item("USUARIO_SQL")) = False, Trim(.Item("USUARIO_SQL")), "")
            txtPassword.Text = If(IsDBNull(.Item("PASSWORD_SQL")) = False, Trim(.Item("PASSWORD_SQL")), "")
            txtBaseEspirit.Text = If(IsDBNull(.Item("BASE_ESPIRIT")) = False, Trim(.Item("BASE_ESPIRIT")), "")
            tipoBase = If(IsDBNull(.Item("TIPO_BASE")) = False, Trim(.Item("TIPO_BASE")), "")
            ' FindStringExact ignores case and returns -1 when nothing matches, which leaves the
            ' combo with no selection.
            cmbTipoBase.SelectedIndex = cmbTipoBase.FindStringExact(tipoBase.Trim)

            creaLog = If(IsDBNull(.Item("CREA_LOG")) = False, Trim(.Item("CREA_LOG")), "")
            ' Only the exact text "SI" checks the box, so "si" or "S" leave it unchecked.
            chkCreaLog.Checked = IIf(creaLog = "SI", True, False)
            txtRuta.Text = If(IsDBNull(.Item("RUTA_LOG")) = False, Trim(.Item("RUTA_LOG")), "")

            ' CheckedChanged does not fire if Checked keeps its value, so this call keeps the path
            ' box in step either way.
            Me.VisibleRuta()
            _InstanciaOriginal = txtInstanciaSQL.Text.Trim
            _BaseOriginal = txtBaseEspirit.Text.Trim

            ' TomaDatos only runs when Operacion is "E", so this label always reads EDITAR.
            _descripcionBITA = "INSTANCIAS SQL, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA = _descripcionBITA & ", Nombre Servidor : " & txtNombreServidor.Text.Trim
            _descripcionBITA = _descripcionBITA & ", Instancia SQL : " & txtInstanciaSQL.Text.Trim
            _descripcionBITA = _descripcionBITA & ", Usuario SQL : " & txtUsuario.Text.Trim
            _descripcionBITA = _descripcionBITA & ", Password SQL : " & "********"
            _descripcionBITA = _descripcionBITA & ", Base ESPIRIT : " & txtBaseEspirit.Text.Trim
            _descripcionBITA = _descripcionBITA & ", Tipo Base : " & cmbTipoBase.Text.Trim
            _descripcionBITA = _descripcionBITA & ", Crea Log : " & IIf(chkCreaLog.Checked, "SI", "NO")
            _descripcionBITA = _descripcionBITA & ", Ruta : " & txtRuta.Text.Trim

            Me.CreaBitacora()
        End With
    End Sub

    Private Sub btnAceptar_Click(sender As System.Object, e As System.EventArgs) Handles btnAceptar.Click
        Dim creaLog As String
        Try

            ' The duplicate check runs only when instance or base changed. With originals
            ' "SRV1"/"BASE1" and base edited to "BASE2", the call checks "SRV1" with "BASE2".
            If _BaseOriginal.Trim <> txtBaseEspirit.Text.Trim Or _InstanciaOriginal.Trim <> txtInstanciaSQL.Text.Trim Then
                If CLS_GENERAL.ValidaExisteInstanciasSql(txtInstanciaSQL.Text.Trim, txtBaseEspirit.Text.Trim) Then
                    MessageBox.Show("Ya Existe Instancia SQL y Base ESPIRIT", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            ' This runs on every save, changed or not, and a True result blocks the save.
            If CLS_GENERAL.ValidaTipoInstanciasSql(cmbTipoBase.Text.Trim) Then
                MessageBox.Show("Tipo de Instancia SQL - CONSOLIDADA - Ya Existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            creaLog = IIf(chkCreaLog.Checked, "SI", "NO")
            ' The row is updated before the audit text is built. If the update throws, the Catch
            ' runs and no audit entry is written.
            CLS_GENERAL.ActualizaInstanciasSql(_RegID, txtNombreServidor.Text.Trim, txtInstanciaSQL.Text.Trim, txtUsuario.Text.Trim, txtPassword.Text.Trim, txtBaseEspirit.Text.Trim, cmbTipoBase.Text.Trim, creaLog.Trim, txtRuta.Text.Trim)

            _descripcionBITA = "INSTANCIAS SQL, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA = _descripcionBITA & ", Nombre Servidor : " & txtNombreServidor.Text.Trim
            _descripcionBITA = _descripcionBITA & ", Instancia SQL : " & txtInstanciaSQL.Text.Trim
            _descripcionBITA = _descripcionBITA & ", Usuario SQL : " & txtUsuario.Text.Trim
            _descripcionBITA = _descripcionBITA & ", Password SQL : " & "********"
            _descripcionBITA = _descripcionBITA & ", Base ESPIRIT : " & txtBaseEspirit.Text.Trim
            _descripcionBITA = _descripcionBITA & ", Tipo Base : " & cmbTipoBase.Text.Trim
            _descripcionBITA = _descripcionBITA & ", Crea Log : " & IIf(chkCreaLog.Checked, "SI", "NO")
            _descripcionBITA = _descripcionBITA & ", Ruta : " & txtRuta.Text.Trim
            Call CreaBitacora()

            MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub
    Private Sub CreaBitacora()
        Try
            Dim DatBita As New CLS_PARAMETROS

            ' Mid caps the text at 2000 characters, and shorter text passes unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            With DatBita
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                ' The executable path plus the form name records where the action came from.
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                Call .InsertBitacoraUsuarios()
            End With
            DatBita = Nothing
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub btnTest_Click(sender As System.Object, e As System.EventArgs) Handles btnTest.Click
        ' Created empty so that Dispose in Finally always has an object, even when the builder
        ' throws before the reassignment.
        Dim connection As New SqlClient.SqlConnection()
        Dim err As Boolean
        Dim connetionString As String

        lblConectado.Visible = True
        lblConectado.ForeColor = Color.Blue
        lblConectado.BackColor = Color.White
        lblConectado.Text = "Conectando ..."
        ' Repaints the label before Open blocks the UI thread.
        Application.DoEvents()

        Try

            ' Disabled while Open blocks. Finally turns them back on for both success and failure.
            btnAceptar.Enabled = False
            btnCerrar.Enabled = False
            btnTest.Enabled = False

            ' The builder quotes each value into SQL authentication with user and password.
            Dim builder As New SqlConnectionStringBuilder()
            builder.DataSource = txtInstanciaSQL.Text.Trim
            builder.UserID = txtUsuario.Text.Trim
            builder.Password = txtPassword.Text.Trim
            builder.InitialCatalog = txtBaseEspirit.Text.Trim
            connetionString = builder.ConnectionString
            connection = New SqlClient.SqlConnection(connetionString)
            connection.Open()
            err = False
            connection.Close()

        Catch ex As Exception
            ' Any exception, including one from the builder, shows the same red label, and its
            ' message is dropped.
            err = True
        Finally
            connection.Dispose()
            btnAceptar.Enabled = True
            btnCerrar.Enabled = True
            btnTest.Enabled = True
        End Try

        If err = False Then
            lblConectado.ForeColor = Color.White
            lblConectado.BackColor = Color.Green
            lblConectado.Text = "Conexion OK"
        Else
            lblConectado.ForeColor = Color.White
            lblConectado.BackColor = Color.Red
            lblConectado.Text = "Error de Conexion"
        End If
        Application.DoEvents()
    End Sub

    Private Sub btnRuta_Click(sender As System.Object, e As System.EventArgs) Handles btnRuta.Click
        ' The dialog opens at the folder currently typed in the box.
        Me.fbdRuta.SelectedPath = Me.txtRuta.Text.Trim
        If Me.fbdRuta.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.txtRuta.Text = LORVAVEX.PROCNASA.Funciones.mod_path_(fbdRuta.SelectedPath)
        End If
    End Sub

    Private Sub chkCreaLog_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkCreaLog.CheckedChanged
        Me.VisibleRuta()
    End Sub

    Private Sub VisibleRuta()
        ' Clearing the check only disables the box. Its text stays and is still saved by
        ' btnAceptar_Click.
        Me.txtRuta.Enabled = Me.chkCreaLog.Checked
    End Sub

End Class
End Namespace
