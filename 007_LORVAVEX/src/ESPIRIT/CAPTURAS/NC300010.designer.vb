Namespace ESPIRIT.CAPTURAS
Partial Class NC300010
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC300010))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblFechaIngreso = New System.Windows.Forms.Label()
        Me.lblFechaAlta = New System.Windows.Forms.Label()
        Me.lblNombre = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.picEstatusInactivo = New System.Windows.Forms.PictureBox()
        Me.lblDescPuesto = New System.Windows.Forms.Label()
        Me.lblDescDepto = New System.Windows.Forms.Label()
        Me.lblDescSucursal = New System.Windows.Forms.Label()
        Me.lblDescCompania = New System.Windows.Forms.Label()
        Me.lblClavePuesto = New System.Windows.Forms.Label()
        Me.lblClaveDepto = New System.Windows.Forms.Label()
        Me.lblClaveSucursal = New System.Windows.Forms.Label()
        Me.lblClaveCompania = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.picFoto = New System.Windows.Forms.PictureBox()
        Me.txtClave = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tapAcumulados = New System.Windows.Forms.TabControl()
        Me.tpAnual = New System.Windows.Forms.TabPage()
        Me.dgAnual = New System.Windows.Forms.DataGrid()
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle()
        Me.txtEditarFiniquito = New System.Windows.Forms.TextBox()
        Me.txtEditarPTU = New System.Windows.Forms.TextBox()
        Me.txtEditarAguinaldo = New System.Windows.Forms.TextBox()
        Me.txtEditarAnual = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtEditarConcepto = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtEditarClave = New System.Windows.Forms.TextBox()
        Me.lblEditarClave = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.pnlBotones1 = New System.Windows.Forms.Panel()
        Me.btnAgregar = New System.Windows.Forms.Button()
        Me.btnBorrarAnual = New System.Windows.Forms.Button()
        Me.btnEditarAnual = New System.Windows.Forms.Button()
        Me.pnlBotones2 = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnGrabar = New System.Windows.Forms.Button()
        Me.tpBimestral = New System.Windows.Forms.TabPage()
        Me.dgBimestral = New System.Windows.Forms.DataGrid()
        Me.DataGridTableStyle2 = New System.Windows.Forms.DataGridTableStyle()
        Me.txtBimestre6 = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtBimestre5 = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtBimestre4 = New System.Windows.Forms.TextBox()
        Me.txtBimestre3 = New System.Windows.Forms.TextBox()
        Me.txtBimestre2 = New System.Windows.Forms.TextBox()
        Me.txtBimestre1 = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtConceptoBimestre = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtClaveBimestre = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.pnlbotonesB1 = New System.Windows.Forms.Panel()
        Me.btnAgregarBimestral = New System.Windows.Forms.Button()
        Me.btnBorrarBimiestral = New System.Windows.Forms.Button()
        Me.btnEditarBimestral = New System.Windows.Forms.Button()
        Me.pnlbotonesB2 = New System.Windows.Forms.Panel()
        Me.btnCancelarBimestral = New System.Windows.Forms.Button()
        Me.btnAceptarBimestral = New System.Windows.Forms.Button()
        Me.tpMensual = New System.Windows.Forms.TabPage()
        Me.dgMensual = New System.Windows.Forms.DataGrid()
        Me.DataGridTableStyle3 = New System.Windows.Forms.DataGridTableStyle()
        Me.txtDiciembre = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.txtJunio = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.txtNoviembre = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.txtMayo = New System.Windows.Forms.TextBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.txtOctubre = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.txtJulio = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.txtAbril = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtSeptiembre = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txtMarzo = New System.Windows.Forms.TextBox()
        Me.txtAgosto = New System.Windows.Forms.TextBox()
        Me.txtFebrero = New System.Windows.Forms.TextBox()
        Me.txtEnero = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.txtConceptoMensual = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtClaveMensual = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.pnlbotonesM1 = New System.Windows.Forms.Panel()
        Me.btnAgregarMensual = New System.Windows.Forms.Button()
        Me.btnBorrarMensual = New System.Windows.Forms.Button()
        Me.btnEditarMensual = New System.Windows.Forms.Button()
        Me.pnlbotonesM2 = New System.Windows.Forms.Panel()
        Me.btnCancelarMensual = New System.Windows.Forms.Button()
        Me.btnGrabarMensual = New System.Windows.Forms.Button()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnImprimir = New System.Windows.Forms.Button()
        Me.btnExportar = New System.Windows.Forms.Button()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.cmbOperacion = New System.Windows.Forms.ComboBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.txtAnio = New System.Windows.Forms.TextBox()
        Me.lblAnio = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        CType(Me.picEstatusInactivo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFoto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.tapAcumulados.SuspendLayout()
        Me.tpAnual.SuspendLayout()
        CType(Me.dgAnual, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones1.SuspendLayout()
        Me.pnlBotones2.SuspendLayout()
        Me.tpBimestral.SuspendLayout()
        CType(Me.dgBimestral, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlbotonesB1.SuspendLayout()
        Me.pnlbotonesB2.SuspendLayout()
        Me.tpMensual.SuspendLayout()
        CType(Me.dgMensual, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlbotonesM1.SuspendLayout()
        Me.pnlbotonesM2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        'Panel1
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblFechaIngreso)
        Me.Panel1.Controls.Add(Me.lblFechaAlta)
        Me.Panel1.Controls.Add(Me.lblNombre)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.picEstatusInactivo)
        Me.Panel1.Controls.Add(Me.lblDescPuesto)
        Me.Panel1.Controls.Add(Me.lblDescDepto)
        Me.Panel1.Controls.Add(Me.lblDescSucursal)
        Me.Panel1.Controls.Add(Me.lblDescCompania)
        Me.Panel1.Controls.Add(Me.lblClavePuesto)
        Me.Panel1.Controls.Add(Me.lblClaveDepto)
        Me.Panel1.Controls.Add(Me.lblClaveSucursal)
        Me.Panel1.Controls.Add(Me.lblClaveCompania)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.picFoto)
        Me.Panel1.Controls.Add(Me.txtClave)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Location = New System.Drawing.Point(8, 96)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(944, 120)
        Me.Panel1.TabIndex = 3
        'lblFechaIngreso
        Me.lblFechaIngreso.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFechaIngreso.Location = New System.Drawing.Point(136, 88)
        Me.lblFechaIngreso.Name = "lblFechaIngreso"
        Me.lblFechaIngreso.Size = New System.Drawing.Size(88, 16)
        Me.lblFechaIngreso.TabIndex = 24
        Me.lblFechaIngreso.TextAlign = System.Drawing.ContentAlignment.TopCenter
        'lblFechaAlta
        Me.lblFechaAlta.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFechaAlta.Location = New System.Drawing.Point(136, 64)
        Me.lblFechaAlta.Name = "lblFechaAlta"
        Me.lblFechaAlta.Size = New System.Drawing.Size(88, 16)
        Me.lblFechaAlta.TabIndex = 23
        Me.lblFechaAlta.TextAlign = System.Drawing.ContentAlignment.TopCenter
        'lblNombre
        Me.lblNombre.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombre.Location = New System.Drawing.Point(136, 40)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(272, 16)
        Me.lblNombre.TabIndex = 22
        'Label5
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 88)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(81, 14)
        Me.Label5.TabIndex = 21
        Me.Label5.Text = "F. Reingreso :"
        'Label4
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 64)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(69, 14)
        Me.Label4.TabIndex = 20
        Me.Label4.Text = "Fecha Alta :"
        'picEstatusInactivo
        Me.picEstatusInactivo.Image = CType(resources.GetObject("picEstatusInactivo.Image"), System.Drawing.Image)
        Me.picEstatusInactivo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picEstatusInactivo.Location = New System.Drawing.Point(216, 16)
        Me.picEstatusInactivo.Name = "picEstatusInactivo"
        Me.picEstatusInactivo.Size = New System.Drawing.Size(16, 16)
        Me.picEstatusInactivo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picEstatusInactivo.TabIndex = 19
        Me.picEstatusInactivo.TabStop = False
        Me.picEstatusInactivo.Visible = False
        'lblDescPuesto
        Me.lblDescPuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescPuesto.Location = New System.Drawing.Point(584, 88)
        Me.lblDescPuesto.Name = "lblDescPuesto"
        Me.lblDescPuesto.Size = New System.Drawing.Size(216, 16)
        Me.lblDescPuesto.TabIndex = 18
        'lblDescDepto
        Me.lblDescDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescDepto.Location = New System.Drawing.Point(584, 64)
        Me.lblDescDepto.Name = "lblDescDepto"
        Me.lblDescDepto.Size = New System.Drawing.Size(216, 16)
        Me.lblDescDepto.TabIndex = 17
        'lblDescSucursal
        Me.lblDescSucursal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescSucursal.Location = New System.Drawing.Point(584, 40)
        Me.lblDescSucursal.Name = "lblDescSucursal"
        Me.lblDescSucursal.Size = New System.Drawing.Size(216, 16)
        Me.lblDescSucursal.TabIndex = 16
        'lblDescCompania
        Me.lblDescCompania.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescCompania.Location = New System.Drawing.Point(584, 16)
        Me.lblDescCompania.Name = "lblDescCompania"
        Me.lblDescCompania.Size = New System.Drawing.Size(216, 16)
        Me.lblDescCompania.TabIndex = 15
        'lblClavePuesto
        Me.lblClavePuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClavePuesto.Location = New System.Drawing.Point(536, 88)
        Me.lblClavePuesto.Name = "lblClavePuesto"
        Me.lblClavePuesto.Size = New System.Drawing.Size(40, 16)
        Me.lblClavePuesto.TabIndex = 14
        'lblClaveDepto
        Me.lblClaveDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveDepto.Location = New System.Drawing.Point(536, 64)
        Me.lblClaveDepto.Name = "lblClaveDepto"
        Me.lblClaveDepto.Size = New System.Drawing.Size(40, 16)
        Me.lblClaveDepto.TabIndex = 13
        'lblClaveSucursal
        Me.lblClaveSucursal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveSucursal.Location = New System.Drawing.Point(536, 40)
        Me.lblClaveSucursal.Name = "lblClaveSucursal"
        Me.lblClaveSucursal.Size = New System.Drawing.Size(40, 16)
        Me.lblClaveSucursal.TabIndex = 12
        'lblClaveCompania
        Me.lblClaveCompania.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveCompania.Location = New System.Drawing.Point(536, 16)
        Me.lblClaveCompania.Name = "lblClaveCompania"
        Me.lblClaveCompania.Size = New System.Drawing.Size(40, 16)
        Me.lblClaveCompania.TabIndex = 11
        'Label9
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(432, 88)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(52, 14)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Puesto :"
        'Label8
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(432, 64)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(91, 14)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "Departamento :"
        'Label7
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(432, 40)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(61, 14)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Sucursal :"
        'Label6
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(432, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(68, 14)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "Compañia :"
        'picFoto
        Me.picFoto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picFoto.Location = New System.Drawing.Point(832, 8)
        Me.picFoto.Name = "picFoto"
        Me.picFoto.Size = New System.Drawing.Size(88, 96)
        Me.picFoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFoto.TabIndex = 6
        Me.picFoto.TabStop = False
        'txtClave
        Me.txtClave.Location = New System.Drawing.Point(136, 13)
        Me.txtClave.MaxLength = 8
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(72, 20)
        Me.txtClave.TabIndex = 4
        'Label3
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(57, 14)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Nombre :"
        'Label2
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Clave Trabajador :"
        'Panel2
        Me.Panel2.BackgroundImage = CType(resources.GetObject("Panel2.BackgroundImage"), System.Drawing.Image)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Location = New System.Drawing.Point(8, 8)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(944, 32)
        Me.Panel2.TabIndex = 3
        'Label1
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(942, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ACUMULADOS DE TRABAJADORES"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'tapAcumulados
        Me.tapAcumulados.Controls.Add(Me.tpAnual)
        Me.tapAcumulados.Controls.Add(Me.tpBimestral)
        Me.tapAcumulados.Controls.Add(Me.tpMensual)
        Me.tapAcumulados.Location = New System.Drawing.Point(8, 224)
        Me.tapAcumulados.Name = "tapAcumulados"
        Me.tapAcumulados.SelectedIndex = 0
        Me.tapAcumulados.Size = New System.Drawing.Size(944, 384)
        Me.tapAcumulados.TabIndex = 5
        'tpAnual
        Me.tpAnual.Controls.Add(Me.dgAnual)
        Me.tpAnual.Controls.Add(Me.txtEditarFiniquito)
        Me.tpAnual.Controls.Add(Me.txtEditarPTU)
        Me.tpAnual.Controls.Add(Me.txtEditarAguinaldo)
        Me.tpAnual.Controls.Add(Me.txtEditarAnual)
        Me.tpAnual.Controls.Add(Me.Label14)
        Me.tpAnual.Controls.Add(Me.Label12)
        Me.tpAnual.Controls.Add(Me.Label11)
        Me.tpAnual.Controls.Add(Me.txtEditarConcepto)
        Me.tpAnual.Controls.Add(Me.Label10)
        Me.tpAnual.Controls.Add(Me.txtEditarClave)
        Me.tpAnual.Controls.Add(Me.lblEditarClave)
        Me.tpAnual.Controls.Add(Me.Label13)
        Me.tpAnual.Controls.Add(Me.pnlBotones1)
        Me.tpAnual.Controls.Add(Me.pnlBotones2)
        Me.tpAnual.Location = New System.Drawing.Point(4, 23)
        Me.tpAnual.Name = "tpAnual"
        Me.tpAnual.Size = New System.Drawing.Size(936, 357)
        Me.tpAnual.TabIndex = 0
        Me.tpAnual.Text = "     Anual     "
        'dgAnual
        Me.dgAnual.CaptionVisible = False
        Me.dgAnual.DataMember = ""
        Me.dgAnual.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgAnual.Location = New System.Drawing.Point(0, 0)
        Me.dgAnual.Name = "dgAnual"
        Me.dgAnual.PreferredRowHeight = 14
        Me.dgAnual.Size = New System.Drawing.Size(896, 352)
        Me.dgAnual.TabIndex = 0
        Me.dgAnual.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        'DataGridTableStyle1
        Me.DataGridTableStyle1.DataGrid = Me.dgAnual
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle1.RowHeadersVisible = False
        'txtEditarFiniquito
        Me.txtEditarFiniquito.Location = New System.Drawing.Point(816, 328)
        Me.txtEditarFiniquito.Name = "txtEditarFiniquito"
        Me.txtEditarFiniquito.Size = New System.Drawing.Size(72, 20)
        Me.txtEditarFiniquito.TabIndex = 16
        'txtEditarPTU
        Me.txtEditarPTU.Location = New System.Drawing.Point(720, 328)
        Me.txtEditarPTU.Name = "txtEditarPTU"
        Me.txtEditarPTU.Size = New System.Drawing.Size(72, 20)
        Me.txtEditarPTU.TabIndex = 15
        'txtEditarAguinaldo
        Me.txtEditarAguinaldo.Location = New System.Drawing.Point(624, 328)
        Me.txtEditarAguinaldo.Name = "txtEditarAguinaldo"
        Me.txtEditarAguinaldo.Size = New System.Drawing.Size(72, 20)
        Me.txtEditarAguinaldo.TabIndex = 14
        'txtEditarAnual
        Me.txtEditarAnual.Location = New System.Drawing.Point(528, 328)
        Me.txtEditarAnual.Name = "txtEditarAnual"
        Me.txtEditarAnual.Size = New System.Drawing.Size(72, 20)
        Me.txtEditarAnual.TabIndex = 13
        'Label14
        Me.Label14.Location = New System.Drawing.Point(816, 304)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(72, 16)
        Me.Label14.TabIndex = 12
        Me.Label14.Text = "Finiquito"
        'Label12
        Me.Label12.Location = New System.Drawing.Point(624, 304)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(72, 16)
        Me.Label12.TabIndex = 11
        Me.Label12.Text = "Aguinaldo"
        'Label11
        Me.Label11.Location = New System.Drawing.Point(528, 304)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(72, 16)
        Me.Label11.TabIndex = 10
        Me.Label11.Text = "Anual"
        'txtEditarConcepto
        Me.txtEditarConcepto.Location = New System.Drawing.Point(96, 328)
        Me.txtEditarConcepto.Name = "txtEditarConcepto"
        Me.txtEditarConcepto.Size = New System.Drawing.Size(424, 20)
        Me.txtEditarConcepto.TabIndex = 9
        'Label10
        Me.Label10.Location = New System.Drawing.Point(96, 304)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(424, 16)
        Me.Label10.TabIndex = 8
        Me.Label10.Text = "Concepto"
        'txtEditarClave
        Me.txtEditarClave.Location = New System.Drawing.Point(16, 328)
        Me.txtEditarClave.Name = "txtEditarClave"
        Me.txtEditarClave.Size = New System.Drawing.Size(72, 20)
        Me.txtEditarClave.TabIndex = 7
        'lblEditarClave
        Me.lblEditarClave.Location = New System.Drawing.Point(16, 304)
        Me.lblEditarClave.Name = "lblEditarClave"
        Me.lblEditarClave.Size = New System.Drawing.Size(72, 16)
        Me.lblEditarClave.TabIndex = 6
        Me.lblEditarClave.Text = "Clave"
        'Label13
        Me.Label13.Location = New System.Drawing.Point(720, 304)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(72, 16)
        Me.Label13.TabIndex = 11
        Me.Label13.Text = "PTU"
        'pnlBotones1
        Me.pnlBotones1.Controls.Add(Me.btnAgregar)
        Me.pnlBotones1.Controls.Add(Me.btnBorrarAnual)
        Me.pnlBotones1.Controls.Add(Me.btnEditarAnual)
        Me.pnlBotones1.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlBotones1.Enabled = False
        Me.pnlBotones1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlBotones1.Location = New System.Drawing.Point(896, 0)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(40, 357)
        Me.pnlBotones1.TabIndex = 5
        'btnAgregar
        Me.btnAgregar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnAgregar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAgregar.Image = CType(resources.GetObject("btnAgregar.Image"), System.Drawing.Image)
        Me.btnAgregar.Location = New System.Drawing.Point(0, 80)
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Size = New System.Drawing.Size(40, 40)
        Me.btnAgregar.TabIndex = 3
        'btnBorrarAnual
        Me.btnBorrarAnual.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnBorrarAnual.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBorrarAnual.Image = CType(resources.GetObject("btnBorrarAnual.Image"), System.Drawing.Image)
        Me.btnBorrarAnual.Location = New System.Drawing.Point(0, 40)
        Me.btnBorrarAnual.Name = "btnBorrarAnual"
        Me.btnBorrarAnual.Size = New System.Drawing.Size(40, 40)
        Me.btnBorrarAnual.TabIndex = 2
        'btnEditarAnual
        Me.btnEditarAnual.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnEditarAnual.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditarAnual.Image = CType(resources.GetObject("btnEditarAnual.Image"), System.Drawing.Image)
        Me.btnEditarAnual.Location = New System.Drawing.Point(0, 0)
        Me.btnEditarAnual.Name = "btnEditarAnual"
        Me.btnEditarAnual.Size = New System.Drawing.Size(40, 40)
        Me.btnEditarAnual.TabIndex = 1
        'pnlBotones2
        Me.pnlBotones2.Controls.Add(Me.btnCancelar)
        Me.pnlBotones2.Controls.Add(Me.btnGrabar)
        Me.pnlBotones2.Enabled = False
        Me.pnlBotones2.Location = New System.Drawing.Point(896, 0)
        Me.pnlBotones2.Name = "pnlBotones2"
        Me.pnlBotones2.Size = New System.Drawing.Size(40, 232)
        Me.pnlBotones2.TabIndex = 4
        'btnCancelar
        Me.btnCancelar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.Location = New System.Drawing.Point(0, 40)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(40, 40)
        Me.btnCancelar.TabIndex = 1
        'btnGrabar
        Me.btnGrabar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnGrabar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGrabar.Image = CType(resources.GetObject("btnGrabar.Image"), System.Drawing.Image)
        Me.btnGrabar.Location = New System.Drawing.Point(0, 0)
        Me.btnGrabar.Name = "btnGrabar"
        Me.btnGrabar.Size = New System.Drawing.Size(40, 40)
        Me.btnGrabar.TabIndex = 0
        'tpBimestral
        Me.tpBimestral.Controls.Add(Me.dgBimestral)
        Me.tpBimestral.Controls.Add(Me.txtBimestre6)
        Me.tpBimestral.Controls.Add(Me.Label22)
        Me.tpBimestral.Controls.Add(Me.txtBimestre5)
        Me.tpBimestral.Controls.Add(Me.Label21)
        Me.tpBimestral.Controls.Add(Me.txtBimestre4)
        Me.tpBimestral.Controls.Add(Me.txtBimestre3)
        Me.tpBimestral.Controls.Add(Me.txtBimestre2)
        Me.tpBimestral.Controls.Add(Me.txtBimestre1)
        Me.tpBimestral.Controls.Add(Me.Label17)
        Me.tpBimestral.Controls.Add(Me.Label18)
        Me.tpBimestral.Controls.Add(Me.Label19)
        Me.tpBimestral.Controls.Add(Me.Label20)
        Me.tpBimestral.Controls.Add(Me.txtConceptoBimestre)
        Me.tpBimestral.Controls.Add(Me.Label15)
        Me.tpBimestral.Controls.Add(Me.txtClaveBimestre)
        Me.tpBimestral.Controls.Add(Me.Label16)
        Me.tpBimestral.Controls.Add(Me.pnlbotonesB1)
        Me.tpBimestral.Controls.Add(Me.pnlbotonesB2)
        Me.tpBimestral.Location = New System.Drawing.Point(4, 22)
        Me.tpBimestral.Name = "tpBimestral"
        Me.tpBimestral.Size = New System.Drawing.Size(936, 358)
        Me.tpBimestral.TabIndex = 1
        Me.tpBimestral.Text = "  Bimestral  "
        'dgBimestral
        Me.dgBimestral.CaptionVisible = False
        Me.dgBimestral.DataMember = ""
        Me.dgBimestral.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgBimestral.Location = New System.Drawing.Point(0, 0)
        Me.dgBimestral.Name = "dgBimestral"
        Me.dgBimestral.PreferredRowHeight = 14
        Me.dgBimestral.Size = New System.Drawing.Size(896, 352)
        Me.dgBimestral.TabIndex = 0
        Me.dgBimestral.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle2})
        'DataGridTableStyle2
        Me.DataGridTableStyle2.DataGrid = Me.dgBimestral
        Me.DataGridTableStyle2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle2.RowHeadersVisible = False
        'txtBimestre6
        Me.txtBimestre6.Location = New System.Drawing.Point(808, 328)
        Me.txtBimestre6.Name = "txtBimestre6"
        Me.txtBimestre6.Size = New System.Drawing.Size(64, 20)
        Me.txtBimestre6.TabIndex = 28
        'Label22
        Me.Label22.Location = New System.Drawing.Point(808, 304)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(72, 16)
        Me.Label22.TabIndex = 27
        Me.Label22.Text = "Bimestre6"
        'txtBimestre5
        Me.txtBimestre5.Location = New System.Drawing.Point(728, 328)
        Me.txtBimestre5.Name = "txtBimestre5"
        Me.txtBimestre5.Size = New System.Drawing.Size(64, 20)
        Me.txtBimestre5.TabIndex = 26
        'Label21
        Me.Label21.Location = New System.Drawing.Point(728, 304)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(72, 16)
        Me.Label21.TabIndex = 25
        Me.Label21.Text = "Bimestre5"
        'txtBimestre4
        Me.txtBimestre4.Location = New System.Drawing.Point(648, 328)
        Me.txtBimestre4.Name = "txtBimestre4"
        Me.txtBimestre4.Size = New System.Drawing.Size(64, 20)
        Me.txtBimestre4.TabIndex = 24
        'txtBimestre3
        Me.txtBimestre3.Location = New System.Drawing.Point(568, 328)
        Me.txtBimestre3.Name = "txtBimestre3"
        Me.txtBimestre3.Size = New System.Drawing.Size(64, 20)
        Me.txtBimestre3.TabIndex = 23
        'txtBimestre2
        Me.txtBimestre2.Location = New System.Drawing.Point(488, 328)
        Me.txtBimestre2.Name = "txtBimestre2"
        Me.txtBimestre2.Size = New System.Drawing.Size(64, 20)
        Me.txtBimestre2.TabIndex = 22
        'txtBimestre1
        Me.txtBimestre1.Location = New System.Drawing.Point(408, 328)
        Me.txtBimestre1.Name = "txtBimestre1"
        Me.txtBimestre1.Size = New System.Drawing.Size(64, 20)
        Me.txtBimestre1.TabIndex = 21
        'Label17
        Me.Label17.Location = New System.Drawing.Point(648, 304)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(72, 16)
        Me.Label17.TabIndex = 20
        Me.Label17.Text = "Bimestre4"
        'Label18
        Me.Label18.Location = New System.Drawing.Point(488, 304)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(72, 16)
        Me.Label18.TabIndex = 18
        Me.Label18.Text = "Bimestre2"
        'Label19
        Me.Label19.Location = New System.Drawing.Point(408, 304)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(72, 16)
        Me.Label19.TabIndex = 17
        Me.Label19.Text = "Bimestre1"
        'Label20
        Me.Label20.Location = New System.Drawing.Point(568, 304)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(72, 16)
        Me.Label20.TabIndex = 19
        Me.Label20.Text = "Bimestre3"
        'txtConceptoBimestre
        Me.txtConceptoBimestre.Location = New System.Drawing.Point(96, 328)
        Me.txtConceptoBimestre.Name = "txtConceptoBimestre"
        Me.txtConceptoBimestre.Size = New System.Drawing.Size(304, 20)
        Me.txtConceptoBimestre.TabIndex = 13
        'Label15
        Me.Label15.Location = New System.Drawing.Point(96, 304)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(312, 16)
        Me.Label15.TabIndex = 12
        Me.Label15.Text = "Concepto"
        'txtClaveBimestre
        Me.txtClaveBimestre.Location = New System.Drawing.Point(16, 328)
        Me.txtClaveBimestre.Name = "txtClaveBimestre"
        Me.txtClaveBimestre.Size = New System.Drawing.Size(72, 20)
        Me.txtClaveBimestre.TabIndex = 11
        'Label16
        Me.Label16.Location = New System.Drawing.Point(16, 304)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(72, 16)
        Me.Label16.TabIndex = 10
        Me.Label16.Text = "Clave"
        'pnlbotonesB1
        Me.pnlbotonesB1.Controls.Add(Me.btnAgregarBimestral)
        Me.pnlbotonesB1.Controls.Add(Me.btnBorrarBimiestral)
        Me.pnlbotonesB1.Controls.Add(Me.btnEditarBimestral)
        Me.pnlbotonesB1.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlbotonesB1.Enabled = False
        Me.pnlbotonesB1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlbotonesB1.Location = New System.Drawing.Point(896, 0)
        Me.pnlbotonesB1.Name = "pnlbotonesB1"
        Me.pnlbotonesB1.Size = New System.Drawing.Size(40, 358)
        Me.pnlbotonesB1.TabIndex = 6
        'btnAgregarBimestral
        Me.btnAgregarBimestral.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnAgregarBimestral.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAgregarBimestral.Image = CType(resources.GetObject("btnAgregarBimestral.Image"), System.Drawing.Image)
        Me.btnAgregarBimestral.Location = New System.Drawing.Point(0, 80)
        Me.btnAgregarBimestral.Name = "btnAgregarBimestral"
        Me.btnAgregarBimestral.Size = New System.Drawing.Size(40, 40)
        Me.btnAgregarBimestral.TabIndex = 3
        'btnBorrarBimiestral
        Me.btnBorrarBimiestral.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnBorrarBimiestral.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBorrarBimiestral.Image = CType(resources.GetObject("btnBorrarBimiestral.Image"), System.Drawing.Image)
        Me.btnBorrarBimiestral.Location = New System.Drawing.Point(0, 40)
        Me.btnBorrarBimiestral.Name = "btnBorrarBimiestral"
        Me.btnBorrarBimiestral.Size = New System.Drawing.Size(40, 40)
        Me.btnBorrarBimiestral.TabIndex = 2
        'btnEditarBimestral
        Me.btnEditarBimestral.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnEditarBimestral.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditarBimestral.Image = CType(resources.GetObject("btnEditarBimestral.Image"), System.Drawing.Image)
        Me.btnEditarBimestral.Location = New System.Drawing.Point(0, 0)
        Me.btnEditarBimestral.Name = "btnEditarBimestral"
        Me.btnEditarBimestral.Size = New System.Drawing.Size(40, 40)
        Me.btnEditarBimestral.TabIndex = 1
        'pnlbotonesB2
        Me.pnlbotonesB2.Controls.Add(Me.btnCancelarBimestral)
        Me.pnlbotonesB2.Controls.Add(Me.btnAceptarBimestral)
        Me.pnlbotonesB2.Enabled = False
        Me.pnlbotonesB2.Location = New System.Drawing.Point(896, 0)
        Me.pnlbotonesB2.Name = "pnlbotonesB2"
        Me.pnlbotonesB2.Size = New System.Drawing.Size(40, 232)
        Me.pnlbotonesB2.TabIndex = 7
        'btnCancelarBimestral
        Me.btnCancelarBimestral.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnCancelarBimestral.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancelarBimestral.Image = CType(resources.GetObject("btnCancelarBimestral.Image"), System.Drawing.Image)
        Me.btnCancelarBimestral.Location = New System.Drawing.Point(0, 40)
        Me.btnCancelarBimestral.Name = "btnCancelarBimestral"
        Me.btnCancelarBimestral.Size = New System.Drawing.Size(40, 40)
        Me.btnCancelarBimestral.TabIndex = 1
        'btnAceptarBimestral
        Me.btnAceptarBimestral.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnAceptarBimestral.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAceptarBimestral.Image = CType(resources.GetObject("btnAceptarBimestral.Image"), System.Drawing.Image)
        Me.btnAceptarBimestral.Location = New System.Drawing.Point(0, 0)
        Me.btnAceptarBimestral.Name = "btnAceptarBimestral"
        Me.btnAceptarBimestral.Size = New System.Drawing.Size(40, 40)
        Me.btnAceptarBimestral.TabIndex = 0
        'tpMensual
        Me.tpMensual.Controls.Add(Me.dgMensual)
        Me.tpMensual.Controls.Add(Me.txtDiciembre)
        Me.tpMensual.Controls.Add(Me.Label33)
        Me.tpMensual.Controls.Add(Me.txtJunio)
        Me.tpMensual.Controls.Add(Me.Label34)
        Me.tpMensual.Controls.Add(Me.txtNoviembre)
        Me.tpMensual.Controls.Add(Me.Label35)
        Me.tpMensual.Controls.Add(Me.txtMayo)
        Me.tpMensual.Controls.Add(Me.Label36)
        Me.tpMensual.Controls.Add(Me.txtOctubre)
        Me.tpMensual.Controls.Add(Me.Label32)
        Me.tpMensual.Controls.Add(Me.txtJulio)
        Me.tpMensual.Controls.Add(Me.Label31)
        Me.tpMensual.Controls.Add(Me.txtAbril)
        Me.tpMensual.Controls.Add(Me.Label23)
        Me.tpMensual.Controls.Add(Me.txtSeptiembre)
        Me.tpMensual.Controls.Add(Me.Label24)
        Me.tpMensual.Controls.Add(Me.txtMarzo)
        Me.tpMensual.Controls.Add(Me.txtAgosto)
        Me.tpMensual.Controls.Add(Me.txtFebrero)
        Me.tpMensual.Controls.Add(Me.txtEnero)
        Me.tpMensual.Controls.Add(Me.Label25)
        Me.tpMensual.Controls.Add(Me.Label26)
        Me.tpMensual.Controls.Add(Me.Label27)
        Me.tpMensual.Controls.Add(Me.Label28)
        Me.tpMensual.Controls.Add(Me.txtConceptoMensual)
        Me.tpMensual.Controls.Add(Me.Label29)
        Me.tpMensual.Controls.Add(Me.txtClaveMensual)
        Me.tpMensual.Controls.Add(Me.Label30)
        Me.tpMensual.Controls.Add(Me.pnlbotonesM1)
        Me.tpMensual.Controls.Add(Me.pnlbotonesM2)
        Me.tpMensual.Location = New System.Drawing.Point(4, 23)
        Me.tpMensual.Name = "tpMensual"
        Me.tpMensual.Size = New System.Drawing.Size(936, 357)
        Me.tpMensual.TabIndex = 2
        Me.tpMensual.Text = "   Mensual   "
        'dgMensual
        Me.dgMensual.CaptionVisible = False
        Me.dgMensual.DataMember = ""
        Me.dgMensual.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgMensual.Location = New System.Drawing.Point(0, 0)
        Me.dgMensual.Name = "dgMensual"
        Me.dgMensual.PreferredRowHeight = 14
        Me.dgMensual.Size = New System.Drawing.Size(896, 352)
        Me.dgMensual.TabIndex = 0
        Me.dgMensual.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle3})
        'DataGridTableStyle3
        Me.DataGridTableStyle3.DataGrid = Me.dgMensual
        Me.DataGridTableStyle3.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle3.RowHeadersVisible = False
        'txtDiciembre
        Me.txtDiciembre.Location = New System.Drawing.Point(808, 328)
        Me.txtDiciembre.Name = "txtDiciembre"
        Me.txtDiciembre.Size = New System.Drawing.Size(64, 20)
        Me.txtDiciembre.TabIndex = 49
        'Label33
        Me.Label33.Location = New System.Drawing.Point(808, 312)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(72, 16)
        Me.Label33.TabIndex = 55
        Me.Label33.Text = "Diciembre"
        'txtJunio
        Me.txtJunio.Location = New System.Drawing.Point(808, 288)
        Me.txtJunio.Name = "txtJunio"
        Me.txtJunio.Size = New System.Drawing.Size(64, 20)
        Me.txtJunio.TabIndex = 42
        'Label34
        Me.Label34.Location = New System.Drawing.Point(808, 272)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(72, 16)
        Me.Label34.TabIndex = 53
        Me.Label34.Text = "Junio"
        'txtNoviembre
        Me.txtNoviembre.Location = New System.Drawing.Point(728, 328)
        Me.txtNoviembre.Name = "txtNoviembre"
        Me.txtNoviembre.Size = New System.Drawing.Size(64, 20)
        Me.txtNoviembre.TabIndex = 47
        'Label35
        Me.Label35.Location = New System.Drawing.Point(728, 312)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(72, 16)
        Me.Label35.TabIndex = 51
        Me.Label35.Text = "Noviembre"
        'txtMayo
        Me.txtMayo.Location = New System.Drawing.Point(728, 288)
        Me.txtMayo.Name = "txtMayo"
        Me.txtMayo.Size = New System.Drawing.Size(64, 20)
        Me.txtMayo.TabIndex = 41
        'Label36
        Me.Label36.Location = New System.Drawing.Point(728, 272)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(72, 16)
        Me.Label36.TabIndex = 49
        Me.Label36.Text = "Mayo"
        'txtOctubre
        Me.txtOctubre.Location = New System.Drawing.Point(648, 328)
        Me.txtOctubre.Name = "txtOctubre"
        Me.txtOctubre.Size = New System.Drawing.Size(64, 20)
        Me.txtOctubre.TabIndex = 46
        'Label32
        Me.Label32.Location = New System.Drawing.Point(648, 312)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(72, 16)
        Me.Label32.TabIndex = 47
        Me.Label32.Text = "Octubre"
        'txtJulio
        Me.txtJulio.Location = New System.Drawing.Point(408, 328)
        Me.txtJulio.Name = "txtJulio"
        Me.txtJulio.Size = New System.Drawing.Size(64, 20)
        Me.txtJulio.TabIndex = 43
        'Label31
        Me.Label31.Location = New System.Drawing.Point(408, 312)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(72, 16)
        Me.Label31.TabIndex = 45
        Me.Label31.Text = "Julio"
        'txtAbril
        Me.txtAbril.Location = New System.Drawing.Point(648, 288)
        Me.txtAbril.Name = "txtAbril"
        Me.txtAbril.Size = New System.Drawing.Size(64, 20)
        Me.txtAbril.TabIndex = 40
        'Label23
        Me.Label23.Location = New System.Drawing.Point(648, 272)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(72, 16)
        Me.Label23.TabIndex = 43
        Me.Label23.Text = "Abril"
        'txtSeptiembre
        Me.txtSeptiembre.Location = New System.Drawing.Point(568, 328)
        Me.txtSeptiembre.Name = "txtSeptiembre"
        Me.txtSeptiembre.Size = New System.Drawing.Size(64, 20)
        Me.txtSeptiembre.TabIndex = 45
        'Label24
        Me.Label24.Location = New System.Drawing.Point(568, 312)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(72, 16)
        Me.Label24.TabIndex = 41
        Me.Label24.Text = "Septiembre"
        'txtMarzo
        Me.txtMarzo.Location = New System.Drawing.Point(568, 288)
        Me.txtMarzo.Name = "txtMarzo"
        Me.txtMarzo.Size = New System.Drawing.Size(64, 20)
        Me.txtMarzo.TabIndex = 39
        'txtAgosto
        Me.txtAgosto.Location = New System.Drawing.Point(488, 328)
        Me.txtAgosto.Name = "txtAgosto"
        Me.txtAgosto.Size = New System.Drawing.Size(64, 20)
        Me.txtAgosto.TabIndex = 44
        'txtFebrero
        Me.txtFebrero.Location = New System.Drawing.Point(488, 288)
        Me.txtFebrero.Name = "txtFebrero"
        Me.txtFebrero.Size = New System.Drawing.Size(64, 20)
        Me.txtFebrero.TabIndex = 38
        'txtEnero
        Me.txtEnero.Location = New System.Drawing.Point(408, 288)
        Me.txtEnero.Name = "txtEnero"
        Me.txtEnero.Size = New System.Drawing.Size(64, 20)
        Me.txtEnero.TabIndex = 37
        'Label25
        Me.Label25.Location = New System.Drawing.Point(568, 272)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(72, 16)
        Me.Label25.TabIndex = 36
        Me.Label25.Text = "Marzo"
        'Label26
        Me.Label26.Location = New System.Drawing.Point(488, 272)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(72, 16)
        Me.Label26.TabIndex = 34
        Me.Label26.Text = "Febrero"
        'Label27
        Me.Label27.Location = New System.Drawing.Point(408, 272)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(72, 16)
        Me.Label27.TabIndex = 33
        Me.Label27.Text = "Enero"
        'Label28
        Me.Label28.Location = New System.Drawing.Point(488, 312)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(72, 16)
        Me.Label28.TabIndex = 35
        Me.Label28.Text = "Agosto"
        'txtConceptoMensual
        Me.txtConceptoMensual.Location = New System.Drawing.Point(96, 312)
        Me.txtConceptoMensual.Name = "txtConceptoMensual"
        Me.txtConceptoMensual.Size = New System.Drawing.Size(304, 20)
        Me.txtConceptoMensual.TabIndex = 32
        'Label29
        Me.Label29.Location = New System.Drawing.Point(96, 288)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(312, 16)
        Me.Label29.TabIndex = 31
        Me.Label29.Text = "Concepto"
        'txtClaveMensual
        Me.txtClaveMensual.Location = New System.Drawing.Point(16, 312)
        Me.txtClaveMensual.Name = "txtClaveMensual"
        Me.txtClaveMensual.Size = New System.Drawing.Size(72, 20)
        Me.txtClaveMensual.TabIndex = 30
        'Label30
        Me.Label30.Location = New System.Drawing.Point(16, 288)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(72, 16)
        Me.Label30.TabIndex = 29
        Me.Label30.Text = "Clave"
        'pnlbotonesM1
        Me.pnlbotonesM1.Controls.Add(Me.btnAgregarMensual)
        Me.pnlbotonesM1.Controls.Add(Me.btnBorrarMensual)
        Me.pnlbotonesM1.Controls.Add(Me.btnEditarMensual)
        Me.pnlbotonesM1.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlbotonesM1.Enabled = False
        Me.pnlbotonesM1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlbotonesM1.Location = New System.Drawing.Point(896, 0)
        Me.pnlbotonesM1.Name = "pnlbotonesM1"
        Me.pnlbotonesM1.Size = New System.Drawing.Size(40, 357)
        Me.pnlbotonesM1.TabIndex = 7
        'btnAgregarMensual
        Me.btnAgregarMensual.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnAgregarMensual.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAgregarMensual.Image = CType(resources.GetObject("btnAgregarMensual.Image"), System.Drawing.Image)
        Me.btnAgregarMensual.Location = New System.Drawing.Point(0, 80)
        Me.btnAgregarMensual.Name = "btnAgregarMensual"
        Me.btnAgregarMensual.Size = New System.Drawing.Size(40, 40)
        Me.btnAgregarMensual.TabIndex = 3
        'btnBorrarMensual
        Me.btnBorrarMensual.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnBorrarMensual.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBorrarMensual.Image = CType(resources.GetObject("btnBorrarMensual.Image"), System.Drawing.Image)
        Me.btnBorrarMensual.Location = New System.Drawing.Point(0, 40)
        Me.btnBorrarMensual.Name = "btnBorrarMensual"
        Me.btnBorrarMensual.Size = New System.Drawing.Size(40, 40)
        Me.btnBorrarMensual.TabIndex = 2
        'btnEditarMensual
        Me.btnEditarMensual.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnEditarMensual.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditarMensual.Image = CType(resources.GetObject("btnEditarMensual.Image"), System.Drawing.Image)
        Me.btnEditarMensual.Location = New System.Drawing.Point(0, 0)
        Me.btnEditarMensual.Name = "btnEditarMensual"
        Me.btnEditarMensual.Size = New System.Drawing.Size(40, 40)
        Me.btnEditarMensual.TabIndex = 1
        'pnlbotonesM2
        Me.pnlbotonesM2.Controls.Add(Me.btnCancelarMensual)
        Me.pnlbotonesM2.Controls.Add(Me.btnGrabarMensual)
        Me.pnlbotonesM2.Enabled = False
        Me.pnlbotonesM2.Location = New System.Drawing.Point(896, 0)
        Me.pnlbotonesM2.Name = "pnlbotonesM2"
        Me.pnlbotonesM2.Size = New System.Drawing.Size(40, 232)
        Me.pnlbotonesM2.TabIndex = 8
        'btnCancelarMensual
        Me.btnCancelarMensual.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnCancelarMensual.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancelarMensual.Image = CType(resources.GetObject("btnCancelarMensual.Image"), System.Drawing.Image)
        Me.btnCancelarMensual.Location = New System.Drawing.Point(0, 40)
        Me.btnCancelarMensual.Name = "btnCancelarMensual"
        Me.btnCancelarMensual.Size = New System.Drawing.Size(40, 40)
        Me.btnCancelarMensual.TabIndex = 1
        'btnGrabarMensual
        Me.btnGrabarMensual.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnGrabarMensual.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGrabarMensual.Image = CType(resources.GetObject("btnGrabarMensual.Image"), System.Drawing.Image)
        Me.btnGrabarMensual.Location = New System.Drawing.Point(0, 0)
        Me.btnGrabarMensual.Name = "btnGrabarMensual"
        Me.btnGrabarMensual.Size = New System.Drawing.Size(40, 40)
        Me.btnGrabarMensual.TabIndex = 0
        'Panel4
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.btnAceptar)
        Me.Panel4.Controls.Add(Me.btnSalir)
        Me.Panel4.Controls.Add(Me.btnImprimir)
        Me.Panel4.Controls.Add(Me.btnExportar)
        Me.Panel4.Location = New System.Drawing.Point(539, 616)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(411, 48)
        Me.Panel4.TabIndex = 6
        'btnAceptar
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(5, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
        Me.btnAceptar.TabIndex = 9
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAceptar.UseVisualStyleBackColor = True
        'btnSalir
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(308, 8)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(96, 32)
        Me.btnSalir.TabIndex = 7
        Me.btnSalir.Text = "Salir"
        Me.btnSalir.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'btnImprimir
        Me.btnImprimir.Image = CType(resources.GetObject("btnImprimir.Image"), System.Drawing.Image)
        Me.btnImprimir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImprimir.Location = New System.Drawing.Point(207, 8)
        Me.btnImprimir.Name = "btnImprimir"
        Me.btnImprimir.Size = New System.Drawing.Size(96, 32)
        Me.btnImprimir.TabIndex = 7
        Me.btnImprimir.Text = "Imprimir"
        Me.btnImprimir.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'btnExportar
        Me.btnExportar.Image = CType(resources.GetObject("btnExportar.Image"), System.Drawing.Image)
        Me.btnExportar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar.Location = New System.Drawing.Point(106, 8)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(96, 32)
        Me.btnExportar.TabIndex = 8
        Me.btnExportar.Text = "Exportar"
        Me.btnExportar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'staBar
        Me.staBar.Location = New System.Drawing.Point(0, 670)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(960, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 9
        Me.staBar.Text = "staBar"
        'sbpEsc
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 119
        'sbpMensaje
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 841
        'Panel3
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.cmbOperacion)
        Me.Panel3.Controls.Add(Me.Label39)
        Me.Panel3.Controls.Add(Me.cmbEmpresa)
        Me.Panel3.Controls.Add(Me.Label37)
        Me.Panel3.Controls.Add(Me.txtAnio)
        Me.Panel3.Controls.Add(Me.lblAnio)
        Me.Panel3.Location = New System.Drawing.Point(8, 48)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(944, 40)
        Me.Panel3.TabIndex = 8
        'cmbOperacion
        Me.cmbOperacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperacion.FormattingEnabled = True
        Me.cmbOperacion.Items.AddRange(New Object() {"Norberia", "Normal"})
        Me.cmbOperacion.Location = New System.Drawing.Point(832, 7)
        Me.cmbOperacion.Name = "cmbOperacion"
        Me.cmbOperacion.Size = New System.Drawing.Size(82, 22)
        Me.cmbOperacion.TabIndex = 6
        'Label39
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(764, 12)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(63, 14)
        Me.Label39.TabIndex = 5
        Me.Label39.Text = "Operacion"
        'cmbEmpresa
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(207, 8)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(541, 22)
        Me.cmbEmpresa.TabIndex = 4
        'Label37
        Me.Label37.Location = New System.Drawing.Point(139, 12)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(64, 16)
        Me.Label37.TabIndex = 3
        Me.Label37.Text = "Empresa"
        'txtAnio
        Me.txtAnio.Location = New System.Drawing.Point(53, 9)
        Me.txtAnio.MaxLength = 4
        Me.txtAnio.Name = "txtAnio"
        Me.txtAnio.Size = New System.Drawing.Size(64, 20)
        Me.txtAnio.TabIndex = 2
        Me.txtAnio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        'lblAnio
        Me.lblAnio.AutoSize = True
        Me.lblAnio.Location = New System.Drawing.Point(16, 13)
        Me.lblAnio.Name = "lblAnio"
        Me.lblAnio.Size = New System.Drawing.Size(29, 14)
        Me.lblAnio.TabIndex = 0
        Me.lblAnio.Text = "Año"
        'Label38
        Me.Label38.AutoSize = True
        Me.Label38.Font = New System.Drawing.Font("Arial", 8.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.ForeColor = System.Drawing.Color.Red
        Me.Label38.Location = New System.Drawing.Point(142, 619)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(215, 15)
        Me.Label38.TabIndex = 10
        Me.Label38.Text = "Error de Acumulado Mensual y Anual"
        'NC300010
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.CancelButton = Me.btnSalir
        Me.ClientSize = New System.Drawing.Size(960, 694)
        Me.Controls.Add(Me.Label38)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.tapAcumulados)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC300010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC300010"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.picEstatusInactivo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFoto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.tapAcumulados.ResumeLayout(False)
        Me.tpAnual.ResumeLayout(False)
        Me.tpAnual.PerformLayout()
        CType(Me.dgAnual, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones1.ResumeLayout(False)
        Me.pnlBotones2.ResumeLayout(False)
        Me.tpBimestral.ResumeLayout(False)
        Me.tpBimestral.PerformLayout()
        CType(Me.dgBimestral, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlbotonesB1.ResumeLayout(False)
        Me.pnlbotonesB2.ResumeLayout(False)
        Me.tpMensual.ResumeLayout(False)
        Me.tpMensual.PerformLayout()
        CType(Me.dgMensual, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlbotonesM1.ResumeLayout(False)
        Me.pnlbotonesM2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
