Namespace ESPIRIT.CALCULO.FINIQUITOS
Partial Class NC620010_01
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC620010_01))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.chkAplicaSubs = New System.Windows.Forms.CheckBox
        Me.dtpFechaPago = New System.Windows.Forms.DateTimePicker
        Me.Label41 = New System.Windows.Forms.Label
        Me.lblFolioUUID = New System.Windows.Forms.Label
        Me.Label42 = New System.Windows.Forms.Label
        Me.lblFecTimbrado = New System.Windows.Forms.Label
        Me.Label40 = New System.Windows.Forms.Label
        Me.lblClaveSucursal = New System.Windows.Forms.Label
        Me.cmbEstadoCalculo = New System.Windows.Forms.ComboBox
        Me.Label39 = New System.Windows.Forms.Label
        Me.cmbCatPago = New System.Windows.Forms.ComboBox
        Me.Label38 = New System.Windows.Forms.Label
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.txtContinua = New System.Windows.Forms.TextBox
        Me.Label32 = New System.Windows.Forms.Label
        Me.Label33 = New System.Windows.Forms.Label
        Me.Label34 = New System.Windows.Forms.Label
        Me.Label35 = New System.Windows.Forms.Label
        Me.Label31 = New System.Windows.Forms.Label
        Me.Label30 = New System.Windows.Forms.Label
        Me.Label29 = New System.Windows.Forms.Label
        Me.Label28 = New System.Windows.Forms.Label
        Me.Label27 = New System.Windows.Forms.Label
        Me.Label37 = New System.Windows.Forms.Label
        Me.cmbConcFijos = New System.Windows.Forms.ComboBox
        Me.Label36 = New System.Windows.Forms.Label
        Me.cmbCategoria = New System.Windows.Forms.ComboBox
        Me.chkHistVig = New System.Windows.Forms.CheckBox
        Me.lblClaveDepto = New System.Windows.Forms.Label
        Me.lblClaveCompania = New System.Windows.Forms.Label
        Me.dtpFechaIngreso = New System.Windows.Forms.DateTimePicker
        Me.lblFactor = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.lblTotalDias = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.lblPorcentajePrima = New System.Windows.Forms.Label
        Me.lblDiasVacaciones = New System.Windows.Forms.Label
        Me.lblDiasAguinaldo = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.lblNombreIntegracion = New System.Windows.Forms.Label
        Me.lblClaveIntegracion = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.picFoto = New System.Windows.Forms.PictureBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.lblNombreTrabajador = New System.Windows.Forms.Label
        Me.lblClavePuesto = New System.Windows.Forms.Label
        Me.lblISPT = New System.Windows.Forms.Label
        Me.lblRFC = New System.Windows.Forms.Label
        Me.lblPercepcion = New System.Windows.Forms.Label
        Me.lblSueldoDiario = New System.Windows.Forms.Label
        Me.dtpFiniquito = New System.Windows.Forms.DateTimePicker
        Me.Label23 = New System.Windows.Forms.Label
        Me.txtCheque = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.chkConsideraNomina = New System.Windows.Forms.CheckBox
        Me.txtClaveCausa = New System.Windows.Forms.TextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.lblNombreFiniquito = New System.Windows.Forms.Label
        Me.txtClaveFiniquito = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.lblDias = New System.Windows.Forms.Label
        Me.lblMeses = New System.Windows.Forms.Label
        Me.lblAnios = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.dtpFechaBaja = New System.Windows.Forms.DateTimePicker
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.lblNombrePuesto = New System.Windows.Forms.Label
        Me.lblNombreDepto = New System.Windows.Forms.Label
        Me.lblNombreCompania = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtClaveTrabajador = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.pnlBotones1 = New System.Windows.Forms.Panel
        Me.btnImprimir1 = New System.Windows.Forms.Button
        Me.btnSalir = New System.Windows.Forms.Button
        Me.btnGrabar = New System.Windows.Forms.Button
        Me.btnCalcularFiniquito = New System.Windows.Forms.Button
        Me.tabControl = New System.Windows.Forms.TabControl
        Me.tpDatos = New System.Windows.Forms.TabPage
        Me.tpPago = New System.Windows.Forms.TabPage
        Me.pnlExcel = New System.Windows.Forms.Panel
        Me.btnExcel = New System.Windows.Forms.Button
        Me.pnlConceptos = New System.Windows.Forms.Panel
        Me.Button1 = New System.Windows.Forms.Button
        Me.btnAgregarConcepto = New System.Windows.Forms.Button
        Me.btnEliminarConcepto = New System.Windows.Forms.Button
        Me.dgDatos = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.tpMovimientos = New System.Windows.Forms.TabPage
        Me.tpAusentismos = New System.Windows.Forms.TabPage
        Me.tpSaldos = New System.Windows.Forms.TabPage
        Me.dgSaldos = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle2 = New System.Windows.Forms.DataGridTableStyle
        Me.pnlBotonesConsulta = New System.Windows.Forms.Panel
        Me.btnImprimir2 = New System.Windows.Forms.Button
        Me.btnCancelar2 = New System.Windows.Forms.Button
        Me.pnlBotonesCierre = New System.Windows.Forms.Panel
        Me.btnCancelar3 = New System.Windows.Forms.Button
        Me.btnCerrarFiniquito = New System.Windows.Forms.Button
        Me.Label26 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        CType(Me.picFoto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones1.SuspendLayout()
        Me.tabControl.SuspendLayout()
        Me.tpDatos.SuspendLayout()
        Me.tpPago.SuspendLayout()
        Me.pnlExcel.SuspendLayout()
        Me.pnlConceptos.SuspendLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpSaldos.SuspendLayout()
        CType(Me.dgSaldos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotonesConsulta.SuspendLayout()
        Me.pnlBotonesCierre.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.LinkLabel1)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(767, 32)
        Me.Panel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(733, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "         ACTUALIZACIÓN DE FINIQUITO"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LinkLabel1
        '
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.LinkLabel1.Image = CType(resources.GetObject("LinkLabel1.Image"), System.Drawing.Image)
        Me.LinkLabel1.Location = New System.Drawing.Point(733, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(32, 30)
        Me.LinkLabel1.TabIndex = 15
        Me.LinkLabel1.Visible = False
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 470)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(783, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 4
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
        Me.sbpMensaje.Width = 657
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.chkAplicaSubs)
        Me.Panel2.Controls.Add(Me.dtpFechaPago)
        Me.Panel2.Controls.Add(Me.Label41)
        Me.Panel2.Controls.Add(Me.lblFolioUUID)
        Me.Panel2.Controls.Add(Me.Label42)
        Me.Panel2.Controls.Add(Me.lblFecTimbrado)
        Me.Panel2.Controls.Add(Me.Label40)
        Me.Panel2.Controls.Add(Me.lblClaveSucursal)
        Me.Panel2.Controls.Add(Me.cmbEstadoCalculo)
        Me.Panel2.Controls.Add(Me.Label39)
        Me.Panel2.Controls.Add(Me.cmbCatPago)
        Me.Panel2.Controls.Add(Me.Label38)
        Me.Panel2.Controls.Add(Me.Panel5)
        Me.Panel2.Controls.Add(Me.Label37)
        Me.Panel2.Controls.Add(Me.cmbConcFijos)
        Me.Panel2.Controls.Add(Me.Label36)
        Me.Panel2.Controls.Add(Me.cmbCategoria)
        Me.Panel2.Controls.Add(Me.chkHistVig)
        Me.Panel2.Controls.Add(Me.lblClaveDepto)
        Me.Panel2.Controls.Add(Me.lblClaveCompania)
        Me.Panel2.Controls.Add(Me.dtpFechaIngreso)
        Me.Panel2.Controls.Add(Me.lblFactor)
        Me.Panel2.Controls.Add(Me.Label25)
        Me.Panel2.Controls.Add(Me.lblTotalDias)
        Me.Panel2.Controls.Add(Me.Label24)
        Me.Panel2.Controls.Add(Me.lblPorcentajePrima)
        Me.Panel2.Controls.Add(Me.lblDiasVacaciones)
        Me.Panel2.Controls.Add(Me.lblDiasAguinaldo)
        Me.Panel2.Controls.Add(Me.Label21)
        Me.Panel2.Controls.Add(Me.Label19)
        Me.Panel2.Controls.Add(Me.Label17)
        Me.Panel2.Controls.Add(Me.lblNombreIntegracion)
        Me.Panel2.Controls.Add(Me.lblClaveIntegracion)
        Me.Panel2.Controls.Add(Me.Label16)
        Me.Panel2.Controls.Add(Me.picFoto)
        Me.Panel2.Controls.Add(Me.Label15)
        Me.Panel2.Controls.Add(Me.lblNombreTrabajador)
        Me.Panel2.Controls.Add(Me.lblClavePuesto)
        Me.Panel2.Controls.Add(Me.lblISPT)
        Me.Panel2.Controls.Add(Me.lblRFC)
        Me.Panel2.Controls.Add(Me.lblPercepcion)
        Me.Panel2.Controls.Add(Me.lblSueldoDiario)
        Me.Panel2.Controls.Add(Me.dtpFiniquito)
        Me.Panel2.Controls.Add(Me.Label23)
        Me.Panel2.Controls.Add(Me.txtCheque)
        Me.Panel2.Controls.Add(Me.Label22)
        Me.Panel2.Controls.Add(Me.chkConsideraNomina)
        Me.Panel2.Controls.Add(Me.txtClaveCausa)
        Me.Panel2.Controls.Add(Me.Label20)
        Me.Panel2.Controls.Add(Me.lblNombreFiniquito)
        Me.Panel2.Controls.Add(Me.txtClaveFiniquito)
        Me.Panel2.Controls.Add(Me.Label18)
        Me.Panel2.Controls.Add(Me.lblDias)
        Me.Panel2.Controls.Add(Me.lblMeses)
        Me.Panel2.Controls.Add(Me.lblAnios)
        Me.Panel2.Controls.Add(Me.Label14)
        Me.Panel2.Controls.Add(Me.Label13)
        Me.Panel2.Controls.Add(Me.Label12)
        Me.Panel2.Controls.Add(Me.Panel4)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Controls.Add(Me.dtpFechaBaja)
        Me.Panel2.Controls.Add(Me.Label11)
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.lblNombrePuesto)
        Me.Panel2.Controls.Add(Me.lblNombreDepto)
        Me.Panel2.Controls.Add(Me.lblNombreCompania)
        Me.Panel2.Controls.Add(Me.Label10)
        Me.Panel2.Controls.Add(Me.Label9)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.txtClaveTrabajador)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(760, 328)
        Me.Panel2.TabIndex = 1
        '
        'chkAplicaSubs
        '
        Me.chkAplicaSubs.AutoSize = True
        Me.chkAplicaSubs.Location = New System.Drawing.Point(17, 292)
        Me.chkAplicaSubs.Name = "chkAplicaSubs"
        Me.chkAplicaSubs.Size = New System.Drawing.Size(196, 18)
        Me.chkAplicaSubs.TabIndex = 79
        Me.chkAplicaSubs.Text = "Aplica Pago Subsidio al Empleo"
        Me.chkAplicaSubs.UseVisualStyleBackColor = True
        '
        'dtpFechaPago
        '
        Me.dtpFechaPago.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaPago.Location = New System.Drawing.Point(644, 264)
        Me.dtpFechaPago.Name = "dtpFechaPago"
        Me.dtpFechaPago.Size = New System.Drawing.Size(96, 20)
        Me.dtpFechaPago.TabIndex = 78
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(540, 267)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(69, 14)
        Me.Label41.TabIndex = 77
        Me.Label41.Text = "Fecha Pago"
        '
        'lblFolioUUID
        '
        Me.lblFolioUUID.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFolioUUID.Location = New System.Drawing.Point(368, 14)
        Me.lblFolioUUID.Name = "lblFolioUUID"
        Me.lblFolioUUID.Size = New System.Drawing.Size(279, 18)
        Me.lblFolioUUID.TabIndex = 76
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(333, 15)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(31, 14)
        Me.Label42.TabIndex = 75
        Me.Label42.Text = "UUID"
        '
        'lblFecTimbrado
        '
        Me.lblFecTimbrado.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFecTimbrado.Location = New System.Drawing.Point(536, 39)
        Me.lblFecTimbrado.Name = "lblFecTimbrado"
        Me.lblFecTimbrado.Size = New System.Drawing.Size(111, 18)
        Me.lblFecTimbrado.TabIndex = 74
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(424, 42)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(95, 14)
        Me.Label40.TabIndex = 73
        Me.Label40.Text = "Fecha Timbrado"
        '
        'lblClaveSucursal
        '
        Me.lblClaveSucursal.AutoSize = True
        Me.lblClaveSucursal.Location = New System.Drawing.Point(14, 90)
        Me.lblClaveSucursal.Name = "lblClaveSucursal"
        Me.lblClaveSucursal.Size = New System.Drawing.Size(49, 14)
        Me.lblClaveSucursal.TabIndex = 72
        Me.lblClaveSucursal.Text = "Label40"
        Me.lblClaveSucursal.Visible = False
        '
        'cmbEstadoCalculo
        '
        Me.cmbEstadoCalculo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEstadoCalculo.FormattingEnabled = True
        Me.cmbEstadoCalculo.Items.AddRange(New Object() {"Previo", "Definitivo"})
        Me.cmbEstadoCalculo.Location = New System.Drawing.Point(120, 8)
        Me.cmbEstadoCalculo.Name = "cmbEstadoCalculo"
        Me.cmbEstadoCalculo.Size = New System.Drawing.Size(121, 22)
        Me.cmbEstadoCalculo.TabIndex = 71
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(19, 12)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(87, 14)
        Me.Label39.TabIndex = 70
        Me.Label39.Text = "Estado Calculo"
        '
        'cmbCatPago
        '
        Me.cmbCatPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCatPago.FormattingEnabled = True
        Me.cmbCatPago.Items.AddRange(New Object() {"Normal", "Complemento"})
        Me.cmbCatPago.Location = New System.Drawing.Point(380, 304)
        Me.cmbCatPago.Name = "cmbCatPago"
        Me.cmbCatPago.Size = New System.Drawing.Size(120, 22)
        Me.cmbCatPago.TabIndex = 69
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(254, 308)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(90, 14)
        Me.Label38.TabIndex = 68
        Me.Label38.Text = "Categoria Pago"
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.txtContinua)
        Me.Panel5.Controls.Add(Me.Label32)
        Me.Panel5.Controls.Add(Me.Label33)
        Me.Panel5.Controls.Add(Me.Label34)
        Me.Panel5.Controls.Add(Me.Label35)
        Me.Panel5.Controls.Add(Me.Label31)
        Me.Panel5.Controls.Add(Me.Label30)
        Me.Panel5.Controls.Add(Me.Label29)
        Me.Panel5.Controls.Add(Me.Label28)
        Me.Panel5.Controls.Add(Me.Label27)
        Me.Panel5.Location = New System.Drawing.Point(89, 79)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(576, 208)
        Me.Panel5.TabIndex = 16
        Me.Panel5.Visible = False
        '
        'txtContinua
        '
        Me.txtContinua.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtContinua.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtContinua.Location = New System.Drawing.Point(360, 179)
        Me.txtContinua.Name = "txtContinua"
        Me.txtContinua.Size = New System.Drawing.Size(32, 20)
        Me.txtContinua.TabIndex = 17
        '
        'Label32
        '
        Me.Label32.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(148, 182)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(208, 13)
        Me.Label32.TabIndex = 16
        Me.Label32.Text = "Desea continuar con el cierre (S/N) ? "
        '
        'Label33
        '
        Me.Label33.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(168, 137)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(312, 13)
        Me.Label33.TabIndex = 15
        Me.Label33.Text = "- Caratula de finiquito y fondo de ahorro."
        '
        'Label34
        '
        Me.Label34.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.Location = New System.Drawing.Point(168, 152)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(255, 13)
        Me.Label34.TabIndex = 14
        Me.Label34.Text = "- Interface de póliza contable"
        '
        'Label35
        '
        Me.Label35.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.Location = New System.Drawing.Point(168, 122)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(280, 13)
        Me.Label35.TabIndex = 13
        Me.Label35.Text = "- Reporte detalle de finiquitos."
        '
        'Label31
        '
        Me.Label31.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(112, 101)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(359, 13)
        Me.Label31.TabIndex = 12
        Me.Label31.Text = "c) Haber generado los siguientes reportes o procesos."
        '
        'Label30
        '
        Me.Label30.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(112, 83)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(376, 13)
        Me.Label30.TabIndex = 11
        Me.Label30.Text = "b) No debe haber cálculos o recalculos pendientes."
        '
        'Label29
        '
        Me.Label29.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(112, 64)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(334, 13)
        Me.Label29.TabIndex = 3
        Me.Label29.Text = "a) Finiquito cerrado ya no se abre."
        '
        'Label28
        '
        Me.Label28.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(56, 40)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(456, 13)
        Me.Label28.TabIndex = 2
        Me.Label28.Text = "Ha elegido la opción cierre de finiquito, debe tomar en cuenta lo siguiente:"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label27
        '
        Me.Label27.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.ForeColor = System.Drawing.Color.Red
        Me.Label27.Location = New System.Drawing.Point(8, 7)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(558, 22)
        Me.Label27.TabIndex = 1
        Me.Label27.Text = "Atención"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(255, 282)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(96, 14)
        Me.Label37.TabIndex = 67
        Me.Label37.Text = "Conceptos Fijos"
        '
        'cmbConcFijos
        '
        Me.cmbConcFijos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbConcFijos.FormattingEnabled = True
        Me.cmbConcFijos.Items.AddRange(New Object() {"No Aplicar", "Todos", "Solo Percepciones", "Solo Deducciones"})
        Me.cmbConcFijos.Location = New System.Drawing.Point(380, 279)
        Me.cmbConcFijos.Name = "cmbConcFijos"
        Me.cmbConcFijos.Size = New System.Drawing.Size(135, 22)
        Me.cmbConcFijos.TabIndex = 66
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(254, 259)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(118, 14)
        Me.Label36.TabIndex = 65
        Me.Label36.Text = "Imprimir Conceptos"
        '
        'cmbCategoria
        '
        Me.cmbCategoria.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCategoria.FormattingEnabled = True
        Me.cmbCategoria.Items.AddRange(New Object() {"NORMAL", "REMANENTE"})
        Me.cmbCategoria.Location = New System.Drawing.Point(380, 255)
        Me.cmbCategoria.Name = "cmbCategoria"
        Me.cmbCategoria.Size = New System.Drawing.Size(121, 22)
        Me.cmbCategoria.TabIndex = 64
        '
        'chkHistVig
        '
        Me.chkHistVig.Location = New System.Drawing.Point(17, 275)
        Me.chkHistVig.Name = "chkHistVig"
        Me.chkHistVig.Size = New System.Drawing.Size(184, 17)
        Me.chkHistVig.TabIndex = 63
        Me.chkHistVig.Text = "Integrar historial de vigencia"
        '
        'lblClaveDepto
        '
        Me.lblClaveDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveDepto.Location = New System.Drawing.Point(120, 106)
        Me.lblClaveDepto.Name = "lblClaveDepto"
        Me.lblClaveDepto.Size = New System.Drawing.Size(56, 16)
        Me.lblClaveDepto.TabIndex = 9
        Me.lblClaveDepto.Text = "Label29"
        '
        'lblClaveCompania
        '
        Me.lblClaveCompania.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveCompania.Location = New System.Drawing.Point(120, 75)
        Me.lblClaveCompania.Name = "lblClaveCompania"
        Me.lblClaveCompania.Size = New System.Drawing.Size(56, 16)
        Me.lblClaveCompania.TabIndex = 6
        Me.lblClaveCompania.Text = "Label28"
        '
        'dtpFechaIngreso
        '
        Me.dtpFechaIngreso.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaIngreso.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaIngreso.Location = New System.Drawing.Point(96, 199)
        Me.dtpFechaIngreso.Name = "dtpFechaIngreso"
        Me.dtpFechaIngreso.Size = New System.Drawing.Size(96, 20)
        Me.dtpFechaIngreso.TabIndex = 17
        '
        'lblFactor
        '
        Me.lblFactor.AutoSize = True
        Me.lblFactor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFactor.Location = New System.Drawing.Point(654, 164)
        Me.lblFactor.Name = "lblFactor"
        Me.lblFactor.Size = New System.Drawing.Size(57, 16)
        Me.lblFactor.TabIndex = 61
        Me.lblFactor.Text = "FactorInt"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(653, 144)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(61, 14)
        Me.Label25.TabIndex = 60
        Me.Label25.Text = "Factor Int."
        '
        'lblTotalDias
        '
        Me.lblTotalDias.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTotalDias.Location = New System.Drawing.Point(704, 203)
        Me.lblTotalDias.Name = "lblTotalDias"
        Me.lblTotalDias.Size = New System.Drawing.Size(48, 16)
        Me.lblTotalDias.TabIndex = 59
        Me.lblTotalDias.Text = "99999"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(648, 203)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(48, 14)
        Me.Label24.TabIndex = 58
        Me.Label24.Text = "T. Dias :"
        '
        'lblPorcentajePrima
        '
        Me.lblPorcentajePrima.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPorcentajePrima.Location = New System.Drawing.Point(583, 163)
        Me.lblPorcentajePrima.Name = "lblPorcentajePrima"
        Me.lblPorcentajePrima.Size = New System.Drawing.Size(57, 16)
        Me.lblPorcentajePrima.TabIndex = 56
        Me.lblPorcentajePrima.Text = "99"
        Me.lblPorcentajePrima.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblDiasVacaciones
        '
        Me.lblDiasVacaciones.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDiasVacaciones.Location = New System.Drawing.Point(506, 163)
        Me.lblDiasVacaciones.Name = "lblDiasVacaciones"
        Me.lblDiasVacaciones.Size = New System.Drawing.Size(57, 16)
        Me.lblDiasVacaciones.TabIndex = 55
        Me.lblDiasVacaciones.Text = "99"
        Me.lblDiasVacaciones.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblDiasAguinaldo
        '
        Me.lblDiasAguinaldo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDiasAguinaldo.Location = New System.Drawing.Point(427, 163)
        Me.lblDiasAguinaldo.Name = "lblDiasAguinaldo"
        Me.lblDiasAguinaldo.Size = New System.Drawing.Size(57, 16)
        Me.lblDiasAguinaldo.TabIndex = 54
        Me.lblDiasAguinaldo.Text = "99"
        Me.lblDiasAguinaldo.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(580, 146)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(64, 14)
        Me.Label21.TabIndex = 53
        Me.Label21.Text = "Prima Vac."
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(500, 146)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(69, 14)
        Me.Label19.TabIndex = 52
        Me.Label19.Text = "Vacaciones"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(427, 146)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(62, 14)
        Me.Label17.TabIndex = 51
        Me.Label17.Text = "Aguinaldo"
        '
        'lblNombreIntegracion
        '
        Me.lblNombreIntegracion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreIntegracion.Location = New System.Drawing.Point(184, 164)
        Me.lblNombreIntegracion.Name = "lblNombreIntegracion"
        Me.lblNombreIntegracion.Size = New System.Drawing.Size(224, 16)
        Me.lblNombreIntegracion.TabIndex = 50
        Me.lblNombreIntegracion.Text = "Nombre_Integracion"
        '
        'lblClaveIntegracion
        '
        Me.lblClaveIntegracion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveIntegracion.Location = New System.Drawing.Point(120, 164)
        Me.lblClaveIntegracion.Name = "lblClaveIntegracion"
        Me.lblClaveIntegracion.Size = New System.Drawing.Size(56, 16)
        Me.lblClaveIntegracion.TabIndex = 49
        Me.lblClaveIntegracion.Text = "Label30"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(16, 164)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(75, 14)
        Me.Label16.TabIndex = 48
        Me.Label16.Text = "Integración :"
        '
        'picFoto
        '
        Me.picFoto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picFoto.Location = New System.Drawing.Point(664, 40)
        Me.picFoto.Name = "picFoto"
        Me.picFoto.Size = New System.Drawing.Size(80, 88)
        Me.picFoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFoto.TabIndex = 47
        Me.picFoto.TabStop = False
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(672, 16)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(62, 14)
        Me.Label15.TabIndex = 46
        Me.Label15.Text = "Fotografía"
        '
        'lblNombreTrabajador
        '
        Me.lblNombreTrabajador.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreTrabajador.Location = New System.Drawing.Point(184, 45)
        Me.lblNombreTrabajador.Name = "lblNombreTrabajador"
        Me.lblNombreTrabajador.Size = New System.Drawing.Size(224, 16)
        Me.lblNombreTrabajador.TabIndex = 3
        Me.lblNombreTrabajador.Text = "Nombre_Trabajador"
        '
        'lblClavePuesto
        '
        Me.lblClavePuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClavePuesto.Location = New System.Drawing.Point(120, 135)
        Me.lblClavePuesto.Name = "lblClavePuesto"
        Me.lblClavePuesto.Size = New System.Drawing.Size(56, 16)
        Me.lblClavePuesto.TabIndex = 13
        Me.lblClavePuesto.Text = "Label30"
        '
        'lblISPT
        '
        Me.lblISPT.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblISPT.Location = New System.Drawing.Point(536, 122)
        Me.lblISPT.Name = "lblISPT"
        Me.lblISPT.Size = New System.Drawing.Size(88, 16)
        Me.lblISPT.TabIndex = 16
        Me.lblISPT.Text = "Label27"
        Me.lblISPT.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblRFC
        '
        Me.lblRFC.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRFC.Location = New System.Drawing.Point(536, 62)
        Me.lblRFC.Name = "lblRFC"
        Me.lblRFC.Size = New System.Drawing.Size(112, 16)
        Me.lblRFC.TabIndex = 5
        Me.lblRFC.Text = "Label26"
        '
        'lblPercepcion
        '
        Me.lblPercepcion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPercepcion.Location = New System.Drawing.Point(536, 101)
        Me.lblPercepcion.Name = "lblPercepcion"
        Me.lblPercepcion.Size = New System.Drawing.Size(88, 16)
        Me.lblPercepcion.TabIndex = 12
        Me.lblPercepcion.Text = "Label25"
        Me.lblPercepcion.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSueldoDiario
        '
        Me.lblSueldoDiario.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSueldoDiario.Location = New System.Drawing.Point(536, 81)
        Me.lblSueldoDiario.Name = "lblSueldoDiario"
        Me.lblSueldoDiario.Size = New System.Drawing.Size(88, 16)
        Me.lblSueldoDiario.TabIndex = 8
        Me.lblSueldoDiario.Text = "Label24"
        Me.lblSueldoDiario.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'dtpFiniquito
        '
        Me.dtpFiniquito.CustomFormat = "dd/MM/yyyy"
        Me.dtpFiniquito.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFiniquito.Location = New System.Drawing.Point(643, 296)
        Me.dtpFiniquito.Name = "dtpFiniquito"
        Me.dtpFiniquito.Size = New System.Drawing.Size(96, 20)
        Me.dtpFiniquito.TabIndex = 28
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(539, 298)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(98, 14)
        Me.Label23.TabIndex = 44
        Me.Label23.Text = "Fecha Aplicacion"
        '
        'txtCheque
        '
        Me.txtCheque.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCheque.Location = New System.Drawing.Point(632, 233)
        Me.txtCheque.MaxLength = 15
        Me.txtCheque.Name = "txtCheque"
        Me.txtCheque.Size = New System.Drawing.Size(120, 20)
        Me.txtCheque.TabIndex = 27
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(558, 236)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(70, 14)
        Me.Label22.TabIndex = 42
        Me.Label22.Text = "No. Cheque"
        '
        'chkConsideraNomina
        '
        Me.chkConsideraNomina.Location = New System.Drawing.Point(17, 259)
        Me.chkConsideraNomina.Name = "chkConsideraNomina"
        Me.chkConsideraNomina.Size = New System.Drawing.Size(160, 15)
        Me.chkConsideraNomina.TabIndex = 26
        Me.chkConsideraNomina.Text = "Considerar su nomina"
        '
        'txtClaveCausa
        '
        Me.txtClaveCausa.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveCausa.Location = New System.Drawing.Point(483, 232)
        Me.txtClaveCausa.MaxLength = 6
        Me.txtClaveCausa.Name = "txtClaveCausa"
        Me.txtClaveCausa.Size = New System.Drawing.Size(56, 20)
        Me.txtClaveCausa.TabIndex = 24
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(430, 236)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(41, 14)
        Me.Label20.TabIndex = 37
        Me.Label20.Text = "Causa"
        '
        'lblNombreFiniquito
        '
        Me.lblNombreFiniquito.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreFiniquito.Location = New System.Drawing.Point(175, 235)
        Me.lblNombreFiniquito.Name = "lblNombreFiniquito"
        Me.lblNombreFiniquito.Size = New System.Drawing.Size(240, 16)
        Me.lblNombreFiniquito.TabIndex = 23
        Me.lblNombreFiniquito.Text = "Label19"
        '
        'txtClaveFiniquito
        '
        Me.txtClaveFiniquito.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveFiniquito.Location = New System.Drawing.Point(103, 232)
        Me.txtClaveFiniquito.MaxLength = 6
        Me.txtClaveFiniquito.Name = "txtClaveFiniquito"
        Me.txtClaveFiniquito.Size = New System.Drawing.Size(64, 20)
        Me.txtClaveFiniquito.TabIndex = 22
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(16, 235)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(81, 14)
        Me.Label18.TabIndex = 34
        Me.Label18.Text = "Tipo Finiquito"
        '
        'lblDias
        '
        Me.lblDias.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDias.Location = New System.Drawing.Point(608, 203)
        Me.lblDias.Name = "lblDias"
        Me.lblDias.Size = New System.Drawing.Size(24, 16)
        Me.lblDias.TabIndex = 21
        Me.lblDias.Text = "99"
        '
        'lblMeses
        '
        Me.lblMeses.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMeses.Location = New System.Drawing.Point(528, 203)
        Me.lblMeses.Name = "lblMeses"
        Me.lblMeses.Size = New System.Drawing.Size(24, 16)
        Me.lblMeses.TabIndex = 20
        Me.lblMeses.Text = "99"
        '
        'lblAnios
        '
        Me.lblAnios.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAnios.Location = New System.Drawing.Point(432, 203)
        Me.lblAnios.Name = "lblAnios"
        Me.lblAnios.Size = New System.Drawing.Size(24, 16)
        Me.lblAnios.TabIndex = 19
        Me.lblAnios.Text = "99"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(568, 203)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(36, 14)
        Me.Label14.TabIndex = 30
        Me.Label14.Text = "Dias :"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(472, 203)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(51, 14)
        Me.Label13.TabIndex = 29
        Me.Label13.Text = "Meses :"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(384, 203)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(42, 14)
        Me.Label12.TabIndex = 28
        Me.Label12.Text = "Años :"
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Location = New System.Drawing.Point(16, 224)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(737, 4)
        Me.Panel4.TabIndex = 27
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Location = New System.Drawing.Point(16, 192)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(736, 4)
        Me.Panel3.TabIndex = 26
        '
        'dtpFechaBaja
        '
        Me.dtpFechaBaja.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaBaja.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaBaja.Location = New System.Drawing.Point(264, 199)
        Me.dtpFechaBaja.Name = "dtpFechaBaja"
        Me.dtpFechaBaja.Size = New System.Drawing.Size(96, 20)
        Me.dtpFechaBaja.TabIndex = 18
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(208, 203)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(46, 14)
        Me.Label11.TabIndex = 24
        Me.Label11.Text = "F. Baja :"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(16, 203)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(67, 14)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "F. Ingreso :"
        '
        'lblNombrePuesto
        '
        Me.lblNombrePuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombrePuesto.Location = New System.Drawing.Point(184, 135)
        Me.lblNombrePuesto.Name = "lblNombrePuesto"
        Me.lblNombrePuesto.Size = New System.Drawing.Size(224, 16)
        Me.lblNombrePuesto.TabIndex = 14
        Me.lblNombrePuesto.Text = "Nombre_Puesto"
        '
        'lblNombreDepto
        '
        Me.lblNombreDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreDepto.Location = New System.Drawing.Point(184, 106)
        Me.lblNombreDepto.Name = "lblNombreDepto"
        Me.lblNombreDepto.Size = New System.Drawing.Size(224, 16)
        Me.lblNombreDepto.TabIndex = 10
        Me.lblNombreDepto.Text = "Nombre_Departamento"
        '
        'lblNombreCompania
        '
        Me.lblNombreCompania.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreCompania.Location = New System.Drawing.Point(184, 75)
        Me.lblNombreCompania.Name = "lblNombreCompania"
        Me.lblNombreCompania.Size = New System.Drawing.Size(224, 16)
        Me.lblNombreCompania.TabIndex = 7
        Me.lblNombreCompania.Text = "Nombre_Compania"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(16, 135)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(52, 14)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "Puesto :"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(424, 122)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(85, 14)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "ISPT del mes :"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(424, 101)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(103, 14)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Percepción mes :"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 106)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(91, 14)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Departamento :"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(424, 81)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(57, 14)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "S. Diario :"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 75)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(68, 14)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Compañia :"
        '
        'txtClaveTrabajador
        '
        Me.txtClaveTrabajador.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveTrabajador.Location = New System.Drawing.Point(120, 42)
        Me.txtClaveTrabajador.MaxLength = 10
        Me.txtClaveTrabajador.Name = "txtClaveTrabajador"
        Me.txtClaveTrabajador.Size = New System.Drawing.Size(56, 20)
        Me.txtClaveTrabajador.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(424, 62)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 14)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "RFC :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(71, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Trabajador :"
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones1.Controls.Add(Me.btnImprimir1)
        Me.pnlBotones1.Controls.Add(Me.btnSalir)
        Me.pnlBotones1.Controls.Add(Me.btnGrabar)
        Me.pnlBotones1.Controls.Add(Me.btnCalcularFiniquito)
        Me.pnlBotones1.Location = New System.Drawing.Point(352, 416)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(424, 48)
        Me.pnlBotones1.TabIndex = 12
        '
        'btnImprimir1
        '
        Me.btnImprimir1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnImprimir1.Image = CType(resources.GetObject("btnImprimir1.Image"), System.Drawing.Image)
        Me.btnImprimir1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImprimir1.Location = New System.Drawing.Point(216, 8)
        Me.btnImprimir1.Name = "btnImprimir1"
        Me.btnImprimir1.Size = New System.Drawing.Size(96, 32)
        Me.btnImprimir1.TabIndex = 15
        Me.btnImprimir1.Text = "       &Imprimir"
        '
        'btnSalir
        '
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(320, 8)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(96, 32)
        Me.btnSalir.TabIndex = 14
        Me.btnSalir.Text = "      &Cancelar"
        '
        'btnGrabar
        '
        Me.btnGrabar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGrabar.Image = CType(resources.GetObject("btnGrabar.Image"), System.Drawing.Image)
        Me.btnGrabar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGrabar.Location = New System.Drawing.Point(8, 8)
        Me.btnGrabar.Name = "btnGrabar"
        Me.btnGrabar.Size = New System.Drawing.Size(96, 32)
        Me.btnGrabar.TabIndex = 12
        Me.btnGrabar.Text = "       &Grabar"
        '
        'btnCalcularFiniquito
        '
        Me.btnCalcularFiniquito.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCalcularFiniquito.Image = CType(resources.GetObject("btnCalcularFiniquito.Image"), System.Drawing.Image)
        Me.btnCalcularFiniquito.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCalcularFiniquito.Location = New System.Drawing.Point(112, 8)
        Me.btnCalcularFiniquito.Name = "btnCalcularFiniquito"
        Me.btnCalcularFiniquito.Size = New System.Drawing.Size(96, 32)
        Me.btnCalcularFiniquito.TabIndex = 13
        Me.btnCalcularFiniquito.Text = "      Calcular"
        '
        'tabControl
        '
        Me.tabControl.Controls.Add(Me.tpDatos)
        Me.tabControl.Controls.Add(Me.tpPago)
        Me.tabControl.Controls.Add(Me.tpMovimientos)
        Me.tabControl.Controls.Add(Me.tpAusentismos)
        Me.tabControl.Controls.Add(Me.tpSaldos)
        Me.tabControl.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabControl.Location = New System.Drawing.Point(8, 48)
        Me.tabControl.Name = "tabControl"
        Me.tabControl.SelectedIndex = 0
        Me.tabControl.Size = New System.Drawing.Size(768, 360)
        Me.tabControl.TabIndex = 0
        '
        'tpDatos
        '
        Me.tpDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpDatos.Controls.Add(Me.Panel2)
        Me.tpDatos.Location = New System.Drawing.Point(4, 23)
        Me.tpDatos.Name = "tpDatos"
        Me.tpDatos.Size = New System.Drawing.Size(760, 333)
        Me.tpDatos.TabIndex = 0
        Me.tpDatos.Text = "      Datos      "
        '
        'tpPago
        '
        Me.tpPago.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpPago.Controls.Add(Me.pnlExcel)
        Me.tpPago.Controls.Add(Me.pnlConceptos)
        Me.tpPago.Controls.Add(Me.dgDatos)
        Me.tpPago.Location = New System.Drawing.Point(4, 23)
        Me.tpPago.Name = "tpPago"
        Me.tpPago.Size = New System.Drawing.Size(760, 333)
        Me.tpPago.TabIndex = 1
        Me.tpPago.Text = "      Cálculo      "
        '
        'pnlExcel
        '
        Me.pnlExcel.Controls.Add(Me.btnExcel)
        Me.pnlExcel.Location = New System.Drawing.Point(589, 291)
        Me.pnlExcel.Name = "pnlExcel"
        Me.pnlExcel.Size = New System.Drawing.Size(160, 37)
        Me.pnlExcel.TabIndex = 27
        '
        'btnExcel
        '
        Me.btnExcel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExcel.Image = CType(resources.GetObject("btnExcel.Image"), System.Drawing.Image)
        Me.btnExcel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExcel.Location = New System.Drawing.Point(6, 3)
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(150, 31)
        Me.btnExcel.TabIndex = 28
        Me.btnExcel.Text = "Exportar Excel"
        Me.btnExcel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlConceptos
        '
        Me.pnlConceptos.Controls.Add(Me.Button1)
        Me.pnlConceptos.Controls.Add(Me.btnAgregarConcepto)
        Me.pnlConceptos.Controls.Add(Me.btnEliminarConcepto)
        Me.pnlConceptos.Location = New System.Drawing.Point(275, 291)
        Me.pnlConceptos.Name = "pnlConceptos"
        Me.pnlConceptos.Size = New System.Drawing.Size(472, 37)
        Me.pnlConceptos.TabIndex = 26
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button1.Location = New System.Drawing.Point(11, 3)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(150, 31)
        Me.Button1.TabIndex = 28
        Me.Button1.Text = "Exportar Excel"
        Me.Button1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnAgregarConcepto
        '
        Me.btnAgregarConcepto.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAgregarConcepto.Image = CType(resources.GetObject("btnAgregarConcepto.Image"), System.Drawing.Image)
        Me.btnAgregarConcepto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAgregarConcepto.Location = New System.Drawing.Point(164, 3)
        Me.btnAgregarConcepto.Name = "btnAgregarConcepto"
        Me.btnAgregarConcepto.Size = New System.Drawing.Size(150, 31)
        Me.btnAgregarConcepto.TabIndex = 24
        Me.btnAgregarConcepto.Text = "&Agregar Concepto"
        Me.btnAgregarConcepto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnEliminarConcepto
        '
        Me.btnEliminarConcepto.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEliminarConcepto.Image = CType(resources.GetObject("btnEliminarConcepto.Image"), System.Drawing.Image)
        Me.btnEliminarConcepto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEliminarConcepto.Location = New System.Drawing.Point(317, 3)
        Me.btnEliminarConcepto.Name = "btnEliminarConcepto"
        Me.btnEliminarConcepto.Size = New System.Drawing.Size(150, 31)
        Me.btnEliminarConcepto.TabIndex = 25
        Me.btnEliminarConcepto.Text = "Eliminar Concepto"
        Me.btnEliminarConcepto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dgDatos
        '
        Me.dgDatos.AllowSorting = False
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(8, 8)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.ReadOnly = True
        Me.dgDatos.Size = New System.Drawing.Size(744, 280)
        Me.dgDatos.TabIndex = 23
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.dgDatos
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'tpMovimientos
        '
        Me.tpMovimientos.Location = New System.Drawing.Point(4, 23)
        Me.tpMovimientos.Name = "tpMovimientos"
        Me.tpMovimientos.Size = New System.Drawing.Size(760, 333)
        Me.tpMovimientos.TabIndex = 2
        Me.tpMovimientos.Text = "     Movimientos     "
        '
        'tpAusentismos
        '
        Me.tpAusentismos.Location = New System.Drawing.Point(4, 23)
        Me.tpAusentismos.Name = "tpAusentismos"
        Me.tpAusentismos.Size = New System.Drawing.Size(760, 333)
        Me.tpAusentismos.TabIndex = 3
        Me.tpAusentismos.Text = "     Ausentismos     "
        '
        'tpSaldos
        '
        Me.tpSaldos.BackColor = System.Drawing.SystemColors.Control
        Me.tpSaldos.Controls.Add(Me.dgSaldos)
        Me.tpSaldos.Location = New System.Drawing.Point(4, 23)
        Me.tpSaldos.Name = "tpSaldos"
        Me.tpSaldos.Size = New System.Drawing.Size(760, 333)
        Me.tpSaldos.TabIndex = 4
        Me.tpSaldos.Text = "Saldos"
        '
        'dgSaldos
        '
        Me.dgSaldos.AllowSorting = False
        Me.dgSaldos.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgSaldos.CaptionVisible = False
        Me.dgSaldos.DataMember = ""
        Me.dgSaldos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgSaldos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgSaldos.Location = New System.Drawing.Point(2, 2)
        Me.dgSaldos.Name = "dgSaldos"
        Me.dgSaldos.ReadOnly = True
        Me.dgSaldos.Size = New System.Drawing.Size(756, 329)
        Me.dgSaldos.TabIndex = 3
        Me.dgSaldos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle2})
        '
        'DataGridTableStyle2
        '
        Me.DataGridTableStyle2.DataGrid = Me.dgSaldos
        Me.DataGridTableStyle2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle2.RowHeadersVisible = False
        '
        'pnlBotonesConsulta
        '
        Me.pnlBotonesConsulta.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotonesConsulta.Controls.Add(Me.btnImprimir2)
        Me.pnlBotonesConsulta.Controls.Add(Me.btnCancelar2)
        Me.pnlBotonesConsulta.Location = New System.Drawing.Point(561, 416)
        Me.pnlBotonesConsulta.Name = "pnlBotonesConsulta"
        Me.pnlBotonesConsulta.Size = New System.Drawing.Size(211, 48)
        Me.pnlBotonesConsulta.TabIndex = 13
        '
        'btnImprimir2
        '
        Me.btnImprimir2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnImprimir2.Image = CType(resources.GetObject("btnImprimir2.Image"), System.Drawing.Image)
        Me.btnImprimir2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImprimir2.Location = New System.Drawing.Point(5, 8)
        Me.btnImprimir2.Name = "btnImprimir2"
        Me.btnImprimir2.Size = New System.Drawing.Size(96, 32)
        Me.btnImprimir2.TabIndex = 1
        Me.btnImprimir2.Text = "       &Imprimir"
        '
        'btnCancelar2
        '
        Me.btnCancelar2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar2.Image = CType(resources.GetObject("btnCancelar2.Image"), System.Drawing.Image)
        Me.btnCancelar2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar2.Location = New System.Drawing.Point(109, 8)
        Me.btnCancelar2.Name = "btnCancelar2"
        Me.btnCancelar2.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar2.TabIndex = 0
        Me.btnCancelar2.Text = "      &Cancelar"
        '
        'pnlBotonesCierre
        '
        Me.pnlBotonesCierre.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotonesCierre.Controls.Add(Me.btnCancelar3)
        Me.pnlBotonesCierre.Controls.Add(Me.btnCerrarFiniquito)
        Me.pnlBotonesCierre.Location = New System.Drawing.Point(461, 416)
        Me.pnlBotonesCierre.Name = "pnlBotonesCierre"
        Me.pnlBotonesCierre.Size = New System.Drawing.Size(311, 48)
        Me.pnlBotonesCierre.TabIndex = 14
        Me.pnlBotonesCierre.Visible = False
        '
        'btnCancelar3
        '
        Me.btnCancelar3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar3.Image = CType(resources.GetObject("btnCancelar3.Image"), System.Drawing.Image)
        Me.btnCancelar3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar3.Location = New System.Drawing.Point(200, 8)
        Me.btnCancelar3.Name = "btnCancelar3"
        Me.btnCancelar3.Size = New System.Drawing.Size(104, 32)
        Me.btnCancelar3.TabIndex = 7
        Me.btnCancelar3.Text = "      &Cancelar"
        '
        'btnCerrarFiniquito
        '
        Me.btnCerrarFiniquito.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCerrarFiniquito.Image = CType(resources.GetObject("btnCerrarFiniquito.Image"), System.Drawing.Image)
        Me.btnCerrarFiniquito.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCerrarFiniquito.Location = New System.Drawing.Point(7, 9)
        Me.btnCerrarFiniquito.Name = "btnCerrarFiniquito"
        Me.btnCerrarFiniquito.Size = New System.Drawing.Size(184, 33)
        Me.btnCerrarFiniquito.TabIndex = 6
        Me.btnCerrarFiniquito.Text = "&Acumular Finiquito"
        '
        'Label26
        '
        Me.Label26.AllowDrop = True
        Me.Label26.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.ForeColor = System.Drawing.Color.Red
        Me.Label26.Location = New System.Drawing.Point(16, 424)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(288, 32)
        Me.Label26.TabIndex = 15
        Me.Label26.Text = "Por cambios en conceptos, el finiquito requiere calcularse nuevamente"
        '
        'NC620010_01
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(783, 494)
        Me.Controls.Add(Me.Label26)
        Me.Controls.Add(Me.pnlBotones1)
        Me.Controls.Add(Me.tabControl)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlBotonesConsulta)
        Me.Controls.Add(Me.pnlBotonesCierre)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC620010_01"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "NC620010_01"
        Me.Panel1.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        CType(Me.picFoto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones1.ResumeLayout(False)
        Me.tabControl.ResumeLayout(False)
        Me.tpDatos.ResumeLayout(False)
        Me.tpPago.ResumeLayout(False)
        Me.pnlExcel.ResumeLayout(False)
        Me.pnlConceptos.ResumeLayout(False)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpSaldos.ResumeLayout(False)
        CType(Me.dgSaldos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotonesConsulta.ResumeLayout(False)
        Me.pnlBotonesCierre.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
End Namespace
