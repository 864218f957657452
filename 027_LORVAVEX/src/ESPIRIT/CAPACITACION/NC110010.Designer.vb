Namespace ESPIRIT.CAPACITACION
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC110010
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtRfc As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents tpDatos As System.Windows.Forms.TabPage
    Friend WithEvents pnlCaptura As System.Windows.Forms.Panel
    Friend WithEvents pnlDatos As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lnkAyuda As System.Windows.Forms.LinkLabel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtClaveInstructor As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoInstructor As System.Windows.Forms.ComboBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents btnNuevo As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtTotal As System.Windows.Forms.TextBox
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents tsInstructores As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents pnlInterno As System.Windows.Forms.Panel
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents txtClaveTrabajador As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents tpCursos As System.Windows.Forms.TabPage
    Friend WithEvents pnlCursos As System.Windows.Forms.Panel
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents btnBorrarCurso As System.Windows.Forms.Button
    Friend WithEvents btnNuevoCurso As System.Windows.Forms.Button
    Friend WithEvents dgCursos As System.Windows.Forms.DataGrid
    Friend WithEvents lblCurso As System.Windows.Forms.Label
    Friend WithEvents txtClaveCurso As System.Windows.Forms.TextBox
    Friend WithEvents btnCancelarCurso As System.Windows.Forms.Button
    Friend WithEvents btnGuardarCurso As System.Windows.Forms.Button
    Friend WithEvents tsCursos As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents txtTarifa As System.Windows.Forms.TextBox
    Friend WithEvents txtSTYPS As System.Windows.Forms.TextBox
    Friend WithEvents cmbEscolaridad As System.Windows.Forms.ComboBox
    Friend WithEvents txtTelefono As System.Windows.Forms.TextBox
    Friend WithEvents txtDireccion As System.Windows.Forms.TextBox
    Friend WithEvents tcDetalleCurso As System.Windows.Forms.TabControl
    Friend WithEvents txtNombre As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents pnlCapturaCursos As System.Windows.Forms.Panel
    Friend WithEvents btnEditar As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label

    'This call is required by the Windows Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC110010))
        Me.pnlCaptura = New System.Windows.Forms.Panel
        Me.pnlDatos = New System.Windows.Forms.Panel
        Me.tcDetalleCurso = New System.Windows.Forms.TabControl
        Me.tpDatos = New System.Windows.Forms.TabPage
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmbTipoInstructor = New System.Windows.Forms.ComboBox
        Me.txtRfc = New System.Windows.Forms.TextBox
        Me.btnGuardar = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtTarifa = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtClaveInstructor = New System.Windows.Forms.TextBox
        Me.cmbEscolaridad = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.pnlInterno = New System.Windows.Forms.Panel
        Me.lblNombre = New System.Windows.Forms.Label
        Me.txtClaveTrabajador = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.txtNombre = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtDireccion = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.txtSTYPS = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtTelefono = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.tpCursos = New System.Windows.Forms.TabPage
        Me.pnlCursos = New System.Windows.Forms.Panel
        Me.Label10 = New System.Windows.Forms.Label
        Me.Panel9 = New System.Windows.Forms.Panel
        Me.btnBorrarCurso = New System.Windows.Forms.Button
        Me.btnNuevoCurso = New System.Windows.Forms.Button
        Me.dgCursos = New System.Windows.Forms.DataGrid
        Me.tsCursos = New System.Windows.Forms.DataGridTableStyle
        Me.pnlCapturaCursos = New System.Windows.Forms.Panel
        Me.Panel11 = New System.Windows.Forms.Panel
        Me.lblCurso = New System.Windows.Forms.Label
        Me.txtClaveCurso = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.Panel12 = New System.Windows.Forms.Panel
        Me.btnCancelarCurso = New System.Windows.Forms.Button
        Me.btnGuardarCurso = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.lnkAyuda = New System.Windows.Forms.LinkLabel
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.txtTotal = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.pnlBotones1 = New System.Windows.Forms.Panel
        Me.btnEditar = New System.Windows.Forms.Button
        Me.btnSalir = New System.Windows.Forms.Button
        Me.btnBorrar = New System.Windows.Forms.Button
        Me.btnNuevo = New System.Windows.Forms.Button
        Me.dgDatos = New System.Windows.Forms.DataGrid
        Me.tsInstructores = New System.Windows.Forms.DataGridTableStyle
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.pnlCaptura.SuspendLayout()
        Me.pnlDatos.SuspendLayout()
        Me.tcDetalleCurso.SuspendLayout()
        Me.tpDatos.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.pnlInterno.SuspendLayout()
        Me.tpCursos.SuspendLayout()
        Me.pnlCursos.SuspendLayout()
        Me.Panel9.SuspendLayout()
        CType(Me.dgCursos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCapturaCursos.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.pnlBotones1.SuspendLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlCaptura
        '
        Me.pnlCaptura.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlCaptura.Controls.Add(Me.pnlDatos)
        Me.pnlCaptura.Controls.Add(Me.Panel1)
        Me.pnlCaptura.Location = New System.Drawing.Point(6, 72)
        Me.pnlCaptura.Name = "pnlCaptura"
        Me.pnlCaptura.Size = New System.Drawing.Size(625, 384)
        Me.pnlCaptura.TabIndex = 98
        '
        'pnlDatos
        '
        Me.pnlDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDatos.Controls.Add(Me.tcDetalleCurso)
        Me.pnlDatos.Location = New System.Drawing.Point(0, 0)
        Me.pnlDatos.Name = "pnlDatos"
        Me.pnlDatos.Size = New System.Drawing.Size(625, 328)
        Me.pnlDatos.TabIndex = 6
        '
        'tcDetalleCurso
        '
        Me.tcDetalleCurso.Controls.Add(Me.tpDatos)
        Me.tcDetalleCurso.Controls.Add(Me.tpCursos)
        Me.tcDetalleCurso.Location = New System.Drawing.Point(0, 6)
        Me.tcDetalleCurso.Name = "tcDetalleCurso"
        Me.tcDetalleCurso.SelectedIndex = 0
        Me.tcDetalleCurso.Size = New System.Drawing.Size(624, 320)
        Me.tcDetalleCurso.TabIndex = 3
        '
        'tpDatos
        '
        Me.tpDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpDatos.Controls.Add(Me.GroupBox1)
        Me.tpDatos.Location = New System.Drawing.Point(4, 23)
        Me.tpDatos.Name = "tpDatos"
        Me.tpDatos.Size = New System.Drawing.Size(616, 293)
        Me.tpDatos.TabIndex = 0
        Me.tpDatos.Text = "    Datos    "
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmbTipoInstructor)
        Me.GroupBox1.Controls.Add(Me.txtRfc)
        Me.GroupBox1.Controls.Add(Me.btnGuardar)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtTarifa)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.txtClaveInstructor)
        Me.GroupBox1.Controls.Add(Me.cmbEscolaridad)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.pnlInterno)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.txtNombre)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.txtDireccion)
        Me.GroupBox1.Controls.Add(Me.Label17)
        Me.GroupBox1.Controls.Add(Me.txtSTYPS)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.txtTelefono)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 11)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(605, 273)
        Me.GroupBox1.TabIndex = 32
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Datos de Instructor"
        '
        'cmbTipoInstructor
        '
        Me.cmbTipoInstructor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoInstructor.Items.AddRange(New Object() {"Interno", "Externo"})
        Me.cmbTipoInstructor.Location = New System.Drawing.Point(68, 26)
        Me.cmbTipoInstructor.Name = "cmbTipoInstructor"
        Me.cmbTipoInstructor.Size = New System.Drawing.Size(121, 22)
        Me.cmbTipoInstructor.TabIndex = 2
        '
        'txtRfc
        '
        Me.txtRfc.Location = New System.Drawing.Point(255, 114)
        Me.txtRfc.MaxLength = 15
        Me.txtRfc.Name = "txtRfc"
        Me.txtRfc.Size = New System.Drawing.Size(113, 20)
        Me.txtRfc.TabIndex = 31
        '
        'btnGuardar
        '
        Me.btnGuardar.Image = CType(resources.GetObject("btnGuardar.Image"), System.Drawing.Image)
        Me.btnGuardar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardar.Location = New System.Drawing.Point(485, 200)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(96, 32)
        Me.btnGuardar.TabIndex = 12
        Me.btnGuardar.Text = "      &Guardar"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(28, 30)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 14)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Tipo:"
        '
        'txtTarifa
        '
        Me.txtTarifa.Location = New System.Drawing.Point(426, 144)
        Me.txtTarifa.MaxLength = 20
        Me.txtTarifa.Name = "txtTarifa"
        Me.txtTarifa.Size = New System.Drawing.Size(120, 20)
        Me.txtTarifa.TabIndex = 11
        Me.txtTarifa.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(379, 147)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(43, 14)
        Me.Label13.TabIndex = 29
        Me.Label13.Text = "Costo:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(223, 117)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(27, 14)
        Me.Label7.TabIndex = 30
        Me.Label7.Text = "Rfc:"
        '
        'txtClaveInstructor
        '
        Me.txtClaveInstructor.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveInstructor.Location = New System.Drawing.Point(324, 24)
        Me.txtClaveInstructor.MaxLength = 10
        Me.txtClaveInstructor.Name = "txtClaveInstructor"
        Me.txtClaveInstructor.Size = New System.Drawing.Size(152, 20)
        Me.txtClaveInstructor.TabIndex = 1
        '
        'cmbEscolaridad
        '
        Me.cmbEscolaridad.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEscolaridad.Location = New System.Drawing.Point(94, 142)
        Me.cmbEscolaridad.Name = "cmbEscolaridad"
        Me.cmbEscolaridad.Size = New System.Drawing.Size(121, 22)
        Me.cmbEscolaridad.TabIndex = 9
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.DarkRed
        Me.Label2.Location = New System.Drawing.Point(221, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(98, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Clave Instructor:"
        '
        'pnlInterno
        '
        Me.pnlInterno.Controls.Add(Me.lblNombre)
        Me.pnlInterno.Controls.Add(Me.txtClaveTrabajador)
        Me.pnlInterno.Controls.Add(Me.Label4)
        Me.pnlInterno.Location = New System.Drawing.Point(18, 55)
        Me.pnlInterno.Name = "pnlInterno"
        Me.pnlInterno.Size = New System.Drawing.Size(506, 28)
        Me.pnlInterno.TabIndex = 4
        '
        'lblNombre
        '
        Me.lblNombre.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombre.Location = New System.Drawing.Point(147, 4)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(344, 20)
        Me.lblNombre.TabIndex = 18
        Me.lblNombre.Text = "lblNombre"
        '
        'txtClaveTrabajador
        '
        Me.txtClaveTrabajador.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveTrabajador.Location = New System.Drawing.Point(75, 4)
        Me.txtClaveTrabajador.MaxLength = 10
        Me.txtClaveTrabajador.Name = "txtClaveTrabajador"
        Me.txtClaveTrabajador.Size = New System.Drawing.Size(64, 20)
        Me.txtClaveTrabajador.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.DarkRed
        Me.Label4.Location = New System.Drawing.Point(8, 7)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 14)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Empleado:"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(17, 145)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(73, 14)
        Me.Label15.TabIndex = 24
        Me.Label15.Text = "Escolaridad:"
        '
        'txtNombre
        '
        Me.txtNombre.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtNombre.Location = New System.Drawing.Point(94, 60)
        Me.txtNombre.MaxLength = 100
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.Size = New System.Drawing.Size(423, 20)
        Me.txtNombre.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(37, 63)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(54, 14)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Nombre:"
        '
        'txtDireccion
        '
        Me.txtDireccion.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtDireccion.Location = New System.Drawing.Point(93, 88)
        Me.txtDireccion.MaxLength = 100
        Me.txtDireccion.Name = "txtDireccion"
        Me.txtDireccion.Size = New System.Drawing.Size(423, 20)
        Me.txtDireccion.TabIndex = 7
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(26, 91)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(61, 14)
        Me.Label17.TabIndex = 18
        Me.Label17.Text = "Direccion:"
        '
        'txtSTYPS
        '
        Me.txtSTYPS.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtSTYPS.Location = New System.Drawing.Point(426, 114)
        Me.txtSTYPS.MaxLength = 20
        Me.txtSTYPS.Name = "txtSTYPS"
        Me.txtSTYPS.Size = New System.Drawing.Size(120, 20)
        Me.txtSTYPS.TabIndex = 10
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(32, 117)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(58, 14)
        Me.Label16.TabIndex = 20
        Me.Label16.Text = "Teléfono:"
        '
        'txtTelefono
        '
        Me.txtTelefono.Location = New System.Drawing.Point(94, 114)
        Me.txtTelefono.MaxLength = 30
        Me.txtTelefono.Name = "txtTelefono"
        Me.txtTelefono.Size = New System.Drawing.Size(120, 20)
        Me.txtTelefono.TabIndex = 8
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(377, 117)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(45, 14)
        Me.Label14.TabIndex = 27
        Me.Label14.Text = "STYPS:"
        '
        'tpCursos
        '
        Me.tpCursos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpCursos.Controls.Add(Me.pnlCursos)
        Me.tpCursos.Location = New System.Drawing.Point(4, 23)
        Me.tpCursos.Name = "tpCursos"
        Me.tpCursos.Size = New System.Drawing.Size(616, 293)
        Me.tpCursos.TabIndex = 1
        Me.tpCursos.Text = "    Cursos    "
        '
        'pnlCursos
        '
        Me.pnlCursos.Controls.Add(Me.Label10)
        Me.pnlCursos.Controls.Add(Me.Panel9)
        Me.pnlCursos.Controls.Add(Me.dgCursos)
        Me.pnlCursos.Controls.Add(Me.pnlCapturaCursos)
        Me.pnlCursos.Location = New System.Drawing.Point(0, 0)
        Me.pnlCursos.Name = "pnlCursos"
        Me.pnlCursos.Size = New System.Drawing.Size(616, 288)
        Me.pnlCursos.TabIndex = 2
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 6)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(239, 14)
        Me.Label10.TabIndex = 105
        Me.Label10.Text = "Cursos que esta Capacitado para Impartir:"
        '
        'Panel9
        '
        Me.Panel9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel9.Controls.Add(Me.btnBorrarCurso)
        Me.Panel9.Controls.Add(Me.btnNuevoCurso)
        Me.Panel9.Location = New System.Drawing.Point(392, 232)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(216, 48)
        Me.Panel9.TabIndex = 103
        '
        'btnBorrarCurso
        '
        Me.btnBorrarCurso.Enabled = False
        Me.btnBorrarCurso.Image = CType(resources.GetObject("btnBorrarCurso.Image"), System.Drawing.Image)
        Me.btnBorrarCurso.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrarCurso.Location = New System.Drawing.Point(112, 8)
        Me.btnBorrarCurso.Name = "btnBorrarCurso"
        Me.btnBorrarCurso.Size = New System.Drawing.Size(96, 32)
        Me.btnBorrarCurso.TabIndex = 4
        Me.btnBorrarCurso.Text = "     &Borrar"
        '
        'btnNuevoCurso
        '
        Me.btnNuevoCurso.Image = CType(resources.GetObject("btnNuevoCurso.Image"), System.Drawing.Image)
        Me.btnNuevoCurso.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNuevoCurso.Location = New System.Drawing.Point(8, 8)
        Me.btnNuevoCurso.Name = "btnNuevoCurso"
        Me.btnNuevoCurso.Size = New System.Drawing.Size(96, 32)
        Me.btnNuevoCurso.TabIndex = 3
        Me.btnNuevoCurso.Text = "      &Nuevo..."
        '
        'dgCursos
        '
        Me.dgCursos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgCursos.CaptionVisible = False
        Me.dgCursos.DataMember = ""
        Me.dgCursos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgCursos.Location = New System.Drawing.Point(8, 24)
        Me.dgCursos.Name = "dgCursos"
        Me.dgCursos.ReadOnly = True
        Me.dgCursos.Size = New System.Drawing.Size(600, 254)
        Me.dgCursos.TabIndex = 101
        Me.dgCursos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsCursos})
        '
        'tsCursos
        '
        Me.tsCursos.DataGrid = Me.dgCursos
        Me.tsCursos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'pnlCapturaCursos
        '
        Me.pnlCapturaCursos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCapturaCursos.Controls.Add(Me.Panel11)
        Me.pnlCapturaCursos.Controls.Add(Me.Panel12)
        Me.pnlCapturaCursos.Location = New System.Drawing.Point(8, 184)
        Me.pnlCapturaCursos.Name = "pnlCapturaCursos"
        Me.pnlCapturaCursos.Size = New System.Drawing.Size(600, 96)
        Me.pnlCapturaCursos.TabIndex = 102
        '
        'Panel11
        '
        Me.Panel11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel11.Controls.Add(Me.lblCurso)
        Me.Panel11.Controls.Add(Me.txtClaveCurso)
        Me.Panel11.Controls.Add(Me.Label21)
        Me.Panel11.Location = New System.Drawing.Point(0, 0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(600, 40)
        Me.Panel11.TabIndex = 8
        '
        'lblCurso
        '
        Me.lblCurso.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCurso.Location = New System.Drawing.Point(124, 8)
        Me.lblCurso.Name = "lblCurso"
        Me.lblCurso.Size = New System.Drawing.Size(464, 23)
        Me.lblCurso.TabIndex = 10
        Me.lblCurso.Text = "lblCurso"
        '
        'txtClaveCurso
        '
        Me.txtClaveCurso.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveCurso.Location = New System.Drawing.Point(51, 8)
        Me.txtClaveCurso.MaxLength = 10
        Me.txtClaveCurso.Name = "txtClaveCurso"
        Me.txtClaveCurso.Size = New System.Drawing.Size(64, 20)
        Me.txtClaveCurso.TabIndex = 30
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(8, 11)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(40, 14)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Clave:"
        '
        'Panel12
        '
        Me.Panel12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel12.Controls.Add(Me.btnCancelarCurso)
        Me.Panel12.Controls.Add(Me.btnGuardarCurso)
        Me.Panel12.Location = New System.Drawing.Point(384, 48)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(216, 48)
        Me.Panel12.TabIndex = 32
        '
        'btnCancelarCurso
        '
        Me.btnCancelarCurso.Image = CType(resources.GetObject("btnCancelarCurso.Image"), System.Drawing.Image)
        Me.btnCancelarCurso.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelarCurso.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelarCurso.Name = "btnCancelarCurso"
        Me.btnCancelarCurso.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelarCurso.TabIndex = 32
        Me.btnCancelarCurso.Text = "      &Cancelar"
        '
        'btnGuardarCurso
        '
        Me.btnGuardarCurso.Image = CType(resources.GetObject("btnGuardarCurso.Image"), System.Drawing.Image)
        Me.btnGuardarCurso.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardarCurso.Location = New System.Drawing.Point(8, 8)
        Me.btnGuardarCurso.Name = "btnGuardarCurso"
        Me.btnGuardarCurso.Size = New System.Drawing.Size(96, 32)
        Me.btnGuardarCurso.TabIndex = 31
        Me.btnGuardarCurso.Text = "      &Guardar"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnCancelar)
        Me.Panel1.Location = New System.Drawing.Point(513, 336)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(112, 48)
        Me.Panel1.TabIndex = 16
        '
        'btnCancelar
        '
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(8, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 18
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.lnkAyuda)
        Me.Panel3.Location = New System.Drawing.Point(8, 8)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(620, 32)
        Me.Panel3.TabIndex = 96
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(586, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "CATALOGO DE INSTRUCTORES"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lnkAyuda
        '
        Me.lnkAyuda.BackColor = System.Drawing.Color.Transparent
        Me.lnkAyuda.Dock = System.Windows.Forms.DockStyle.Right
        Me.lnkAyuda.Image = CType(resources.GetObject("lnkAyuda.Image"), System.Drawing.Image)
        Me.lnkAyuda.Location = New System.Drawing.Point(586, 0)
        Me.lnkAyuda.Name = "lnkAyuda"
        Me.lnkAyuda.Size = New System.Drawing.Size(32, 30)
        Me.lnkAyuda.TabIndex = 95
        Me.lnkAyuda.Visible = False
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 460)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(636, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 99
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 126
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 512
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.txtTotal)
        Me.Panel5.Controls.Add(Me.Label12)
        Me.Panel5.Location = New System.Drawing.Point(6, 360)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(624, 40)
        Me.Panel5.TabIndex = 100
        '
        'txtTotal
        '
        Me.txtTotal.BackColor = System.Drawing.Color.White
        Me.txtTotal.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTotal.Location = New System.Drawing.Point(488, 8)
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.ReadOnly = True
        Me.txtTotal.Size = New System.Drawing.Size(128, 20)
        Me.txtTotal.TabIndex = 1
        Me.txtTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(448, 11)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(36, 14)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Total:"
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones1.Controls.Add(Me.btnEditar)
        Me.pnlBotones1.Controls.Add(Me.btnSalir)
        Me.pnlBotones1.Controls.Add(Me.btnBorrar)
        Me.pnlBotones1.Controls.Add(Me.btnNuevo)
        Me.pnlBotones1.Location = New System.Drawing.Point(206, 408)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(424, 48)
        Me.pnlBotones1.TabIndex = 102
        '
        'btnEditar
        '
        Me.btnEditar.Enabled = False
        Me.btnEditar.Image = CType(resources.GetObject("btnEditar.Image"), System.Drawing.Image)
        Me.btnEditar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditar.Location = New System.Drawing.Point(112, 8)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(96, 32)
        Me.btnEditar.TabIndex = 89
        Me.btnEditar.Text = "      &Editar..."
        '
        'btnSalir
        '
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(320, 8)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(96, 32)
        Me.btnSalir.TabIndex = 5
        Me.btnSalir.Text = "    &Salir"
        '
        'btnBorrar
        '
        Me.btnBorrar.Enabled = False
        Me.btnBorrar.Image = CType(resources.GetObject("btnBorrar.Image"), System.Drawing.Image)
        Me.btnBorrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrar.Location = New System.Drawing.Point(216, 8)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(96, 32)
        Me.btnBorrar.TabIndex = 4
        Me.btnBorrar.Text = "     &Borrar"
        '
        'btnNuevo
        '
        Me.btnNuevo.Image = CType(resources.GetObject("btnNuevo.Image"), System.Drawing.Image)
        Me.btnNuevo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNuevo.Location = New System.Drawing.Point(8, 8)
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Size = New System.Drawing.Size(96, 32)
        Me.btnNuevo.TabIndex = 3
        Me.btnNuevo.Text = "      &Nuevo..."
        '
        'dgDatos
        '
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(6, 72)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.ReadOnly = True
        Me.dgDatos.Size = New System.Drawing.Size(624, 288)
        Me.dgDatos.TabIndex = 101
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsInstructores})
        '
        'tsInstructores
        '
        Me.tsInstructores.DataGrid = Me.dgDatos
        Me.tsInstructores.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.FormattingEnabled = True
        Me.cmbEmpresa.Location = New System.Drawing.Point(69, 43)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(560, 22)
        Me.cmbEmpresa.TabIndex = 103
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 46)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(56, 14)
        Me.Label6.TabIndex = 104
        Me.Label6.Text = "Empresa"
        '
        'NC110010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.CancelButton = Me.btnSalir
        Me.ClientSize = New System.Drawing.Size(636, 484)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.pnlBotones1)
        Me.Controls.Add(Me.dgDatos)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.pnlCaptura)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC110010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC110010"
        Me.pnlCaptura.ResumeLayout(False)
        Me.pnlDatos.ResumeLayout(False)
        Me.tcDetalleCurso.ResumeLayout(False)
        Me.tpDatos.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.pnlInterno.ResumeLayout(False)
        Me.pnlInterno.PerformLayout()
        Me.tpCursos.ResumeLayout(False)
        Me.pnlCursos.ResumeLayout(False)
        Me.pnlCursos.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        CType(Me.dgCursos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCapturaCursos.ResumeLayout(False)
        Me.Panel11.ResumeLayout(False)
        Me.Panel11.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.pnlBotones1.ResumeLayout(False)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
