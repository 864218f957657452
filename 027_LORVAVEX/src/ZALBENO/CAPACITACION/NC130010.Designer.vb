Namespace ESPIRIT.CAPACITACION
Partial Class NC130010
    Inherits System.Windows.Forms.Form

    'REQUIRED BY THE WINDOWS FORM DESIGNER 
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor. 
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC130010))
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lnkAyuda = New System.Windows.Forms.LinkLabel()
        Me.pnlCaptura = New System.Windows.Forms.Panel()
        Me.pnlDatos = New System.Windows.Forms.Panel()
        Me.lblDescripcionCurso = New System.Windows.Forms.Label()
        Me.lblClaveCurso = New System.Windows.Forms.Label()
        Me.tcProgramacion = New System.Windows.Forms.TabControl()
        Me.tpDatos = New System.Windows.Forms.TabPage()
        Me.gbDuracion = New System.Windows.Forms.GroupBox()
        Me.nudDias = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.nudHoras = New System.Windows.Forms.NumericUpDown()
        Me.dtpFechaInicial = New System.Windows.Forms.DateTimePicker()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.dtpFechaFinal = New System.Windows.Forms.DateTimePicker()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cmbEstado = New System.Windows.Forms.ComboBox()
        Me.txtLugar = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.gbCupo = New System.Windows.Forms.GroupBox()
        Me.lblInscritos1 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.nudCupoMinimo = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.nudCupoMaximo = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbInstructor = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.lbPuestos = New System.Windows.Forms.ListBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lbDeptos = New System.Windows.Forms.ListBox()
        Me.btnActualizar = New System.Windows.Forms.Button()
        Me.tpRecursos = New System.Windows.Forms.TabPage()
        Me.pnlRecursos = New System.Windows.Forms.Panel()
        Me.pnlTotal = New System.Windows.Forms.Panel()
        Me.btnActualizar2 = New System.Windows.Forms.Button()
        Me.lblCostoInscritos = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.txtCostoGastos = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.txtCostoPxP = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.txtCostoTotal = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtCostoRecurso = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtCostoInstructor = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.pnlRecursosBotones = New System.Windows.Forms.Panel()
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
        Me.tpTrabajadores = New System.Windows.Forms.TabPage()
        Me.pnlTrabajadores = New System.Windows.Forms.Panel()
        Me.lblInscritos2 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.pnlTrabajadoresBotones = New System.Windows.Forms.Panel()
        Me.btnBorrarTodos = New System.Windows.Forms.Button()
        Me.btnBorrarTrabajador = New System.Windows.Forms.Button()
        Me.btnNuevoTrabajador = New System.Windows.Forms.Button()
        Me.dgTrabajadores = New System.Windows.Forms.DataGrid()
        Me.tsTrabajadores = New System.Windows.Forms.DataGridTableStyle()
        Me.pnlCapturaTrabajadores = New System.Windows.Forms.Panel()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.dgVigentes = New System.Windows.Forms.DataGrid()
        Me.tsVigentes = New System.Windows.Forms.DataGridTableStyle()
        Me.btnSeleccionar = New System.Windows.Forms.Button()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.btnCancelarTrabajador = New System.Windows.Forms.Button()
        Me.btnGuardarTrabajador = New System.Windows.Forms.Button()
        Me.tpSesiones = New System.Windows.Forms.TabPage()
        Me.pnlSesiones = New System.Windows.Forms.Panel()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.pnlSesionesBotones = New System.Windows.Forms.Panel()
        Me.btnBorrarSesion = New System.Windows.Forms.Button()
        Me.btnNuevoSesion = New System.Windows.Forms.Button()
        Me.dgSesiones = New System.Windows.Forms.DataGrid()
        Me.tsSesiones = New System.Windows.Forms.DataGridTableStyle()
        Me.pnlCapturaSesiones = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.cmbSesionInstructor = New System.Windows.Forms.ComboBox()
        Me.dtpSesionFecha = New System.Windows.Forms.DateTimePicker()
        Me.dtpSesionHoraInicial = New System.Windows.Forms.DateTimePicker()
        Me.dtpSesionHoraFinal = New System.Windows.Forms.DateTimePicker()
        Me.txtSesionTema = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtSesionLugar = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.btnCancelarSesion = New System.Windows.Forms.Button()
        Me.btnGuardarSesion = New System.Windows.Forms.Button()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.dgDatos = New System.Windows.Forms.DataGrid()
        Me.tsProgramacion = New System.Windows.Forms.DataGridTableStyle()
        Me.pnlBotones1 = New System.Windows.Forms.Panel()
        Me.btnListaAsistencia = New System.Windows.Forms.Button()
        Me.btnEvaluar = New System.Windows.Forms.Button()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnBorrar = New System.Windows.Forms.Button()
        Me.btnNuevo = New System.Windows.Forms.Button()
        Me.btnEditar = New System.Windows.Forms.Button()
        Me.btnConsultar = New System.Windows.Forms.Button()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label37 = New System.Windows.Forms.Label()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.pnlCaptura.SuspendLayout()
        Me.pnlDatos.SuspendLayout()
        Me.tcProgramacion.SuspendLayout()
        Me.tpDatos.SuspendLayout()
        Me.gbDuracion.SuspendLayout()
        CType(Me.nudDias, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudHoras, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCupo.SuspendLayout()
        CType(Me.nudCupoMinimo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCupoMaximo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.tpRecursos.SuspendLayout()
        Me.pnlRecursos.SuspendLayout()
        Me.pnlTotal.SuspendLayout()
        Me.pnlRecursosBotones.SuspendLayout()
        CType(Me.dgRecursos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCapturaRecursos.SuspendLayout()
        Me.Panel19.SuspendLayout()
        Me.Panel18.SuspendLayout()
        Me.tpTrabajadores.SuspendLayout()
        Me.pnlTrabajadores.SuspendLayout()
        Me.pnlTrabajadoresBotones.SuspendLayout()
        CType(Me.dgTrabajadores, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCapturaTrabajadores.SuspendLayout()
        Me.Panel11.SuspendLayout()
        CType(Me.dgVigentes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel12.SuspendLayout()
        Me.tpSesiones.SuspendLayout()
        Me.pnlSesiones.SuspendLayout()
        Me.pnlSesionesBotones.SuspendLayout()
        CType(Me.dgSesiones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCapturaSesiones.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones1.SuspendLayout()
        Me.SuspendLayout()
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 536)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(784, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 109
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
        Me.Panel3.Size = New System.Drawing.Size(766, 32)
        Me.Panel3.TabIndex = 108
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(732, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "PROGRAMACION DE CURSOS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lnkAyuda
        '
        Me.lnkAyuda.BackColor = System.Drawing.Color.Transparent
        Me.lnkAyuda.Dock = System.Windows.Forms.DockStyle.Right
        Me.lnkAyuda.Image = CType(resources.GetObject("lnkAyuda.Image"), System.Drawing.Image)
        Me.lnkAyuda.Location = New System.Drawing.Point(732, 0)
        Me.lnkAyuda.Name = "lnkAyuda"
        Me.lnkAyuda.Size = New System.Drawing.Size(32, 30)
        Me.lnkAyuda.TabIndex = 95
        Me.lnkAyuda.Visible = False
        '
        'pnlCaptura
        '
        Me.pnlCaptura.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCaptura.Controls.Add(Me.pnlDatos)
        Me.pnlCaptura.Controls.Add(Me.Panel1)
        Me.pnlCaptura.Location = New System.Drawing.Point(5, 69)
        Me.pnlCaptura.Name = "pnlCaptura"
        Me.pnlCaptura.Size = New System.Drawing.Size(772, 464)
        Me.pnlCaptura.TabIndex = 8
        '
        'pnlDatos
        '
        Me.pnlDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDatos.Controls.Add(Me.lblDescripcionCurso)
        Me.pnlDatos.Controls.Add(Me.lblClaveCurso)
        Me.pnlDatos.Controls.Add(Me.tcProgramacion)
        Me.pnlDatos.Controls.Add(Me.Panel4)
        Me.pnlDatos.Controls.Add(Me.Panel2)
        Me.pnlDatos.Controls.Add(Me.Label11)
        Me.pnlDatos.Controls.Add(Me.Label2)
        Me.pnlDatos.Location = New System.Drawing.Point(2, 0)
        Me.pnlDatos.Name = "pnlDatos"
        Me.pnlDatos.Size = New System.Drawing.Size(772, 406)
        Me.pnlDatos.TabIndex = 6
        '
        'lblDescripcionCurso
        '
        Me.lblDescripcionCurso.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescripcionCurso.Location = New System.Drawing.Point(264, 12)
        Me.lblDescripcionCurso.Name = "lblDescripcionCurso"
        Me.lblDescripcionCurso.Size = New System.Drawing.Size(472, 16)
        Me.lblDescripcionCurso.TabIndex = 46
        '
        'lblClaveCurso
        '
        Me.lblClaveCurso.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveCurso.Location = New System.Drawing.Point(104, 12)
        Me.lblClaveCurso.Name = "lblClaveCurso"
        Me.lblClaveCurso.Size = New System.Drawing.Size(152, 16)
        Me.lblClaveCurso.TabIndex = 45
        '
        'tcProgramacion
        '
        Me.tcProgramacion.Controls.Add(Me.tpDatos)
        Me.tcProgramacion.Controls.Add(Me.tpRecursos)
        Me.tcProgramacion.Controls.Add(Me.tpTrabajadores)
        Me.tcProgramacion.Controls.Add(Me.tpSesiones)
        Me.tcProgramacion.Location = New System.Drawing.Point(0, 57)
        Me.tcProgramacion.Multiline = True
        Me.tcProgramacion.Name = "tcProgramacion"
        Me.tcProgramacion.SelectedIndex = 0
        Me.tcProgramacion.Size = New System.Drawing.Size(768, 338)
        Me.tcProgramacion.TabIndex = 1
        '
        'tpDatos
        '
        Me.tpDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpDatos.Controls.Add(Me.gbDuracion)
        Me.tpDatos.Controls.Add(Me.Label13)
        Me.tpDatos.Controls.Add(Me.cmbEstado)
        Me.tpDatos.Controls.Add(Me.txtLugar)
        Me.tpDatos.Controls.Add(Me.Label4)
        Me.tpDatos.Controls.Add(Me.btnGuardar)
        Me.tpDatos.Controls.Add(Me.gbCupo)
        Me.tpDatos.Controls.Add(Me.Label3)
        Me.tpDatos.Controls.Add(Me.cmbInstructor)
        Me.tpDatos.Controls.Add(Me.GroupBox3)
        Me.tpDatos.Controls.Add(Me.btnActualizar)
        Me.tpDatos.Location = New System.Drawing.Point(4, 23)
        Me.tpDatos.Name = "tpDatos"
        Me.tpDatos.Size = New System.Drawing.Size(760, 311)
        Me.tpDatos.TabIndex = 0
        Me.tpDatos.Text = "    Datos    "
        '
        'gbDuracion
        '
        Me.gbDuracion.Controls.Add(Me.nudDias)
        Me.gbDuracion.Controls.Add(Me.Label8)
        Me.gbDuracion.Controls.Add(Me.Label7)
        Me.gbDuracion.Controls.Add(Me.nudHoras)
        Me.gbDuracion.Controls.Add(Me.dtpFechaInicial)
        Me.gbDuracion.Controls.Add(Me.Label9)
        Me.gbDuracion.Controls.Add(Me.Label12)
        Me.gbDuracion.Controls.Add(Me.dtpFechaFinal)
        Me.gbDuracion.Location = New System.Drawing.Point(384, 88)
        Me.gbDuracion.Name = "gbDuracion"
        Me.gbDuracion.Size = New System.Drawing.Size(360, 81)
        Me.gbDuracion.TabIndex = 8
        Me.gbDuracion.TabStop = False
        Me.gbDuracion.Text = "Duracion: "
        '
        'nudDias
        '
        Me.nudDias.Location = New System.Drawing.Point(80, 16)
        Me.nudDias.Name = "nudDias"
        Me.nudDias.Size = New System.Drawing.Size(56, 20)
        Me.nudDias.TabIndex = 9
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(40, 19)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(33, 14)
        Me.Label8.TabIndex = 31
        Me.Label8.Text = "Dias:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(32, 52)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(42, 14)
        Me.Label7.TabIndex = 33
        Me.Label7.Text = "Horas:"
        '
        'nudHoras
        '
        Me.nudHoras.Location = New System.Drawing.Point(80, 48)
        Me.nudHoras.Name = "nudHoras"
        Me.nudHoras.Size = New System.Drawing.Size(56, 20)
        Me.nudHoras.TabIndex = 10
        '
        'dtpFechaInicial
        '
        Me.dtpFechaInicial.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaInicial.Location = New System.Drawing.Point(240, 16)
        Me.dtpFechaInicial.Name = "dtpFechaInicial"
        Me.dtpFechaInicial.Size = New System.Drawing.Size(96, 20)
        Me.dtpFechaInicial.TabIndex = 11
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(193, 20)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(38, 14)
        Me.Label9.TabIndex = 54
        Me.Label9.Text = "Inicia:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(176, 52)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(55, 14)
        Me.Label12.TabIndex = 55
        Me.Label12.Text = "Termina:"
        '
        'dtpFechaFinal
        '
        Me.dtpFechaFinal.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaFinal.Location = New System.Drawing.Point(240, 48)
        Me.dtpFechaFinal.Name = "dtpFechaFinal"
        Me.dtpFechaFinal.Size = New System.Drawing.Size(96, 20)
        Me.dtpFechaFinal.TabIndex = 12
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(544, 60)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(47, 14)
        Me.Label13.TabIndex = 57
        Me.Label13.Text = "Estado:"
        '
        'cmbEstado
        '
        Me.cmbEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEstado.Items.AddRange(New Object() {"Programacion", "Impartiendose", "Cancelado", "Efectuado"})
        Me.cmbEstado.Location = New System.Drawing.Point(600, 56)
        Me.cmbEstado.Name = "cmbEstado"
        Me.cmbEstado.Size = New System.Drawing.Size(136, 22)
        Me.cmbEstado.TabIndex = 4
        '
        'txtLugar
        '
        Me.txtLugar.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtLugar.Location = New System.Drawing.Point(104, 56)
        Me.txtLugar.MaxLength = 50
        Me.txtLugar.Name = "txtLugar"
        Me.txtLugar.Size = New System.Drawing.Size(384, 20)
        Me.txtLugar.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(48, 58)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(42, 14)
        Me.Label4.TabIndex = 50
        Me.Label4.Text = "Lugar:"
        '
        'btnGuardar
        '
        Me.btnGuardar.Image = CType(resources.GetObject("btnGuardar.Image"), System.Drawing.Image)
        Me.btnGuardar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardar.Location = New System.Drawing.Point(640, 8)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(96, 32)
        Me.btnGuardar.TabIndex = 16
        Me.btnGuardar.Text = "      &Guardar"
        '
        'gbCupo
        '
        Me.gbCupo.Controls.Add(Me.lblInscritos1)
        Me.gbCupo.Controls.Add(Me.Label39)
        Me.gbCupo.Controls.Add(Me.nudCupoMinimo)
        Me.gbCupo.Controls.Add(Me.Label6)
        Me.gbCupo.Controls.Add(Me.nudCupoMaximo)
        Me.gbCupo.Controls.Add(Me.Label5)
        Me.gbCupo.Location = New System.Drawing.Point(16, 88)
        Me.gbCupo.Name = "gbCupo"
        Me.gbCupo.Size = New System.Drawing.Size(360, 80)
        Me.gbCupo.TabIndex = 5
        Me.gbCupo.TabStop = False
        Me.gbCupo.Text = "Cupo: "
        '
        'lblInscritos1
        '
        Me.lblInscritos1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblInscritos1.Location = New System.Drawing.Point(208, 56)
        Me.lblInscritos1.Name = "lblInscritos1"
        Me.lblInscritos1.Size = New System.Drawing.Size(56, 16)
        Me.lblInscritos1.TabIndex = 50
        Me.lblInscritos1.Text = "0"
        Me.lblInscritos1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(72, 56)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(123, 14)
        Me.Label39.TabIndex = 49
        Me.Label39.Text = "Empleados Inscritos:"
        '
        'nudCupoMinimo
        '
        Me.nudCupoMinimo.Location = New System.Drawing.Point(104, 16)
        Me.nudCupoMinimo.Name = "nudCupoMinimo"
        Me.nudCupoMinimo.Size = New System.Drawing.Size(56, 20)
        Me.nudCupoMinimo.TabIndex = 6
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(194, 20)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 14)
        Me.Label6.TabIndex = 33
        Me.Label6.Text = "Cupo Max:"
        '
        'nudCupoMaximo
        '
        Me.nudCupoMaximo.Location = New System.Drawing.Point(272, 16)
        Me.nudCupoMaximo.Name = "nudCupoMaximo"
        Me.nudCupoMaximo.Size = New System.Drawing.Size(56, 20)
        Me.nudCupoMaximo.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(32, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(62, 14)
        Me.Label5.TabIndex = 31
        Me.Label5.Text = "Cupo Min:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(25, 27)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 14)
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "Instructor:"
        '
        'cmbInstructor
        '
        Me.cmbInstructor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbInstructor.Location = New System.Drawing.Point(104, 24)
        Me.cmbInstructor.Name = "cmbInstructor"
        Me.cmbInstructor.Size = New System.Drawing.Size(384, 22)
        Me.cmbInstructor.TabIndex = 2
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label33)
        Me.GroupBox3.Controls.Add(Me.lbPuestos)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.lbDeptos)
        Me.GroupBox3.Location = New System.Drawing.Point(16, 176)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(728, 128)
        Me.GroupBox3.TabIndex = 13
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Curso Dirigido A:"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.ForeColor = System.Drawing.Color.Black
        Me.Label33.Location = New System.Drawing.Point(376, 32)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(56, 14)
        Me.Label33.TabIndex = 66
        Me.Label33.Text = "Puestos:"
        '
        'lbPuestos
        '
        Me.lbPuestos.ItemHeight = 14
        Me.lbPuestos.Location = New System.Drawing.Point(448, 32)
        Me.lbPuestos.Name = "lbPuestos"
        Me.lbPuestos.Size = New System.Drawing.Size(256, 74)
        Me.lbPuestos.TabIndex = 15
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.ForeColor = System.Drawing.Color.Black
        Me.Label14.Location = New System.Drawing.Point(24, 32)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(49, 14)
        Me.Label14.TabIndex = 64
        Me.Label14.Text = "Deptos:"
        '
        'lbDeptos
        '
        Me.lbDeptos.ItemHeight = 14
        Me.lbDeptos.Location = New System.Drawing.Point(88, 32)
        Me.lbDeptos.Name = "lbDeptos"
        Me.lbDeptos.Size = New System.Drawing.Size(256, 74)
        Me.lbDeptos.TabIndex = 14
        '
        'btnActualizar
        '
        Me.btnActualizar.Enabled = False
        Me.btnActualizar.Image = CType(resources.GetObject("btnActualizar.Image"), System.Drawing.Image)
        Me.btnActualizar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnActualizar.Location = New System.Drawing.Point(624, 8)
        Me.btnActualizar.Name = "btnActualizar"
        Me.btnActualizar.Size = New System.Drawing.Size(112, 32)
        Me.btnActualizar.TabIndex = 42
        Me.btnActualizar.Text = "       &Actualizar"
        Me.btnActualizar.Visible = False
        '
        'tpRecursos
        '
        Me.tpRecursos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpRecursos.Controls.Add(Me.pnlRecursos)
        Me.tpRecursos.Location = New System.Drawing.Point(4, 22)
        Me.tpRecursos.Name = "tpRecursos"
        Me.tpRecursos.Size = New System.Drawing.Size(760, 312)
        Me.tpRecursos.TabIndex = 4
        Me.tpRecursos.Text = "    Recursos    "
        Me.tpRecursos.Visible = False
        '
        'pnlRecursos
        '
        Me.pnlRecursos.Controls.Add(Me.pnlTotal)
        Me.pnlRecursos.Controls.Add(Me.Label20)
        Me.pnlRecursos.Controls.Add(Me.pnlRecursosBotones)
        Me.pnlRecursos.Controls.Add(Me.dgRecursos)
        Me.pnlRecursos.Controls.Add(Me.pnlCapturaRecursos)
        Me.pnlRecursos.Location = New System.Drawing.Point(0, 0)
        Me.pnlRecursos.Name = "pnlRecursos"
        Me.pnlRecursos.Size = New System.Drawing.Size(760, 312)
        Me.pnlRecursos.TabIndex = 40
        '
        'pnlTotal
        '
        Me.pnlTotal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTotal.Controls.Add(Me.btnActualizar2)
        Me.pnlTotal.Controls.Add(Me.lblCostoInscritos)
        Me.pnlTotal.Controls.Add(Me.Label36)
        Me.pnlTotal.Controls.Add(Me.txtCostoGastos)
        Me.pnlTotal.Controls.Add(Me.Label34)
        Me.pnlTotal.Controls.Add(Me.txtCostoPxP)
        Me.pnlTotal.Controls.Add(Me.Label31)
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
        Me.btnActualizar2.Location = New System.Drawing.Point(80, 8)
        Me.btnActualizar2.Name = "btnActualizar2"
        Me.btnActualizar2.Size = New System.Drawing.Size(112, 32)
        Me.btnActualizar2.TabIndex = 44
        Me.btnActualizar2.Text = "       &Actualizar"
        '
        'lblCostoInscritos
        '
        Me.lblCostoInscritos.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCostoInscritos.Location = New System.Drawing.Point(88, 56)
        Me.lblCostoInscritos.Name = "lblCostoInscritos"
        Me.lblCostoInscritos.Size = New System.Drawing.Size(56, 16)
        Me.lblCostoInscritos.TabIndex = 46
        Me.lblCostoInscritos.Text = "0"
        Me.lblCostoInscritos.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(24, 56)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(59, 14)
        Me.Label36.TabIndex = 22
        Me.Label36.Text = "Inscritos:"
        '
        'txtCostoGastos
        '
        Me.txtCostoGastos.BackColor = System.Drawing.Color.White
        Me.txtCostoGastos.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCostoGastos.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCostoGastos.Location = New System.Drawing.Point(88, 104)
        Me.txtCostoGastos.MaxLength = 20
        Me.txtCostoGastos.Name = "txtCostoGastos"
        Me.txtCostoGastos.Size = New System.Drawing.Size(104, 20)
        Me.txtCostoGastos.TabIndex = 43
        Me.txtCostoGastos.Text = "0.00"
        Me.txtCostoGastos.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(31, 112)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(49, 14)
        Me.Label34.TabIndex = 21
        Me.Label34.Text = "Gastos:"
        '
        'txtCostoPxP
        '
        Me.txtCostoPxP.BackColor = System.Drawing.Color.DarkGray
        Me.txtCostoPxP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCostoPxP.Location = New System.Drawing.Point(88, 192)
        Me.txtCostoPxP.MaxLength = 20
        Me.txtCostoPxP.Name = "txtCostoPxP"
        Me.txtCostoPxP.ReadOnly = True
        Me.txtCostoPxP.Size = New System.Drawing.Size(104, 20)
        Me.txtCostoPxP.TabIndex = 8
        Me.txtCostoPxP.Text = "0.00"
        Me.txtCostoPxP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(51, 200)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(27, 14)
        Me.Label31.TabIndex = 19
        Me.Label31.Text = "P/P:"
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
        Me.txtCostoTotal.Location = New System.Drawing.Point(88, 160)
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
        Me.Label30.Location = New System.Drawing.Point(43, 168)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(36, 14)
        Me.Label30.TabIndex = 16
        Me.Label30.Text = "Total:"
        '
        'txtCostoRecurso
        '
        Me.txtCostoRecurso.BackColor = System.Drawing.Color.DarkGray
        Me.txtCostoRecurso.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCostoRecurso.Location = New System.Drawing.Point(88, 128)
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
        Me.Label29.Location = New System.Drawing.Point(16, 136)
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
        Me.txtCostoInstructor.Location = New System.Drawing.Point(88, 80)
        Me.txtCostoInstructor.MaxLength = 20
        Me.txtCostoInstructor.Name = "txtCostoInstructor"
        Me.txtCostoInstructor.Size = New System.Drawing.Size(104, 20)
        Me.txtCostoInstructor.TabIndex = 42
        Me.txtCostoInstructor.Text = "0.00"
        Me.txtCostoInstructor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(16, 88)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(65, 14)
        Me.Label28.TabIndex = 12
        Me.Label28.Text = "Instructor:"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(8, 8)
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
        'pnlRecursosBotones
        '
        Me.pnlRecursosBotones.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlRecursosBotones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlRecursosBotones.Controls.Add(Me.btnBorrarRecurso)
        Me.pnlRecursosBotones.Controls.Add(Me.btnNuevoRecurso)
        Me.pnlRecursosBotones.Location = New System.Drawing.Point(536, 256)
        Me.pnlRecursosBotones.Name = "pnlRecursosBotones"
        Me.pnlRecursosBotones.Size = New System.Drawing.Size(216, 48)
        Me.pnlRecursosBotones.TabIndex = 45
        '
        'btnBorrarRecurso
        '
        Me.btnBorrarRecurso.Enabled = False
        Me.btnBorrarRecurso.Image = CType(resources.GetObject("btnBorrarRecurso.Image"), System.Drawing.Image)
        Me.btnBorrarRecurso.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrarRecurso.Location = New System.Drawing.Point(112, 8)
        Me.btnBorrarRecurso.Name = "btnBorrarRecurso"
        Me.btnBorrarRecurso.Size = New System.Drawing.Size(96, 32)
        Me.btnBorrarRecurso.TabIndex = 47
        Me.btnBorrarRecurso.Text = "     &Borrar"
        '
        'btnNuevoRecurso
        '
        Me.btnNuevoRecurso.Image = CType(resources.GetObject("btnNuevoRecurso.Image"), System.Drawing.Image)
        Me.btnNuevoRecurso.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNuevoRecurso.Location = New System.Drawing.Point(8, 8)
        Me.btnNuevoRecurso.Name = "btnNuevoRecurso"
        Me.btnNuevoRecurso.Size = New System.Drawing.Size(96, 32)
        Me.btnNuevoRecurso.TabIndex = 46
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
        Me.dgRecursos.TabIndex = 41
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
        Me.Panel19.TabIndex = 55
        '
        'btnCancelarRecurso
        '
        Me.btnCancelarRecurso.Image = CType(resources.GetObject("btnCancelarRecurso.Image"), System.Drawing.Image)
        Me.btnCancelarRecurso.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelarRecurso.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelarRecurso.Name = "btnCancelarRecurso"
        Me.btnCancelarRecurso.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelarRecurso.TabIndex = 57
        Me.btnCancelarRecurso.Text = "      &Cancelar"
        '
        'btnGuardarRecurso
        '
        Me.btnGuardarRecurso.Image = CType(resources.GetObject("btnGuardarRecurso.Image"), System.Drawing.Image)
        Me.btnGuardarRecurso.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardarRecurso.Location = New System.Drawing.Point(8, 8)
        Me.btnGuardarRecurso.Name = "btnGuardarRecurso"
        Me.btnGuardarRecurso.Size = New System.Drawing.Size(96, 32)
        Me.btnGuardarRecurso.TabIndex = 56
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
        Me.Panel18.TabIndex = 48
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
        Me.txtRecursoTotal.TabIndex = 53
        Me.txtRecursoTotal.Text = "0.00"
        Me.txtRecursoTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(67, 152)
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
        Me.txtRecursoNota.TabIndex = 54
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
        Me.txtRecursoCosto.TabIndex = 52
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
        Me.cmbRecursoxPersona.TabIndex = 51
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
        Me.txtRecursoCantidad.TabIndex = 50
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
        Me.txtNombreRecurso.TabIndex = 49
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
        'tpTrabajadores
        '
        Me.tpTrabajadores.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpTrabajadores.Controls.Add(Me.pnlTrabajadores)
        Me.tpTrabajadores.Location = New System.Drawing.Point(4, 22)
        Me.tpTrabajadores.Name = "tpTrabajadores"
        Me.tpTrabajadores.Size = New System.Drawing.Size(760, 312)
        Me.tpTrabajadores.TabIndex = 2
        Me.tpTrabajadores.Text = "    Trabajadores    "
        Me.tpTrabajadores.Visible = False
        '
        'pnlTrabajadores
        '
        Me.pnlTrabajadores.Controls.Add(Me.lblInscritos2)
        Me.pnlTrabajadores.Controls.Add(Me.Label38)
        Me.pnlTrabajadores.Controls.Add(Me.Label10)
        Me.pnlTrabajadores.Controls.Add(Me.pnlTrabajadoresBotones)
        Me.pnlTrabajadores.Controls.Add(Me.dgTrabajadores)
        Me.pnlTrabajadores.Controls.Add(Me.pnlCapturaTrabajadores)
        Me.pnlTrabajadores.Location = New System.Drawing.Point(0, 0)
        Me.pnlTrabajadores.Name = "pnlTrabajadores"
        Me.pnlTrabajadores.Size = New System.Drawing.Size(760, 312)
        Me.pnlTrabajadores.TabIndex = 20
        '
        'lblInscritos2
        '
        Me.lblInscritos2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblInscritos2.Location = New System.Drawing.Point(160, 272)
        Me.lblInscritos2.Name = "lblInscritos2"
        Me.lblInscritos2.Size = New System.Drawing.Size(56, 16)
        Me.lblInscritos2.TabIndex = 106
        Me.lblInscritos2.Text = "0"
        Me.lblInscritos2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(24, 272)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(123, 14)
        Me.Label38.TabIndex = 105
        Me.Label38.Text = "Empleados Inscritos:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 6)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(339, 14)
        Me.Label10.TabIndex = 104
        Me.Label10.Text = "Trabajadores Inscritos, Vigentes entre las fechas del Curso:"
        '
        'pnlTrabajadoresBotones
        '
        Me.pnlTrabajadoresBotones.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTrabajadoresBotones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTrabajadoresBotones.Controls.Add(Me.btnBorrarTodos)
        Me.pnlTrabajadoresBotones.Controls.Add(Me.btnBorrarTrabajador)
        Me.pnlTrabajadoresBotones.Controls.Add(Me.btnNuevoTrabajador)
        Me.pnlTrabajadoresBotones.Location = New System.Drawing.Point(432, 256)
        Me.pnlTrabajadoresBotones.Name = "pnlTrabajadoresBotones"
        Me.pnlTrabajadoresBotones.Size = New System.Drawing.Size(320, 48)
        Me.pnlTrabajadoresBotones.TabIndex = 22
        '
        'btnBorrarTodos
        '
        Me.btnBorrarTodos.Enabled = False
        Me.btnBorrarTodos.Image = CType(resources.GetObject("btnBorrarTodos.Image"), System.Drawing.Image)
        Me.btnBorrarTodos.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrarTodos.Location = New System.Drawing.Point(216, 8)
        Me.btnBorrarTodos.Name = "btnBorrarTodos"
        Me.btnBorrarTodos.Size = New System.Drawing.Size(96, 32)
        Me.btnBorrarTodos.TabIndex = 25
        Me.btnBorrarTodos.Text = "     &Todo"
        '
        'btnBorrarTrabajador
        '
        Me.btnBorrarTrabajador.Enabled = False
        Me.btnBorrarTrabajador.Image = CType(resources.GetObject("btnBorrarTrabajador.Image"), System.Drawing.Image)
        Me.btnBorrarTrabajador.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrarTrabajador.Location = New System.Drawing.Point(112, 8)
        Me.btnBorrarTrabajador.Name = "btnBorrarTrabajador"
        Me.btnBorrarTrabajador.Size = New System.Drawing.Size(96, 32)
        Me.btnBorrarTrabajador.TabIndex = 24
        Me.btnBorrarTrabajador.Text = "     &Borrar"
        '
        'btnNuevoTrabajador
        '
        Me.btnNuevoTrabajador.Image = CType(resources.GetObject("btnNuevoTrabajador.Image"), System.Drawing.Image)
        Me.btnNuevoTrabajador.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNuevoTrabajador.Location = New System.Drawing.Point(8, 8)
        Me.btnNuevoTrabajador.Name = "btnNuevoTrabajador"
        Me.btnNuevoTrabajador.Size = New System.Drawing.Size(96, 32)
        Me.btnNuevoTrabajador.TabIndex = 23
        Me.btnNuevoTrabajador.Text = "      &Nuevo..."
        '
        'dgTrabajadores
        '
        Me.dgTrabajadores.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgTrabajadores.CaptionVisible = False
        Me.dgTrabajadores.DataMember = ""
        Me.dgTrabajadores.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgTrabajadores.Location = New System.Drawing.Point(8, 24)
        Me.dgTrabajadores.Name = "dgTrabajadores"
        Me.dgTrabajadores.ReadOnly = True
        Me.dgTrabajadores.Size = New System.Drawing.Size(744, 224)
        Me.dgTrabajadores.TabIndex = 21
        Me.dgTrabajadores.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsTrabajadores})
        '
        'tsTrabajadores
        '
        Me.tsTrabajadores.DataGrid = Me.dgTrabajadores
        Me.tsTrabajadores.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'pnlCapturaTrabajadores
        '
        Me.pnlCapturaTrabajadores.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCapturaTrabajadores.Controls.Add(Me.Panel11)
        Me.pnlCapturaTrabajadores.Controls.Add(Me.Panel12)
        Me.pnlCapturaTrabajadores.Location = New System.Drawing.Point(8, 24)
        Me.pnlCapturaTrabajadores.Name = "pnlCapturaTrabajadores"
        Me.pnlCapturaTrabajadores.Size = New System.Drawing.Size(744, 280)
        Me.pnlCapturaTrabajadores.TabIndex = 36
        '
        'Panel11
        '
        Me.Panel11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel11.Controls.Add(Me.dgVigentes)
        Me.Panel11.Controls.Add(Me.btnSeleccionar)
        Me.Panel11.Location = New System.Drawing.Point(0, 0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(744, 224)
        Me.Panel11.TabIndex = 26
        '
        'dgVigentes
        '
        Me.dgVigentes.CaptionVisible = False
        Me.dgVigentes.DataMember = ""
        Me.dgVigentes.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgVigentes.Location = New System.Drawing.Point(8, 8)
        Me.dgVigentes.Name = "dgVigentes"
        Me.dgVigentes.Size = New System.Drawing.Size(728, 176)
        Me.dgVigentes.TabIndex = 27
        Me.dgVigentes.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsVigentes})
        '
        'tsVigentes
        '
        Me.tsVigentes.DataGrid = Me.dgVigentes
        Me.tsVigentes.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'btnSeleccionar
        '
        Me.btnSeleccionar.Location = New System.Drawing.Point(472, 192)
        Me.btnSeleccionar.Name = "btnSeleccionar"
        Me.btnSeleccionar.Size = New System.Drawing.Size(264, 23)
        Me.btnSeleccionar.TabIndex = 28
        Me.btnSeleccionar.Text = "Seleccionar Todos los Trabajadores"
        '
        'Panel12
        '
        Me.Panel12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel12.Controls.Add(Me.btnCancelarTrabajador)
        Me.Panel12.Controls.Add(Me.btnGuardarTrabajador)
        Me.Panel12.Location = New System.Drawing.Point(528, 232)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(216, 48)
        Me.Panel12.TabIndex = 29
        '
        'btnCancelarTrabajador
        '
        Me.btnCancelarTrabajador.Image = CType(resources.GetObject("btnCancelarTrabajador.Image"), System.Drawing.Image)
        Me.btnCancelarTrabajador.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelarTrabajador.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelarTrabajador.Name = "btnCancelarTrabajador"
        Me.btnCancelarTrabajador.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelarTrabajador.TabIndex = 31
        Me.btnCancelarTrabajador.Text = "      &Cancelar"
        '
        'btnGuardarTrabajador
        '
        Me.btnGuardarTrabajador.Image = CType(resources.GetObject("btnGuardarTrabajador.Image"), System.Drawing.Image)
        Me.btnGuardarTrabajador.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardarTrabajador.Location = New System.Drawing.Point(8, 8)
        Me.btnGuardarTrabajador.Name = "btnGuardarTrabajador"
        Me.btnGuardarTrabajador.Size = New System.Drawing.Size(96, 32)
        Me.btnGuardarTrabajador.TabIndex = 30
        Me.btnGuardarTrabajador.Text = "      &Agregar"
        '
        'tpSesiones
        '
        Me.tpSesiones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpSesiones.Controls.Add(Me.pnlSesiones)
        Me.tpSesiones.Location = New System.Drawing.Point(4, 22)
        Me.tpSesiones.Name = "tpSesiones"
        Me.tpSesiones.Size = New System.Drawing.Size(760, 312)
        Me.tpSesiones.TabIndex = 5
        Me.tpSesiones.Text = "    Sesiones    "
        '
        'pnlSesiones
        '
        Me.pnlSesiones.Controls.Add(Me.Label16)
        Me.pnlSesiones.Controls.Add(Me.pnlSesionesBotones)
        Me.pnlSesiones.Controls.Add(Me.dgSesiones)
        Me.pnlSesiones.Controls.Add(Me.pnlCapturaSesiones)
        Me.pnlSesiones.Location = New System.Drawing.Point(0, 0)
        Me.pnlSesiones.Name = "pnlSesiones"
        Me.pnlSesiones.Size = New System.Drawing.Size(760, 312)
        Me.pnlSesiones.TabIndex = 70
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(8, 6)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(178, 14)
        Me.Label16.TabIndex = 104
        Me.Label16.Text = "Sesiones y Horarios del Curso:"
        '
        'pnlSesionesBotones
        '
        Me.pnlSesionesBotones.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlSesionesBotones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSesionesBotones.Controls.Add(Me.btnBorrarSesion)
        Me.pnlSesionesBotones.Controls.Add(Me.btnNuevoSesion)
        Me.pnlSesionesBotones.Location = New System.Drawing.Point(536, 256)
        Me.pnlSesionesBotones.Name = "pnlSesionesBotones"
        Me.pnlSesionesBotones.Size = New System.Drawing.Size(216, 48)
        Me.pnlSesionesBotones.TabIndex = 72
        '
        'btnBorrarSesion
        '
        Me.btnBorrarSesion.Enabled = False
        Me.btnBorrarSesion.Image = CType(resources.GetObject("btnBorrarSesion.Image"), System.Drawing.Image)
        Me.btnBorrarSesion.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrarSesion.Location = New System.Drawing.Point(112, 8)
        Me.btnBorrarSesion.Name = "btnBorrarSesion"
        Me.btnBorrarSesion.Size = New System.Drawing.Size(96, 32)
        Me.btnBorrarSesion.TabIndex = 74
        Me.btnBorrarSesion.Text = "     &Borrar"
        '
        'btnNuevoSesion
        '
        Me.btnNuevoSesion.Image = CType(resources.GetObject("btnNuevoSesion.Image"), System.Drawing.Image)
        Me.btnNuevoSesion.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNuevoSesion.Location = New System.Drawing.Point(8, 8)
        Me.btnNuevoSesion.Name = "btnNuevoSesion"
        Me.btnNuevoSesion.Size = New System.Drawing.Size(96, 32)
        Me.btnNuevoSesion.TabIndex = 73
        Me.btnNuevoSesion.Text = "      &Nuevo..."
        '
        'dgSesiones
        '
        Me.dgSesiones.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgSesiones.CaptionVisible = False
        Me.dgSesiones.DataMember = ""
        Me.dgSesiones.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgSesiones.Location = New System.Drawing.Point(8, 24)
        Me.dgSesiones.Name = "dgSesiones"
        Me.dgSesiones.ReadOnly = True
        Me.dgSesiones.Size = New System.Drawing.Size(744, 224)
        Me.dgSesiones.TabIndex = 71
        Me.dgSesiones.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsSesiones})
        '
        'tsSesiones
        '
        Me.tsSesiones.DataGrid = Me.dgSesiones
        Me.tsSesiones.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'pnlCapturaSesiones
        '
        Me.pnlCapturaSesiones.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCapturaSesiones.Controls.Add(Me.Panel5)
        Me.pnlCapturaSesiones.Controls.Add(Me.Panel7)
        Me.pnlCapturaSesiones.Location = New System.Drawing.Point(8, 24)
        Me.pnlCapturaSesiones.Name = "pnlCapturaSesiones"
        Me.pnlCapturaSesiones.Size = New System.Drawing.Size(744, 292)
        Me.pnlCapturaSesiones.TabIndex = 65
        '
        'Panel5
        '
        Me.Panel5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.Label17)
        Me.Panel5.Controls.Add(Me.cmbSesionInstructor)
        Me.Panel5.Controls.Add(Me.dtpSesionFecha)
        Me.Panel5.Controls.Add(Me.dtpSesionHoraInicial)
        Me.Panel5.Controls.Add(Me.dtpSesionHoraFinal)
        Me.Panel5.Controls.Add(Me.txtSesionTema)
        Me.Panel5.Controls.Add(Me.Label15)
        Me.Panel5.Controls.Add(Me.txtSesionLugar)
        Me.Panel5.Controls.Add(Me.Label35)
        Me.Panel5.Controls.Add(Me.Label18)
        Me.Panel5.Controls.Add(Me.Label19)
        Me.Panel5.Controls.Add(Me.Label21)
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(744, 224)
        Me.Panel5.TabIndex = 75
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.ForeColor = System.Drawing.Color.Black
        Me.Label17.Location = New System.Drawing.Point(40, 24)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(65, 14)
        Me.Label17.TabIndex = 76
        Me.Label17.Text = "Instructor:"
        '
        'cmbSesionInstructor
        '
        Me.cmbSesionInstructor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSesionInstructor.Location = New System.Drawing.Point(112, 16)
        Me.cmbSesionInstructor.Name = "cmbSesionInstructor"
        Me.cmbSesionInstructor.Size = New System.Drawing.Size(384, 22)
        Me.cmbSesionInstructor.TabIndex = 76
        '
        'dtpSesionFecha
        '
        Me.dtpSesionFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpSesionFecha.Location = New System.Drawing.Point(112, 56)
        Me.dtpSesionFecha.Name = "dtpSesionFecha"
        Me.dtpSesionFecha.Size = New System.Drawing.Size(112, 20)
        Me.dtpSesionFecha.TabIndex = 77
        '
        'dtpSesionHoraInicial
        '
        Me.dtpSesionHoraInicial.CustomFormat = "hh:mm tt"
        Me.dtpSesionHoraInicial.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpSesionHoraInicial.Location = New System.Drawing.Point(112, 96)
        Me.dtpSesionHoraInicial.Name = "dtpSesionHoraInicial"
        Me.dtpSesionHoraInicial.ShowUpDown = True
        Me.dtpSesionHoraInicial.Size = New System.Drawing.Size(104, 20)
        Me.dtpSesionHoraInicial.TabIndex = 78
        '
        'dtpSesionHoraFinal
        '
        Me.dtpSesionHoraFinal.CustomFormat = "hh:mm tt"
        Me.dtpSesionHoraFinal.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpSesionHoraFinal.Location = New System.Drawing.Point(320, 96)
        Me.dtpSesionHoraFinal.Name = "dtpSesionHoraFinal"
        Me.dtpSesionHoraFinal.ShowUpDown = True
        Me.dtpSesionHoraFinal.Size = New System.Drawing.Size(104, 20)
        Me.dtpSesionHoraFinal.TabIndex = 79
        '
        'txtSesionTema
        '
        Me.txtSesionTema.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtSesionTema.Location = New System.Drawing.Point(112, 136)
        Me.txtSesionTema.MaxLength = 50
        Me.txtSesionTema.Name = "txtSesionTema"
        Me.txtSesionTema.Size = New System.Drawing.Size(384, 20)
        Me.txtSesionTema.TabIndex = 80
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.ForeColor = System.Drawing.Color.Black
        Me.Label15.Location = New System.Drawing.Point(62, 142)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(40, 14)
        Me.Label15.TabIndex = 71
        Me.Label15.Text = "Tema:"
        '
        'txtSesionLugar
        '
        Me.txtSesionLugar.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtSesionLugar.Location = New System.Drawing.Point(112, 176)
        Me.txtSesionLugar.MaxLength = 50
        Me.txtSesionLugar.Name = "txtSesionLugar"
        Me.txtSesionLugar.Size = New System.Drawing.Size(384, 20)
        Me.txtSesionLugar.TabIndex = 81
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.ForeColor = System.Drawing.Color.Black
        Me.Label35.Location = New System.Drawing.Point(60, 182)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(42, 14)
        Me.Label35.TabIndex = 69
        Me.Label35.Text = "Lugar:"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(256, 104)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(54, 14)
        Me.Label18.TabIndex = 59
        Me.Label18.Text = "Hora Fin:"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(62, 63)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(42, 14)
        Me.Label19.TabIndex = 58
        Me.Label19.Text = "Fecha:"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(26, 104)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(76, 14)
        Me.Label21.TabIndex = 57
        Me.Label21.Text = "Hora Sesion:"
        '
        'Panel7
        '
        Me.Panel7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel7.Controls.Add(Me.btnCancelarSesion)
        Me.Panel7.Controls.Add(Me.btnGuardarSesion)
        Me.Panel7.Location = New System.Drawing.Point(528, 233)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(216, 48)
        Me.Panel7.TabIndex = 82
        '
        'btnCancelarSesion
        '
        Me.btnCancelarSesion.Image = CType(resources.GetObject("btnCancelarSesion.Image"), System.Drawing.Image)
        Me.btnCancelarSesion.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelarSesion.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelarSesion.Name = "btnCancelarSesion"
        Me.btnCancelarSesion.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelarSesion.TabIndex = 84
        Me.btnCancelarSesion.Text = "      &Cancelar"
        '
        'btnGuardarSesion
        '
        Me.btnGuardarSesion.Image = CType(resources.GetObject("btnGuardarSesion.Image"), System.Drawing.Image)
        Me.btnGuardarSesion.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardarSesion.Location = New System.Drawing.Point(8, 8)
        Me.btnGuardarSesion.Name = "btnGuardarSesion"
        Me.btnGuardarSesion.Size = New System.Drawing.Size(96, 32)
        Me.btnGuardarSesion.TabIndex = 83
        Me.btnGuardarSesion.Text = "      &Guardar"
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Location = New System.Drawing.Point(424, 43)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(320, 4)
        Me.Panel4.TabIndex = 21
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Location = New System.Drawing.Point(9, 43)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(327, 4)
        Me.Panel2.TabIndex = 20
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.Navy
        Me.Label11.Location = New System.Drawing.Point(338, 35)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(84, 14)
        Me.Label11.TabIndex = 19
        Me.Label11.Text = "Programación"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(48, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(44, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Curso:"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnCancelar)
        Me.Panel1.Location = New System.Drawing.Point(657, 412)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(112, 48)
        Me.Panel1.TabIndex = 90
        '
        'btnCancelar
        '
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(8, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 91
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'dgDatos
        '
        Me.dgDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgDatos.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(8, 70)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.ReadOnly = True
        Me.dgDatos.Size = New System.Drawing.Size(768, 409)
        Me.dgDatos.TabIndex = 1
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsProgramacion})
        '
        'tsProgramacion
        '
        Me.tsProgramacion.DataGrid = Me.dgDatos
        Me.tsProgramacion.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones1.Controls.Add(Me.btnListaAsistencia)
        Me.pnlBotones1.Controls.Add(Me.btnEvaluar)
        Me.pnlBotones1.Controls.Add(Me.btnSalir)
        Me.pnlBotones1.Controls.Add(Me.btnBorrar)
        Me.pnlBotones1.Controls.Add(Me.btnNuevo)
        Me.pnlBotones1.Controls.Add(Me.btnEditar)
        Me.pnlBotones1.Controls.Add(Me.btnConsultar)
        Me.pnlBotones1.Location = New System.Drawing.Point(144, 484)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(632, 48)
        Me.pnlBotones1.TabIndex = 2
        '
        'btnListaAsistencia
        '
        Me.btnListaAsistencia.Enabled = False
        Me.btnListaAsistencia.Image = CType(resources.GetObject("btnListaAsistencia.Image"), System.Drawing.Image)
        Me.btnListaAsistencia.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnListaAsistencia.Location = New System.Drawing.Point(320, 8)
        Me.btnListaAsistencia.Name = "btnListaAsistencia"
        Me.btnListaAsistencia.Size = New System.Drawing.Size(96, 33)
        Me.btnListaAsistencia.TabIndex = 6
        Me.btnListaAsistencia.Text = "        &Lista"
        '
        'btnEvaluar
        '
        Me.btnEvaluar.Enabled = False
        Me.btnEvaluar.Image = CType(resources.GetObject("btnEvaluar.Image"), System.Drawing.Image)
        Me.btnEvaluar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEvaluar.Location = New System.Drawing.Point(216, 8)
        Me.btnEvaluar.Name = "btnEvaluar"
        Me.btnEvaluar.Size = New System.Drawing.Size(96, 32)
        Me.btnEvaluar.TabIndex = 5
        Me.btnEvaluar.Text = "     E&valuar..."
        '
        'btnSalir
        '
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(528, 8)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(96, 32)
        Me.btnSalir.TabIndex = 8
        Me.btnSalir.Text = "    &Salir"
        '
        'btnBorrar
        '
        Me.btnBorrar.Enabled = False
        Me.btnBorrar.Image = CType(resources.GetObject("btnBorrar.Image"), System.Drawing.Image)
        Me.btnBorrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrar.Location = New System.Drawing.Point(424, 8)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(96, 32)
        Me.btnBorrar.TabIndex = 7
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
        'btnEditar
        '
        Me.btnEditar.Enabled = False
        Me.btnEditar.Image = CType(resources.GetObject("btnEditar.Image"), System.Drawing.Image)
        Me.btnEditar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditar.Location = New System.Drawing.Point(112, 8)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(96, 32)
        Me.btnEditar.TabIndex = 4
        Me.btnEditar.Text = "      &Editar..."
        '
        'btnConsultar
        '
        Me.btnConsultar.Enabled = False
        Me.btnConsultar.Image = CType(resources.GetObject("btnConsultar.Image"), System.Drawing.Image)
        Me.btnConsultar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnConsultar.Location = New System.Drawing.Point(112, 8)
        Me.btnConsultar.Name = "btnConsultar"
        Me.btnConsultar.Size = New System.Drawing.Size(96, 32)
        Me.btnConsultar.TabIndex = 8
        Me.btnConsultar.Text = "   &Consulta..."
        Me.btnConsultar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnConsultar.Visible = False
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.FormattingEnabled = True
        Me.cmbEmpresa.Location = New System.Drawing.Point(70, 44)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(704, 22)
        Me.cmbEmpresa.TabIndex = 110
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(8, 47)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(56, 14)
        Me.Label37.TabIndex = 111
        Me.Label37.Text = "Empresa"
        '
        'NC130010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.CancelButton = Me.btnSalir
        Me.ClientSize = New System.Drawing.Size(784, 560)
        Me.Controls.Add(Me.Label37)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.pnlCaptura)
        Me.Controls.Add(Me.dgDatos)
        Me.Controls.Add(Me.pnlBotones1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel3)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC130010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC130010"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.pnlCaptura.ResumeLayout(False)
        Me.pnlDatos.ResumeLayout(False)
        Me.pnlDatos.PerformLayout()
        Me.tcProgramacion.ResumeLayout(False)
        Me.tpDatos.ResumeLayout(False)
        Me.tpDatos.PerformLayout()
        Me.gbDuracion.ResumeLayout(False)
        Me.gbDuracion.PerformLayout()
        CType(Me.nudDias, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudHoras, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCupo.ResumeLayout(False)
        Me.gbCupo.PerformLayout()
        CType(Me.nudCupoMinimo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCupoMaximo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.tpRecursos.ResumeLayout(False)
        Me.pnlRecursos.ResumeLayout(False)
        Me.pnlRecursos.PerformLayout()
        Me.pnlTotal.ResumeLayout(False)
        Me.pnlTotal.PerformLayout()
        Me.pnlRecursosBotones.ResumeLayout(False)
        CType(Me.dgRecursos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCapturaRecursos.ResumeLayout(False)
        Me.Panel19.ResumeLayout(False)
        Me.Panel18.ResumeLayout(False)
        Me.Panel18.PerformLayout()
        Me.tpTrabajadores.ResumeLayout(False)
        Me.pnlTrabajadores.ResumeLayout(False)
        Me.pnlTrabajadores.PerformLayout()
        Me.pnlTrabajadoresBotones.ResumeLayout(False)
        CType(Me.dgTrabajadores, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCapturaTrabajadores.ResumeLayout(False)
        Me.Panel11.ResumeLayout(False)
        CType(Me.dgVigentes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel12.ResumeLayout(False)
        Me.tpSesiones.ResumeLayout(False)
        Me.pnlSesiones.ResumeLayout(False)
        Me.pnlSesiones.PerformLayout()
        Me.pnlSesionesBotones.ResumeLayout(False)
        CType(Me.dgSesiones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCapturaSesiones.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
