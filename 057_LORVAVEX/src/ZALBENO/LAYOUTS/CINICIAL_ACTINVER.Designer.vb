Namespace ZALBENO.LAYOUTS
Partial Class CINICIAL_ACTINVER
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents sfdDestino As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents btnExportar As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPath2 As System.Windows.Forms.TextBox
    Friend WithEvents btnExaminar2 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmbOpciones As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtplaza As System.Windows.Forms.TextBox
    Friend WithEvents txtbanco As System.Windows.Forms.TextBox
    Friend WithEvents txtemail As System.Windows.Forms.TextBox
    Friend WithEvents txtclabe As System.Windows.Forms.TextBox
    Friend WithEvents txtempresa As System.Windows.Forms.TextBox
    Friend WithEvents dgdatos2 As System.Windows.Forms.DataGrid
    Friend WithEvents tsCarga As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents tsCarga2 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnSeleccion1 As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chklSucursales As System.Windows.Forms.CheckedListBox
    Friend WithEvents cmbTipoNomina As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents cmbPeriodos As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents dtpInicio As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpFinal As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CINICIAL_ACTINVER))
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.dtpFinal = New System.Windows.Forms.DateTimePicker
        Me.dtpInicio = New System.Windows.Forms.DateTimePicker
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.cmbPeriodos = New System.Windows.Forms.ComboBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Label9 = New System.Windows.Forms.Label
        Me.dgdatos2 = New System.Windows.Forms.DataGrid
        Me.tsCarga2 = New System.Windows.Forms.DataGridTableStyle
        Me.txtclabe = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.cmbOpciones = New System.Windows.Forms.ComboBox
        Me.txtplaza = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtbanco = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtempresa = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.btnExaminar2 = New System.Windows.Forms.Button
        Me.txtPath2 = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.dgDatos = New System.Windows.Forms.DataGrid
        Me.tsCarga = New System.Windows.Forms.DataGridTableStyle
        Me.txtemail = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbTipoNomina = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.chklSucursales = New System.Windows.Forms.CheckedListBox
        Me.btnSeleccion1 = New System.Windows.Forms.Button
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.pnlBotones1 = New System.Windows.Forms.Panel
        Me.btnExportar = New System.Windows.Forms.Button
        Me.btnSalir = New System.Windows.Forms.Button
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.sfdDestino = New System.Windows.Forms.SaveFileDialog
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox
        Me.Panel3.SuspendLayout()
        CType(Me.dgdatos2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.pnlBotones1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.dtpFinal)
        Me.Panel3.Controls.Add(Me.dtpInicio)
        Me.Panel3.Controls.Add(Me.Label15)
        Me.Panel3.Controls.Add(Me.Label14)
        Me.Panel3.Controls.Add(Me.cmbPeriodos)
        Me.Panel3.Controls.Add(Me.Label13)
        Me.Panel3.Controls.Add(Me.Panel8)
        Me.Panel3.Controls.Add(Me.Panel5)
        Me.Panel3.Controls.Add(Me.Label9)
        Me.Panel3.Controls.Add(Me.dgdatos2)
        Me.Panel3.Controls.Add(Me.txtclabe)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.cmbOpciones)
        Me.Panel3.Controls.Add(Me.txtplaza)
        Me.Panel3.Controls.Add(Me.Label8)
        Me.Panel3.Controls.Add(Me.txtbanco)
        Me.Panel3.Controls.Add(Me.Label6)
        Me.Panel3.Controls.Add(Me.txtempresa)
        Me.Panel3.Controls.Add(Me.Label5)
        Me.Panel3.Controls.Add(Me.btnExaminar2)
        Me.Panel3.Controls.Add(Me.txtPath2)
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Controls.Add(Me.dgDatos)
        Me.Panel3.Controls.Add(Me.txtemail)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.cmbTipoNomina)
        Me.Panel3.Controls.Add(Me.Label12)
        Me.Panel3.Controls.Add(Me.Label10)
        Me.Panel3.Controls.Add(Me.chklSucursales)
        Me.Panel3.Controls.Add(Me.btnSeleccion1)
        Me.Panel3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel3.Location = New System.Drawing.Point(8, 72)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(704, 512)
        Me.Panel3.TabIndex = 31
        '
        'dtpFinal
        '
        Me.dtpFinal.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFinal.Location = New System.Drawing.Point(596, 34)
        Me.dtpFinal.Name = "dtpFinal"
        Me.dtpFinal.Size = New System.Drawing.Size(96, 20)
        Me.dtpFinal.TabIndex = 142
        '
        'dtpInicio
        '
        Me.dtpInicio.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpInicio.Location = New System.Drawing.Point(456, 34)
        Me.dtpInicio.Name = "dtpInicio"
        Me.dtpInicio.Size = New System.Drawing.Size(96, 20)
        Me.dtpInicio.TabIndex = 141
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(568, 38)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(22, 15)
        Me.Label15.TabIndex = 140
        Me.Label15.Text = "Al: "
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(419, 37)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(28, 15)
        Me.Label14.TabIndex = 139
        Me.Label14.Text = "Del:"
        '
        'cmbPeriodos
        '
        Me.cmbPeriodos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPeriodos.Location = New System.Drawing.Point(456, 96)
        Me.cmbPeriodos.Name = "cmbPeriodos"
        Me.cmbPeriodos.Size = New System.Drawing.Size(121, 22)
        Me.cmbPeriodos.TabIndex = 138
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(355, 99)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(51, 16)
        Me.Label13.TabIndex = 137
        Me.Label13.Text = "Periodo:"
        '
        'Panel8
        '
        Me.Panel8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel8.Location = New System.Drawing.Point(10, 303)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(686, 4)
        Me.Panel8.TabIndex = 136
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Location = New System.Drawing.Point(329, 7)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(4, 289)
        Me.Panel5.TabIndex = 135
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.Black
        Me.Label9.Location = New System.Drawing.Point(353, 11)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(67, 16)
        Me.Label9.TabIndex = 134
        Me.Label9.Text = "Operacion:"
        '
        'dgdatos2
        '
        Me.dgdatos2.CaptionVisible = False
        Me.dgdatos2.DataMember = ""
        Me.dgdatos2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgdatos2.Location = New System.Drawing.Point(8, 312)
        Me.dgdatos2.Name = "dgdatos2"
        Me.dgdatos2.ReadOnly = True
        Me.dgdatos2.RowHeadersVisible = False
        Me.dgdatos2.Size = New System.Drawing.Size(688, 192)
        Me.dgdatos2.TabIndex = 133
        Me.dgdatos2.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsCarga2})
        '
        'tsCarga2
        '
        Me.tsCarga2.DataGrid = Me.dgdatos2
        Me.tsCarga2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsCarga2.MappingName = ""
        '
        'txtclabe
        '
        Me.txtclabe.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtclabe.Location = New System.Drawing.Point(408, 224)
        Me.txtclabe.MaxLength = 18
        Me.txtclabe.Name = "txtclabe"
        Me.txtclabe.Size = New System.Drawing.Size(128, 20)
        Me.txtclabe.TabIndex = 132
        Me.txtclabe.Text = ""
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(355, 225)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 16)
        Me.Label4.TabIndex = 131
        Me.Label4.Text = "Clabe:"
        '
        'cmbOpciones
        '
        Me.cmbOpciones.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOpciones.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbOpciones.Items.AddRange(New Object() {"Carga Inicial", "Dispersión"})
        Me.cmbOpciones.Location = New System.Drawing.Point(456, 8)
        Me.cmbOpciones.Name = "cmbOpciones"
        Me.cmbOpciones.Size = New System.Drawing.Size(121, 22)
        Me.cmbOpciones.TabIndex = 130
        '
        'txtplaza
        '
        Me.txtplaza.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtplaza.Location = New System.Drawing.Point(455, 160)
        Me.txtplaza.MaxLength = 20
        Me.txtplaza.Name = "txtplaza"
        Me.txtplaza.Size = New System.Drawing.Size(152, 20)
        Me.txtplaza.TabIndex = 125
        Me.txtplaza.Text = "081"
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(355, 162)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(88, 16)
        Me.Label8.TabIndex = 124
        Me.Label8.Text = "Plaza/Sucursal:"
        '
        'txtbanco
        '
        Me.txtbanco.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtbanco.Location = New System.Drawing.Point(584, 127)
        Me.txtbanco.MaxLength = 4
        Me.txtbanco.Name = "txtbanco"
        Me.txtbanco.Size = New System.Drawing.Size(40, 20)
        Me.txtbanco.TabIndex = 123
        Me.txtbanco.Text = ""
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(528, 129)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(48, 16)
        Me.Label6.TabIndex = 122
        Me.Label6.Text = "Banco"
        '
        'txtempresa
        '
        Me.txtempresa.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtempresa.Location = New System.Drawing.Point(456, 128)
        Me.txtempresa.MaxLength = 6
        Me.txtempresa.Name = "txtempresa"
        Me.txtempresa.Size = New System.Drawing.Size(56, 20)
        Me.txtempresa.TabIndex = 121
        Me.txtempresa.Text = "000000"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(354, 130)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(93, 16)
        Me.Label5.TabIndex = 120
        Me.Label5.Text = "Clave Empresa:"
        '
        'btnExaminar2
        '
        Me.btnExaminar2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExaminar2.Location = New System.Drawing.Point(616, 272)
        Me.btnExaminar2.Name = "btnExaminar2"
        Me.btnExaminar2.TabIndex = 117
        Me.btnExaminar2.Text = "E&xaminar"
        '
        'txtPath2
        '
        Me.txtPath2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPath2.Location = New System.Drawing.Point(352, 273)
        Me.txtPath2.Name = "txtPath2"
        Me.txtPath2.Size = New System.Drawing.Size(256, 20)
        Me.txtPath2.TabIndex = 116
        Me.txtPath2.Text = "c:\cargainicial.xls"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(352, 256)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 16)
        Me.Label3.TabIndex = 115
        Me.Label3.Text = "Archivo EXCEL"
        '
        'dgDatos
        '
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(8, 312)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.ReadOnly = True
        Me.dgDatos.RowHeadersVisible = False
        Me.dgDatos.Size = New System.Drawing.Size(688, 192)
        Me.dgDatos.TabIndex = 110
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsCarga})
        '
        'tsCarga
        '
        Me.tsCarga.DataGrid = Me.dgDatos
        Me.tsCarga.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsCarga.MappingName = ""
        '
        'txtemail
        '
        Me.txtemail.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtemail.Location = New System.Drawing.Point(408, 191)
        Me.txtemail.MaxLength = 40
        Me.txtemail.Name = "txtemail"
        Me.txtemail.Size = New System.Drawing.Size(280, 20)
        Me.txtemail.TabIndex = 103
        Me.txtemail.Text = "contacto@correo.example"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(355, 193)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 16)
        Me.Label2.TabIndex = 102
        Me.Label2.Text = "E-mail:"
        '
        'cmbTipoNomina
        '
        Me.cmbTipoNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTipoNomina.Location = New System.Drawing.Point(456, 63)
        Me.cmbTipoNomina.Name = "cmbTipoNomina"
        Me.cmbTipoNomina.Size = New System.Drawing.Size(152, 22)
        Me.cmbTipoNomina.TabIndex = 108
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(353, 67)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(77, 16)
        Me.Label12.TabIndex = 107
        Me.Label12.Text = "Tipo Nomina:"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(22, 14)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(64, 16)
        Me.Label10.TabIndex = 103
        Me.Label10.Text = "Sucursal :"
        '
        'chklSucursales
        '
        Me.chklSucursales.CheckOnClick = True
        Me.chklSucursales.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chklSucursales.Location = New System.Drawing.Point(16, 32)
        Me.chklSucursales.Name = "chklSucursales"
        Me.chklSucursales.Size = New System.Drawing.Size(288, 229)
        Me.chklSucursales.TabIndex = 101
        '
        'btnSeleccion1
        '
        Me.btnSeleccion1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion1.Location = New System.Drawing.Point(16, 272)
        Me.btnSeleccion1.Name = "btnSeleccion1"
        Me.btnSeleccion1.Size = New System.Drawing.Size(288, 24)
        Me.btnSeleccion1.TabIndex = 104
        Me.btnSeleccion1.Text = "Deseleccionar Todas las Sucursales"
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 644)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(718, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 34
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
        Me.sbpMensaje.Width = 599
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(704, 32)
        Me.Panel1.TabIndex = 33
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(702, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "CARGA INICIAL / FONDO DE AHORRO"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones1.Controls.Add(Me.btnExportar)
        Me.pnlBotones1.Controls.Add(Me.btnSalir)
        Me.pnlBotones1.Controls.Add(Me.btnAceptar)
        Me.pnlBotones1.Location = New System.Drawing.Point(371, 592)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(341, 48)
        Me.pnlBotones1.TabIndex = 5
        '
        'btnExportar
        '
        Me.btnExportar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExportar.Image = CType(resources.GetObject("btnExportar.Image"), System.Drawing.Image)
        Me.btnExportar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar.Location = New System.Drawing.Point(118, 8)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(104, 32)
        Me.btnExportar.TabIndex = 8
        Me.btnExportar.Text = "         &Exportar"
        '
        'btnSalir
        '
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(229, 8)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(104, 32)
        Me.btnSalir.TabIndex = 7
        Me.btnSalir.Text = "       &Salir"
        '
        'btnAceptar
        '
        Me.btnAceptar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(7, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(104, 32)
        Me.btnAceptar.TabIndex = 6
        Me.btnAceptar.Text = "       &Aceptar"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(15, 592)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(141, 18)
        Me.Label7.TabIndex = 115
        Me.Label7.Text = "Registros : 0"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(14, 50)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(58, 16)
        Me.Label16.TabIndex = 116
        Me.Label16.Text = "Empresa"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(80, 46)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(632, 22)
        Me.cmbEmpresa.TabIndex = 117
        '
        'CINICIAL_ACTINVER
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.CancelButton = Me.btnSalir
        Me.ClientSize = New System.Drawing.Size(718, 668)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.pnlBotones1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CINICIAL_ACTINVER"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ACTINVER"
        Me.Panel3.ResumeLayout(False)
        CType(Me.dgdatos2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.pnlBotones1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
