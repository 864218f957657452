Namespace ESPIRIT.CAPACITACION
Partial Class NC120010
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC120010))
        Me.tsCursos = New System.Windows.Forms.DataGridTableStyle()
        Me.pnlBotones1 = New System.Windows.Forms.Panel()
        Me.btnExcel = New System.Windows.Forms.Button()
        Me.btnEditar = New System.Windows.Forms.Button()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnBorrar = New System.Windows.Forms.Button()
        Me.btnNuevo = New System.Windows.Forms.Button()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lnkAyuda = New System.Windows.Forms.LinkLabel()
        Me.dgDatos = New System.Windows.Forms.DataGrid()
        Me.pnlCaptura = New System.Windows.Forms.Panel()
        Me.pnlDatos = New System.Windows.Forms.Panel()
        Me.cmbObjetivo = New System.Windows.Forms.ComboBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.cmbModalidad = New System.Windows.Forms.ComboBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.txtNoHrs = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.nudCupoMinimo = New System.Windows.Forms.NumericUpDown()
        Me.nudCupoMaximo = New System.Windows.Forms.NumericUpDown()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.cmbTematica = New System.Windows.Forms.ComboBox()
        Me.tcCurso = New System.Windows.Forms.TabControl()
        Me.tpDetalle = New System.Windows.Forms.TabPage()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtTemario = New System.Windows.Forms.TextBox()
        Me.txtDirigido = New System.Windows.Forms.TextBox()
        Me.txtObservaciones = New System.Windows.Forms.TextBox()
        Me.txtValorCurricular = New System.Windows.Forms.TextBox()
        Me.txtRequisitos = New System.Windows.Forms.TextBox()
        Me.btnActualizar = New System.Windows.Forms.Button()
        Me.tpConocimientos = New System.Windows.Forms.TabPage()
        Me.pnlConocimientos = New System.Windows.Forms.Panel()
        Me.Panel17 = New System.Windows.Forms.Panel()
        Me.btnNuevoCatalogoConocimiento = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.btnBorrarConocimiento = New System.Windows.Forms.Button()
        Me.btnNuevoConocimiento = New System.Windows.Forms.Button()
        Me.dgConocimientos = New System.Windows.Forms.DataGrid()
        Me.tsConocimientos = New System.Windows.Forms.DataGridTableStyle()
        Me.pnlCapturaConocimientos = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.lblConocimiento = New System.Windows.Forms.Label()
        Me.txtClaveConocimiento = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.btnCancelarConocimiento = New System.Windows.Forms.Button()
        Me.btnGuardarConocimiento = New System.Windows.Forms.Button()
        Me.tpDeptos = New System.Windows.Forms.TabPage()
        Me.pnlDeptos = New System.Windows.Forms.Panel()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.btnBorrarDepto = New System.Windows.Forms.Button()
        Me.btnNuevoDepto = New System.Windows.Forms.Button()
        Me.dgDeptos = New System.Windows.Forms.DataGrid()
        Me.tsDeptos = New System.Windows.Forms.DataGridTableStyle()
        Me.pnlCapturaDeptos = New System.Windows.Forms.Panel()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.lblDepto = New System.Windows.Forms.Label()
        Me.txtClaveDepto = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.btnCancelarDepto = New System.Windows.Forms.Button()
        Me.btnGuardarDepto = New System.Windows.Forms.Button()
        Me.tpPuestos = New System.Windows.Forms.TabPage()
        Me.pnlPuestos = New System.Windows.Forms.Panel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.btnBorrarPuesto = New System.Windows.Forms.Button()
        Me.btnNuevoPuesto = New System.Windows.Forms.Button()
        Me.dgPuestos = New System.Windows.Forms.DataGrid()
        Me.tsPuestos = New System.Windows.Forms.DataGridTableStyle()
        Me.pnlCapturaPuestos = New System.Windows.Forms.Panel()
        Me.Panel15 = New System.Windows.Forms.Panel()
        Me.lblPuesto = New System.Windows.Forms.Label()
        Me.txtClavePuesto = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Panel16 = New System.Windows.Forms.Panel()
        Me.btnCancelarPuesto = New System.Windows.Forms.Button()
        Me.btnGuardarPuesto = New System.Windows.Forms.Button()
        Me.tpRecursos = New System.Windows.Forms.TabPage()
        Me.pnlRecursos = New System.Windows.Forms.Panel()
        Me.pnlTotal = New System.Windows.Forms.Panel()
        Me.btnActualizar2 = New System.Windows.Forms.Button()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.txtCostoTotal = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtCostoRecurso = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtCostoInstructor = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Panel14 = New System.Windows.Forms.Panel()
        Me.btnBorrarRecurso = New System.Windows.Forms.Button()
        Me.btnNuevoRecurso = New System.Windows.Forms.Button()
        Me.dgRecursos = New System.Windows.Forms.DataGrid()
        Me.tsRecursos = New System.Windows.Forms.DataGridTableStyle()
        Me.pnlCapturaRecursos = New System.Windows.Forms.Panel()
        Me.Panel19 = New System.Windows.Forms.Panel()
        Me.btnCancelarRecurso = New System.Windows.Forms.Button()
        Me.btnGuardarRecurso = New System.Windows.Forms.Button()
        Me.Panel18 = New System.Windows.Forms.Panel()
        Me.txtRecursoTotal = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.txtRecursoNota = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtRecursoCosto = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.cmbRecursoxPersona = New System.Windows.Forms.ComboBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txtRecursoCantidad = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtNombreRecurso = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbObligatorio = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtDescripcion = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cmbTipoCurso = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtClaveCurso = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones1.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.pnlCaptura.SuspendLayout()
        Me.pnlDatos.SuspendLayout()
        CType(Me.nudCupoMinimo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCupoMaximo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcCurso.SuspendLayout()
        Me.tpDetalle.SuspendLayout()
        Me.tpConocimientos.SuspendLayout()
        Me.pnlConocimientos.SuspendLayout()
        Me.Panel17.SuspendLayout()
        Me.Panel8.SuspendLayout()
        CType(Me.dgConocimientos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCapturaConocimientos.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.tpDeptos.SuspendLayout()
        Me.pnlDeptos.SuspendLayout()
        Me.Panel9.SuspendLayout()
        CType(Me.dgDeptos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCapturaDeptos.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.tpPuestos.SuspendLayout()
        Me.pnlPuestos.SuspendLayout()
        Me.Panel13.SuspendLayout()
        CType(Me.dgPuestos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCapturaPuestos.SuspendLayout()
        Me.Panel15.SuspendLayout()
        Me.Panel16.SuspendLayout()
        Me.tpRecursos.SuspendLayout()
        Me.pnlRecursos.SuspendLayout()
        Me.pnlTotal.SuspendLayout()
        Me.Panel14.SuspendLayout()
        CType(Me.dgRecursos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCapturaRecursos.SuspendLayout()
        Me.Panel19.SuspendLayout()
        Me.Panel18.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgDatos
        '
        Me.dgDatos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(10, 78)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.ReadOnly = True
        Me.dgDatos.Size = New System.Drawing.Size(767, 468)
        Me.dgDatos.TabIndex = 106
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsCursos})
        AddHandler Me.dgDatos.CurrentCellChanged, AddressOf Me.dgDatos_CurrentCellChanged
        '
        'tsCursos
        '
        Me.tsCursos.DataGrid = Me.dgDatos
        Me.tsCursos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones1.Controls.Add(Me.btnExcel)
        Me.pnlBotones1.Controls.Add(Me.btnEditar)
        Me.pnlBotones1.Controls.Add(Me.btnSalir)
        Me.pnlBotones1.Controls.Add(Me.btnBorrar)
        Me.pnlBotones1.Controls.Add(Me.btnNuevo)
        Me.pnlBotones1.Location = New System.Drawing.Point(267, 549)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(511, 48)
        Me.pnlBotones1.TabIndex = 105
        '
        'btnExcel
        '
        Me.btnExcel.Image = CType(resources.GetObject("btnExcel.Image"), System.Drawing.Image)
        Me.btnExcel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExcel.Location = New System.Drawing.Point(8, 8)
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(80, 32)
        Me.btnExcel.TabIndex = 17
        Me.btnExcel.Text = "         &Excel"
        Me.btnExcel.UseVisualStyleBackColor = True
        '
        'btnEditar
        '
        Me.btnEditar.Enabled = False
        Me.btnEditar.Image = CType(resources.GetObject("btnEditar.Image"), System.Drawing.Image)
        Me.btnEditar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditar.Location = New System.Drawing.Point(196, 8)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(96, 32)
        Me.btnEditar.TabIndex = 88
        Me.btnEditar.Text = "      &Editar..."
        '
        'btnSalir
        '
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(404, 8)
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
        Me.btnBorrar.Location = New System.Drawing.Point(300, 8)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(96, 32)
        Me.btnBorrar.TabIndex = 4
        Me.btnBorrar.Text = "     &Borrar"
        '
        'btnNuevo
        '
        Me.btnNuevo.Image = CType(resources.GetObject("btnNuevo.Image"), System.Drawing.Image)
        Me.btnNuevo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNuevo.Location = New System.Drawing.Point(92, 8)
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Size = New System.Drawing.Size(96, 32)
        Me.btnNuevo.TabIndex = 3
        Me.btnNuevo.Text = "      &Nuevo..."
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 599)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(784, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 104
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
        Me.sbpMensaje.Width = 658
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
        Me.Panel3.Size = New System.Drawing.Size(768, 32)
        Me.Panel3.TabIndex = 103
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(734, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "CATALOGO DE CURSOS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lnkAyuda
        '
        Me.lnkAyuda.BackColor = System.Drawing.Color.Transparent
        Me.lnkAyuda.Dock = System.Windows.Forms.DockStyle.Right
        Me.lnkAyuda.Image = CType(resources.GetObject("lnkAyuda.Image"), System.Drawing.Image)
        Me.lnkAyuda.Location = New System.Drawing.Point(734, 0)
        Me.lnkAyuda.Name = "lnkAyuda"
        Me.lnkAyuda.Size = New System.Drawing.Size(32, 30)
        Me.lnkAyuda.TabIndex = 95
        Me.lnkAyuda.Visible = False
        '
        'pnlCaptura
        '
        Me.pnlCaptura.AllowDrop = True
        Me.pnlCaptura.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlCaptura.Controls.Add(Me.pnlDatos)
        Me.pnlCaptura.Controls.Add(Me.Panel1)
        Me.pnlCaptura.Location = New System.Drawing.Point(8, 74)
        Me.pnlCaptura.Name = "pnlCaptura"
        Me.pnlCaptura.Size = New System.Drawing.Size(770, 525)
        Me.pnlCaptura.TabIndex = 107
        '
        'pnlDatos
        '
        Me.pnlDatos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDatos.Controls.Add(Me.cmbObjetivo)
        Me.pnlDatos.Controls.Add(Me.Label36)
        Me.pnlDatos.Controls.Add(Me.cmbModalidad)
        Me.pnlDatos.Controls.Add(Me.Label35)
        Me.pnlDatos.Controls.Add(Me.txtNoHrs)
        Me.pnlDatos.Controls.Add(Me.Label34)
        Me.pnlDatos.Controls.Add(Me.Label6)
        Me.pnlDatos.Controls.Add(Me.nudCupoMinimo)
        Me.pnlDatos.Controls.Add(Me.nudCupoMaximo)
        Me.pnlDatos.Controls.Add(Me.Label31)
        Me.pnlDatos.Controls.Add(Me.cmbTematica)
        Me.pnlDatos.Controls.Add(Me.tcCurso)
        Me.pnlDatos.Controls.Add(Me.Label5)
        Me.pnlDatos.Controls.Add(Me.cmbObligatorio)
        Me.pnlDatos.Controls.Add(Me.Label4)
        Me.pnlDatos.Controls.Add(Me.txtDescripcion)
        Me.pnlDatos.Controls.Add(Me.Label12)
        Me.pnlDatos.Controls.Add(Me.Panel4)
        Me.pnlDatos.Controls.Add(Me.Panel2)
        Me.pnlDatos.Controls.Add(Me.Label11)
        Me.pnlDatos.Controls.Add(Me.cmbTipoCurso)
        Me.pnlDatos.Controls.Add(Me.Label3)
        Me.pnlDatos.Controls.Add(Me.txtClaveCurso)
        Me.pnlDatos.Controls.Add(Me.Label2)
        Me.pnlDatos.Controls.Add(Me.btnGuardar)
        Me.pnlDatos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlDatos.Location = New System.Drawing.Point(3, 3)
        Me.pnlDatos.Name = "pnlDatos"
        Me.pnlDatos.Size = New System.Drawing.Size(764, 468)
        Me.pnlDatos.TabIndex = 6
        '
        'cmbObjetivo
        '
        Me.cmbObjetivo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbObjetivo.FormattingEnabled = True
        Me.cmbObjetivo.Items.AddRange(New Object() {"Actualizar y perfeccionar conocimientos y habilidades", "Proporcionar información de nuevas tecnologías", "Preparar para ocupar vacantes o puestos de nueva creación", "Prevenir riesgos de trabajo", "Incremento a la Productividad"})
        Me.cmbObjetivo.Location = New System.Drawing.Point(340, 89)
        Me.cmbObjetivo.Name = "cmbObjetivo"
        Me.cmbObjetivo.Size = New System.Drawing.Size(308, 22)
        Me.cmbObjetivo.TabIndex = 51
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(252, 92)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(83, 14)
        Me.Label36.TabIndex = 50
        Me.Label36.Text = "Objetivo STPS"
        '
        'cmbModalidad
        '
        Me.cmbModalidad.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbModalidad.FormattingEnabled = True
        Me.cmbModalidad.Items.AddRange(New Object() {"Presencial", "En línea", "Mixta"})
        Me.cmbModalidad.Location = New System.Drawing.Point(134, 89)
        Me.cmbModalidad.Name = "cmbModalidad"
        Me.cmbModalidad.Size = New System.Drawing.Size(104, 22)
        Me.cmbModalidad.TabIndex = 49
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(36, 92)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(94, 14)
        Me.Label35.TabIndex = 48
        Me.Label35.Text = "Modalidad STPS"
        '
        'txtNoHrs
        '
        Me.txtNoHrs.Location = New System.Drawing.Point(677, 33)
        Me.txtNoHrs.MaxLength = 4
        Me.txtNoHrs.Name = "txtNoHrs"
        Me.txtNoHrs.Size = New System.Drawing.Size(51, 20)
        Me.txtNoHrs.TabIndex = 47
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(613, 36)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(59, 14)
        Me.Label34.TabIndex = 46
        Me.Label34.Text = "No. Horas"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(476, 36)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 14)
        Me.Label6.TabIndex = 33
        Me.Label6.Text = "Cupo Max:"
        '
        'nudCupoMinimo
        '
        Me.nudCupoMinimo.Location = New System.Drawing.Point(410, 34)
        Me.nudCupoMinimo.Name = "nudCupoMinimo"
        Me.nudCupoMinimo.Size = New System.Drawing.Size(56, 20)
        Me.nudCupoMinimo.TabIndex = 7
        '
        'nudCupoMaximo
        '
        Me.nudCupoMaximo.Location = New System.Drawing.Point(546, 33)
        Me.nudCupoMaximo.Name = "nudCupoMaximo"
        Me.nudCupoMaximo.Size = New System.Drawing.Size(56, 20)
        Me.nudCupoMaximo.TabIndex = 8
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(14, 64)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(116, 14)
        Me.Label31.TabIndex = 45
        Me.Label31.Text = "Area Tematica STPS"
        '
        'cmbTematica
        '
        Me.cmbTematica.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTematica.FormattingEnabled = True
        Me.cmbTematica.Location = New System.Drawing.Point(134, 61)
        Me.cmbTematica.Name = "cmbTematica"
        Me.cmbTematica.Size = New System.Drawing.Size(514, 22)
        Me.cmbTematica.TabIndex = 44
        '
        'tcCurso
        '
        Me.tcCurso.Controls.Add(Me.tpDetalle)
        Me.tcCurso.Controls.Add(Me.tpConocimientos)
        Me.tcCurso.Controls.Add(Me.tpDeptos)
        Me.tcCurso.Controls.Add(Me.tpPuestos)
        Me.tcCurso.Controls.Add(Me.tpRecursos)
        Me.tcCurso.Location = New System.Drawing.Point(0, 142)
        Me.tcCurso.Multiline = True
        Me.tcCurso.Name = "tcCurso"
        Me.tcCurso.SelectedIndex = 0
        Me.tcCurso.Size = New System.Drawing.Size(758, 326)
        Me.tcCurso.TabIndex = 43
        '
        'tpDetalle
        '
        Me.tpDetalle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpDetalle.Controls.Add(Me.Label33)
        Me.tpDetalle.Controls.Add(Me.Label9)
        Me.tpDetalle.Controls.Add(Me.Label8)
        Me.tpDetalle.Controls.Add(Me.Label7)
        Me.tpDetalle.Controls.Add(Me.Label14)
        Me.tpDetalle.Controls.Add(Me.Label13)
        Me.tpDetalle.Controls.Add(Me.txtTemario)
        Me.tpDetalle.Controls.Add(Me.txtDirigido)
        Me.tpDetalle.Controls.Add(Me.txtObservaciones)
        Me.tpDetalle.Controls.Add(Me.txtValorCurricular)
        Me.tpDetalle.Controls.Add(Me.txtRequisitos)
        Me.tpDetalle.Controls.Add(Me.btnActualizar)
        Me.tpDetalle.Location = New System.Drawing.Point(4, 23)
        Me.tpDetalle.Name = "tpDetalle"
        Me.tpDetalle.Size = New System.Drawing.Size(750, 299)
        Me.tpDetalle.TabIndex = 0
        Me.tpDetalle.Text = "    Detalle    "
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(286, 55)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(46, 14)
        Me.Label33.TabIndex = 51
        Me.Label33.Text = "Puntos"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(63, 192)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(55, 14)
        Me.Label9.TabIndex = 50
        Me.Label9.Text = "Temario:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(68, 144)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(52, 14)
        Me.Label8.TabIndex = 49
        Me.Label8.Text = "Dirigido:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(25, 88)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(93, 14)
        Me.Label7.TabIndex = 48
        Me.Label7.Text = "Observaciones:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(21, 55)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(96, 14)
        Me.Label14.TabIndex = 47
        Me.Label14.Text = "Valor Curricular:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(51, 23)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(69, 14)
        Me.Label13.TabIndex = 46
        Me.Label13.Text = "Requisitos:"
        '
        'txtTemario
        '
        Me.txtTemario.AcceptsReturn = True
        Me.txtTemario.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtTemario.Location = New System.Drawing.Point(131, 192)
        Me.txtTemario.MaxLength = 700
        Me.txtTemario.Multiline = True
        Me.txtTemario.Name = "txtTemario"
        Me.txtTemario.Size = New System.Drawing.Size(608, 91)
        Me.txtTemario.TabIndex = 14
        '
        'txtDirigido
        '
        Me.txtDirigido.AcceptsReturn = True
        Me.txtDirigido.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtDirigido.Location = New System.Drawing.Point(131, 144)
        Me.txtDirigido.MaxLength = 300
        Me.txtDirigido.Multiline = True
        Me.txtDirigido.Name = "txtDirigido"
        Me.txtDirigido.Size = New System.Drawing.Size(608, 40)
        Me.txtDirigido.TabIndex = 13
        '
        'txtObservaciones
        '
        Me.txtObservaciones.AcceptsReturn = True
        Me.txtObservaciones.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtObservaciones.Location = New System.Drawing.Point(131, 88)
        Me.txtObservaciones.MaxLength = 500
        Me.txtObservaciones.Multiline = True
        Me.txtObservaciones.Name = "txtObservaciones"
        Me.txtObservaciones.Size = New System.Drawing.Size(608, 40)
        Me.txtObservaciones.TabIndex = 12
        '
        'txtValorCurricular
        '
        Me.txtValorCurricular.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtValorCurricular.Location = New System.Drawing.Point(131, 48)
        Me.txtValorCurricular.MaxLength = 20
        Me.txtValorCurricular.Name = "txtValorCurricular"
        Me.txtValorCurricular.Size = New System.Drawing.Size(149, 20)
        Me.txtValorCurricular.TabIndex = 11
        Me.txtValorCurricular.Text = "0"
        Me.txtValorCurricular.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtRequisitos
        '
        Me.txtRequisitos.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRequisitos.Location = New System.Drawing.Point(131, 16)
        Me.txtRequisitos.MaxLength = 50
        Me.txtRequisitos.Name = "txtRequisitos"
        Me.txtRequisitos.Size = New System.Drawing.Size(384, 20)
        Me.txtRequisitos.TabIndex = 10
        '
        'btnActualizar
        '
        Me.btnActualizar.Enabled = False
        Me.btnActualizar.Image = CType(resources.GetObject("btnActualizar.Image"), System.Drawing.Image)
        Me.btnActualizar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnActualizar.Location = New System.Drawing.Point(624, 16)
        Me.btnActualizar.Name = "btnActualizar"
        Me.btnActualizar.Size = New System.Drawing.Size(112, 32)
        Me.btnActualizar.TabIndex = 42
        Me.btnActualizar.Text = "Actualizar"
        Me.btnActualizar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnActualizar.Visible = False
        '
        'tpConocimientos
        '
        Me.tpConocimientos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpConocimientos.Controls.Add(Me.pnlConocimientos)
        Me.tpConocimientos.Location = New System.Drawing.Point(4, 23)
        Me.tpConocimientos.Name = "tpConocimientos"
        Me.tpConocimientos.Size = New System.Drawing.Size(750, 299)
        Me.tpConocimientos.TabIndex = 2
        Me.tpConocimientos.Text = "    Conocimientos    "
        '
        'pnlConocimientos
        '
        Me.pnlConocimientos.Controls.Add(Me.Panel17)
        Me.pnlConocimientos.Controls.Add(Me.Label10)
        Me.pnlConocimientos.Controls.Add(Me.Panel8)
        Me.pnlConocimientos.Controls.Add(Me.dgConocimientos)
        Me.pnlConocimientos.Controls.Add(Me.pnlCapturaConocimientos)
        Me.pnlConocimientos.Location = New System.Drawing.Point(0, 0)
        Me.pnlConocimientos.Name = "pnlConocimientos"
        Me.pnlConocimientos.Size = New System.Drawing.Size(760, 312)
        Me.pnlConocimientos.TabIndex = 0
        '
        'Panel17
        '
        Me.Panel17.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel17.Controls.Add(Me.btnNuevoCatalogoConocimiento)
        Me.Panel17.Location = New System.Drawing.Point(8, 256)
        Me.Panel17.Name = "Panel17"
        Me.Panel17.Size = New System.Drawing.Size(520, 48)
        Me.Panel17.TabIndex = 105
        '
        'btnNuevoCatalogoConocimiento
        '
        Me.btnNuevoCatalogoConocimiento.Image = CType(resources.GetObject("btnNuevoCatalogoConocimiento.Image"), System.Drawing.Image)
        Me.btnNuevoCatalogoConocimiento.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNuevoCatalogoConocimiento.Location = New System.Drawing.Point(8, 8)
        Me.btnNuevoCatalogoConocimiento.Name = "btnNuevoCatalogoConocimiento"
        Me.btnNuevoCatalogoConocimiento.Size = New System.Drawing.Size(136, 32)
        Me.btnNuevoCatalogoConocimiento.TabIndex = 27
        Me.btnNuevoCatalogoConocimiento.Text = "      &Conocimiento..."
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 6)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(225, 14)
        Me.Label10.TabIndex = 104
        Me.Label10.Text = "Conocimientos Adquiridos en el Curso:"
        '
        'Panel8
        '
        Me.Panel8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel8.Controls.Add(Me.btnBorrarConocimiento)
        Me.Panel8.Controls.Add(Me.btnNuevoConocimiento)
        Me.Panel8.Location = New System.Drawing.Point(536, 256)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(216, 48)
        Me.Panel8.TabIndex = 24
        '
        'btnBorrarConocimiento
        '
        Me.btnBorrarConocimiento.Enabled = False
        Me.btnBorrarConocimiento.Image = CType(resources.GetObject("btnBorrarConocimiento.Image"), System.Drawing.Image)
        Me.btnBorrarConocimiento.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrarConocimiento.Location = New System.Drawing.Point(112, 8)
        Me.btnBorrarConocimiento.Name = "btnBorrarConocimiento"
        Me.btnBorrarConocimiento.Size = New System.Drawing.Size(96, 32)
        Me.btnBorrarConocimiento.TabIndex = 26
        Me.btnBorrarConocimiento.Text = "     &Borrar"
        '
        'btnNuevoConocimiento
        '
        Me.btnNuevoConocimiento.Image = CType(resources.GetObject("btnNuevoConocimiento.Image"), System.Drawing.Image)
        Me.btnNuevoConocimiento.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNuevoConocimiento.Location = New System.Drawing.Point(8, 8)
        Me.btnNuevoConocimiento.Name = "btnNuevoConocimiento"
        Me.btnNuevoConocimiento.Size = New System.Drawing.Size(96, 32)
        Me.btnNuevoConocimiento.TabIndex = 25
        Me.btnNuevoConocimiento.Text = "      &Nuevo..."
        '
        'dgConocimientos
        '
        Me.dgConocimientos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgConocimientos.CaptionVisible = False
        Me.dgConocimientos.DataMember = ""
        Me.dgConocimientos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgConocimientos.Location = New System.Drawing.Point(8, 24)
        Me.dgConocimientos.Name = "dgConocimientos"
        Me.dgConocimientos.ReadOnly = True
        Me.dgConocimientos.Size = New System.Drawing.Size(744, 168)
        Me.dgConocimientos.TabIndex = 101
        Me.dgConocimientos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsConocimientos})
        '
        'tsConocimientos
        '
        Me.tsConocimientos.DataGrid = Me.dgConocimientos
        Me.tsConocimientos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'pnlCapturaConocimientos
        '
        Me.pnlCapturaConocimientos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCapturaConocimientos.Controls.Add(Me.Panel6)
        Me.pnlCapturaConocimientos.Controls.Add(Me.Panel7)
        Me.pnlCapturaConocimientos.Location = New System.Drawing.Point(8, 192)
        Me.pnlCapturaConocimientos.Name = "pnlCapturaConocimientos"
        Me.pnlCapturaConocimientos.Size = New System.Drawing.Size(744, 112)
        Me.pnlCapturaConocimientos.TabIndex = 102
        '
        'Panel6
        '
        Me.Panel6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.lblConocimiento)
        Me.Panel6.Controls.Add(Me.txtClaveConocimiento)
        Me.Panel6.Controls.Add(Me.Label15)
        Me.Panel6.Location = New System.Drawing.Point(0, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(744, 56)
        Me.Panel6.TabIndex = 8
        '
        'lblConocimiento
        '
        Me.lblConocimiento.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblConocimiento.Location = New System.Drawing.Point(136, 16)
        Me.lblConocimiento.Name = "lblConocimiento"
        Me.lblConocimiento.Size = New System.Drawing.Size(592, 23)
        Me.lblConocimiento.TabIndex = 10
        Me.lblConocimiento.Text = "lblConocimiento"
        '
        'txtClaveConocimiento
        '
        Me.txtClaveConocimiento.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveConocimiento.Location = New System.Drawing.Point(64, 16)
        Me.txtClaveConocimiento.MaxLength = 10
        Me.txtClaveConocimiento.Name = "txtClaveConocimiento"
        Me.txtClaveConocimiento.Size = New System.Drawing.Size(64, 20)
        Me.txtClaveConocimiento.TabIndex = 20
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(16, 21)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(40, 14)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "Clave:"
        '
        'Panel7
        '
        Me.Panel7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel7.Controls.Add(Me.btnCancelarConocimiento)
        Me.Panel7.Controls.Add(Me.btnGuardarConocimiento)
        Me.Panel7.Location = New System.Drawing.Point(528, 64)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(216, 48)
        Me.Panel7.TabIndex = 21
        '
        'btnCancelarConocimiento
        '
        Me.btnCancelarConocimiento.Image = CType(resources.GetObject("btnCancelarConocimiento.Image"), System.Drawing.Image)
        Me.btnCancelarConocimiento.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelarConocimiento.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelarConocimiento.Name = "btnCancelarConocimiento"
        Me.btnCancelarConocimiento.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelarConocimiento.TabIndex = 23
        Me.btnCancelarConocimiento.Text = "      &Cancelar"
        '
        'btnGuardarConocimiento
        '
        Me.btnGuardarConocimiento.Image = CType(resources.GetObject("btnGuardarConocimiento.Image"), System.Drawing.Image)
        Me.btnGuardarConocimiento.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardarConocimiento.Location = New System.Drawing.Point(8, 8)
        Me.btnGuardarConocimiento.Name = "btnGuardarConocimiento"
        Me.btnGuardarConocimiento.Size = New System.Drawing.Size(96, 32)
        Me.btnGuardarConocimiento.TabIndex = 22
        Me.btnGuardarConocimiento.Text = "      &Guardar"
        '
        'tpDeptos
        '
        Me.tpDeptos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpDeptos.Controls.Add(Me.pnlDeptos)
        Me.tpDeptos.Location = New System.Drawing.Point(4, 23)
        Me.tpDeptos.Name = "tpDeptos"
        Me.tpDeptos.Size = New System.Drawing.Size(750, 299)
        Me.tpDeptos.TabIndex = 1
        Me.tpDeptos.Text = "    Departamentos    "
        '
        'pnlDeptos
        '
        Me.pnlDeptos.Controls.Add(Me.Label16)
        Me.pnlDeptos.Controls.Add(Me.Panel9)
        Me.pnlDeptos.Controls.Add(Me.dgDeptos)
        Me.pnlDeptos.Controls.Add(Me.pnlCapturaDeptos)
        Me.pnlDeptos.Location = New System.Drawing.Point(0, 0)
        Me.pnlDeptos.Name = "pnlDeptos"
        Me.pnlDeptos.Size = New System.Drawing.Size(760, 312)
        Me.pnlDeptos.TabIndex = 1
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(8, 6)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(289, 14)
        Me.Label16.TabIndex = 104
        Me.Label16.Text = "Limitado a los Empleados de(los) Departamento(s):"
        '
        'Panel9
        '
        Me.Panel9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel9.Controls.Add(Me.btnBorrarDepto)
        Me.Panel9.Controls.Add(Me.btnNuevoDepto)
        Me.Panel9.Location = New System.Drawing.Point(536, 256)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(216, 48)
        Me.Panel9.TabIndex = 103
        '
        'btnBorrarDepto
        '
        Me.btnBorrarDepto.Enabled = False
        Me.btnBorrarDepto.Image = CType(resources.GetObject("btnBorrarDepto.Image"), System.Drawing.Image)
        Me.btnBorrarDepto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrarDepto.Location = New System.Drawing.Point(112, 8)
        Me.btnBorrarDepto.Name = "btnBorrarDepto"
        Me.btnBorrarDepto.Size = New System.Drawing.Size(96, 32)
        Me.btnBorrarDepto.TabIndex = 4
        Me.btnBorrarDepto.Text = "     &Borrar"
        '
        'btnNuevoDepto
        '
        Me.btnNuevoDepto.Image = CType(resources.GetObject("btnNuevoDepto.Image"), System.Drawing.Image)
        Me.btnNuevoDepto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNuevoDepto.Location = New System.Drawing.Point(8, 8)
        Me.btnNuevoDepto.Name = "btnNuevoDepto"
        Me.btnNuevoDepto.Size = New System.Drawing.Size(96, 32)
        Me.btnNuevoDepto.TabIndex = 3
        Me.btnNuevoDepto.Text = "      &Nuevo..."
        '
        'dgDeptos
        '
        Me.dgDeptos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgDeptos.CaptionVisible = False
        Me.dgDeptos.DataMember = ""
        Me.dgDeptos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDeptos.Location = New System.Drawing.Point(8, 24)
        Me.dgDeptos.Name = "dgDeptos"
        Me.dgDeptos.ReadOnly = True
        Me.dgDeptos.Size = New System.Drawing.Size(744, 168)
        Me.dgDeptos.TabIndex = 101
        Me.dgDeptos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsDeptos})
        '
        'tsDeptos
        '
        Me.tsDeptos.DataGrid = Me.dgDeptos
        Me.tsDeptos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'pnlCapturaDeptos
        '
        Me.pnlCapturaDeptos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCapturaDeptos.Controls.Add(Me.Panel11)
        Me.pnlCapturaDeptos.Controls.Add(Me.Panel12)
        Me.pnlCapturaDeptos.Location = New System.Drawing.Point(8, 192)
        Me.pnlCapturaDeptos.Name = "pnlCapturaDeptos"
        Me.pnlCapturaDeptos.Size = New System.Drawing.Size(744, 112)
        Me.pnlCapturaDeptos.TabIndex = 102
        '
        'Panel11
        '
        Me.Panel11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel11.Controls.Add(Me.lblDepto)
        Me.Panel11.Controls.Add(Me.txtClaveDepto)
        Me.Panel11.Controls.Add(Me.Label18)
        Me.Panel11.Location = New System.Drawing.Point(0, 0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(744, 56)
        Me.Panel11.TabIndex = 8
        '
        'lblDepto
        '
        Me.lblDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDepto.Location = New System.Drawing.Point(136, 16)
        Me.lblDepto.Name = "lblDepto"
        Me.lblDepto.Size = New System.Drawing.Size(592, 23)
        Me.lblDepto.TabIndex = 10
        Me.lblDepto.Text = "lblDepto"
        '
        'txtClaveDepto
        '
        Me.txtClaveDepto.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveDepto.Location = New System.Drawing.Point(64, 16)
        Me.txtClaveDepto.MaxLength = 10
        Me.txtClaveDepto.Name = "txtClaveDepto"
        Me.txtClaveDepto.Size = New System.Drawing.Size(64, 20)
        Me.txtClaveDepto.TabIndex = 30
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(16, 21)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(40, 14)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "Clave:"
        '
        'Panel12
        '
        Me.Panel12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel12.Controls.Add(Me.btnCancelarDepto)
        Me.Panel12.Controls.Add(Me.btnGuardarDepto)
        Me.Panel12.Location = New System.Drawing.Point(528, 64)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(216, 48)
        Me.Panel12.TabIndex = 32
        '
        'btnCancelarDepto
        '
        Me.btnCancelarDepto.Image = CType(resources.GetObject("btnCancelarDepto.Image"), System.Drawing.Image)
        Me.btnCancelarDepto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelarDepto.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelarDepto.Name = "btnCancelarDepto"
        Me.btnCancelarDepto.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelarDepto.TabIndex = 34
        Me.btnCancelarDepto.Text = "      &Cancelar"
        '
        'btnGuardarDepto
        '
        Me.btnGuardarDepto.Image = CType(resources.GetObject("btnGuardarDepto.Image"), System.Drawing.Image)
        Me.btnGuardarDepto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardarDepto.Location = New System.Drawing.Point(8, 8)
        Me.btnGuardarDepto.Name = "btnGuardarDepto"
        Me.btnGuardarDepto.Size = New System.Drawing.Size(96, 32)
        Me.btnGuardarDepto.TabIndex = 33
        Me.btnGuardarDepto.Text = "      &Guardar"
        '
        'tpPuestos
        '
        Me.tpPuestos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpPuestos.Controls.Add(Me.pnlPuestos)
        Me.tpPuestos.Location = New System.Drawing.Point(4, 23)
        Me.tpPuestos.Name = "tpPuestos"
        Me.tpPuestos.Size = New System.Drawing.Size(750, 299)
        Me.tpPuestos.TabIndex = 3
        Me.tpPuestos.Text = "    Puestos    "
        '
        'pnlPuestos
        '
        Me.pnlPuestos.Controls.Add(Me.Label19)
        Me.pnlPuestos.Controls.Add(Me.Panel13)
        Me.pnlPuestos.Controls.Add(Me.dgPuestos)
        Me.pnlPuestos.Controls.Add(Me.pnlCapturaPuestos)
        Me.pnlPuestos.Location = New System.Drawing.Point(0, 0)
        Me.pnlPuestos.Name = "pnlPuestos"
        Me.pnlPuestos.Size = New System.Drawing.Size(760, 312)
        Me.pnlPuestos.TabIndex = 1
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(8, 6)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(250, 14)
        Me.Label19.TabIndex = 104
        Me.Label19.Text = "Limitado a los Empleados de(los) Puesto(s):"
        '
        'Panel13
        '
        Me.Panel13.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel13.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel13.Controls.Add(Me.btnBorrarPuesto)
        Me.Panel13.Controls.Add(Me.btnNuevoPuesto)
        Me.Panel13.Location = New System.Drawing.Point(536, 256)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(216, 48)
        Me.Panel13.TabIndex = 103
        '
        'btnBorrarPuesto
        '
        Me.btnBorrarPuesto.Enabled = False
        Me.btnBorrarPuesto.Image = CType(resources.GetObject("btnBorrarPuesto.Image"), System.Drawing.Image)
        Me.btnBorrarPuesto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrarPuesto.Location = New System.Drawing.Point(112, 8)
        Me.btnBorrarPuesto.Name = "btnBorrarPuesto"
        Me.btnBorrarPuesto.Size = New System.Drawing.Size(96, 32)
        Me.btnBorrarPuesto.TabIndex = 4
        Me.btnBorrarPuesto.Text = "     &Borrar"
        '
        'btnNuevoPuesto
        '
        Me.btnNuevoPuesto.Image = CType(resources.GetObject("btnNuevoPuesto.Image"), System.Drawing.Image)
        Me.btnNuevoPuesto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNuevoPuesto.Location = New System.Drawing.Point(8, 8)
        Me.btnNuevoPuesto.Name = "btnNuevoPuesto"
        Me.btnNuevoPuesto.Size = New System.Drawing.Size(96, 32)
        Me.btnNuevoPuesto.TabIndex = 3
        Me.btnNuevoPuesto.Text = "      &Nuevo..."
        '
        'dgPuestos
        '
        Me.dgPuestos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgPuestos.CaptionVisible = False
        Me.dgPuestos.DataMember = ""
        Me.dgPuestos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgPuestos.Location = New System.Drawing.Point(8, 24)
        Me.dgPuestos.Name = "dgPuestos"
        Me.dgPuestos.ReadOnly = True
        Me.dgPuestos.Size = New System.Drawing.Size(744, 168)
        Me.dgPuestos.TabIndex = 101
        Me.dgPuestos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsPuestos})
        '
        'tsPuestos
        '
        Me.tsPuestos.DataGrid = Me.dgPuestos
        Me.tsPuestos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'pnlCapturaPuestos
        '
        Me.pnlCapturaPuestos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCapturaPuestos.Controls.Add(Me.Panel15)
        Me.pnlCapturaPuestos.Controls.Add(Me.Panel16)
        Me.pnlCapturaPuestos.Location = New System.Drawing.Point(8, 192)
        Me.pnlCapturaPuestos.Name = "pnlCapturaPuestos"
        Me.pnlCapturaPuestos.Size = New System.Drawing.Size(744, 112)
        Me.pnlCapturaPuestos.TabIndex = 102
        '
        'Panel15
        '
        Me.Panel15.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel15.Controls.Add(Me.lblPuesto)
        Me.Panel15.Controls.Add(Me.txtClavePuesto)
        Me.Panel15.Controls.Add(Me.Label21)
        Me.Panel15.Location = New System.Drawing.Point(0, 0)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Size = New System.Drawing.Size(744, 56)
        Me.Panel15.TabIndex = 8
        '
        'lblPuesto
        '
        Me.lblPuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPuesto.Location = New System.Drawing.Point(136, 16)
        Me.lblPuesto.Name = "lblPuesto"
        Me.lblPuesto.Size = New System.Drawing.Size(592, 23)
        Me.lblPuesto.TabIndex = 10
        Me.lblPuesto.Text = "lblPuesto"
        '
        'txtClavePuesto
        '
        Me.txtClavePuesto.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClavePuesto.Location = New System.Drawing.Point(64, 16)
        Me.txtClavePuesto.MaxLength = 10
        Me.txtClavePuesto.Name = "txtClavePuesto"
        Me.txtClavePuesto.Size = New System.Drawing.Size(64, 20)
        Me.txtClavePuesto.TabIndex = 40
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(16, 21)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(40, 14)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Clave:"
        '
        'Panel16
        '
        Me.Panel16.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel16.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel16.Controls.Add(Me.btnCancelarPuesto)
        Me.Panel16.Controls.Add(Me.btnGuardarPuesto)
        Me.Panel16.Location = New System.Drawing.Point(528, 64)
        Me.Panel16.Name = "Panel16"
        Me.Panel16.Size = New System.Drawing.Size(216, 48)
        Me.Panel16.TabIndex = 41
        '
        'btnCancelarPuesto
        '
        Me.btnCancelarPuesto.Image = CType(resources.GetObject("btnCancelarPuesto.Image"), System.Drawing.Image)
        Me.btnCancelarPuesto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelarPuesto.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelarPuesto.Name = "btnCancelarPuesto"
        Me.btnCancelarPuesto.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelarPuesto.TabIndex = 43
        Me.btnCancelarPuesto.Text = "      &Cancelar"
        '
        'btnGuardarPuesto
        '
        Me.btnGuardarPuesto.Image = CType(resources.GetObject("btnGuardarPuesto.Image"), System.Drawing.Image)
        Me.btnGuardarPuesto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardarPuesto.Location = New System.Drawing.Point(8, 8)
        Me.btnGuardarPuesto.Name = "btnGuardarPuesto"
        Me.btnGuardarPuesto.Size = New System.Drawing.Size(96, 32)
        Me.btnGuardarPuesto.TabIndex = 42
        Me.btnGuardarPuesto.Text = "      &Guardar"
        '
        'tpRecursos
        '
        Me.tpRecursos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpRecursos.Controls.Add(Me.pnlRecursos)
        Me.tpRecursos.Location = New System.Drawing.Point(4, 23)
        Me.tpRecursos.Name = "tpRecursos"
        Me.tpRecursos.Size = New System.Drawing.Size(750, 299)
        Me.tpRecursos.TabIndex = 4
        Me.tpRecursos.Text = "    Recursos    "
        '
        'pnlRecursos
        '
        Me.pnlRecursos.Controls.Add(Me.pnlTotal)
        Me.pnlRecursos.Controls.Add(Me.Label20)
        Me.pnlRecursos.Controls.Add(Me.Panel14)
        Me.pnlRecursos.Controls.Add(Me.dgRecursos)
        Me.pnlRecursos.Controls.Add(Me.pnlCapturaRecursos)
        Me.pnlRecursos.Location = New System.Drawing.Point(0, 0)
        Me.pnlRecursos.Name = "pnlRecursos"
        Me.pnlRecursos.Size = New System.Drawing.Size(760, 312)
        Me.pnlRecursos.TabIndex = 2
        '
        'pnlTotal
        '
        Me.pnlTotal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTotal.Controls.Add(Me.btnActualizar2)
        Me.pnlTotal.Controls.Add(Me.Panel10)
        Me.pnlTotal.Controls.Add(Me.txtCostoTotal)
        Me.pnlTotal.Controls.Add(Me.Label30)
        Me.pnlTotal.Controls.Add(Me.txtCostoRecurso)
        Me.pnlTotal.Controls.Add(Me.Label29)
        Me.pnlTotal.Controls.Add(Me.txtCostoInstructor)
        Me.pnlTotal.Controls.Add(Me.Label28)
        Me.pnlTotal.Controls.Add(Me.Label27)
        Me.pnlTotal.Location = New System.Drawing.Point(536, 24)
        Me.pnlTotal.Name = "pnlTotal"
        Me.pnlTotal.Size = New System.Drawing.Size(216, 224)
        Me.pnlTotal.TabIndex = 105
        '
        'btnActualizar2
        '
        Me.btnActualizar2.Image = CType(resources.GetObject("btnActualizar2.Image"), System.Drawing.Image)
        Me.btnActualizar2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnActualizar2.Location = New System.Drawing.Point(88, 16)
        Me.btnActualizar2.Name = "btnActualizar2"
        Me.btnActualizar2.Size = New System.Drawing.Size(112, 32)
        Me.btnActualizar2.TabIndex = 43
        Me.btnActualizar2.Text = "       &Actualizar"
        '
        'Panel10
        '
        Me.Panel10.BackColor = System.Drawing.Color.Black
        Me.Panel10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel10.Location = New System.Drawing.Point(16, 152)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(184, 4)
        Me.Panel10.TabIndex = 17
        '
        'txtCostoTotal
        '
        Me.txtCostoTotal.BackColor = System.Drawing.Color.DarkGray
        Me.txtCostoTotal.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCostoTotal.Location = New System.Drawing.Point(88, 176)
        Me.txtCostoTotal.MaxLength = 20
        Me.txtCostoTotal.Name = "txtCostoTotal"
        Me.txtCostoTotal.ReadOnly = True
        Me.txtCostoTotal.Size = New System.Drawing.Size(104, 20)
        Me.txtCostoTotal.TabIndex = 15
        Me.txtCostoTotal.Text = "0.00"
        Me.txtCostoTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(43, 184)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(36, 14)
        Me.Label30.TabIndex = 16
        Me.Label30.Text = "Total:"
        '
        'txtCostoRecurso
        '
        Me.txtCostoRecurso.BackColor = System.Drawing.Color.DarkGray
        Me.txtCostoRecurso.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCostoRecurso.Location = New System.Drawing.Point(88, 112)
        Me.txtCostoRecurso.MaxLength = 20
        Me.txtCostoRecurso.Name = "txtCostoRecurso"
        Me.txtCostoRecurso.ReadOnly = True
        Me.txtCostoRecurso.Size = New System.Drawing.Size(104, 20)
        Me.txtCostoRecurso.TabIndex = 13
        Me.txtCostoRecurso.Text = "0.00"
        Me.txtCostoRecurso.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(18, 120)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(63, 14)
        Me.Label29.TabIndex = 14
        Me.Label29.Text = "Recursos:"
        '
        'txtCostoInstructor
        '
        Me.txtCostoInstructor.BackColor = System.Drawing.Color.White
        Me.txtCostoInstructor.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCostoInstructor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCostoInstructor.Location = New System.Drawing.Point(88, 72)
        Me.txtCostoInstructor.MaxLength = 20
        Me.txtCostoInstructor.Name = "txtCostoInstructor"
        Me.txtCostoInstructor.Size = New System.Drawing.Size(104, 20)
        Me.txtCostoInstructor.TabIndex = 7
        Me.txtCostoInstructor.Text = "0.00"
        Me.txtCostoInstructor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(17, 80)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(65, 14)
        Me.Label28.TabIndex = 12
        Me.Label28.Text = "Instructor:"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(8, 32)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(50, 14)
        Me.Label27.TabIndex = 0
        Me.Label27.Text = "Costos:"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(8, 6)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(205, 14)
        Me.Label20.TabIndex = 104
        Me.Label20.Text = "Recursos Necesarios para el Curso:"
        '
        'Panel14
        '
        Me.Panel14.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel14.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel14.Controls.Add(Me.btnBorrarRecurso)
        Me.Panel14.Controls.Add(Me.btnNuevoRecurso)
        Me.Panel14.Location = New System.Drawing.Point(536, 256)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(216, 48)
        Me.Panel14.TabIndex = 103
        '
        'btnBorrarRecurso
        '
        Me.btnBorrarRecurso.Enabled = False
        Me.btnBorrarRecurso.Image = CType(resources.GetObject("btnBorrarRecurso.Image"), System.Drawing.Image)
        Me.btnBorrarRecurso.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrarRecurso.Location = New System.Drawing.Point(112, 8)
        Me.btnBorrarRecurso.Name = "btnBorrarRecurso"
        Me.btnBorrarRecurso.Size = New System.Drawing.Size(96, 32)
        Me.btnBorrarRecurso.TabIndex = 4
        Me.btnBorrarRecurso.Text = "     &Borrar"
        '
        'btnNuevoRecurso
        '
        Me.btnNuevoRecurso.Image = CType(resources.GetObject("btnNuevoRecurso.Image"), System.Drawing.Image)
        Me.btnNuevoRecurso.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNuevoRecurso.Location = New System.Drawing.Point(8, 8)
        Me.btnNuevoRecurso.Name = "btnNuevoRecurso"
        Me.btnNuevoRecurso.Size = New System.Drawing.Size(96, 32)
        Me.btnNuevoRecurso.TabIndex = 3
        Me.btnNuevoRecurso.Text = "      &Nuevo..."
        '
        'dgRecursos
        '
        Me.dgRecursos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgRecursos.CaptionVisible = False
        Me.dgRecursos.DataMember = ""
        Me.dgRecursos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgRecursos.Location = New System.Drawing.Point(8, 24)
        Me.dgRecursos.Name = "dgRecursos"
        Me.dgRecursos.ReadOnly = True
        Me.dgRecursos.Size = New System.Drawing.Size(528, 224)
        Me.dgRecursos.TabIndex = 101
        Me.dgRecursos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsRecursos})
        '
        'tsRecursos
        '
        Me.tsRecursos.DataGrid = Me.dgRecursos
        Me.tsRecursos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'pnlCapturaRecursos
        '
        Me.pnlCapturaRecursos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCapturaRecursos.Controls.Add(Me.Panel19)
        Me.pnlCapturaRecursos.Controls.Add(Me.Panel18)
        Me.pnlCapturaRecursos.Location = New System.Drawing.Point(8, 24)
        Me.pnlCapturaRecursos.Name = "pnlCapturaRecursos"
        Me.pnlCapturaRecursos.Size = New System.Drawing.Size(744, 280)
        Me.pnlCapturaRecursos.TabIndex = 102
        '
        'Panel19
        '
        Me.Panel19.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel19.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel19.Controls.Add(Me.btnCancelarRecurso)
        Me.Panel19.Controls.Add(Me.btnGuardarRecurso)
        Me.Panel19.Location = New System.Drawing.Point(528, 232)
        Me.Panel19.Name = "Panel19"
        Me.Panel19.Size = New System.Drawing.Size(216, 48)
        Me.Panel19.TabIndex = 56
        '
        'btnCancelarRecurso
        '
        Me.btnCancelarRecurso.Image = CType(resources.GetObject("btnCancelarRecurso.Image"), System.Drawing.Image)
        Me.btnCancelarRecurso.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelarRecurso.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelarRecurso.Name = "btnCancelarRecurso"
        Me.btnCancelarRecurso.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelarRecurso.TabIndex = 58
        Me.btnCancelarRecurso.Text = "      &Cancelar"
        '
        'btnGuardarRecurso
        '
        Me.btnGuardarRecurso.Image = CType(resources.GetObject("btnGuardarRecurso.Image"), System.Drawing.Image)
        Me.btnGuardarRecurso.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardarRecurso.Location = New System.Drawing.Point(8, 8)
        Me.btnGuardarRecurso.Name = "btnGuardarRecurso"
        Me.btnGuardarRecurso.Size = New System.Drawing.Size(96, 32)
        Me.btnGuardarRecurso.TabIndex = 57
        Me.btnGuardarRecurso.Text = "      &Guardar"
        '
        'Panel18
        '
        Me.Panel18.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel18.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel18.Controls.Add(Me.txtRecursoTotal)
        Me.Panel18.Controls.Add(Me.Label32)
        Me.Panel18.Controls.Add(Me.txtRecursoNota)
        Me.Panel18.Controls.Add(Me.Label26)
        Me.Panel18.Controls.Add(Me.txtRecursoCosto)
        Me.Panel18.Controls.Add(Me.Label25)
        Me.Panel18.Controls.Add(Me.cmbRecursoxPersona)
        Me.Panel18.Controls.Add(Me.Label24)
        Me.Panel18.Controls.Add(Me.txtRecursoCantidad)
        Me.Panel18.Controls.Add(Me.Label22)
        Me.Panel18.Controls.Add(Me.txtNombreRecurso)
        Me.Panel18.Controls.Add(Me.Label23)
        Me.Panel18.Location = New System.Drawing.Point(0, 0)
        Me.Panel18.Name = "Panel18"
        Me.Panel18.Size = New System.Drawing.Size(744, 224)
        Me.Panel18.TabIndex = 8
        '
        'txtRecursoTotal
        '
        Me.txtRecursoTotal.BackColor = System.Drawing.Color.White
        Me.txtRecursoTotal.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRecursoTotal.Enabled = False
        Me.txtRecursoTotal.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRecursoTotal.Location = New System.Drawing.Point(112, 144)
        Me.txtRecursoTotal.MaxLength = 20
        Me.txtRecursoTotal.Name = "txtRecursoTotal"
        Me.txtRecursoTotal.Size = New System.Drawing.Size(104, 20)
        Me.txtRecursoTotal.TabIndex = 54
        Me.txtRecursoTotal.Text = "0.00"
        Me.txtRecursoTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(64, 152)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(36, 14)
        Me.Label32.TabIndex = 18
        Me.Label32.Text = "Total:"
        '
        'txtRecursoNota
        '
        Me.txtRecursoNota.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRecursoNota.Location = New System.Drawing.Point(112, 176)
        Me.txtRecursoNota.MaxLength = 30
        Me.txtRecursoNota.Name = "txtRecursoNota"
        Me.txtRecursoNota.Size = New System.Drawing.Size(248, 20)
        Me.txtRecursoNota.TabIndex = 55
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(69, 184)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(34, 14)
        Me.Label26.TabIndex = 16
        Me.Label26.Text = "Nota:"
        '
        'txtRecursoCosto
        '
        Me.txtRecursoCosto.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRecursoCosto.Location = New System.Drawing.Point(112, 112)
        Me.txtRecursoCosto.MaxLength = 20
        Me.txtRecursoCosto.Name = "txtRecursoCosto"
        Me.txtRecursoCosto.Size = New System.Drawing.Size(104, 20)
        Me.txtRecursoCosto.TabIndex = 53
        Me.txtRecursoCosto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(63, 120)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(43, 14)
        Me.Label25.TabIndex = 14
        Me.Label25.Text = "Costo:"
        '
        'cmbRecursoxPersona
        '
        Me.cmbRecursoxPersona.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRecursoxPersona.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbRecursoxPersona.Location = New System.Drawing.Point(112, 80)
        Me.cmbRecursoxPersona.Name = "cmbRecursoxPersona"
        Me.cmbRecursoxPersona.Size = New System.Drawing.Size(64, 22)
        Me.cmbRecursoxPersona.TabIndex = 52
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(26, 88)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(78, 14)
        Me.Label24.TabIndex = 12
        Me.Label24.Text = "Por/Persona:"
        '
        'txtRecursoCantidad
        '
        Me.txtRecursoCantidad.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRecursoCantidad.Location = New System.Drawing.Point(112, 48)
        Me.txtRecursoCantidad.MaxLength = 20
        Me.txtRecursoCantidad.Name = "txtRecursoCantidad"
        Me.txtRecursoCantidad.Size = New System.Drawing.Size(104, 20)
        Me.txtRecursoCantidad.TabIndex = 51
        Me.txtRecursoCantidad.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(48, 56)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(58, 14)
        Me.Label22.TabIndex = 10
        Me.Label22.Text = "Cantidad:"
        '
        'txtNombreRecurso
        '
        Me.txtNombreRecurso.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtNombreRecurso.Location = New System.Drawing.Point(112, 16)
        Me.txtNombreRecurso.MaxLength = 50
        Me.txtNombreRecurso.Name = "txtNombreRecurso"
        Me.txtNombreRecurso.Size = New System.Drawing.Size(384, 20)
        Me.txtNombreRecurso.TabIndex = 50
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.BackColor = System.Drawing.SystemColors.Control
        Me.Label23.ForeColor = System.Drawing.Color.DarkRed
        Me.Label23.Location = New System.Drawing.Point(53, 24)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(54, 14)
        Me.Label23.TabIndex = 0
        Me.Label23.Text = "Nombre:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(345, 37)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(62, 14)
        Me.Label5.TabIndex = 31
        Me.Label5.Text = "Cupo Min:"
        '
        'cmbObligatorio
        '
        Me.cmbObligatorio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbObligatorio.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbObligatorio.Location = New System.Drawing.Point(273, 33)
        Me.cmbObligatorio.Name = "cmbObligatorio"
        Me.cmbObligatorio.Size = New System.Drawing.Size(64, 22)
        Me.cmbObligatorio.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(198, 38)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(70, 14)
        Me.Label4.TabIndex = 24
        Me.Label4.Text = "Obligatorio:"
        '
        'txtDescripcion
        '
        Me.txtDescripcion.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtDescripcion.Location = New System.Drawing.Point(218, 6)
        Me.txtDescripcion.MaxLength = 70
        Me.txtDescripcion.Name = "txtDescripcion"
        Me.txtDescripcion.Size = New System.Drawing.Size(536, 20)
        Me.txtDescripcion.TabIndex = 3
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(167, 8)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(44, 14)
        Me.Label12.TabIndex = 22
        Me.Label12.Text = "Curso:"
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Location = New System.Drawing.Point(434, 129)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(320, 4)
        Me.Panel4.TabIndex = 21
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Location = New System.Drawing.Point(10, 129)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(320, 4)
        Me.Panel2.TabIndex = 20
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.Navy
        Me.Label11.Location = New System.Drawing.Point(337, 121)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(92, 14)
        Me.Label11.TabIndex = 19
        Me.Label11.Text = "Datos de Curso"
        '
        'cmbTipoCurso
        '
        Me.cmbTipoCurso.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoCurso.Items.AddRange(New Object() {"Interno", "Externo", "Laboral", "Administrativo", "Personal"})
        Me.cmbTipoCurso.Location = New System.Drawing.Point(56, 33)
        Me.cmbTipoCurso.Name = "cmbTipoCurso"
        Me.cmbTipoCurso.Size = New System.Drawing.Size(136, 22)
        Me.cmbTipoCurso.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 37)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 14)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Tipo:"
        '
        'txtClaveCurso
        '
        Me.txtClaveCurso.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.txtClaveCurso.Location = New System.Drawing.Point(57, 6)
        Me.txtClaveCurso.MaxLength = 15
        Me.txtClaveCurso.Name = "txtClaveCurso"
        Me.txtClaveCurso.Size = New System.Drawing.Size(104, 20)
        Me.txtClaveCurso.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.DarkRed
        Me.Label2.Location = New System.Drawing.Point(10, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Clave:"
        '
        'btnGuardar
        '
        Me.btnGuardar.Image = CType(resources.GetObject("btnGuardar.Image"), System.Drawing.Image)
        Me.btnGuardar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardar.Location = New System.Drawing.Point(654, 89)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(96, 32)
        Me.btnGuardar.TabIndex = 9
        Me.btnGuardar.Text = "Guardar"
        Me.btnGuardar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnCancelar)
        Me.Panel1.Location = New System.Drawing.Point(658, 475)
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
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.FormattingEnabled = True
        Me.cmbEmpresa.Location = New System.Drawing.Point(71, 47)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(705, 22)
        Me.cmbEmpresa.TabIndex = 108
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(10, 51)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(56, 14)
        Me.Label17.TabIndex = 109
        Me.Label17.Text = "Empresa"
        '
        'NC120010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.CancelButton = Me.btnSalir
        Me.ClientSize = New System.Drawing.Size(784, 623)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.dgDatos)
        Me.Controls.Add(Me.pnlBotones1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.pnlCaptura)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC120010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC120010"
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones1.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.pnlCaptura.ResumeLayout(False)
        Me.pnlDatos.ResumeLayout(False)
        Me.pnlDatos.PerformLayout()
        CType(Me.nudCupoMinimo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCupoMaximo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcCurso.ResumeLayout(False)
        Me.tpDetalle.ResumeLayout(False)
        Me.tpDetalle.PerformLayout()
        Me.tpConocimientos.ResumeLayout(False)
        Me.pnlConocimientos.ResumeLayout(False)
        Me.pnlConocimientos.PerformLayout()
        Me.Panel17.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        CType(Me.dgConocimientos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCapturaConocimientos.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.tpDeptos.ResumeLayout(False)
        Me.pnlDeptos.ResumeLayout(False)
        Me.pnlDeptos.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        CType(Me.dgDeptos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCapturaDeptos.ResumeLayout(False)
        Me.Panel11.ResumeLayout(False)
        Me.Panel11.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        Me.tpPuestos.ResumeLayout(False)
        Me.pnlPuestos.ResumeLayout(False)
        Me.pnlPuestos.PerformLayout()
        Me.Panel13.ResumeLayout(False)
        CType(Me.dgPuestos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCapturaPuestos.ResumeLayout(False)
        Me.Panel15.ResumeLayout(False)
        Me.Panel15.PerformLayout()
        Me.Panel16.ResumeLayout(False)
        Me.tpRecursos.ResumeLayout(False)
        Me.pnlRecursos.ResumeLayout(False)
        Me.pnlRecursos.PerformLayout()
        Me.pnlTotal.ResumeLayout(False)
        Me.pnlTotal.PerformLayout()
        Me.Panel14.ResumeLayout(False)
        CType(Me.dgRecursos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCapturaRecursos.ResumeLayout(False)
        Me.Panel19.ResumeLayout(False)
        Me.Panel18.ResumeLayout(False)
        Me.Panel18.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
