Partial Class NC430010
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lnkAyuda As System.Windows.Forms.LinkLabel
    Friend WithEvents dgContratos As System.Windows.Forms.DataGrid
    Friend WithEvents pnlCaptura As System.Windows.Forms.Panel
    Friend WithEvents pnlDatos As System.Windows.Forms.Panel
    Friend WithEvents lblFechaFinal As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents dtpFechaInicial As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents dtpFechaFinal As System.Windows.Forms.DateTimePicker
    Friend WithEvents gbFechas As System.Windows.Forms.GroupBox
    Friend WithEvents btnActualizar As System.Windows.Forms.Button
    Friend WithEvents lblFechaInicial As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtEditarDuracion As System.Windows.Forms.TextBox
    Friend WithEvents txtDuracion As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents tpMasivos As System.Windows.Forms.TabPage
    Friend WithEvents tpHistorico As System.Windows.Forms.TabPage
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnContratos As System.Windows.Forms.Button
    Friend WithEvents btnEditar As System.Windows.Forms.Button
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents tcMasivos As System.Windows.Forms.TabControl
    Friend WithEvents pnlDuracion As System.Windows.Forms.Panel
    Friend WithEvents dgHistoricos As System.Windows.Forms.DataGrid
    Friend WithEvents tsContratos As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents tsHistorico As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnReporte As System.Windows.Forms.Button
    Friend WithEvents lblTipoDoc As System.Windows.Forms.Label
    Friend WithEvents lblClaveTipoDoc As System.Windows.Forms.Label
    Friend WithEvents txtDocumento As System.Windows.Forms.TextBox
    Friend WithEvents lblDocumento As System.Windows.Forms.Label
    Friend WithEvents btnDesacumular As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NC430010))
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lnkAyuda = New System.Windows.Forms.LinkLabel()
        Me.dgContratos = New System.Windows.Forms.DataGrid()
        Me.tsContratos = New System.Windows.Forms.DataGridTableStyle()
        Me.pnlCaptura = New System.Windows.Forms.Panel()
        Me.pnlDatos = New System.Windows.Forms.Panel()
        Me.txtEditarDuracion = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblFechaInicial = New System.Windows.Forms.Label()
        Me.lblFechaFinal = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnActualizar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lblTipoDoc = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtDocumento = New System.Windows.Forms.TextBox()
        Me.lblDocumento = New System.Windows.Forms.Label()
        Me.gbFechas = New System.Windows.Forms.GroupBox()
        Me.dtpFechaFinal = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.dtpFechaInicial = New System.Windows.Forms.DateTimePicker()
        Me.lblClaveTipoDoc = New System.Windows.Forms.Label()
        Me.pnlDuracion = New System.Windows.Forms.Panel()
        Me.txtDuracion = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.tcMasivos = New System.Windows.Forms.TabControl()
        Me.tpMasivos = New System.Windows.Forms.TabPage()
        Me.pnlBotones1 = New System.Windows.Forms.Panel()
        Me.btnContratos = New System.Windows.Forms.Button()
        Me.btnEditar = New System.Windows.Forms.Button()
        Me.tpHistorico = New System.Windows.Forms.TabPage()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.btnReporte = New System.Windows.Forms.Button()
        Me.btnDesacumular = New System.Windows.Forms.Button()
        Me.dgHistoricos = New System.Windows.Forms.DataGrid()
        Me.tsHistorico = New System.Windows.Forms.DataGridTableStyle()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.btnSalir = New System.Windows.Forms.Button()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        CType(Me.dgContratos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCaptura.SuspendLayout()
        Me.pnlDatos.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.gbFechas.SuspendLayout()
        Me.pnlDuracion.SuspendLayout()
        Me.tcMasivos.SuspendLayout()
        Me.tpMasivos.SuspendLayout()
        Me.pnlBotones1.SuspendLayout()
        Me.tpHistorico.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.dgHistoricos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 556)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(782, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 90
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 136
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Width = 646
        '
        'Panel3
        '
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.lnkAyuda)
        Me.Panel3.Location = New System.Drawing.Point(8, 8)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(768, 32)
        Me.Panel3.TabIndex = 89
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
        Me.Label1.Text = "       CONTRATOS MASIVOS"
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
        '
        'dgContratos
        '
        Me.dgContratos.CaptionVisible = False
        Me.dgContratos.DataMember = ""
        Me.dgContratos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgContratos.Location = New System.Drawing.Point(8, 8)
        Me.dgContratos.Name = "dgContratos"
        Me.dgContratos.ReadOnly = True
        Me.dgContratos.Size = New System.Drawing.Size(744, 184)
        Me.dgContratos.TabIndex = 8
        Me.dgContratos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsContratos})
        '
        'tsContratos
        '
        Me.tsContratos.DataGrid = Me.dgContratos
        Me.tsContratos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsContratos.MappingName = ""
        '
        'pnlCaptura
        '
        Me.pnlCaptura.Controls.Add(Me.pnlDatos)
        Me.pnlCaptura.Controls.Add(Me.Panel1)
        Me.pnlCaptura.Location = New System.Drawing.Point(8, 192)
        Me.pnlCaptura.Name = "pnlCaptura"
        Me.pnlCaptura.Size = New System.Drawing.Size(744, 104)
        Me.pnlCaptura.TabIndex = 95
        '
        'pnlDatos
        '
        Me.pnlDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDatos.Controls.Add(Me.txtEditarDuracion)
        Me.pnlDatos.Controls.Add(Me.Label4)
        Me.pnlDatos.Controls.Add(Me.lblFechaInicial)
        Me.pnlDatos.Controls.Add(Me.lblFechaFinal)
        Me.pnlDatos.Controls.Add(Me.Label15)
        Me.pnlDatos.Controls.Add(Me.Label13)
        Me.pnlDatos.Location = New System.Drawing.Point(0, 0)
        Me.pnlDatos.Name = "pnlDatos"
        Me.pnlDatos.Size = New System.Drawing.Size(744, 48)
        Me.pnlDatos.TabIndex = 12
        '
        'txtEditarDuracion
        '
        Me.txtEditarDuracion.Location = New System.Drawing.Point(272, 10)
        Me.txtEditarDuracion.MaxLength = 4
        Me.txtEditarDuracion.Name = "txtEditarDuracion"
        Me.txtEditarDuracion.Size = New System.Drawing.Size(56, 21)
        Me.txtEditarDuracion.TabIndex = 13
        Me.txtEditarDuracion.Text = "1"
        Me.txtEditarDuracion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(200, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(66, 17)
        Me.Label4.TabIndex = 23
        Me.Label4.Text = "Duración :"
        '
        'lblFechaInicial
        '
        Me.lblFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFechaInicial.ForeColor = System.Drawing.Color.Navy
        Me.lblFechaInicial.Location = New System.Drawing.Point(88, 16)
        Me.lblFechaInicial.Name = "lblFechaInicial"
        Me.lblFechaInicial.Size = New System.Drawing.Size(80, 17)
        Me.lblFechaInicial.TabIndex = 22
        Me.lblFechaInicial.Text = "01/01/2006"
        Me.lblFechaInicial.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFechaFinal
        '
        Me.lblFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFechaFinal.ForeColor = System.Drawing.Color.Navy
        Me.lblFechaFinal.Location = New System.Drawing.Point(416, 16)
        Me.lblFechaFinal.Name = "lblFechaFinal"
        Me.lblFechaFinal.Size = New System.Drawing.Size(80, 17)
        Me.lblFechaFinal.TabIndex = 21
        Me.lblFechaFinal.Text = "01/01/2006"
        Me.lblFechaFinal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(360, 16)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(55, 17)
        Me.Label15.TabIndex = 20
        Me.Label15.Text = "F. Final :"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(24, 16)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(59, 17)
        Me.Label13.TabIndex = 16
        Me.Label13.Text = "F. Inicio :"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnActualizar)
        Me.Panel1.Controls.Add(Me.btnCancelar)
        Me.Panel1.Location = New System.Drawing.Point(512, 56)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(232, 48)
        Me.Panel1.TabIndex = 14
        '
        'btnActualizar
        '
        Me.btnActualizar.Image = CType(resources.GetObject("btnActualizar.Image"), System.Drawing.Image)
        Me.btnActualizar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnActualizar.Location = New System.Drawing.Point(8, 7)
        Me.btnActualizar.Name = "btnActualizar"
        Me.btnActualizar.Size = New System.Drawing.Size(112, 32)
        Me.btnActualizar.TabIndex = 15
        Me.btnActualizar.Text = "       &Actualizar"
        '
        'btnCancelar
        '
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(128, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 16
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(24, 48)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(68, 17)
        Me.Label12.TabIndex = 14
        Me.Label12.Text = "Tipo Doc. :"
        '
        'lblTipoDoc
        '
        Me.lblTipoDoc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTipoDoc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTipoDoc.Location = New System.Drawing.Point(176, 48)
        Me.lblTipoDoc.Name = "lblTipoDoc"
        Me.lblTipoDoc.Size = New System.Drawing.Size(312, 16)
        Me.lblTipoDoc.TabIndex = 13
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(24, 21)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(80, 17)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "Documento :"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.txtDocumento)
        Me.Panel2.Controls.Add(Me.lblDocumento)
        Me.Panel2.Controls.Add(Me.gbFechas)
        Me.Panel2.Controls.Add(Me.lblClaveTipoDoc)
        Me.Panel2.Controls.Add(Me.lblTipoDoc)
        Me.Panel2.Controls.Add(Me.Label10)
        Me.Panel2.Controls.Add(Me.Label12)
        Me.Panel2.Controls.Add(Me.pnlDuracion)
        Me.Panel2.Location = New System.Drawing.Point(8, 48)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(768, 112)
        Me.Panel2.TabIndex = 0
        '
        'txtDocumento
        '
        Me.txtDocumento.Location = New System.Drawing.Point(112, 16)
        Me.txtDocumento.MaxLength = 6
        Me.txtDocumento.Name = "txtDocumento"
        Me.txtDocumento.Size = New System.Drawing.Size(56, 21)
        Me.txtDocumento.TabIndex = 1
        Me.txtDocumento.Text = ""
        '
        'lblDocumento
        '
        Me.lblDocumento.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDocumento.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDocumento.Location = New System.Drawing.Point(176, 18)
        Me.lblDocumento.Name = "lblDocumento"
        Me.lblDocumento.Size = New System.Drawing.Size(312, 16)
        Me.lblDocumento.TabIndex = 15
        '
        'gbFechas
        '
        Me.gbFechas.Controls.Add(Me.dtpFechaFinal)
        Me.gbFechas.Controls.Add(Me.Label3)
        Me.gbFechas.Controls.Add(Me.Label2)
        Me.gbFechas.Controls.Add(Me.dtpFechaInicial)
        Me.gbFechas.Location = New System.Drawing.Point(544, 8)
        Me.gbFechas.Name = "gbFechas"
        Me.gbFechas.Size = New System.Drawing.Size(200, 88)
        Me.gbFechas.TabIndex = 4
        Me.gbFechas.TabStop = False
        Me.gbFechas.Text = "Vencimientos :"
        '
        'dtpFechaFinal
        '
        Me.dtpFechaFinal.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaFinal.Location = New System.Drawing.Point(88, 56)
        Me.dtpFechaFinal.Name = "dtpFechaFinal"
        Me.dtpFechaFinal.Size = New System.Drawing.Size(104, 21)
        Me.dtpFechaFinal.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(16, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 17)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "F. Final :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(16, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 17)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "F. Inicial :"
        '
        'dtpFechaInicial
        '
        Me.dtpFechaInicial.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaInicial.Location = New System.Drawing.Point(88, 24)
        Me.dtpFechaInicial.Name = "dtpFechaInicial"
        Me.dtpFechaInicial.Size = New System.Drawing.Size(104, 21)
        Me.dtpFechaInicial.TabIndex = 5
        '
        'lblClaveTipoDoc
        '
        Me.lblClaveTipoDoc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveTipoDoc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblClaveTipoDoc.Location = New System.Drawing.Point(112, 48)
        Me.lblClaveTipoDoc.Name = "lblClaveTipoDoc"
        Me.lblClaveTipoDoc.Size = New System.Drawing.Size(56, 16)
        Me.lblClaveTipoDoc.TabIndex = 14
        Me.lblClaveTipoDoc.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pnlDuracion
        '
        Me.pnlDuracion.Controls.Add(Me.txtDuracion)
        Me.pnlDuracion.Controls.Add(Me.Label14)
        Me.pnlDuracion.Location = New System.Drawing.Point(16, 72)
        Me.pnlDuracion.Name = "pnlDuracion"
        Me.pnlDuracion.Size = New System.Drawing.Size(168, 24)
        Me.pnlDuracion.TabIndex = 2
        '
        'txtDuracion
        '
        Me.txtDuracion.Location = New System.Drawing.Point(96, 0)
        Me.txtDuracion.MaxLength = 4
        Me.txtDuracion.Name = "txtDuracion"
        Me.txtDuracion.Size = New System.Drawing.Size(56, 21)
        Me.txtDuracion.TabIndex = 3
        Me.txtDuracion.Text = "1"
        Me.txtDuracion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(8, 6)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(66, 17)
        Me.Label14.TabIndex = 20
        Me.Label14.Text = "Duración :"
        '
        'tcMasivos
        '
        Me.tcMasivos.Controls.Add(Me.tpMasivos)
        Me.tcMasivos.Controls.Add(Me.tpHistorico)
        Me.tcMasivos.Location = New System.Drawing.Point(8, 168)
        Me.tcMasivos.Name = "tcMasivos"
        Me.tcMasivos.SelectedIndex = 0
        Me.tcMasivos.Size = New System.Drawing.Size(768, 328)
        Me.tcMasivos.TabIndex = 7
        '
        'tpMasivos
        '
        Me.tpMasivos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpMasivos.Controls.Add(Me.pnlBotones1)
        Me.tpMasivos.Controls.Add(Me.dgContratos)
        Me.tpMasivos.Controls.Add(Me.pnlCaptura)
        Me.tpMasivos.Location = New System.Drawing.Point(4, 24)
        Me.tpMasivos.Name = "tpMasivos"
        Me.tpMasivos.Size = New System.Drawing.Size(760, 300)
        Me.tpMasivos.TabIndex = 1
        Me.tpMasivos.Text = "    Masivos    "
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones1.Controls.Add(Me.btnContratos)
        Me.pnlBotones1.Controls.Add(Me.btnEditar)
        Me.pnlBotones1.Location = New System.Drawing.Point(536, 248)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(216, 48)
        Me.pnlBotones1.TabIndex = 9
        '
        'btnContratos
        '
        Me.btnContratos.Image = CType(resources.GetObject("btnContratos.Image"), System.Drawing.Image)
        Me.btnContratos.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnContratos.Location = New System.Drawing.Point(112, 7)
        Me.btnContratos.Name = "btnContratos"
        Me.btnContratos.Size = New System.Drawing.Size(96, 33)
        Me.btnContratos.TabIndex = 11
        Me.btnContratos.Text = "        &Generar"
        '
        'btnEditar
        '
        Me.btnEditar.Image = CType(resources.GetObject("btnEditar.Image"), System.Drawing.Image)
        Me.btnEditar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditar.Location = New System.Drawing.Point(8, 8)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(96, 32)
        Me.btnEditar.TabIndex = 10
        Me.btnEditar.Text = "      &Editar..."
        '
        'tpHistorico
        '
        Me.tpHistorico.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpHistorico.Controls.Add(Me.Panel4)
        Me.tpHistorico.Controls.Add(Me.dgHistoricos)
        Me.tpHistorico.Location = New System.Drawing.Point(4, 24)
        Me.tpHistorico.Name = "tpHistorico"
        Me.tpHistorico.Size = New System.Drawing.Size(760, 300)
        Me.tpHistorico.TabIndex = 2
        Me.tpHistorico.Text = "    Historico    "
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.btnReporte)
        Me.Panel4.Controls.Add(Me.btnDesacumular)
        Me.Panel4.Location = New System.Drawing.Point(496, 248)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(256, 48)
        Me.Panel4.TabIndex = 18
        '
        'btnReporte
        '
        Me.btnReporte.Image = CType(resources.GetObject("btnReporte.Image"), System.Drawing.Image)
        Me.btnReporte.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReporte.Location = New System.Drawing.Point(136, 8)
        Me.btnReporte.Name = "btnReporte"
        Me.btnReporte.Size = New System.Drawing.Size(112, 33)
        Me.btnReporte.TabIndex = 20
        Me.btnReporte.Text = "        &Contratos"
        '
        'btnDesacumular
        '
        Me.btnDesacumular.Enabled = False
        Me.btnDesacumular.Image = CType(resources.GetObject("btnDesacumular.Image"), System.Drawing.Image)
        Me.btnDesacumular.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDesacumular.Location = New System.Drawing.Point(8, 8)
        Me.btnDesacumular.Name = "btnDesacumular"
        Me.btnDesacumular.Size = New System.Drawing.Size(120, 33)
        Me.btnDesacumular.TabIndex = 19
        Me.btnDesacumular.Text = "        Desacumular"
        '
        'dgHistoricos
        '
        Me.dgHistoricos.CaptionVisible = False
        Me.dgHistoricos.DataMember = ""
        Me.dgHistoricos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgHistoricos.Location = New System.Drawing.Point(8, 8)
        Me.dgHistoricos.Name = "dgHistoricos"
        Me.dgHistoricos.ReadOnly = True
        Me.dgHistoricos.Size = New System.Drawing.Size(744, 232)
        Me.dgHistoricos.TabIndex = 17
        Me.dgHistoricos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsHistorico})
        '
        'tsHistorico
        '
        Me.tsHistorico.DataGrid = Me.dgHistoricos
        Me.tsHistorico.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsHistorico.MappingName = ""
        '
        'Panel5
        '
        Me.Panel5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.btnSalir)
        Me.Panel5.Location = New System.Drawing.Point(664, 504)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(112, 48)
        Me.Panel5.TabIndex = 21
        '
        'btnSalir
        '
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(8, 8)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(96, 32)
        Me.btnSalir.TabIndex = 22
        Me.btnSalir.Text = "    &Salir"
        '
        'NC430010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(782, 580)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.tcMasivos)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC430010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC430010"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        CType(Me.dgContratos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCaptura.ResumeLayout(False)
        Me.pnlDatos.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.gbFechas.ResumeLayout(False)
        Me.pnlDuracion.ResumeLayout(False)
        Me.tcMasivos.ResumeLayout(False)
        Me.tpMasivos.ResumeLayout(False)
        Me.pnlBotones1.ResumeLayout(False)
        Me.tpHistorico.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        CType(Me.dgHistoricos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
