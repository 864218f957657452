Namespace ESPIRIT.CAPTURAS
Partial Class NC510011
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC510011))
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.cmbCategoria = New System.Windows.Forms.ComboBox()
        Me.tcConceptos = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.cmbAplicaEspecial2 = New System.Windows.Forms.ComboBox()
        Me.cmbAplicaCont = New System.Windows.Forms.ComboBox()
        Me.cmbExentoUma = New System.Windows.Forms.ComboBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.cmbAplicaUMA = New System.Windows.Forms.ComboBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.cmbAplicaEspecial = New System.Windows.Forms.ComboBox()
        Me.cmbAplicaNomina = New System.Windows.Forms.ComboBox()
        Me.cmbAplicaPtu = New System.Windows.Forms.ComboBox()
        Me.cmbAplicaAguinaldo = New System.Windows.Forms.ComboBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.cmbAplicaFondoAhorro = New System.Windows.Forms.ComboBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.chkDesglozar = New System.Windows.Forms.CheckBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.txtAuxiliar2 = New System.Windows.Forms.TextBox()
        Me.txtAuxiliar1 = New System.Windows.Forms.TextBox()
        Me.chkAplicaDepto = New System.Windows.Forms.CheckBox()
        Me.chkAplicaPoliza = New System.Windows.Forms.CheckBox()
        Me.txtCredito = New System.Windows.Forms.TextBox()
        Me.txtCargo = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmbAplicaFiniquito = New System.Windows.Forms.ComboBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.cmbOperacion = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cmbAplicaSaldos = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.txtTopeCap3 = New System.Windows.Forms.TextBox()
        Me.txtTopeCap2 = New System.Windows.Forms.TextBox()
        Me.txtTopeCap1 = New System.Windows.Forms.TextBox()
        Me.txtCap3 = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtCap2 = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtCap1 = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmbPSFiscal = New System.Windows.Forms.ComboBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.cmbClase = New System.Windows.Forms.ComboBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.cmbAplicaIETU = New System.Windows.Forms.ComboBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.cmbAplicaPSN = New System.Windows.Forms.ComboBox()
        Me.cmbTotaliza = New System.Windows.Forms.ComboBox()
        Me.cmbImpresion = New System.Windows.Forms.ComboBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cmbVariabilidad = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtOrden = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbVigente = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbFrecuencia = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cmbCalculoISPT = New System.Windows.Forms.ComboBox()
        Me.cmbTipo = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cmbFiniquitos = New System.Windows.Forms.ComboBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox16 = New System.Windows.Forms.GroupBox()
        Me.cmbAtfin = New System.Windows.Forms.ComboBox()
        Me.cmbAtnom = New System.Windows.Forms.ComboBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.GroupBox15 = New System.Windows.Forms.GroupBox()
        Me.cmbRefNeg = New System.Windows.Forms.ComboBox()
        Me.GroupBox14 = New System.Windows.Forms.GroupBox()
        Me.cmbSegmento = New System.Windows.Forms.ComboBox()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.cmbRecSIN = New System.Windows.Forms.ComboBox()
        Me.cmbRecPA = New System.Windows.Forms.ComboBox()
        Me.cmbRecNom = New System.Windows.Forms.ComboBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.txtEXsm = New System.Windows.Forms.TextBox()
        Me.txtEXpesos = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.cmbReferenciaSAT = New System.Windows.Forms.ComboBox()
        Me.cmbMostrarCapturas = New System.Windows.Forms.ComboBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.txtRefCruzada = New System.Windows.Forms.TextBox()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.cmbGastosAuse = New System.Windows.Forms.ComboBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.cmbEGPGrupo = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.cmbRubro = New System.Windows.Forms.ComboBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.cmbSeccionMELRETIX = New System.Windows.Forms.ComboBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.txtCriterio = New System.Windows.Forms.TextBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.txtDescripcion = New System.Windows.Forms.TextBox()
        Me.txtClave = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.tcConceptos.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox16.SuspendLayout()
        Me.GroupBox15.SuspendLayout()
        Me.GroupBox14.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        'staBar
        Me.staBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 462)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(839, 22)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 78
        Me.staBar.Text = "staBar"
        'sbpEsc
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 126
        'sbpMensaje
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 713
        'btnCerrar
        Me.btnCerrar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        Me.btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCerrar.Location = New System.Drawing.Point(112, 7)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(96, 30)
        Me.btnCerrar.TabIndex = 11
        Me.btnCerrar.Text = "      &Cerrar"
        'Panel2
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnCerrar)
        Me.Panel2.Controls.Add(Me.btnAceptar)
        Me.Panel2.Location = New System.Drawing.Point(616, 409)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(216, 44)
        Me.Panel2.TabIndex = 1
        'btnAceptar
        Me.btnAceptar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 7)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 30)
        Me.btnAceptar.TabIndex = 12
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Panel3
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.LinkLabel1)
        Me.Panel3.Location = New System.Drawing.Point(8, 7)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(776, 30)
        Me.Panel3.TabIndex = 79
        'Label1
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(742, 28)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "DETALLE DE CONCEPTOS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'LinkLabel1
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.LinkLabel1.Image = CType(resources.GetObject("LinkLabel1.Image"), System.Drawing.Image)
        Me.LinkLabel1.Location = New System.Drawing.Point(742, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(32, 28)
        Me.LinkLabel1.TabIndex = 80
        'Panel1
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label38)
        Me.Panel1.Controls.Add(Me.cmbCategoria)
        Me.Panel1.Controls.Add(Me.tcConceptos)
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Controls.Add(Me.txtDescripcion)
        Me.Panel1.Controls.Add(Me.txtClave)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(8, 45)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(825, 356)
        Me.Panel1.TabIndex = 80
        'Label38
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(485, 15)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(60, 14)
        Me.Label38.TabIndex = 96
        Me.Label38.Text = "Categoria"
        'cmbCategoria
        Me.cmbCategoria.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCategoria.FormattingEnabled = True
        Me.cmbCategoria.Items.AddRange(New Object() {"NORMAL", "REMANENTE"})
        Me.cmbCategoria.Location = New System.Drawing.Point(551, 12)
        Me.cmbCategoria.Name = "cmbCategoria"
        Me.cmbCategoria.Size = New System.Drawing.Size(121, 22)
        Me.cmbCategoria.TabIndex = 95
        'tcConceptos
        Me.tcConceptos.Controls.Add(Me.TabPage1)
        Me.tcConceptos.Controls.Add(Me.TabPage2)
        Me.tcConceptos.Controls.Add(Me.TabPage3)
        Me.tcConceptos.Location = New System.Drawing.Point(8, 36)
        Me.tcConceptos.Name = "tcConceptos"
        Me.tcConceptos.SelectedIndex = 0
        Me.tcConceptos.Size = New System.Drawing.Size(809, 313)
        Me.tcConceptos.TabIndex = 2
        'TabPage1
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Controls.Add(Me.GroupBox5)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(801, 286)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Generales"
        'GroupBox4
        Me.GroupBox4.Controls.Add(Me.Label47)
        Me.GroupBox4.Controls.Add(Me.Label46)
        Me.GroupBox4.Controls.Add(Me.cmbAplicaEspecial2)
        Me.GroupBox4.Controls.Add(Me.cmbAplicaCont)
        Me.GroupBox4.Controls.Add(Me.cmbExentoUma)
        Me.GroupBox4.Controls.Add(Me.Label45)
        Me.GroupBox4.Controls.Add(Me.cmbAplicaUMA)
        Me.GroupBox4.Controls.Add(Me.Label43)
        Me.GroupBox4.Controls.Add(Me.cmbAplicaEspecial)
        Me.GroupBox4.Controls.Add(Me.cmbAplicaNomina)
        Me.GroupBox4.Controls.Add(Me.cmbAplicaPtu)
        Me.GroupBox4.Controls.Add(Me.cmbAplicaAguinaldo)
        Me.GroupBox4.Controls.Add(Me.Label30)
        Me.GroupBox4.Controls.Add(Me.Label31)
        Me.GroupBox4.Controls.Add(Me.Label32)
        Me.GroupBox4.Controls.Add(Me.Label33)
        Me.GroupBox4.Controls.Add(Me.Label34)
        Me.GroupBox4.Controls.Add(Me.cmbAplicaFondoAhorro)
        Me.GroupBox4.Location = New System.Drawing.Point(281, 113)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(286, 170)
        Me.GroupBox4.TabIndex = 95
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Aplicar en Calculo"
        'Label47
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(148, 149)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(61, 14)
        Me.Label47.TabIndex = 114
        Me.Label47.Text = "Especial 2"
        'Label46
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(148, 121)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(79, 14)
        Me.Label46.TabIndex = 113
        Me.Label46.Text = "Contingencia"
        'cmbAplicaEspecial2
        Me.cmbAplicaEspecial2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAplicaEspecial2.FormattingEnabled = True
        Me.cmbAplicaEspecial2.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbAplicaEspecial2.Location = New System.Drawing.Point(232, 146)
        Me.cmbAplicaEspecial2.Name = "cmbAplicaEspecial2"
        Me.cmbAplicaEspecial2.Size = New System.Drawing.Size(45, 22)
        Me.cmbAplicaEspecial2.TabIndex = 112
        'cmbAplicaCont
        Me.cmbAplicaCont.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAplicaCont.FormattingEnabled = True
        Me.cmbAplicaCont.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbAplicaCont.Location = New System.Drawing.Point(232, 120)
        Me.cmbAplicaCont.Name = "cmbAplicaCont"
        Me.cmbAplicaCont.Size = New System.Drawing.Size(45, 22)
        Me.cmbAplicaCont.TabIndex = 111
        'cmbExentoUma
        Me.cmbExentoUma.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbExentoUma.FormattingEnabled = True
        Me.cmbExentoUma.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbExentoUma.Location = New System.Drawing.Point(232, 18)
        Me.cmbExentoUma.Name = "cmbExentoUma"
        Me.cmbExentoUma.Size = New System.Drawing.Size(45, 22)
        Me.cmbExentoUma.TabIndex = 110
        'Label45
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(148, 23)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(44, 14)
        Me.Label45.TabIndex = 109
        Me.Label45.Text = "Exento"
        'cmbAplicaUMA
        Me.cmbAplicaUMA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAplicaUMA.FormattingEnabled = True
        Me.cmbAplicaUMA.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbAplicaUMA.Location = New System.Drawing.Point(94, 18)
        Me.cmbAplicaUMA.Name = "cmbAplicaUMA"
        Me.cmbAplicaUMA.Size = New System.Drawing.Size(45, 22)
        Me.cmbAplicaUMA.TabIndex = 108
        'Label43
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(9, 21)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(62, 14)
        Me.Label43.TabIndex = 107
        Me.Label43.Text = "Pago UMA"
        'cmbAplicaEspecial
        Me.cmbAplicaEspecial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAplicaEspecial.FormattingEnabled = True
        Me.cmbAplicaEspecial.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbAplicaEspecial.Location = New System.Drawing.Point(94, 143)
        Me.cmbAplicaEspecial.Name = "cmbAplicaEspecial"
        Me.cmbAplicaEspecial.Size = New System.Drawing.Size(45, 22)
        Me.cmbAplicaEspecial.TabIndex = 106
        'cmbAplicaNomina
        Me.cmbAplicaNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAplicaNomina.FormattingEnabled = True
        Me.cmbAplicaNomina.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbAplicaNomina.Location = New System.Drawing.Point(94, 43)
        Me.cmbAplicaNomina.Name = "cmbAplicaNomina"
        Me.cmbAplicaNomina.Size = New System.Drawing.Size(45, 22)
        Me.cmbAplicaNomina.TabIndex = 105
        'cmbAplicaPtu
        Me.cmbAplicaPtu.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAplicaPtu.FormattingEnabled = True
        Me.cmbAplicaPtu.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbAplicaPtu.Location = New System.Drawing.Point(94, 68)
        Me.cmbAplicaPtu.Name = "cmbAplicaPtu"
        Me.cmbAplicaPtu.Size = New System.Drawing.Size(45, 22)
        Me.cmbAplicaPtu.TabIndex = 104
        'cmbAplicaAguinaldo
        Me.cmbAplicaAguinaldo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAplicaAguinaldo.FormattingEnabled = True
        Me.cmbAplicaAguinaldo.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbAplicaAguinaldo.Location = New System.Drawing.Point(94, 93)
        Me.cmbAplicaAguinaldo.Name = "cmbAplicaAguinaldo"
        Me.cmbAplicaAguinaldo.Size = New System.Drawing.Size(45, 22)
        Me.cmbAplicaAguinaldo.TabIndex = 103
        'Label30
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(9, 46)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(48, 14)
        Me.Label30.TabIndex = 97
        Me.Label30.Text = "Nomina"
        'Label31
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(9, 74)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(28, 14)
        Me.Label31.TabIndex = 98
        Me.Label31.Text = "PTU"
        'Label32
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(9, 100)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(62, 14)
        Me.Label32.TabIndex = 99
        Me.Label32.Text = "Aguinaldo"
        'Label33
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(9, 123)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(83, 14)
        Me.Label33.TabIndex = 100
        Me.Label33.Text = "Fondo Ahorro"
        'Label34
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(9, 149)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(52, 14)
        Me.Label34.TabIndex = 101
        Me.Label34.Text = "Especial"
        'cmbAplicaFondoAhorro
        Me.cmbAplicaFondoAhorro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAplicaFondoAhorro.FormattingEnabled = True
        Me.cmbAplicaFondoAhorro.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbAplicaFondoAhorro.Location = New System.Drawing.Point(94, 118)
        Me.cmbAplicaFondoAhorro.Name = "cmbAplicaFondoAhorro"
        Me.cmbAplicaFondoAhorro.Size = New System.Drawing.Size(45, 22)
        Me.cmbAplicaFondoAhorro.TabIndex = 102
        'GroupBox5
        Me.GroupBox5.Controls.Add(Me.chkDesglozar)
        Me.GroupBox5.Controls.Add(Me.Label40)
        Me.GroupBox5.Controls.Add(Me.Label39)
        Me.GroupBox5.Controls.Add(Me.txtAuxiliar2)
        Me.GroupBox5.Controls.Add(Me.txtAuxiliar1)
        Me.GroupBox5.Controls.Add(Me.chkAplicaDepto)
        Me.GroupBox5.Controls.Add(Me.chkAplicaPoliza)
        Me.GroupBox5.Controls.Add(Me.txtCredito)
        Me.GroupBox5.Controls.Add(Me.txtCargo)
        Me.GroupBox5.Controls.Add(Me.Label19)
        Me.GroupBox5.Controls.Add(Me.Label18)
        Me.GroupBox5.Location = New System.Drawing.Point(573, 8)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(221, 146)
        Me.GroupBox5.TabIndex = 93
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Contable"
        'chkDesglozar
        Me.chkDesglozar.AutoSize = True
        Me.chkDesglozar.Location = New System.Drawing.Point(9, 32)
        Me.chkDesglozar.Name = "chkDesglozar"
        Me.chkDesglozar.Size = New System.Drawing.Size(81, 18)
        Me.chkDesglozar.TabIndex = 22
        Me.chkDesglozar.Text = "Desglozar"
        Me.chkDesglozar.UseVisualStyleBackColor = True
        'Label40
        Me.Label40.Location = New System.Drawing.Point(5, 122)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(57, 14)
        Me.Label40.TabIndex = 21
        Me.Label40.Text = "Auxiliar 2"
        'Label39
        Me.Label39.Location = New System.Drawing.Point(5, 100)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(57, 15)
        Me.Label39.TabIndex = 20
        Me.Label39.Text = "Auxiliar 1"
        'txtAuxiliar2
        Me.txtAuxiliar2.Location = New System.Drawing.Point(65, 120)
        Me.txtAuxiliar2.MaxLength = 30
        Me.txtAuxiliar2.Name = "txtAuxiliar2"
        Me.txtAuxiliar2.Size = New System.Drawing.Size(146, 20)
        Me.txtAuxiliar2.TabIndex = 19
        'txtAuxiliar1
        Me.txtAuxiliar1.Location = New System.Drawing.Point(65, 97)
        Me.txtAuxiliar1.MaxLength = 30
        Me.txtAuxiliar1.Name = "txtAuxiliar1"
        Me.txtAuxiliar1.Size = New System.Drawing.Size(146, 20)
        Me.txtAuxiliar1.TabIndex = 18
        'chkAplicaDepto
        Me.chkAplicaDepto.AutoSize = True
        Me.chkAplicaDepto.Location = New System.Drawing.Point(121, 16)
        Me.chkAplicaDepto.Name = "chkAplicaDepto"
        Me.chkAplicaDepto.Size = New System.Drawing.Size(97, 18)
        Me.chkAplicaDepto.TabIndex = 17
        Me.chkAplicaDepto.Text = "Aplica Depto."
        Me.chkAplicaDepto.UseVisualStyleBackColor = True
        'chkAplicaPoliza
        Me.chkAplicaPoliza.AutoSize = True
        Me.chkAplicaPoliza.Location = New System.Drawing.Point(9, 16)
        Me.chkAplicaPoliza.Name = "chkAplicaPoliza"
        Me.chkAplicaPoliza.Size = New System.Drawing.Size(94, 18)
        Me.chkAplicaPoliza.TabIndex = 16
        Me.chkAplicaPoliza.Text = "Aplica Poliza"
        Me.chkAplicaPoliza.UseVisualStyleBackColor = True
        'txtCredito
        Me.txtCredito.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCredito.Location = New System.Drawing.Point(65, 75)
        Me.txtCredito.MaxLength = 30
        Me.txtCredito.Name = "txtCredito"
        Me.txtCredito.Size = New System.Drawing.Size(146, 20)
        Me.txtCredito.TabIndex = 15
        'txtCargo
        Me.txtCargo.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCargo.Location = New System.Drawing.Point(65, 53)
        Me.txtCargo.MaxLength = 30
        Me.txtCargo.Name = "txtCargo"
        Me.txtCargo.Size = New System.Drawing.Size(146, 20)
        Me.txtCargo.TabIndex = 14
        'Label19
        Me.Label19.Location = New System.Drawing.Point(5, 77)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(48, 15)
        Me.Label19.TabIndex = 1
        Me.Label19.Text = "Credito"
        'Label18
        Me.Label18.Location = New System.Drawing.Point(5, 55)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(48, 15)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "Cargo"
        'GroupBox2
        Me.GroupBox2.Controls.Add(Me.cmbAplicaFiniquito)
        Me.GroupBox2.Controls.Add(Me.Label22)
        Me.GroupBox2.Controls.Add(Me.cmbOperacion)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.cmbAplicaSaldos)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Location = New System.Drawing.Point(573, 164)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(221, 118)
        Me.GroupBox2.TabIndex = 92
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Aplicar Saldos"
        'cmbAplicaFiniquito
        Me.cmbAplicaFiniquito.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAplicaFiniquito.Items.AddRange(New Object() {"Liquidar Saldo", "Abonar", "Captura", "No Aplica", "Deuda en F.Ahorro"})
        Me.cmbAplicaFiniquito.Location = New System.Drawing.Point(84, 71)
        Me.cmbAplicaFiniquito.Name = "cmbAplicaFiniquito"
        Me.cmbAplicaFiniquito.Size = New System.Drawing.Size(120, 22)
        Me.cmbAplicaFiniquito.TabIndex = 15
        'Label22
        Me.Label22.Location = New System.Drawing.Point(7, 73)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(70, 15)
        Me.Label22.TabIndex = 14
        Me.Label22.Text = "En Finiquito"
        'cmbOperacion
        Me.cmbOperacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperacion.Items.AddRange(New Object() {"Descontar", "Acumular"})
        Me.cmbOperacion.Location = New System.Drawing.Point(83, 45)
        Me.cmbOperacion.Name = "cmbOperacion"
        Me.cmbOperacion.Size = New System.Drawing.Size(121, 22)
        Me.cmbOperacion.TabIndex = 13
        'Label11
        Me.Label11.Location = New System.Drawing.Point(5, 48)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(64, 15)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "Operacion"
        'cmbAplicaSaldos
        Me.cmbAplicaSaldos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAplicaSaldos.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbAplicaSaldos.Location = New System.Drawing.Point(82, 20)
        Me.cmbAplicaSaldos.Name = "cmbAplicaSaldos"
        Me.cmbAplicaSaldos.Size = New System.Drawing.Size(50, 22)
        Me.cmbAplicaSaldos.TabIndex = 12
        'Label10
        Me.Label10.Location = New System.Drawing.Point(5, 23)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(70, 15)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "En Nomina"
        'GroupBox3
        Me.GroupBox3.Controls.Add(Me.Label44)
        Me.GroupBox3.Controls.Add(Me.txtTopeCap3)
        Me.GroupBox3.Controls.Add(Me.txtTopeCap2)
        Me.GroupBox3.Controls.Add(Me.txtTopeCap1)
        Me.GroupBox3.Controls.Add(Me.txtCap3)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.txtCap2)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.txtCap1)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Location = New System.Drawing.Point(280, 8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(287, 98)
        Me.GroupBox3.TabIndex = 91
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Capturas"
        'Label44
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(197, -1)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(34, 14)
        Me.Label44.TabIndex = 15
        Me.Label44.Text = "Tope"
        'txtTopeCap3
        Me.txtTopeCap3.Location = New System.Drawing.Point(183, 70)
        Me.txtTopeCap3.Name = "txtTopeCap3"
        Me.txtTopeCap3.Size = New System.Drawing.Size(64, 20)
        Me.txtTopeCap3.TabIndex = 14
        'txtTopeCap2
        Me.txtTopeCap2.Location = New System.Drawing.Point(183, 42)
        Me.txtTopeCap2.Name = "txtTopeCap2"
        Me.txtTopeCap2.Size = New System.Drawing.Size(64, 20)
        Me.txtTopeCap2.TabIndex = 13
        'txtTopeCap1
        Me.txtTopeCap1.Location = New System.Drawing.Point(183, 17)
        Me.txtTopeCap1.Name = "txtTopeCap1"
        Me.txtTopeCap1.Size = New System.Drawing.Size(64, 20)
        Me.txtTopeCap1.TabIndex = 12
        'txtCap3
        Me.txtCap3.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCap3.Location = New System.Drawing.Point(67, 70)
        Me.txtCap3.MaxLength = 20
        Me.txtCap3.Name = "txtCap3"
        Me.txtCap3.Size = New System.Drawing.Size(98, 20)
        Me.txtCap3.TabIndex = 11
        'Label14
        Me.Label14.Location = New System.Drawing.Point(6, 73)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(59, 15)
        Me.Label14.TabIndex = 4
        Me.Label14.Text = "Captura 3"
        'txtCap2
        Me.txtCap2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCap2.Location = New System.Drawing.Point(67, 43)
        Me.txtCap2.MaxLength = 20
        Me.txtCap2.Name = "txtCap2"
        Me.txtCap2.Size = New System.Drawing.Size(98, 20)
        Me.txtCap2.TabIndex = 10
        'Label13
        Me.Label13.Location = New System.Drawing.Point(6, 45)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(59, 15)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "Captura 2"
        'txtCap1
        Me.txtCap1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCap1.Location = New System.Drawing.Point(67, 17)
        Me.txtCap1.MaxLength = 20
        Me.txtCap1.Name = "txtCap1"
        Me.txtCap1.Size = New System.Drawing.Size(98, 20)
        Me.txtCap1.TabIndex = 9
        'Label12
        Me.Label12.Location = New System.Drawing.Point(6, 19)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(59, 14)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Captura 1"
        'GroupBox1
        Me.GroupBox1.Controls.Add(Me.cmbPSFiscal)
        Me.GroupBox1.Controls.Add(Me.Label42)
        Me.GroupBox1.Controls.Add(Me.cmbClase)
        Me.GroupBox1.Controls.Add(Me.Label41)
        Me.GroupBox1.Controls.Add(Me.cmbAplicaIETU)
        Me.GroupBox1.Controls.Add(Me.Label29)
        Me.GroupBox1.Controls.Add(Me.cmbAplicaPSN)
        Me.GroupBox1.Controls.Add(Me.cmbTotaliza)
        Me.GroupBox1.Controls.Add(Me.cmbImpresion)
        Me.GroupBox1.Controls.Add(Me.Label27)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.cmbVariabilidad)
        Me.GroupBox1.Controls.Add(Me.Label17)
        Me.GroupBox1.Controls.Add(Me.txtOrden)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.cmbVigente)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.cmbFrecuencia)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.cmbCalculoISPT)
        Me.GroupBox1.Controls.Add(Me.cmbTipo)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.cmbFiniquitos)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(269, 275)
        Me.GroupBox1.TabIndex = 89
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Generales"
        'cmbPSFiscal
        Me.cmbPSFiscal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPSFiscal.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbPSFiscal.Location = New System.Drawing.Point(207, 248)
        Me.cmbPSFiscal.Name = "cmbPSFiscal"
        Me.cmbPSFiscal.Size = New System.Drawing.Size(50, 22)
        Me.cmbPSFiscal.TabIndex = 100
        'Label42
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(142, 252)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(63, 14)
        Me.Label42.TabIndex = 99
        Me.Label42.Text = "P. S. Fiscal"
        'cmbClase
        Me.cmbClase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbClase.FormattingEnabled = True
        Me.cmbClase.Items.AddRange(New Object() {"NORMAL", "AJUSTE"})
        Me.cmbClase.Location = New System.Drawing.Point(181, 220)
        Me.cmbClase.Name = "cmbClase"
        Me.cmbClase.Size = New System.Drawing.Size(76, 22)
        Me.cmbClase.TabIndex = 98
        'Label41
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(142, 224)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(38, 14)
        Me.Label41.TabIndex = 97
        Me.Label41.Text = "Clase"
        'cmbAplicaIETU
        Me.cmbAplicaIETU.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAplicaIETU.FormattingEnabled = True
        Me.cmbAplicaIETU.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbAplicaIETU.Location = New System.Drawing.Point(85, 247)
        Me.cmbAplicaIETU.Name = "cmbAplicaIETU"
        Me.cmbAplicaIETU.Size = New System.Drawing.Size(50, 22)
        Me.cmbAplicaIETU.TabIndex = 96
        'Label29
        Me.Label29.Location = New System.Drawing.Point(7, 251)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(77, 12)
        Me.Label29.TabIndex = 16
        Me.Label29.Text = "Aplica IETU"
        'cmbAplicaPSN
        Me.cmbAplicaPSN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAplicaPSN.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbAplicaPSN.Location = New System.Drawing.Point(85, 220)
        Me.cmbAplicaPSN.Name = "cmbAplicaPSN"
        Me.cmbAplicaPSN.Size = New System.Drawing.Size(50, 22)
        Me.cmbAplicaPSN.TabIndex = 96
        'cmbTotaliza
        Me.cmbTotaliza.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTotaliza.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbTotaliza.Location = New System.Drawing.Point(207, 191)
        Me.cmbTotaliza.Name = "cmbTotaliza"
        Me.cmbTotaliza.Size = New System.Drawing.Size(50, 22)
        Me.cmbTotaliza.TabIndex = 19
        'cmbImpresion
        Me.cmbImpresion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbImpresion.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbImpresion.Location = New System.Drawing.Point(207, 161)
        Me.cmbImpresion.Name = "cmbImpresion"
        Me.cmbImpresion.Size = New System.Drawing.Size(50, 22)
        Me.cmbImpresion.TabIndex = 18
        'Label27
        Me.Label27.Location = New System.Drawing.Point(7, 223)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(75, 15)
        Me.Label27.TabIndex = 95
        Me.Label27.Text = "Aplica % S/N"
        'Label7
        Me.Label7.Location = New System.Drawing.Point(142, 164)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(61, 15)
        Me.Label7.TabIndex = 84
        Me.Label7.Text = "Imprimir"
        'Label9
        Me.Label9.Location = New System.Drawing.Point(142, 194)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(61, 15)
        Me.Label9.TabIndex = 88
        Me.Label9.Text = "Totaliza"
        'cmbVariabilidad
        Me.cmbVariabilidad.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVariabilidad.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbVariabilidad.Location = New System.Drawing.Point(85, 191)
        Me.cmbVariabilidad.Name = "cmbVariabilidad"
        Me.cmbVariabilidad.Size = New System.Drawing.Size(50, 22)
        Me.cmbVariabilidad.TabIndex = 8
        'Label17
        Me.Label17.Location = New System.Drawing.Point(6, 194)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(76, 15)
        Me.Label17.TabIndex = 94
        Me.Label17.Text = "Variabilidad"
        'txtOrden
        Me.txtOrden.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtOrden.Location = New System.Drawing.Point(84, 19)
        Me.txtOrden.MaxLength = 5
        Me.txtOrden.Name = "txtOrden"
        Me.txtOrden.Size = New System.Drawing.Size(74, 20)
        Me.txtOrden.TabIndex = 2
        'Label16
        Me.Label16.Location = New System.Drawing.Point(6, 21)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(72, 15)
        Me.Label16.TabIndex = 92
        Me.Label16.Text = "Orden"
        'Label5
        Me.Label5.Location = New System.Drawing.Point(6, 78)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(73, 15)
        Me.Label5.TabIndex = 80
        Me.Label5.Text = "Vigente"
        'cmbVigente
        Me.cmbVigente.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVigente.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbVigente.Location = New System.Drawing.Point(84, 76)
        Me.cmbVigente.Name = "cmbVigente"
        Me.cmbVigente.Size = New System.Drawing.Size(50, 22)
        Me.cmbVigente.TabIndex = 4
        'Label6
        Me.Label6.Location = New System.Drawing.Point(6, 107)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(75, 15)
        Me.Label6.TabIndex = 82
        Me.Label6.Text = "Frecuencia"
        'cmbFrecuencia
        Me.cmbFrecuencia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFrecuencia.Items.AddRange(New Object() {"A) En esta nomina", "B) Permanente", "C) Acumulativa", "D) No. de Periodos", "E) Prestamos"})
        Me.cmbFrecuencia.Location = New System.Drawing.Point(85, 105)
        Me.cmbFrecuencia.Name = "cmbFrecuencia"
        Me.cmbFrecuencia.Size = New System.Drawing.Size(136, 22)
        Me.cmbFrecuencia.TabIndex = 5
        'Label8
        Me.Label8.Location = New System.Drawing.Point(6, 135)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(75, 15)
        Me.Label8.TabIndex = 86
        Me.Label8.Text = "Calculo ISPT"
        'cmbCalculoISPT
        Me.cmbCalculoISPT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCalculoISPT.Items.AddRange(New Object() {"Art. 80", "Art. 86", "Art. 79", "No Aplica"})
        Me.cmbCalculoISPT.Location = New System.Drawing.Point(85, 133)
        Me.cmbCalculoISPT.Name = "cmbCalculoISPT"
        Me.cmbCalculoISPT.Size = New System.Drawing.Size(121, 22)
        Me.cmbCalculoISPT.TabIndex = 6
        'cmbTipo
        Me.cmbTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTipo.Items.AddRange(New Object() {"Percepcion", "Deduccion", "Concepto"})
        Me.cmbTipo.Location = New System.Drawing.Point(84, 48)
        Me.cmbTipo.Name = "cmbTipo"
        Me.cmbTipo.Size = New System.Drawing.Size(121, 22)
        Me.cmbTipo.TabIndex = 3
        'Label4
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 50)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(74, 15)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Tipo"
        'Label15
        Me.Label15.Location = New System.Drawing.Point(6, 164)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(71, 15)
        Me.Label15.TabIndex = 91
        Me.Label15.Text = "Finiquitos"
        'cmbFiniquitos
        Me.cmbFiniquitos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFiniquitos.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbFiniquitos.Location = New System.Drawing.Point(85, 162)
        Me.cmbFiniquitos.Name = "cmbFiniquitos"
        Me.cmbFiniquitos.Size = New System.Drawing.Size(50, 22)
        Me.cmbFiniquitos.TabIndex = 7
        'TabPage2
        Me.TabPage2.Controls.Add(Me.GroupBox16)
        Me.TabPage2.Controls.Add(Me.GroupBox15)
        Me.TabPage2.Controls.Add(Me.GroupBox14)
        Me.TabPage2.Controls.Add(Me.GroupBox13)
        Me.TabPage2.Controls.Add(Me.GroupBox6)
        Me.TabPage2.Controls.Add(Me.GroupBox12)
        Me.TabPage2.Controls.Add(Me.cmbMostrarCapturas)
        Me.TabPage2.Controls.Add(Me.Label28)
        Me.TabPage2.Controls.Add(Me.GroupBox11)
        Me.TabPage2.Controls.Add(Me.GroupBox10)
        Me.TabPage2.Controls.Add(Me.GroupBox9)
        Me.TabPage2.Controls.Add(Me.GroupBox8)
        Me.TabPage2.Controls.Add(Me.GroupBox7)
        Me.TabPage2.Location = New System.Drawing.Point(4, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(801, 286)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Propiedades Adicionales"
        'GroupBox16
        Me.GroupBox16.Controls.Add(Me.cmbAtfin)
        Me.GroupBox16.Controls.Add(Me.cmbAtnom)
        Me.GroupBox16.Controls.Add(Me.Label49)
        Me.GroupBox16.Controls.Add(Me.Label48)
        Me.GroupBox16.Location = New System.Drawing.Point(543, 180)
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.Size = New System.Drawing.Size(250, 48)
        Me.GroupBox16.TabIndex = 99
        Me.GroupBox16.TabStop = False
        Me.GroupBox16.Text = "Aplica en Timbrado"
        'cmbAtfin
        Me.cmbAtfin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAtfin.FormattingEnabled = True
        Me.cmbAtfin.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbAtfin.Location = New System.Drawing.Point(181, 17)
        Me.cmbAtfin.Name = "cmbAtfin"
        Me.cmbAtfin.Size = New System.Drawing.Size(54, 22)
        Me.cmbAtfin.TabIndex = 3
        'cmbAtnom
        Me.cmbAtnom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAtnom.FormattingEnabled = True
        Me.cmbAtnom.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbAtnom.Location = New System.Drawing.Point(55, 18)
        Me.cmbAtnom.Name = "cmbAtnom"
        Me.cmbAtnom.Size = New System.Drawing.Size(54, 22)
        Me.cmbAtnom.TabIndex = 2
        'Label49
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(121, 22)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(54, 14)
        Me.Label49.TabIndex = 1
        Me.Label49.Text = "Finiquito"
        'Label48
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(5, 22)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(48, 14)
        Me.Label48.TabIndex = 0
        Me.Label48.Text = "Nomina"
        'GroupBox15
        Me.GroupBox15.Controls.Add(Me.cmbRefNeg)
        Me.GroupBox15.Location = New System.Drawing.Point(340, 228)
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Size = New System.Drawing.Size(403, 46)
        Me.GroupBox15.TabIndex = 98
        Me.GroupBox15.TabStop = False
        Me.GroupBox15.Text = "Referencia por Ajuste Negativo"
        'cmbRefNeg
        Me.cmbRefNeg.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRefNeg.FormattingEnabled = True
        Me.cmbRefNeg.Location = New System.Drawing.Point(6, 17)
        Me.cmbRefNeg.Name = "cmbRefNeg"
        Me.cmbRefNeg.Size = New System.Drawing.Size(390, 22)
        Me.cmbRefNeg.TabIndex = 0
        'GroupBox14
        Me.GroupBox14.Controls.Add(Me.cmbSegmento)
        Me.GroupBox14.Location = New System.Drawing.Point(337, 180)
        Me.GroupBox14.Name = "GroupBox14"
        Me.GroupBox14.Size = New System.Drawing.Size(200, 48)
        Me.GroupBox14.TabIndex = 97
        Me.GroupBox14.TabStop = False
        Me.GroupBox14.Text = "Finiquitos : Segmento Fiscal"
        'cmbSegmento
        Me.cmbSegmento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSegmento.FormattingEnabled = True
        Me.cmbSegmento.Items.AddRange(New Object() {"Ordinario", "Liquidacion", "Jubilacion"})
        Me.cmbSegmento.Location = New System.Drawing.Point(9, 17)
        Me.cmbSegmento.Name = "cmbSegmento"
        Me.cmbSegmento.Size = New System.Drawing.Size(172, 22)
        Me.cmbSegmento.TabIndex = 0
        'GroupBox13
        Me.GroupBox13.Controls.Add(Me.cmbRecSIN)
        Me.GroupBox13.Controls.Add(Me.cmbRecPA)
        Me.GroupBox13.Controls.Add(Me.cmbRecNom)
        Me.GroupBox13.Controls.Add(Me.Label37)
        Me.GroupBox13.Controls.Add(Me.Label36)
        Me.GroupBox13.Controls.Add(Me.Label35)
        Me.GroupBox13.Location = New System.Drawing.Point(193, 180)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(138, 98)
        Me.GroupBox13.TabIndex = 96
        Me.GroupBox13.TabStop = False
        Me.GroupBox13.Text = "Aplica en Recibos"
        'cmbRecSIN
        Me.cmbRecSIN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRecSIN.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbRecSIN.Location = New System.Drawing.Point(74, 68)
        Me.cmbRecSIN.Name = "cmbRecSIN"
        Me.cmbRecSIN.Size = New System.Drawing.Size(50, 22)
        Me.cmbRecSIN.TabIndex = 21
        'cmbRecPA
        Me.cmbRecPA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRecPA.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbRecPA.Location = New System.Drawing.Point(74, 45)
        Me.cmbRecPA.Name = "cmbRecPA"
        Me.cmbRecPA.Size = New System.Drawing.Size(50, 22)
        Me.cmbRecPA.TabIndex = 20
        'cmbRecNom
        Me.cmbRecNom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRecNom.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbRecNom.Location = New System.Drawing.Point(74, 19)
        Me.cmbRecNom.Name = "cmbRecNom"
        Me.cmbRecNom.Size = New System.Drawing.Size(50, 22)
        Me.cmbRecNom.TabIndex = 19
        'Label37
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(6, 71)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(57, 14)
        Me.Label37.TabIndex = 2
        Me.Label37.Text = "Sindicato"
        'Label36
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(6, 48)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(52, 14)
        Me.Label36.TabIndex = 1
        Me.Label36.Text = "Pension"
        'Label35
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(6, 23)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(48, 14)
        Me.Label35.TabIndex = 0
        Me.Label35.Text = "Nomina"
        'GroupBox6
        Me.GroupBox6.Controls.Add(Me.txtEXsm)
        Me.GroupBox6.Controls.Add(Me.txtEXpesos)
        Me.GroupBox6.Controls.Add(Me.Label21)
        Me.GroupBox6.Controls.Add(Me.Label20)
        Me.GroupBox6.Location = New System.Drawing.Point(8, 180)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(179, 99)
        Me.GroupBox6.TabIndex = 95
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Exentos"
        'txtEXsm
        Me.txtEXsm.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtEXsm.Location = New System.Drawing.Point(118, 47)
        Me.txtEXsm.Name = "txtEXsm"
        Me.txtEXsm.Size = New System.Drawing.Size(51, 20)
        Me.txtEXsm.TabIndex = 17
        Me.txtEXsm.Text = "0"
        'txtEXpesos
        Me.txtEXpesos.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtEXpesos.Location = New System.Drawing.Point(118, 19)
        Me.txtEXpesos.Name = "txtEXpesos"
        Me.txtEXpesos.Size = New System.Drawing.Size(51, 20)
        Me.txtEXpesos.TabIndex = 16
        Me.txtEXpesos.Text = "0"
        'Label21
        Me.Label21.Location = New System.Drawing.Point(6, 50)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(100, 15)
        Me.Label21.TabIndex = 1
        Me.Label21.Text = "Veces en SM"
        'Label20
        Me.Label20.Location = New System.Drawing.Point(6, 21)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(110, 15)
        Me.Label20.TabIndex = 0
        Me.Label20.Text = "Cantidad en Pesos"
        'GroupBox12
        Me.GroupBox12.Controls.Add(Me.cmbReferenciaSAT)
        Me.GroupBox12.Location = New System.Drawing.Point(175, 122)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New System.Drawing.Size(618, 49)
        Me.GroupBox12.TabIndex = 7
        Me.GroupBox12.TabStop = False
        Me.GroupBox12.Text = "Referencia SAT"
        'cmbReferenciaSAT
        Me.cmbReferenciaSAT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbReferenciaSAT.FormattingEnabled = True
        Me.cmbReferenciaSAT.Location = New System.Drawing.Point(12, 20)
        Me.cmbReferenciaSAT.Name = "cmbReferenciaSAT"
        Me.cmbReferenciaSAT.Size = New System.Drawing.Size(549, 22)
        Me.cmbReferenciaSAT.TabIndex = 0
        'cmbMostrarCapturas
        Me.cmbMostrarCapturas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMostrarCapturas.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbMostrarCapturas.Location = New System.Drawing.Point(73, 143)
        Me.cmbMostrarCapturas.Name = "cmbMostrarCapturas"
        Me.cmbMostrarCapturas.Size = New System.Drawing.Size(80, 22)
        Me.cmbMostrarCapturas.TabIndex = 6
        'Label28
        Me.Label28.Location = New System.Drawing.Point(16, 147)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(56, 14)
        Me.Label28.TabIndex = 5
        Me.Label28.Text = "Mostrar"
        'GroupBox11
        Me.GroupBox11.Location = New System.Drawing.Point(8, 122)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(159, 49)
        Me.GroupBox11.TabIndex = 4
        Me.GroupBox11.TabStop = False
        Me.GroupBox11.Text = "Capturas en Cero    "
        'GroupBox10
        Me.GroupBox10.Controls.Add(Me.txtRefCruzada)
        Me.GroupBox10.Location = New System.Drawing.Point(440, 67)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(353, 48)
        Me.GroupBox10.TabIndex = 3
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Referencia Cruzada"
        'txtRefCruzada
        Me.txtRefCruzada.Location = New System.Drawing.Point(7, 22)
        Me.txtRefCruzada.MaxLength = 30
        Me.txtRefCruzada.Name = "txtRefCruzada"
        Me.txtRefCruzada.Size = New System.Drawing.Size(289, 20)
        Me.txtRefCruzada.TabIndex = 0
        'GroupBox9
        Me.GroupBox9.Controls.Add(Me.cmbGastosAuse)
        Me.GroupBox9.Controls.Add(Me.Label26)
        Me.GroupBox9.Location = New System.Drawing.Point(265, 66)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(159, 49)
        Me.GroupBox9.TabIndex = 2
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "GASTOS AUSENTISMOS"
        'cmbGastosAuse
        Me.cmbGastosAuse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGastosAuse.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbGastosAuse.Location = New System.Drawing.Point(64, 21)
        Me.cmbGastosAuse.Name = "cmbGastosAuse"
        Me.cmbGastosAuse.Size = New System.Drawing.Size(80, 22)
        Me.cmbGastosAuse.TabIndex = 1
        'Label26
        Me.Label26.Location = New System.Drawing.Point(8, 26)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(48, 15)
        Me.Label26.TabIndex = 0
        Me.Label26.Text = "Aplica: "
        'GroupBox8
        Me.GroupBox8.Controls.Add(Me.cmbEGPGrupo)
        Me.GroupBox8.Controls.Add(Me.Label25)
        Me.GroupBox8.Location = New System.Drawing.Point(8, 66)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(250, 49)
        Me.GroupBox8.TabIndex = 1
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Estadistico : GASTOS DE PERSONAL"
        'cmbEGPGrupo
        Me.cmbEGPGrupo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEGPGrupo.Items.AddRange(New Object() {"No Aplica", "Salarios", "Gratificacion", "Extras", "Fondo Ahorro", "Imss", "Infonavit", "Vales Despensa"})
        Me.cmbEGPGrupo.Location = New System.Drawing.Point(72, 21)
        Me.cmbEGPGrupo.Name = "cmbEGPGrupo"
        Me.cmbEGPGrupo.Size = New System.Drawing.Size(160, 22)
        Me.cmbEGPGrupo.TabIndex = 1
        'Label25
        Me.Label25.Location = New System.Drawing.Point(8, 24)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(48, 15)
        Me.Label25.TabIndex = 0
        Me.Label25.Text = "Grupo:"
        'GroupBox7
        Me.GroupBox7.Controls.Add(Me.cmbRubro)
        Me.GroupBox7.Controls.Add(Me.Label24)
        Me.GroupBox7.Controls.Add(Me.cmbSeccionMELRETIX)
        Me.GroupBox7.Controls.Add(Me.Label23)
        Me.GroupBox7.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(785, 48)
        Me.GroupBox7.TabIndex = 0
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Declaracion Informativa MELRETIX"
        'cmbRubro
        Me.cmbRubro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRubro.Items.AddRange(New Object() {"Gravado", "Exento"})
        Me.cmbRubro.Location = New System.Drawing.Point(624, 20)
        Me.cmbRubro.Name = "cmbRubro"
        Me.cmbRubro.Size = New System.Drawing.Size(104, 22)
        Me.cmbRubro.TabIndex = 3
        'Label24
        Me.Label24.Location = New System.Drawing.Point(574, 23)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(44, 15)
        Me.Label24.TabIndex = 2
        Me.Label24.Text = "Rubro :"
        'cmbSeccionMELRETIX
        Me.cmbSeccionMELRETIX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSeccionMELRETIX.Location = New System.Drawing.Point(72, 21)
        Me.cmbSeccionMELRETIX.Name = "cmbSeccionMELRETIX"
        Me.cmbSeccionMELRETIX.Size = New System.Drawing.Size(488, 22)
        Me.cmbSeccionMELRETIX.TabIndex = 1
        'Label23
        Me.Label23.Location = New System.Drawing.Point(10, 24)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(56, 15)
        Me.Label23.TabIndex = 0
        Me.Label23.Text = "Seccion : "
        'TabPage3
        Me.TabPage3.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage3.Controls.Add(Me.txtCriterio)
        Me.TabPage3.Location = New System.Drawing.Point(4, 23)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(801, 286)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Criterio de Calculo"
        'txtCriterio
        Me.txtCriterio.AcceptsReturn = True
        Me.txtCriterio.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCriterio.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtCriterio.Location = New System.Drawing.Point(0, 0)
        Me.txtCriterio.Multiline = True
        Me.txtCriterio.Name = "txtCriterio"
        Me.txtCriterio.Size = New System.Drawing.Size(801, 286)
        Me.txtCriterio.TabIndex = 0
        'Panel4
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Location = New System.Drawing.Point(8, 45)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(759, 3)
        Me.Panel4.TabIndex = 79
        'txtDescripcion
        Me.txtDescripcion.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtDescripcion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDescripcion.Location = New System.Drawing.Point(255, 12)
        Me.txtDescripcion.MaxLength = 25
        Me.txtDescripcion.Name = "txtDescripcion"
        Me.txtDescripcion.Size = New System.Drawing.Size(199, 20)
        Me.txtDescripcion.TabIndex = 1
        'txtClave
        Me.txtClave.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClave.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtClave.Location = New System.Drawing.Point(64, 12)
        Me.txtClave.MaxLength = 10
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(88, 20)
        Me.txtClave.TabIndex = 0
        'Label3
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(175, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 15)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Descripcion"
        'Label2
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(16, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 15)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Clave"
        'NC510011
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(839, 484)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC510011"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC510011"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tcConceptos.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox16.ResumeLayout(False)
        Me.GroupBox16.PerformLayout()
        Me.GroupBox15.ResumeLayout(False)
        Me.GroupBox14.ResumeLayout(False)
        Me.GroupBox13.ResumeLayout(False)
        Me.GroupBox13.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox12.ResumeLayout(False)
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
