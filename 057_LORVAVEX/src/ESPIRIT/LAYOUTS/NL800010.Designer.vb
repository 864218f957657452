Namespace ESPIRIT.LAYOUTS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NL800010
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NL800010))
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtInterServidor = New System.Windows.Forms.TextBox
        Me.txtInterBase = New System.Windows.Forms.TextBox
        Me.txtInterTabla = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.tcRESPALDO = New System.Windows.Forms.TabControl
        Me.tpInterface = New System.Windows.Forms.TabPage
        Me.txtInterEmpresa = New System.Windows.Forms.TextBox
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.dtpAl = New System.Windows.Forms.DateTimePicker
        Me.dtpDel = New System.Windows.Forms.DateTimePicker
        Me.Label15 = New System.Windows.Forms.Label
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.tpConfigurar = New System.Windows.Forms.TabPage
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.NumDiasAtras = New System.Windows.Forms.NumericUpDown
        Me.chkActivar = New System.Windows.Forms.CheckBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.dtpHora = New System.Windows.Forms.DateTimePicker
        Me.chkDom = New System.Windows.Forms.CheckBox
        Me.chkSab = New System.Windows.Forms.CheckBox
        Me.chkVie = New System.Windows.Forms.CheckBox
        Me.chkJue = New System.Windows.Forms.CheckBox
        Me.chkMie = New System.Windows.Forms.CheckBox
        Me.chkMar = New System.Windows.Forms.CheckBox
        Me.chkLun = New System.Windows.Forms.CheckBox
        Me.chkTodosDias = New System.Windows.Forms.CheckBox
        Me.txtEmpresaOrigen = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.cmbSoftwareOrigen = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.txtTablaReg = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtUsuario = New System.Windows.Forms.TextBox
        Me.txtBaseDatos = New System.Windows.Forms.TextBox
        Me.txtServidor = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.btnActualizar = New System.Windows.Forms.Button
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label18 = New System.Windows.Forms.Label
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Panel2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tcRESPALDO.SuspendLayout()
        Me.tpInterface.SuspendLayout()
        Me.tpConfigurar.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.NumDiasAtras, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnCancelar)
        Me.Panel2.Location = New System.Drawing.Point(528, 368)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(112, 48)
        Me.Panel2.TabIndex = 10
        '
        'btnCancelar
        '
        Me.btnCancelar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(8, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 12
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'btnAceptar
        '
        Me.btnAceptar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAceptar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(392, 92)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(136, 40)
        Me.btnAceptar.TabIndex = 11
        Me.btnAceptar.Text = "Iniciar Interface"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Controls.Add(Me.Panel4)
        Me.Panel5.Location = New System.Drawing.Point(6, 157)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(610, 4)
        Me.Panel5.TabIndex = 79
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Location = New System.Drawing.Point(-2, -32)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(610, 13)
        Me.Panel4.TabIndex = 80
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Location = New System.Drawing.Point(288, 36)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(4, 114)
        Me.Panel3.TabIndex = 78
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 420)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(646, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 19
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 119
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Width = 527
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(632, 32)
        Me.Panel1.TabIndex = 20
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label4.Location = New System.Drawing.Point(0, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(630, 30)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "IMPORTAR MOVIMIENTOS RELOJ"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 16)
        Me.Label1.TabIndex = 80
        Me.Label1.Text = "Servidor"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 16)
        Me.Label2.TabIndex = 81
        Me.Label2.Text = "Base"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 16)
        Me.Label3.TabIndex = 82
        Me.Label3.Text = "Tabla"
        '
        'txtInterServidor
        '
        Me.txtInterServidor.Location = New System.Drawing.Point(72, 19)
        Me.txtInterServidor.Name = "txtInterServidor"
        Me.txtInterServidor.ReadOnly = True
        Me.txtInterServidor.Size = New System.Drawing.Size(184, 20)
        Me.txtInterServidor.TabIndex = 83
        Me.txtInterServidor.Text = ""
        '
        'txtInterBase
        '
        Me.txtInterBase.Location = New System.Drawing.Point(72, 43)
        Me.txtInterBase.Name = "txtInterBase"
        Me.txtInterBase.ReadOnly = True
        Me.txtInterBase.Size = New System.Drawing.Size(184, 20)
        Me.txtInterBase.TabIndex = 84
        Me.txtInterBase.Text = ""
        '
        'txtInterTabla
        '
        Me.txtInterTabla.Location = New System.Drawing.Point(72, 67)
        Me.txtInterTabla.Name = "txtInterTabla"
        Me.txtInterTabla.ReadOnly = True
        Me.txtInterTabla.Size = New System.Drawing.Size(184, 20)
        Me.txtInterTabla.TabIndex = 85
        Me.txtInterTabla.Text = ""
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtInterServidor)
        Me.GroupBox1.Controls.Add(Me.txtInterBase)
        Me.GroupBox1.Controls.Add(Me.txtInterTabla)
        Me.GroupBox1.Location = New System.Drawing.Point(11, 36)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(267, 117)
        Me.GroupBox1.TabIndex = 86
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Informacion de Origen"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(8, 93)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(56, 16)
        Me.Label16.TabIndex = 86
        Me.Label16.Text = "Empresa"
        '
        'tcRESPALDO
        '
        Me.tcRESPALDO.Controls.Add(Me.tpInterface)
        Me.tcRESPALDO.Controls.Add(Me.tpConfigurar)
        Me.tcRESPALDO.Location = New System.Drawing.Point(8, 48)
        Me.tcRESPALDO.Name = "tcRESPALDO"
        Me.tcRESPALDO.SelectedIndex = 0
        Me.tcRESPALDO.Size = New System.Drawing.Size(632, 315)
        Me.tcRESPALDO.TabIndex = 21
        '
        'tpInterface
        '
        Me.tpInterface.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpInterface.Controls.Add(Me.txtInterEmpresa)
        Me.tpInterface.Controls.Add(Me.cmbEmpresa)
        Me.tpInterface.Controls.Add(Me.Label9)
        Me.tpInterface.Controls.Add(Me.Panel6)
        Me.tpInterface.Controls.Add(Me.dtpAl)
        Me.tpInterface.Controls.Add(Me.dtpDel)
        Me.tpInterface.Controls.Add(Me.Label15)
        Me.tpInterface.Controls.Add(Me.ListBox1)
        Me.tpInterface.Controls.Add(Me.GroupBox1)
        Me.tpInterface.Controls.Add(Me.Panel3)
        Me.tpInterface.Controls.Add(Me.Panel5)
        Me.tpInterface.Controls.Add(Me.btnAceptar)
        Me.tpInterface.Location = New System.Drawing.Point(4, 23)
        Me.tpInterface.Name = "tpInterface"
        Me.tpInterface.Size = New System.Drawing.Size(624, 288)
        Me.tpInterface.TabIndex = 0
        Me.tpInterface.Text = "Interface"
        '
        'txtInterEmpresa
        '
        Me.txtInterEmpresa.Location = New System.Drawing.Point(82, 128)
        Me.txtInterEmpresa.Name = "txtInterEmpresa"
        Me.txtInterEmpresa.ReadOnly = True
        Me.txtInterEmpresa.Size = New System.Drawing.Size(185, 20)
        Me.txtInterEmpresa.TabIndex = 99
        Me.txtInterEmpresa.Text = ""
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(72, 5)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(544, 22)
        Me.cmbEmpresa.TabIndex = 98
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 9)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(64, 16)
        Me.Label9.TabIndex = 97
        Me.Label9.Text = "Empresa"
        '
        'Panel6
        '
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel6.Location = New System.Drawing.Point(6, 32)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(610, 4)
        Me.Panel6.TabIndex = 96
        '
        'dtpAl
        '
        Me.dtpAl.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpAl.Location = New System.Drawing.Point(509, 44)
        Me.dtpAl.Name = "dtpAl"
        Me.dtpAl.Size = New System.Drawing.Size(90, 20)
        Me.dtpAl.TabIndex = 95
        '
        'dtpDel
        '
        Me.dtpDel.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDel.Location = New System.Drawing.Point(395, 44)
        Me.dtpDel.Name = "dtpDel"
        Me.dtpDel.Size = New System.Drawing.Size(90, 20)
        Me.dtpDel.TabIndex = 94
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(305, 47)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(295, 16)
        Me.Label15.TabIndex = 93
        Me.Label15.Text = "Registros   Del                                  Al"
        '
        'ListBox1
        '
        Me.ListBox1.ItemHeight = 14
        Me.ListBox1.Location = New System.Drawing.Point(8, 165)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(608, 116)
        Me.ListBox1.TabIndex = 88
        '
        'tpConfigurar
        '
        Me.tpConfigurar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpConfigurar.Controls.Add(Me.GroupBox3)
        Me.tpConfigurar.Controls.Add(Me.txtEmpresaOrigen)
        Me.tpConfigurar.Controls.Add(Me.Label10)
        Me.tpConfigurar.Controls.Add(Me.cmbSoftwareOrigen)
        Me.tpConfigurar.Controls.Add(Me.Label6)
        Me.tpConfigurar.Controls.Add(Me.GroupBox2)
        Me.tpConfigurar.Controls.Add(Me.btnActualizar)
        Me.tpConfigurar.Location = New System.Drawing.Point(4, 22)
        Me.tpConfigurar.Name = "tpConfigurar"
        Me.tpConfigurar.Size = New System.Drawing.Size(624, 289)
        Me.tpConfigurar.TabIndex = 1
        Me.tpConfigurar.Text = "Configurar"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label19)
        Me.GroupBox3.Controls.Add(Me.NumDiasAtras)
        Me.GroupBox3.Controls.Add(Me.chkActivar)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.dtpHora)
        Me.GroupBox3.Controls.Add(Me.chkDom)
        Me.GroupBox3.Controls.Add(Me.chkSab)
        Me.GroupBox3.Controls.Add(Me.chkVie)
        Me.GroupBox3.Controls.Add(Me.chkJue)
        Me.GroupBox3.Controls.Add(Me.chkMie)
        Me.GroupBox3.Controls.Add(Me.chkMar)
        Me.GroupBox3.Controls.Add(Me.chkLun)
        Me.GroupBox3.Controls.Add(Me.chkTodosDias)
        Me.GroupBox3.Location = New System.Drawing.Point(382, 40)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(233, 192)
        Me.GroupBox3.TabIndex = 13
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Modo Automatico"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(8, 83)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(88, 16)
        Me.Label19.TabIndex = 12
        Me.Label19.Text = "Dias Atras"
        '
        'NumDiasAtras
        '
        Me.NumDiasAtras.Location = New System.Drawing.Point(120, 80)
        Me.NumDiasAtras.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.NumDiasAtras.Name = "NumDiasAtras"
        Me.NumDiasAtras.ReadOnly = True
        Me.NumDiasAtras.Size = New System.Drawing.Size(48, 20)
        Me.NumDiasAtras.TabIndex = 11
        '
        'chkActivar
        '
        Me.chkActivar.Location = New System.Drawing.Point(8, 24)
        Me.chkActivar.Name = "chkActivar"
        Me.chkActivar.Size = New System.Drawing.Size(168, 16)
        Me.chkActivar.TabIndex = 10
        Me.chkActivar.Text = "Activar Modo Automatico"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(8, 56)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(104, 16)
        Me.Label17.TabIndex = 9
        Me.Label17.Text = "Hora de Ejecucion"
        '
        'dtpHora
        '
        Me.dtpHora.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpHora.Location = New System.Drawing.Point(120, 53)
        Me.dtpHora.Name = "dtpHora"
        Me.dtpHora.Size = New System.Drawing.Size(104, 20)
        Me.dtpHora.TabIndex = 8
        '
        'chkDom
        '
        Me.chkDom.Location = New System.Drawing.Point(116, 168)
        Me.chkDom.Name = "chkDom"
        Me.chkDom.Size = New System.Drawing.Size(50, 16)
        Me.chkDom.TabIndex = 7
        Me.chkDom.Text = "Dom"
        '
        'chkSab
        '
        Me.chkSab.Location = New System.Drawing.Point(62, 168)
        Me.chkSab.Name = "chkSab"
        Me.chkSab.Size = New System.Drawing.Size(50, 16)
        Me.chkSab.TabIndex = 6
        Me.chkSab.Text = "Sab"
        '
        'chkVie
        '
        Me.chkVie.Location = New System.Drawing.Point(8, 168)
        Me.chkVie.Name = "chkVie"
        Me.chkVie.Size = New System.Drawing.Size(50, 16)
        Me.chkVie.TabIndex = 5
        Me.chkVie.Text = "Vie"
        '
        'chkJue
        '
        Me.chkJue.Location = New System.Drawing.Point(170, 139)
        Me.chkJue.Name = "chkJue"
        Me.chkJue.Size = New System.Drawing.Size(50, 16)
        Me.chkJue.TabIndex = 4
        Me.chkJue.Text = "Jue"
        '
        'chkMie
        '
        Me.chkMie.Location = New System.Drawing.Point(116, 139)
        Me.chkMie.Name = "chkMie"
        Me.chkMie.Size = New System.Drawing.Size(50, 16)
        Me.chkMie.TabIndex = 3
        Me.chkMie.Text = "Mie"
        '
        'chkMar
        '
        Me.chkMar.Location = New System.Drawing.Point(62, 139)
        Me.chkMar.Name = "chkMar"
        Me.chkMar.Size = New System.Drawing.Size(50, 16)
        Me.chkMar.TabIndex = 2
        Me.chkMar.Text = "Mar"
        '
        'chkLun
        '
        Me.chkLun.Location = New System.Drawing.Point(8, 139)
        Me.chkLun.Name = "chkLun"
        Me.chkLun.Size = New System.Drawing.Size(50, 16)
        Me.chkLun.TabIndex = 1
        Me.chkLun.Text = "Lun"
        '
        'chkTodosDias
        '
        Me.chkTodosDias.Location = New System.Drawing.Point(8, 112)
        Me.chkTodosDias.Name = "chkTodosDias"
        Me.chkTodosDias.Size = New System.Drawing.Size(104, 16)
        Me.chkTodosDias.TabIndex = 0
        Me.chkTodosDias.Text = "Todos los Dias"
        '
        'txtEmpresaOrigen
        '
        Me.txtEmpresaOrigen.Location = New System.Drawing.Point(487, 8)
        Me.txtEmpresaOrigen.MaxLength = 5
        Me.txtEmpresaOrigen.Name = "txtEmpresaOrigen"
        Me.txtEmpresaOrigen.Size = New System.Drawing.Size(56, 20)
        Me.txtEmpresaOrigen.TabIndex = 12
        Me.txtEmpresaOrigen.Text = "0"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(336, 11)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(144, 16)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "Clave Empresa de Origen"
        '
        'cmbSoftwareOrigen
        '
        Me.cmbSoftwareOrigen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSoftwareOrigen.Items.AddRange(New Object() {"Puntual"})
        Me.cmbSoftwareOrigen.Location = New System.Drawing.Point(130, 8)
        Me.cmbSoftwareOrigen.Name = "cmbSoftwareOrigen"
        Me.cmbSoftwareOrigen.Size = New System.Drawing.Size(174, 22)
        Me.cmbSoftwareOrigen.TabIndex = 10
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(10, 11)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(116, 16)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Software de Origen"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.txtTablaReg)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.Button1)
        Me.GroupBox2.Controls.Add(Me.txtPassword)
        Me.GroupBox2.Controls.Add(Me.txtUsuario)
        Me.GroupBox2.Controls.Add(Me.txtBaseDatos)
        Me.GroupBox2.Controls.Add(Me.txtServidor)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 40)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(368, 193)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Informacion de Conectividad      "
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(147, 171)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(213, 16)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Label5"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label5.Visible = False
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(147, 150)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(213, 16)
        Me.Label14.TabIndex = 11
        Me.Label14.Text = "Label14"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label14.Visible = False
        '
        'txtTablaReg
        '
        Me.txtTablaReg.Location = New System.Drawing.Point(128, 124)
        Me.txtTablaReg.MaxLength = 20
        Me.txtTablaReg.Name = "txtTablaReg"
        Me.txtTablaReg.Size = New System.Drawing.Size(232, 20)
        Me.txtTablaReg.TabIndex = 10
        Me.txtTablaReg.Text = ""
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(15, 127)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(113, 16)
        Me.Label13.TabIndex = 9
        Me.Label13.Text = "Tabla de Registros"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(11, 151)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(129, 33)
        Me.Button1.TabIndex = 8
        Me.Button1.Text = "Verificar Conexion"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(128, 99)
        Me.txtPassword.MaxLength = 20
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(232, 20)
        Me.txtPassword.TabIndex = 7
        Me.txtPassword.Text = ""
        '
        'txtUsuario
        '
        Me.txtUsuario.Location = New System.Drawing.Point(128, 75)
        Me.txtUsuario.MaxLength = 20
        Me.txtUsuario.Name = "txtUsuario"
        Me.txtUsuario.Size = New System.Drawing.Size(232, 20)
        Me.txtUsuario.TabIndex = 6
        Me.txtUsuario.Text = ""
        '
        'txtBaseDatos
        '
        Me.txtBaseDatos.Location = New System.Drawing.Point(128, 50)
        Me.txtBaseDatos.MaxLength = 20
        Me.txtBaseDatos.Name = "txtBaseDatos"
        Me.txtBaseDatos.Size = New System.Drawing.Size(232, 20)
        Me.txtBaseDatos.TabIndex = 5
        Me.txtBaseDatos.Text = ""
        '
        'txtServidor
        '
        Me.txtServidor.Location = New System.Drawing.Point(128, 24)
        Me.txtServidor.MaxLength = 20
        Me.txtServidor.Name = "txtServidor"
        Me.txtServidor.Size = New System.Drawing.Size(232, 20)
        Me.txtServidor.TabIndex = 4
        Me.txtServidor.Text = ""
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(15, 102)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(88, 16)
        Me.Label12.TabIndex = 3
        Me.Label12.Text = "Password"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(15, 78)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(88, 16)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "Usuario"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(15, 53)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(88, 16)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Base de Datos"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(15, 27)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(88, 16)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Servidor"
        '
        'btnActualizar
        '
        Me.btnActualizar.Image = CType(resources.GetObject("btnActualizar.Image"), System.Drawing.Image)
        Me.btnActualizar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnActualizar.Location = New System.Drawing.Point(520, 248)
        Me.btnActualizar.Name = "btnActualizar"
        Me.btnActualizar.Size = New System.Drawing.Size(96, 32)
        Me.btnActualizar.TabIndex = 7
        Me.btnActualizar.Text = "Actualizar"
        Me.btnActualizar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.Color.Red
        Me.Label18.Location = New System.Drawing.Point(128, 382)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(296, 22)
        Me.Label18.TabIndex = 22
        Me.Label18.Text = "No Esta Activado Modo Automatico"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label18.Visible = False
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "Importar Reloj"
        Me.NotifyIcon1.Visible = True
        '
        'NL800010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(646, 444)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.tcRESPALDO)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(656, 480)
        Me.Name = "NL800010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NL800010"
        Me.Panel2.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.tcRESPALDO.ResumeLayout(False)
        Me.tpInterface.ResumeLayout(False)
        Me.tpConfigurar.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.NumDiasAtras, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tpConfigurar As System.Windows.Forms.TabPage
    Friend WithEvents tcRESPALDO As System.Windows.Forms.TabControl
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents btnActualizar As System.Windows.Forms.Button
    Friend WithEvents tpInterface As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbSoftwareOrigen As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtServidor As System.Windows.Forms.TextBox
    Friend WithEvents txtBaseDatos As System.Windows.Forms.TextBox
    Friend WithEvents txtUsuario As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtTablaReg As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtInterServidor As System.Windows.Forms.TextBox
    Friend WithEvents txtInterBase As System.Windows.Forms.TextBox
    Friend WithEvents txtInterTabla As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents dtpDel As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpAl As System.Windows.Forms.DateTimePicker
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtEmpresaOrigen As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtInterEmpresa As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents dtpHora As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents chkTodosDias As System.Windows.Forms.CheckBox
    Friend WithEvents chkLun As System.Windows.Forms.CheckBox
    Friend WithEvents chkMar As System.Windows.Forms.CheckBox
    Friend WithEvents chkMie As System.Windows.Forms.CheckBox
    Friend WithEvents chkJue As System.Windows.Forms.CheckBox
    Friend WithEvents chkVie As System.Windows.Forms.CheckBox
    Friend WithEvents chkSab As System.Windows.Forms.CheckBox
    Friend WithEvents chkDom As System.Windows.Forms.CheckBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents chkActivar As System.Windows.Forms.CheckBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents NumDiasAtras As System.Windows.Forms.NumericUpDown
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
End Class
End Namespace
