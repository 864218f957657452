Namespace ESPIRIT.CAPTURAS
Partial Class NC560011
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC560011))
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.cmbRegimenFiscal = New System.Windows.Forms.ComboBox()
        Me.btnLogo = New System.Windows.Forms.Button()
        Me.txtTelefono3 = New System.Windows.Forms.TextBox()
        Me.txtTelefono2 = New System.Windows.Forms.TextBox()
        Me.txtTelefono1 = New System.Windows.Forms.TextBox()
        Me.txtCp = New System.Windows.Forms.TextBox()
        Me.txtEstado = New System.Windows.Forms.TextBox()
        Me.txtMunicipio = New System.Windows.Forms.TextBox()
        Me.txtPoblacion = New System.Windows.Forms.TextBox()
        Me.txtColonia = New System.Windows.Forms.TextBox()
        Me.txtCalle = New System.Windows.Forms.TextBox()
        Me.txtRfc = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtDescripcion = New System.Windows.Forms.TextBox()
        Me.txtCveEmpresa = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.cmbOrigenRecursos = New System.Windows.Forms.ComboBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.txtActividad = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.cmbReplica = New System.Windows.Forms.ComboBox()
        Me.txtPrefijo = New System.Windows.Forms.TextBox()
        Me.txtNombreCorto = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.cmbGrupos = New System.Windows.Forms.ComboBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.cmbPerfiles = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtRegEstatal = New System.Windows.Forms.TextBox()
        Me.txtRegSiem = New System.Windows.Forms.TextBox()
        Me.txtRegInfonavit = New System.Windows.Forms.TextBox()
        Me.txtRegFonacot = New System.Windows.Forms.TextBox()
        Me.txtOcupacion = New System.Windows.Forms.TextBox()
        Me.txtRepresentante = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.chkAplicaEmpleados = New System.Windows.Forms.CheckBox()
        Me.chkPreferencia = New System.Windows.Forms.CheckBox()
        Me.txtSucursalKit = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtProdNomina = New System.Windows.Forms.TextBox()
        Me.txtProdVales = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.txtOficinaGestora = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.txtCuentaCargo = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.txtNumCliente = New System.Windows.Forms.TextBox()
        Me.txtClaveSucursal = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtNumContrato = New System.Windows.Forms.TextBox()
        Me.txtClaveBanco = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.cmbBanco = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.txtsubcontratoFA = New System.Windows.Forms.TextBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.txtContratoFA = New System.Windows.Forms.TextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.cmbBancoFA = New System.Windows.Forms.ComboBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.txtiva = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.txtCtaIva = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.txtCtaConcentradora = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.txtComMan = New System.Windows.Forms.TextBox()
        Me.cmbBloqBaja = New System.Windows.Forms.ComboBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkRellenar = New System.Windows.Forms.CheckBox()
        Me.chkRespetarCve = New System.Windows.Forms.CheckBox()
        Me.NumDigitos = New System.Windows.Forms.NumericUpDown()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.chkClaveAuto = New System.Windows.Forms.CheckBox()
        Me.chkAplicaDevISR = New System.Windows.Forms.CheckBox()
        Me.chkSegmento = New System.Windows.Forms.CheckBox()
        Me.chkAplicaUma = New System.Windows.Forms.CheckBox()
        Me.chkPrevisionFiscal = New System.Windows.Forms.CheckBox()
        Me.chkAplicaCRP = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.dtpHoraFinal = New System.Windows.Forms.DateTimePicker()
        Me.dtpHoraInicio = New System.Windows.Forms.DateTimePicker()
        Me.chkDomCC = New System.Windows.Forms.CheckBox()
        Me.chkSabCC = New System.Windows.Forms.CheckBox()
        Me.chkVieCC = New System.Windows.Forms.CheckBox()
        Me.chkJueCC = New System.Windows.Forms.CheckBox()
        Me.chkMieCC = New System.Windows.Forms.CheckBox()
        Me.chkMarCC = New System.Windows.Forms.CheckBox()
        Me.chkLunCC = New System.Windows.Forms.CheckBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.chkAplicaFinSem = New System.Windows.Forms.CheckBox()
        Me.chkAplicaDiaSig = New System.Windows.Forms.CheckBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.chkAplicarCC = New System.Windows.Forms.CheckBox()
        Me.chkAplicaCobroSUBS = New System.Windows.Forms.CheckBox()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.NumDigitos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 382)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(688, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 78
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 122
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 566
        '
        'btnCerrar
        '
        Me.btnCerrar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        Me.btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCerrar.Location = New System.Drawing.Point(112, 8)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(96, 32)
        Me.btnCerrar.TabIndex = 11
        Me.btnCerrar.Text = "      &Cerrar"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnCerrar)
        Me.Panel2.Controls.Add(Me.btnAceptar)
        Me.Panel2.Location = New System.Drawing.Point(464, 331)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(216, 48)
        Me.Panel2.TabIndex = 1
        '
        'btnAceptar
        '
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
        Me.btnAceptar.TabIndex = 12
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel3
        '
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.LinkLabel1)
        Me.Panel3.Location = New System.Drawing.Point(8, 8)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(672, 32)
        Me.Panel3.TabIndex = 79
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(638, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "EMPRESAS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LinkLabel1
        '
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.LinkLabel1.Image = CType(resources.GetObject("LinkLabel1.Image"), System.Drawing.Image)
        Me.LinkLabel1.Location = New System.Drawing.Point(638, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(32, 30)
        Me.LinkLabel1.TabIndex = 80
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(8, 48)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(673, 276)
        Me.TabControl1.TabIndex = 81
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Panel1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(665, 249)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Generales"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label46)
        Me.Panel1.Controls.Add(Me.cmbRegimenFiscal)
        Me.Panel1.Controls.Add(Me.btnLogo)
        Me.Panel1.Controls.Add(Me.txtTelefono3)
        Me.Panel1.Controls.Add(Me.txtTelefono2)
        Me.Panel1.Controls.Add(Me.txtTelefono1)
        Me.Panel1.Controls.Add(Me.txtCp)
        Me.Panel1.Controls.Add(Me.txtEstado)
        Me.Panel1.Controls.Add(Me.txtMunicipio)
        Me.Panel1.Controls.Add(Me.txtPoblacion)
        Me.Panel1.Controls.Add(Me.txtColonia)
        Me.Panel1.Controls.Add(Me.txtCalle)
        Me.Panel1.Controls.Add(Me.txtRfc)
        Me.Panel1.Controls.Add(Me.Label13)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.txtDescripcion)
        Me.Panel1.Controls.Add(Me.txtCveEmpresa)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(0, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(664, 242)
        Me.Panel1.TabIndex = 81
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(2, 215)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(90, 14)
        Me.Label46.TabIndex = 27
        Me.Label46.Text = "Regimen Fiscal"
        '
        'cmbRegimenFiscal
        '
        Me.cmbRegimenFiscal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRegimenFiscal.FormattingEnabled = True
        Me.cmbRegimenFiscal.Location = New System.Drawing.Point(96, 212)
        Me.cmbRegimenFiscal.Name = "cmbRegimenFiscal"
        Me.cmbRegimenFiscal.Size = New System.Drawing.Size(528, 22)
        Me.cmbRegimenFiscal.TabIndex = 26
        '
        'btnLogo
        '
        Me.btnLogo.Location = New System.Drawing.Point(549, 181)
        Me.btnLogo.Name = "btnLogo"
        Me.btnLogo.Size = New System.Drawing.Size(75, 23)
        Me.btnLogo.TabIndex = 25
        Me.btnLogo.Text = "Logo"
        '
        'txtTelefono3
        '
        Me.txtTelefono3.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtTelefono3.Location = New System.Drawing.Point(504, 155)
        Me.txtTelefono3.Name = "txtTelefono3"
        Me.txtTelefono3.Size = New System.Drawing.Size(120, 20)
        Me.txtTelefono3.TabIndex = 24
        '
        'txtTelefono2
        '
        Me.txtTelefono2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtTelefono2.Location = New System.Drawing.Point(504, 128)
        Me.txtTelefono2.Name = "txtTelefono2"
        Me.txtTelefono2.Size = New System.Drawing.Size(120, 20)
        Me.txtTelefono2.TabIndex = 23
        '
        'txtTelefono1
        '
        Me.txtTelefono1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtTelefono1.Location = New System.Drawing.Point(504, 99)
        Me.txtTelefono1.Name = "txtTelefono1"
        Me.txtTelefono1.Size = New System.Drawing.Size(121, 20)
        Me.txtTelefono1.TabIndex = 22
        '
        'txtCp
        '
        Me.txtCp.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCp.Location = New System.Drawing.Point(504, 69)
        Me.txtCp.Name = "txtCp"
        Me.txtCp.Size = New System.Drawing.Size(69, 20)
        Me.txtCp.TabIndex = 21
        '
        'txtEstado
        '
        Me.txtEstado.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtEstado.Location = New System.Drawing.Point(96, 184)
        Me.txtEstado.Name = "txtEstado"
        Me.txtEstado.Size = New System.Drawing.Size(304, 20)
        Me.txtEstado.TabIndex = 20
        '
        'txtMunicipio
        '
        Me.txtMunicipio.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtMunicipio.Location = New System.Drawing.Point(96, 156)
        Me.txtMunicipio.Name = "txtMunicipio"
        Me.txtMunicipio.Size = New System.Drawing.Size(304, 20)
        Me.txtMunicipio.TabIndex = 19
        '
        'txtPoblacion
        '
        Me.txtPoblacion.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtPoblacion.Location = New System.Drawing.Point(96, 128)
        Me.txtPoblacion.Name = "txtPoblacion"
        Me.txtPoblacion.Size = New System.Drawing.Size(304, 20)
        Me.txtPoblacion.TabIndex = 18
        '
        'txtColonia
        '
        Me.txtColonia.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtColonia.Location = New System.Drawing.Point(96, 100)
        Me.txtColonia.Name = "txtColonia"
        Me.txtColonia.Size = New System.Drawing.Size(304, 20)
        Me.txtColonia.TabIndex = 17
        '
        'txtCalle
        '
        Me.txtCalle.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCalle.Location = New System.Drawing.Point(96, 72)
        Me.txtCalle.Name = "txtCalle"
        Me.txtCalle.Size = New System.Drawing.Size(304, 20)
        Me.txtCalle.TabIndex = 16
        '
        'txtRfc
        '
        Me.txtRfc.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRfc.Location = New System.Drawing.Point(96, 44)
        Me.txtRfc.MaxLength = 13
        Me.txtRfc.Name = "txtRfc"
        Me.txtRfc.Size = New System.Drawing.Size(112, 20)
        Me.txtRfc.TabIndex = 15
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(430, 158)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(60, 16)
        Me.Label13.TabIndex = 14
        Me.Label13.Text = "Telefono3"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(430, 129)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 16)
        Me.Label12.TabIndex = 13
        Me.Label12.Text = "Telefono2"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(430, 101)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(60, 16)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "Telefono1"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(430, 73)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 16)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "C.P."
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(16, 184)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(60, 16)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Estado"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(16, 157)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(60, 16)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "Municipio"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(16, 129)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(60, 16)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Poblacion"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 101)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 16)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "Colonia"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(17, 45)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "RFC"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDescripcion
        '
        Me.txtDescripcion.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtDescripcion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDescripcion.Location = New System.Drawing.Point(192, 13)
        Me.txtDescripcion.MaxLength = 100
        Me.txtDescripcion.Name = "txtDescripcion"
        Me.txtDescripcion.Size = New System.Drawing.Size(456, 20)
        Me.txtDescripcion.TabIndex = 1
        '
        'txtCveEmpresa
        '
        Me.txtCveEmpresa.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCveEmpresa.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCveEmpresa.Location = New System.Drawing.Point(60, 13)
        Me.txtCveEmpresa.MaxLength = 10
        Me.txtCveEmpresa.Name = "txtCveEmpresa"
        Me.txtCveEmpresa.Size = New System.Drawing.Size(56, 20)
        Me.txtCveEmpresa.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(136, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 16)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Nombre"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Clave"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(16, 73)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 16)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Calle"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Panel4)
        Me.TabPage2.Location = New System.Drawing.Point(4, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(665, 249)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Datos Anexos"
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.Label45)
        Me.Panel4.Controls.Add(Me.cmbOrigenRecursos)
        Me.Panel4.Controls.Add(Me.Label44)
        Me.Panel4.Controls.Add(Me.txtActividad)
        Me.Panel4.Controls.Add(Me.Label40)
        Me.Panel4.Controls.Add(Me.cmbReplica)
        Me.Panel4.Controls.Add(Me.txtPrefijo)
        Me.Panel4.Controls.Add(Me.txtNombreCorto)
        Me.Panel4.Controls.Add(Me.Label39)
        Me.Panel4.Controls.Add(Me.Label38)
        Me.Panel4.Controls.Add(Me.cmbGrupos)
        Me.Panel4.Controls.Add(Me.Label22)
        Me.Panel4.Controls.Add(Me.cmbPerfiles)
        Me.Panel4.Controls.Add(Me.Label20)
        Me.Panel4.Controls.Add(Me.txtRegEstatal)
        Me.Panel4.Controls.Add(Me.txtRegSiem)
        Me.Panel4.Controls.Add(Me.txtRegInfonavit)
        Me.Panel4.Controls.Add(Me.txtRegFonacot)
        Me.Panel4.Controls.Add(Me.txtOcupacion)
        Me.Panel4.Controls.Add(Me.txtRepresentante)
        Me.Panel4.Controls.Add(Me.Label19)
        Me.Panel4.Controls.Add(Me.Label18)
        Me.Panel4.Controls.Add(Me.Label17)
        Me.Panel4.Controls.Add(Me.Label16)
        Me.Panel4.Controls.Add(Me.Label15)
        Me.Panel4.Controls.Add(Me.Label14)
        Me.Panel4.Location = New System.Drawing.Point(0, 4)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(664, 242)
        Me.Panel4.TabIndex = 0
        '
        'Label45
        '
        Me.Label45.Location = New System.Drawing.Point(404, 154)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(100, 18)
        Me.Label45.TabIndex = 27
        Me.Label45.Text = "Origen Recursos"
        '
        'cmbOrigenRecursos
        '
        Me.cmbOrigenRecursos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrigenRecursos.FormattingEnabled = True
        Me.cmbOrigenRecursos.Location = New System.Drawing.Point(508, 152)
        Me.cmbOrigenRecursos.Name = "cmbOrigenRecursos"
        Me.cmbOrigenRecursos.Size = New System.Drawing.Size(136, 22)
        Me.cmbOrigenRecursos.TabIndex = 26
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(14, 7)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(57, 14)
        Me.Label44.TabIndex = 25
        Me.Label44.Text = "Actividad"
        '
        'txtActividad
        '
        Me.txtActividad.Location = New System.Drawing.Point(111, 4)
        Me.txtActividad.MaxLength = 450
        Me.txtActividad.Name = "txtActividad"
        Me.txtActividad.Size = New System.Drawing.Size(533, 20)
        Me.txtActividad.TabIndex = 24
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(14, 214)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(109, 14)
        Me.Label40.TabIndex = 23
        Me.Label40.Text = "Replicar Catalogos"
        '
        'cmbReplica
        '
        Me.cmbReplica.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbReplica.FormattingEnabled = True
        Me.cmbReplica.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbReplica.Location = New System.Drawing.Point(154, 211)
        Me.cmbReplica.Name = "cmbReplica"
        Me.cmbReplica.Size = New System.Drawing.Size(62, 22)
        Me.cmbReplica.TabIndex = 22
        '
        'txtPrefijo
        '
        Me.txtPrefijo.Location = New System.Drawing.Point(508, 62)
        Me.txtPrefijo.MaxLength = 5
        Me.txtPrefijo.Name = "txtPrefijo"
        Me.txtPrefijo.Size = New System.Drawing.Size(100, 20)
        Me.txtPrefijo.TabIndex = 21
        '
        'txtNombreCorto
        '
        Me.txtNombreCorto.Location = New System.Drawing.Point(507, 31)
        Me.txtNombreCorto.MaxLength = 20
        Me.txtNombreCorto.Name = "txtNombreCorto"
        Me.txtNombreCorto.Size = New System.Drawing.Size(138, 20)
        Me.txtNombreCorto.TabIndex = 20
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(462, 65)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(43, 14)
        Me.Label39.TabIndex = 19
        Me.Label39.Text = "Prefijo"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(415, 34)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(85, 14)
        Me.Label38.TabIndex = 18
        Me.Label38.Text = "Nombre Corto"
        '
        'cmbGrupos
        '
        Me.cmbGrupos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGrupos.Location = New System.Drawing.Point(154, 182)
        Me.cmbGrupos.Name = "cmbGrupos"
        Me.cmbGrupos.Size = New System.Drawing.Size(436, 22)
        Me.cmbGrupos.TabIndex = 17
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(14, 185)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(119, 16)
        Me.Label22.TabIndex = 16
        Me.Label22.Text = "Grupo Empresarial"
        '
        'cmbPerfiles
        '
        Me.cmbPerfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPerfiles.Location = New System.Drawing.Point(154, 152)
        Me.cmbPerfiles.Name = "cmbPerfiles"
        Me.cmbPerfiles.Size = New System.Drawing.Size(226, 22)
        Me.cmbPerfiles.TabIndex = 13
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(14, 155)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(120, 16)
        Me.Label20.TabIndex = 12
        Me.Label20.Text = "Perfil Administrador"
        '
        'txtRegEstatal
        '
        Me.txtRegEstatal.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRegEstatal.Location = New System.Drawing.Point(508, 123)
        Me.txtRegEstatal.MaxLength = 20
        Me.txtRegEstatal.Name = "txtRegEstatal"
        Me.txtRegEstatal.Size = New System.Drawing.Size(136, 20)
        Me.txtRegEstatal.TabIndex = 11
        '
        'txtRegSiem
        '
        Me.txtRegSiem.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRegSiem.Location = New System.Drawing.Point(508, 93)
        Me.txtRegSiem.MaxLength = 20
        Me.txtRegSiem.Name = "txtRegSiem"
        Me.txtRegSiem.Size = New System.Drawing.Size(136, 20)
        Me.txtRegSiem.TabIndex = 10
        '
        'txtRegInfonavit
        '
        Me.txtRegInfonavit.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRegInfonavit.Location = New System.Drawing.Point(154, 123)
        Me.txtRegInfonavit.MaxLength = 20
        Me.txtRegInfonavit.Name = "txtRegInfonavit"
        Me.txtRegInfonavit.Size = New System.Drawing.Size(136, 20)
        Me.txtRegInfonavit.TabIndex = 9
        '
        'txtRegFonacot
        '
        Me.txtRegFonacot.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRegFonacot.Location = New System.Drawing.Point(154, 93)
        Me.txtRegFonacot.MaxLength = 20
        Me.txtRegFonacot.Name = "txtRegFonacot"
        Me.txtRegFonacot.Size = New System.Drawing.Size(136, 20)
        Me.txtRegFonacot.TabIndex = 8
        '
        'txtOcupacion
        '
        Me.txtOcupacion.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtOcupacion.Location = New System.Drawing.Point(111, 62)
        Me.txtOcupacion.MaxLength = 80
        Me.txtOcupacion.Name = "txtOcupacion"
        Me.txtOcupacion.Size = New System.Drawing.Size(257, 20)
        Me.txtOcupacion.TabIndex = 7
        '
        'txtRepresentante
        '
        Me.txtRepresentante.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRepresentante.Location = New System.Drawing.Point(111, 34)
        Me.txtRepresentante.MaxLength = 80
        Me.txtRepresentante.Name = "txtRepresentante"
        Me.txtRepresentante.Size = New System.Drawing.Size(257, 20)
        Me.txtRepresentante.TabIndex = 6
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(411, 125)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(94, 16)
        Me.Label19.TabIndex = 5
        Me.Label19.Text = "Registro Estatal"
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(422, 95)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(83, 16)
        Me.Label18.TabIndex = 4
        Me.Label18.Text = "Registro SIEM"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(14, 126)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(125, 16)
        Me.Label17.TabIndex = 3
        Me.Label17.Text = "Registro Infonavit"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(14, 96)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(125, 16)
        Me.Label16.TabIndex = 2
        Me.Label16.Text = "Registro Fonacot"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(14, 64)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(67, 16)
        Me.Label15.TabIndex = 1
        Me.Label15.Text = "Ocupacion"
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(14, 37)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(89, 16)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Representante"
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage3.Controls.Add(Me.Panel5)
        Me.TabPage3.Location = New System.Drawing.Point(4, 23)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(665, 249)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Datos Banco"
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.SystemColors.Control
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.chkAplicaEmpleados)
        Me.Panel5.Controls.Add(Me.chkPreferencia)
        Me.Panel5.Controls.Add(Me.txtSucursalKit)
        Me.Panel5.Controls.Add(Me.Label29)
        Me.Panel5.Controls.Add(Me.txtProdNomina)
        Me.Panel5.Controls.Add(Me.txtProdVales)
        Me.Panel5.Controls.Add(Me.Label30)
        Me.Panel5.Controls.Add(Me.Label31)
        Me.Panel5.Controls.Add(Me.txtOficinaGestora)
        Me.Panel5.Controls.Add(Me.Label27)
        Me.Panel5.Controls.Add(Me.txtCuentaCargo)
        Me.Panel5.Controls.Add(Me.Label28)
        Me.Panel5.Controls.Add(Me.txtNumCliente)
        Me.Panel5.Controls.Add(Me.txtClaveSucursal)
        Me.Panel5.Controls.Add(Me.Label25)
        Me.Panel5.Controls.Add(Me.Label26)
        Me.Panel5.Controls.Add(Me.txtNumContrato)
        Me.Panel5.Controls.Add(Me.txtClaveBanco)
        Me.Panel5.Controls.Add(Me.Label23)
        Me.Panel5.Controls.Add(Me.Label24)
        Me.Panel5.Controls.Add(Me.cmbBanco)
        Me.Panel5.Controls.Add(Me.Label21)
        Me.Panel5.Location = New System.Drawing.Point(3, 3)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(661, 243)
        Me.Panel5.TabIndex = 0
        '
        'chkAplicaEmpleados
        '
        Me.chkAplicaEmpleados.AutoSize = True
        Me.chkAplicaEmpleados.Location = New System.Drawing.Point(365, 14)
        Me.chkAplicaEmpleados.Name = "chkAplicaEmpleados"
        Me.chkAplicaEmpleados.Size = New System.Drawing.Size(173, 18)
        Me.chkAplicaEmpleados.TabIndex = 37
        Me.chkAplicaEmpleados.Text = "Aplicar Banco a Empleados"
        Me.chkAplicaEmpleados.UseVisualStyleBackColor = True
        '
        'chkPreferencia
        '
        Me.chkPreferencia.AutoSize = True
        Me.chkPreferencia.Location = New System.Drawing.Point(491, 203)
        Me.chkPreferencia.Name = "chkPreferencia"
        Me.chkPreferencia.Size = New System.Drawing.Size(111, 18)
        Me.chkPreferencia.TabIndex = 36
        Me.chkPreferencia.Text = "Dar Preferencia"
        Me.chkPreferencia.UseVisualStyleBackColor = True
        '
        'txtSucursalKit
        '
        Me.txtSucursalKit.Location = New System.Drawing.Point(124, 186)
        Me.txtSucursalKit.MaxLength = 30
        Me.txtSucursalKit.Name = "txtSucursalKit"
        Me.txtSucursalKit.Size = New System.Drawing.Size(120, 20)
        Me.txtSucursalKit.TabIndex = 35
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(12, 188)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(100, 16)
        Me.Label29.TabIndex = 34
        Me.Label29.Text = "Sucursal Kit"
        '
        'txtProdNomina
        '
        Me.txtProdNomina.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtProdNomina.Location = New System.Drawing.Point(364, 153)
        Me.txtProdNomina.MaxLength = 30
        Me.txtProdNomina.Name = "txtProdNomina"
        Me.txtProdNomina.Size = New System.Drawing.Size(120, 20)
        Me.txtProdNomina.TabIndex = 33
        '
        'txtProdVales
        '
        Me.txtProdVales.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtProdVales.Location = New System.Drawing.Point(124, 153)
        Me.txtProdVales.MaxLength = 30
        Me.txtProdVales.Name = "txtProdVales"
        Me.txtProdVales.Size = New System.Drawing.Size(120, 20)
        Me.txtProdVales.TabIndex = 32
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(259, 156)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(103, 16)
        Me.Label30.TabIndex = 31
        Me.Label30.Text = "Producto Nomina"
        '
        'Label31
        '
        Me.Label31.Location = New System.Drawing.Point(12, 156)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(100, 16)
        Me.Label31.TabIndex = 30
        Me.Label31.Text = "Producto Vales"
        '
        'txtOficinaGestora
        '
        Me.txtOficinaGestora.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtOficinaGestora.Location = New System.Drawing.Point(124, 121)
        Me.txtOficinaGestora.MaxLength = 30
        Me.txtOficinaGestora.Name = "txtOficinaGestora"
        Me.txtOficinaGestora.Size = New System.Drawing.Size(120, 20)
        Me.txtOficinaGestora.TabIndex = 29
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(12, 124)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(100, 16)
        Me.Label27.TabIndex = 28
        Me.Label27.Text = "Oficina Gestora"
        '
        'txtCuentaCargo
        '
        Me.txtCuentaCargo.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCuentaCargo.Location = New System.Drawing.Point(364, 120)
        Me.txtCuentaCargo.MaxLength = 30
        Me.txtCuentaCargo.Name = "txtCuentaCargo"
        Me.txtCuentaCargo.Size = New System.Drawing.Size(120, 20)
        Me.txtCuentaCargo.TabIndex = 27
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(260, 123)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(100, 16)
        Me.Label28.TabIndex = 26
        Me.Label28.Text = "Cuenta de Cargo"
        '
        'txtNumCliente
        '
        Me.txtNumCliente.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtNumCliente.Location = New System.Drawing.Point(364, 88)
        Me.txtNumCliente.MaxLength = 30
        Me.txtNumCliente.Name = "txtNumCliente"
        Me.txtNumCliente.Size = New System.Drawing.Size(120, 20)
        Me.txtNumCliente.TabIndex = 25
        '
        'txtClaveSucursal
        '
        Me.txtClaveSucursal.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveSucursal.Location = New System.Drawing.Point(124, 88)
        Me.txtClaveSucursal.MaxLength = 30
        Me.txtClaveSucursal.Name = "txtClaveSucursal"
        Me.txtClaveSucursal.Size = New System.Drawing.Size(117, 20)
        Me.txtClaveSucursal.TabIndex = 24
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(260, 92)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(100, 16)
        Me.Label25.TabIndex = 23
        Me.Label25.Text = "Num. de Cliente"
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(12, 91)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(106, 16)
        Me.Label26.TabIndex = 22
        Me.Label26.Text = "Clave de Sucursal"
        '
        'txtNumContrato
        '
        Me.txtNumContrato.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtNumContrato.Location = New System.Drawing.Point(364, 57)
        Me.txtNumContrato.MaxLength = 30
        Me.txtNumContrato.Name = "txtNumContrato"
        Me.txtNumContrato.Size = New System.Drawing.Size(120, 20)
        Me.txtNumContrato.TabIndex = 21
        '
        'txtClaveBanco
        '
        Me.txtClaveBanco.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveBanco.Location = New System.Drawing.Point(124, 57)
        Me.txtClaveBanco.MaxLength = 30
        Me.txtClaveBanco.Name = "txtClaveBanco"
        Me.txtClaveBanco.Size = New System.Drawing.Size(117, 20)
        Me.txtClaveBanco.TabIndex = 20
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(260, 60)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(104, 16)
        Me.Label23.TabIndex = 19
        Me.Label23.Text = "Num. de Contrato"
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(12, 59)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(96, 16)
        Me.Label24.TabIndex = 18
        Me.Label24.Text = "Clave de Banco"
        '
        'cmbBanco
        '
        Me.cmbBanco.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBanco.Location = New System.Drawing.Point(60, 12)
        Me.cmbBanco.Name = "cmbBanco"
        Me.cmbBanco.Size = New System.Drawing.Size(276, 22)
        Me.cmbBanco.TabIndex = 17
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(12, 15)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(45, 16)
        Me.Label21.TabIndex = 16
        Me.Label21.Text = "Banco"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.Panel7)
        Me.TabPage5.Location = New System.Drawing.Point(4, 23)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(665, 249)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Banco Fondo Ahorro"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.SystemColors.Control
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel7.Controls.Add(Me.txtsubcontratoFA)
        Me.Panel7.Controls.Add(Me.Label36)
        Me.Panel7.Controls.Add(Me.txtContratoFA)
        Me.Panel7.Controls.Add(Me.Label37)
        Me.Panel7.Controls.Add(Me.cmbBancoFA)
        Me.Panel7.Controls.Add(Me.Label35)
        Me.Panel7.Location = New System.Drawing.Point(3, 3)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(658, 243)
        Me.Panel7.TabIndex = 1
        '
        'txtsubcontratoFA
        '
        Me.txtsubcontratoFA.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtsubcontratoFA.Location = New System.Drawing.Point(102, 88)
        Me.txtsubcontratoFA.MaxLength = 30
        Me.txtsubcontratoFA.Name = "txtsubcontratoFA"
        Me.txtsubcontratoFA.Size = New System.Drawing.Size(117, 20)
        Me.txtsubcontratoFA.TabIndex = 28
        '
        'Label36
        '
        Me.Label36.Location = New System.Drawing.Point(12, 91)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(106, 16)
        Me.Label36.TabIndex = 27
        Me.Label36.Text = "Sub-Contrato"
        '
        'txtContratoFA
        '
        Me.txtContratoFA.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtContratoFA.Location = New System.Drawing.Point(102, 57)
        Me.txtContratoFA.MaxLength = 30
        Me.txtContratoFA.Name = "txtContratoFA"
        Me.txtContratoFA.Size = New System.Drawing.Size(117, 20)
        Me.txtContratoFA.TabIndex = 26
        '
        'Label37
        '
        Me.Label37.Location = New System.Drawing.Point(12, 59)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(77, 16)
        Me.Label37.TabIndex = 25
        Me.Label37.Text = "Contrato"
        '
        'cmbBancoFA
        '
        Me.cmbBancoFA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBancoFA.Location = New System.Drawing.Point(60, 12)
        Me.cmbBancoFA.Name = "cmbBancoFA"
        Me.cmbBancoFA.Size = New System.Drawing.Size(276, 22)
        Me.cmbBancoFA.TabIndex = 19
        '
        'Label35
        '
        Me.Label35.Location = New System.Drawing.Point(12, 15)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(45, 16)
        Me.Label35.TabIndex = 18
        Me.Label35.Text = "Banco"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Panel6)
        Me.TabPage4.Location = New System.Drawing.Point(4, 23)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(665, 249)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Datos Contables"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.SystemColors.Control
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.txtiva)
        Me.Panel6.Controls.Add(Me.Label34)
        Me.Panel6.Controls.Add(Me.txtCtaIva)
        Me.Panel6.Controls.Add(Me.Label33)
        Me.Panel6.Controls.Add(Me.txtCtaConcentradora)
        Me.Panel6.Controls.Add(Me.Label32)
        Me.Panel6.Location = New System.Drawing.Point(3, 3)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(658, 243)
        Me.Panel6.TabIndex = 0
        '
        'txtiva
        '
        Me.txtiva.Location = New System.Drawing.Point(150, 40)
        Me.txtiva.MaxLength = 6
        Me.txtiva.Name = "txtiva"
        Me.txtiva.Size = New System.Drawing.Size(60, 20)
        Me.txtiva.TabIndex = 25
        Me.txtiva.Text = "0"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(13, 43)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(34, 14)
        Me.Label34.TabIndex = 24
        Me.Label34.Text = "I.V.A."
        '
        'txtCtaIva
        '
        Me.txtCtaIva.Location = New System.Drawing.Point(150, 66)
        Me.txtCtaIva.Name = "txtCtaIva"
        Me.txtCtaIva.Size = New System.Drawing.Size(124, 20)
        Me.txtCtaIva.TabIndex = 23
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(13, 68)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(76, 14)
        Me.Label33.TabIndex = 22
        Me.Label33.Text = "Cuenta I.V.A."
        '
        'txtCtaConcentradora
        '
        Me.txtCtaConcentradora.Location = New System.Drawing.Point(150, 13)
        Me.txtCtaConcentradora.MaxLength = 20
        Me.txtCtaConcentradora.Name = "txtCtaConcentradora"
        Me.txtCtaConcentradora.Size = New System.Drawing.Size(124, 20)
        Me.txtCtaConcentradora.TabIndex = 21
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(13, 15)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(131, 14)
        Me.Label32.TabIndex = 20
        Me.Label32.Text = "Cuenta Concentradora"
        '
        'TabPage6
        '
        Me.TabPage6.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage6.Controls.Add(Me.chkAplicaCobroSUBS)
        Me.TabPage6.Controls.Add(Me.txtComMan)
        Me.TabPage6.Controls.Add(Me.cmbBloqBaja)
        Me.TabPage6.Controls.Add(Me.Label49)
        Me.TabPage6.Controls.Add(Me.Label48)
        Me.TabPage6.Controls.Add(Me.GroupBox2)
        Me.TabPage6.Controls.Add(Me.chkAplicaDevISR)
        Me.TabPage6.Controls.Add(Me.chkSegmento)
        Me.TabPage6.Controls.Add(Me.chkAplicaUma)
        Me.TabPage6.Controls.Add(Me.chkPrevisionFiscal)
        Me.TabPage6.Controls.Add(Me.chkAplicaCRP)
        Me.TabPage6.Controls.Add(Me.GroupBox1)
        Me.TabPage6.Controls.Add(Me.chkAplicarCC)
        Me.TabPage6.Location = New System.Drawing.Point(4, 23)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(665, 249)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Varios"
        '
        'txtComMan
        '
        Me.txtComMan.Location = New System.Drawing.Point(137, 208)
        Me.txtComMan.Name = "txtComMan"
        Me.txtComMan.Size = New System.Drawing.Size(52, 20)
        Me.txtComMan.TabIndex = 13
        '
        'cmbBloqBaja
        '
        Me.cmbBloqBaja.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBloqBaja.FormattingEnabled = True
        Me.cmbBloqBaja.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbBloqBaja.Location = New System.Drawing.Point(406, 206)
        Me.cmbBloqBaja.Name = "cmbBloqBaja"
        Me.cmbBloqBaja.Size = New System.Drawing.Size(51, 22)
        Me.cmbBloqBaja.TabIndex = 12
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(213, 211)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(187, 14)
        Me.Label49.TabIndex = 11
        Me.Label49.Text = "Calendario Reloj Bloquea Dia Baja"
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(11, 211)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(121, 14)
        Me.Label48.TabIndex = 10
        Me.Label48.Text = "Comision Manifiesto"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkRellenar)
        Me.GroupBox2.Controls.Add(Me.chkRespetarCve)
        Me.GroupBox2.Controls.Add(Me.NumDigitos)
        Me.GroupBox2.Controls.Add(Me.Label47)
        Me.GroupBox2.Controls.Add(Me.chkClaveAuto)
        Me.GroupBox2.Location = New System.Drawing.Point(475, 126)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(180, 113)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Configurar Clave Trabajador"
        '
        'chkRellenar
        '
        Me.chkRellenar.AutoSize = True
        Me.chkRellenar.Location = New System.Drawing.Point(9, 92)
        Me.chkRellenar.Name = "chkRellenar"
        Me.chkRellenar.Size = New System.Drawing.Size(135, 18)
        Me.chkRellenar.TabIndex = 131
        Me.chkRellenar.Text = "Ceros a la Izquierda"
        Me.chkRellenar.UseVisualStyleBackColor = True
        '
        'chkRespetarCve
        '
        Me.chkRespetarCve.AutoSize = True
        Me.chkRespetarCve.Location = New System.Drawing.Point(9, 73)
        Me.chkRespetarCve.Name = "chkRespetarCve"
        Me.chkRespetarCve.Size = New System.Drawing.Size(163, 18)
        Me.chkRespetarCve.TabIndex = 130
        Me.chkRespetarCve.Text = "Respetar Clave Asignada"
        Me.chkRespetarCve.UseVisualStyleBackColor = True
        '
        'NumDigitos
        '
        Me.NumDigitos.Location = New System.Drawing.Point(59, 45)
        Me.NumDigitos.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumDigitos.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NumDigitos.Name = "NumDigitos"
        Me.NumDigitos.ReadOnly = True
        Me.NumDigitos.Size = New System.Drawing.Size(51, 20)
        Me.NumDigitos.TabIndex = 128
        Me.NumDigitos.Value = New Decimal(New Integer() {6, 0, 0, 0})
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(6, 48)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(45, 14)
        Me.Label47.TabIndex = 0
        Me.Label47.Text = "Digitos"
        '
        'chkClaveAuto
        '
        Me.chkClaveAuto.AutoSize = True
        Me.chkClaveAuto.Location = New System.Drawing.Point(9, 21)
        Me.chkClaveAuto.Name = "chkClaveAuto"
        Me.chkClaveAuto.Size = New System.Drawing.Size(89, 18)
        Me.chkClaveAuto.TabIndex = 2
        Me.chkClaveAuto.Text = "Automatico"
        Me.chkClaveAuto.UseVisualStyleBackColor = True
        '
        'chkAplicaDevISR
        '
        Me.chkAplicaDevISR.Location = New System.Drawing.Point(481, 47)
        Me.chkAplicaDevISR.Name = "chkAplicaDevISR"
        Me.chkAplicaDevISR.Size = New System.Drawing.Size(168, 32)
        Me.chkAplicaDevISR.TabIndex = 7
        Me.chkAplicaDevISR.Text = "Aplica Devolucion de ISR por Ajuste"
        Me.chkAplicaDevISR.UseVisualStyleBackColor = True
        '
        'chkSegmento
        '
        Me.chkSegmento.AutoSize = True
        Me.chkSegmento.Location = New System.Drawing.Point(14, 187)
        Me.chkSegmento.Name = "chkSegmento"
        Me.chkSegmento.Size = New System.Drawing.Size(329, 18)
        Me.chkSegmento.TabIndex = 6
        Me.chkSegmento.Text = "FINIQUITOS - Aplicar Separacion de Segmentos Fiscales"
        Me.chkSegmento.UseVisualStyleBackColor = True
        '
        'chkAplicaUma
        '
        Me.chkAplicaUma.AutoSize = True
        Me.chkAplicaUma.Location = New System.Drawing.Point(481, 29)
        Me.chkAplicaUma.Name = "chkAplicaUma"
        Me.chkAplicaUma.Size = New System.Drawing.Size(92, 18)
        Me.chkAplicaUma.TabIndex = 5
        Me.chkAplicaUma.Text = "Aplicar UMA"
        Me.chkAplicaUma.UseVisualStyleBackColor = True
        '
        'chkPrevisionFiscal
        '
        Me.chkPrevisionFiscal.AutoSize = True
        Me.chkPrevisionFiscal.Location = New System.Drawing.Point(481, 10)
        Me.chkPrevisionFiscal.Name = "chkPrevisionFiscal"
        Me.chkPrevisionFiscal.Size = New System.Drawing.Size(153, 18)
        Me.chkPrevisionFiscal.TabIndex = 4
        Me.chkPrevisionFiscal.Text = "Aplicar Prevision Fiscal"
        Me.chkPrevisionFiscal.UseVisualStyleBackColor = True
        '
        'chkAplicaCRP
        '
        Me.chkAplicaCRP.AutoSize = True
        Me.chkAplicaCRP.Location = New System.Drawing.Point(14, 167)
        Me.chkAplicaCRP.Name = "chkAplicaCRP"
        Me.chkAplicaCRP.Size = New System.Drawing.Size(404, 18)
        Me.chkAplicaCRP.TabIndex = 3
        Me.chkAplicaCRP.Text = "Aplicar Movimientos Afiliatorios (BR) en Cambio de Registro Patronal"
        Me.chkAplicaCRP.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.dtpHoraFinal)
        Me.GroupBox1.Controls.Add(Me.dtpHoraInicio)
        Me.GroupBox1.Controls.Add(Me.chkDomCC)
        Me.GroupBox1.Controls.Add(Me.chkSabCC)
        Me.GroupBox1.Controls.Add(Me.chkVieCC)
        Me.GroupBox1.Controls.Add(Me.chkJueCC)
        Me.GroupBox1.Controls.Add(Me.chkMieCC)
        Me.GroupBox1.Controls.Add(Me.chkMarCC)
        Me.GroupBox1.Controls.Add(Me.chkLunCC)
        Me.GroupBox1.Controls.Add(Me.Label43)
        Me.GroupBox1.Controls.Add(Me.chkAplicaFinSem)
        Me.GroupBox1.Controls.Add(Me.chkAplicaDiaSig)
        Me.GroupBox1.Controls.Add(Me.Label42)
        Me.GroupBox1.Controls.Add(Me.Label41)
        Me.GroupBox1.Location = New System.Drawing.Point(14, 25)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(454, 135)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'dtpHoraFinal
        '
        Me.dtpHoraFinal.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpHoraFinal.Location = New System.Drawing.Point(96, 42)
        Me.dtpHoraFinal.Name = "dtpHoraFinal"
        Me.dtpHoraFinal.ShowUpDown = True
        Me.dtpHoraFinal.Size = New System.Drawing.Size(108, 20)
        Me.dtpHoraFinal.TabIndex = 13
        '
        'dtpHoraInicio
        '
        Me.dtpHoraInicio.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpHoraInicio.Location = New System.Drawing.Point(96, 16)
        Me.dtpHoraInicio.Name = "dtpHoraInicio"
        Me.dtpHoraInicio.ShowUpDown = True
        Me.dtpHoraInicio.Size = New System.Drawing.Size(108, 20)
        Me.dtpHoraInicio.TabIndex = 12
        '
        'chkDomCC
        '
        Me.chkDomCC.AutoSize = True
        Me.chkDomCC.Location = New System.Drawing.Point(89, 114)
        Me.chkDomCC.Name = "chkDomCC"
        Me.chkDomCC.Size = New System.Drawing.Size(75, 18)
        Me.chkDomCC.TabIndex = 11
        Me.chkDomCC.Text = "Domingo"
        Me.chkDomCC.UseVisualStyleBackColor = True
        '
        'chkSabCC
        '
        Me.chkSabCC.AutoSize = True
        Me.chkSabCC.Location = New System.Drawing.Point(9, 114)
        Me.chkSabCC.Name = "chkSabCC"
        Me.chkSabCC.Size = New System.Drawing.Size(66, 18)
        Me.chkSabCC.TabIndex = 10
        Me.chkSabCC.Text = "Sabado"
        Me.chkSabCC.UseVisualStyleBackColor = True
        '
        'chkVieCC
        '
        Me.chkVieCC.AutoSize = True
        Me.chkVieCC.Location = New System.Drawing.Point(329, 95)
        Me.chkVieCC.Name = "chkVieCC"
        Me.chkVieCC.Size = New System.Drawing.Size(70, 18)
        Me.chkVieCC.TabIndex = 9
        Me.chkVieCC.Text = "Viernes"
        Me.chkVieCC.UseVisualStyleBackColor = True
        '
        'chkJueCC
        '
        Me.chkJueCC.AutoSize = True
        Me.chkJueCC.Location = New System.Drawing.Point(249, 95)
        Me.chkJueCC.Name = "chkJueCC"
        Me.chkJueCC.Size = New System.Drawing.Size(66, 18)
        Me.chkJueCC.TabIndex = 8
        Me.chkJueCC.Text = "Jueves"
        Me.chkJueCC.UseVisualStyleBackColor = True
        '
        'chkMieCC
        '
        Me.chkMieCC.AutoSize = True
        Me.chkMieCC.Location = New System.Drawing.Point(169, 95)
        Me.chkMieCC.Name = "chkMieCC"
        Me.chkMieCC.Size = New System.Drawing.Size(81, 18)
        Me.chkMieCC.TabIndex = 7
        Me.chkMieCC.Text = "Miercoles"
        Me.chkMieCC.UseVisualStyleBackColor = True
        '
        'chkMarCC
        '
        Me.chkMarCC.AutoSize = True
        Me.chkMarCC.Location = New System.Drawing.Point(89, 95)
        Me.chkMarCC.Name = "chkMarCC"
        Me.chkMarCC.Size = New System.Drawing.Size(65, 18)
        Me.chkMarCC.TabIndex = 6
        Me.chkMarCC.Text = "Martes"
        Me.chkMarCC.UseVisualStyleBackColor = True
        '
        'chkLunCC
        '
        Me.chkLunCC.AutoSize = True
        Me.chkLunCC.Location = New System.Drawing.Point(9, 95)
        Me.chkLunCC.Name = "chkLunCC"
        Me.chkLunCC.Size = New System.Drawing.Size(61, 18)
        Me.chkLunCC.TabIndex = 5
        Me.chkLunCC.Text = "Lunes"
        Me.chkLunCC.UseVisualStyleBackColor = True
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(6, 72)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(89, 14)
        Me.Label43.TabIndex = 4
        Me.Label43.Text = "Aplica los Dias:"
        '
        'chkAplicaFinSem
        '
        Me.chkAplicaFinSem.AutoSize = True
        Me.chkAplicaFinSem.Location = New System.Drawing.Point(230, 44)
        Me.chkAplicaFinSem.Name = "chkAplicaFinSem"
        Me.chkAplicaFinSem.Size = New System.Drawing.Size(210, 18)
        Me.chkAplicaFinSem.TabIndex = 3
        Me.chkAplicaFinSem.Text = "Aplicar Captura en Fin de Semana"
        Me.chkAplicaFinSem.UseVisualStyleBackColor = True
        '
        'chkAplicaDiaSig
        '
        Me.chkAplicaDiaSig.AutoSize = True
        Me.chkAplicaDiaSig.Location = New System.Drawing.Point(230, 20)
        Me.chkAplicaDiaSig.Name = "chkAplicaDiaSig"
        Me.chkAplicaDiaSig.Size = New System.Drawing.Size(201, 18)
        Me.chkAplicaDiaSig.TabIndex = 2
        Me.chkAplicaDiaSig.Text = "Aplicar Captura en Dia Siguiente"
        Me.chkAplicaDiaSig.UseVisualStyleBackColor = True
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(6, 45)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(75, 14)
        Me.Label42.TabIndex = 1
        Me.Label42.Text = "Horario Final"
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(6, 19)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(79, 14)
        Me.Label41.TabIndex = 0
        Me.Label41.Text = "Horario Inicio"
        '
        'chkAplicarCC
        '
        Me.chkAplicarCC.AutoSize = True
        Me.chkAplicarCC.Location = New System.Drawing.Point(14, 10)
        Me.chkAplicarCC.Name = "chkAplicarCC"
        Me.chkAplicarCC.Size = New System.Drawing.Size(296, 18)
        Me.chkAplicarCC.TabIndex = 0
        Me.chkAplicarCC.Text = "Aplicar Horario de Capturas en ABC-Trabajadores"
        Me.chkAplicarCC.UseVisualStyleBackColor = True
        '
        'chkAplicaCobroSUBS
        '
        Me.chkAplicaCobroSUBS.Location = New System.Drawing.Point(481, 79)
        Me.chkAplicaCobroSUBS.Name = "chkAplicaCobroSUBS"
        Me.chkAplicaCobroSUBS.Size = New System.Drawing.Size(168, 32)
        Me.chkAplicaCobroSUBS.TabIndex = 14
        Me.chkAplicaCobroSUBS.Text = "Aplica Cobro de Subsidio al Empleo por Ajuste"
        Me.chkAplicaCobroSUBS.UseVisualStyleBackColor = True
        '
        'NC560011
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(688, 406)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC560011"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC560011"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.NumDigitos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
