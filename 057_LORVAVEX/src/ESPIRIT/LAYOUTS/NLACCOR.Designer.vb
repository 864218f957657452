Namespace ESPIRIT.LAYOUTS
Partial Class NLACCOR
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents sfdDestino As System.Windows.Forms.SaveFileDialog
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents btnExportar As System.Windows.Forms.Button
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnReporte As System.Windows.Forms.Button
    Friend WithEvents cbxArchivoTXT As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPath2 As System.Windows.Forms.TextBox
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents btnExaminar2 As System.Windows.Forms.Button
    Friend WithEvents btnExaminar As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtempresa As System.Windows.Forms.TextBox
    Friend WithEvents dtpFecArchivo As System.Windows.Forms.DateTimePicker
    Friend WithEvents txtnomcliente As System.Windows.Forms.TextBox
    Friend WithEvents txtinicio As System.Windows.Forms.TextBox
    Friend WithEvents txtnumsucursal As System.Windows.Forms.TextBox
    Friend WithEvents txtproducto As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cmbNomina As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNumGrupo As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents cmbValesEn As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NLACCOR))
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.cmbValesEn = New System.Windows.Forms.ComboBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtNumGrupo = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtinicio = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtnumsucursal = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtproducto = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtempresa = New System.Windows.Forms.TextBox
        Me.txtnomcliente = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.dtpFecArchivo = New System.Windows.Forms.DateTimePicker
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtPath2 = New System.Windows.Forms.TextBox
        Me.btnExaminar2 = New System.Windows.Forms.Button
        Me.cbxArchivoTXT = New System.Windows.Forms.CheckBox
        Me.txtPath = New System.Windows.Forms.TextBox
        Me.btnExaminar = New System.Windows.Forms.Button
        Me.Label10 = New System.Windows.Forms.Label
        Me.cmbNomina = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.dgDatos = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.pnlBotones1 = New System.Windows.Forms.Panel
        Me.btnExportar = New System.Windows.Forms.Button
        Me.btnSalir = New System.Windows.Forms.Button
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.btnReporte = New System.Windows.Forms.Button
        Me.sfdDestino = New System.Windows.Forms.SaveFileDialog
        Me.Panel3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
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
        Me.Panel3.Controls.Add(Me.cmbValesEn)
        Me.Panel3.Controls.Add(Me.Label13)
        Me.Panel3.Controls.Add(Me.GroupBox1)
        Me.Panel3.Controls.Add(Me.cmbNomina)
        Me.Panel3.Controls.Add(Me.Label12)
        Me.Panel3.Controls.Add(Me.cmbEmpresa)
        Me.Panel3.Controls.Add(Me.Label11)
        Me.Panel3.Controls.Add(Me.Label7)
        Me.Panel3.Controls.Add(Me.dgDatos)
        Me.Panel3.Controls.Add(Me.Panel5)
        Me.Panel3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel3.Location = New System.Drawing.Point(8, 48)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(712, 472)
        Me.Panel3.TabIndex = 31
        '
        'cmbValesEn
        '
        Me.cmbValesEn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbValesEn.Items.AddRange(New Object() {"Electronico", "Papel"})
        Me.cmbValesEn.Location = New System.Drawing.Point(336, 37)
        Me.cmbValesEn.Name = "cmbValesEn"
        Me.cmbValesEn.Size = New System.Drawing.Size(121, 22)
        Me.cmbValesEn.TabIndex = 136
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(272, 40)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(64, 16)
        Me.Label13.TabIndex = 135
        Me.Label13.Text = "Vales en"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtNumGrupo)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.txtinicio)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.txtnumsucursal)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.txtproducto)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.txtempresa)
        Me.GroupBox1.Controls.Add(Me.txtnomcliente)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.dtpFecArchivo)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtPath2)
        Me.GroupBox1.Controls.Add(Me.btnExaminar2)
        Me.GroupBox1.Controls.Add(Me.cbxArchivoTXT)
        Me.GroupBox1.Controls.Add(Me.txtPath)
        Me.GroupBox1.Controls.Add(Me.btnExaminar)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 65)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(695, 185)
        Me.GroupBox1.TabIndex = 134
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Datos Generales"
        '
        'txtNumGrupo
        '
        Me.txtNumGrupo.Location = New System.Drawing.Point(555, 24)
        Me.txtNumGrupo.MaxLength = 10
        Me.txtNumGrupo.Name = "txtNumGrupo"
        Me.txtNumGrupo.Size = New System.Drawing.Size(50, 20)
        Me.txtNumGrupo.TabIndex = 105
        Me.txtNumGrupo.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(447, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 16)
        Me.Label2.TabIndex = 104
        Me.Label2.Text = "Numero de Grupo"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(17, 25)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(34, 16)
        Me.Label5.TabIndex = 120
        Me.Label5.Text = "Inicio"
        '
        'txtinicio
        '
        Me.txtinicio.Location = New System.Drawing.Point(57, 23)
        Me.txtinicio.MaxLength = 3
        Me.txtinicio.Name = "txtinicio"
        Me.txtinicio.Size = New System.Drawing.Size(50, 20)
        Me.txtinicio.TabIndex = 121
        Me.txtinicio.Text = ""
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(126, 25)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(116, 16)
        Me.Label6.TabIndex = 122
        Me.Label6.Text = "Numero de Sucursal"
        '
        'txtnumsucursal
        '
        Me.txtnumsucursal.Location = New System.Drawing.Point(248, 22)
        Me.txtnumsucursal.MaxLength = 3
        Me.txtnumsucursal.Name = "txtnumsucursal"
        Me.txtnumsucursal.Size = New System.Drawing.Size(50, 20)
        Me.txtnumsucursal.TabIndex = 123
        Me.txtnumsucursal.Text = ""
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(315, 26)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(55, 16)
        Me.Label8.TabIndex = 124
        Me.Label8.Text = "Producto"
        '
        'txtproducto
        '
        Me.txtproducto.Location = New System.Drawing.Point(376, 24)
        Me.txtproducto.MaxLength = 3
        Me.txtproducto.Name = "txtproducto"
        Me.txtproducto.Size = New System.Drawing.Size(50, 20)
        Me.txtproducto.TabIndex = 125
        Me.txtproducto.Text = ""
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(15, 57)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(101, 16)
        Me.Label9.TabIndex = 126
        Me.Label9.Text = "Empresa / Cliente"
        '
        'txtempresa
        '
        Me.txtempresa.Location = New System.Drawing.Point(128, 56)
        Me.txtempresa.MaxLength = 10
        Me.txtempresa.Name = "txtempresa"
        Me.txtempresa.Size = New System.Drawing.Size(50, 20)
        Me.txtempresa.TabIndex = 127
        Me.txtempresa.Text = ""
        '
        'txtnomcliente
        '
        Me.txtnomcliente.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtnomcliente.Location = New System.Drawing.Point(188, 56)
        Me.txtnomcliente.MaxLength = 100
        Me.txtnomcliente.Name = "txtnomcliente"
        Me.txtnomcliente.Size = New System.Drawing.Size(420, 20)
        Me.txtnomcliente.TabIndex = 128
        Me.txtnomcliente.Text = ""
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 89)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(97, 16)
        Me.Label4.TabIndex = 111
        Me.Label4.Text = "Fecha Aplicacion"
        '
        'dtpFecArchivo
        '
        Me.dtpFecArchivo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecArchivo.Location = New System.Drawing.Point(128, 87)
        Me.dtpFecArchivo.Name = "dtpFecArchivo"
        Me.dtpFecArchivo.Size = New System.Drawing.Size(112, 20)
        Me.dtpFecArchivo.TabIndex = 112
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(10, 132)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 16)
        Me.Label3.TabIndex = 115
        Me.Label3.Text = "Archivo EXCEL"
        '
        'txtPath2
        '
        Me.txtPath2.Location = New System.Drawing.Point(9, 150)
        Me.txtPath2.Name = "txtPath2"
        Me.txtPath2.Size = New System.Drawing.Size(319, 20)
        Me.txtPath2.TabIndex = 116
        Me.txtPath2.Text = "c:\depositos.xls"
        '
        'btnExaminar2
        '
        Me.btnExaminar2.Location = New System.Drawing.Point(336, 150)
        Me.btnExaminar2.Name = "btnExaminar2"
        Me.btnExaminar2.Size = New System.Drawing.Size(70, 23)
        Me.btnExaminar2.TabIndex = 117
        Me.btnExaminar2.Text = "E&xaminar"
        '
        'cbxArchivoTXT
        '
        Me.cbxArchivoTXT.Location = New System.Drawing.Point(536, 132)
        Me.cbxArchivoTXT.Name = "cbxArchivoTXT"
        Me.cbxArchivoTXT.Size = New System.Drawing.Size(95, 16)
        Me.cbxArchivoTXT.TabIndex = 113
        Me.cbxArchivoTXT.Text = "Generar archivo en formato TXT"
        Me.cbxArchivoTXT.Visible = False
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(536, 152)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(96, 20)
        Me.txtPath.TabIndex = 118
        Me.txtPath.Text = "c:\depositos.txt"
        Me.txtPath.Visible = False
        '
        'btnExaminar
        '
        Me.btnExaminar.Location = New System.Drawing.Point(640, 152)
        Me.btnExaminar.Name = "btnExaminar"
        Me.btnExaminar.Size = New System.Drawing.Size(48, 23)
        Me.btnExaminar.TabIndex = 119
        Me.btnExaminar.Text = "&Examinar"
        Me.btnExaminar.Visible = False
        '
        'Label10
        '
        Me.Label10.ForeColor = System.Drawing.Color.Red
        Me.Label10.Location = New System.Drawing.Point(16, 128)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(272, 27)
        Me.Label10.TabIndex = 129
        Me.Label10.Text = "NOTA: El nombre del Archivo se mostrará solo al terminar el boton Aceptar correct" & _
            "amente"
        '
        'cmbNomina
        '
        Me.cmbNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNomina.Location = New System.Drawing.Point(80, 36)
        Me.cmbNomina.Name = "cmbNomina"
        Me.cmbNomina.Size = New System.Drawing.Size(168, 22)
        Me.cmbNomina.TabIndex = 133
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(17, 39)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(56, 16)
        Me.Label12.TabIndex = 132
        Me.Label12.Text = "Nomina"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(80, 6)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(624, 22)
        Me.cmbEmpresa.TabIndex = 131
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(16, 10)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(56, 16)
        Me.Label11.TabIndex = 130
        Me.Label11.Text = "Empresa"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(11, 452)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(141, 18)
        Me.Label7.TabIndex = 114
        Me.Label7.Text = "Registros : 0"
        '
        'dgDatos
        '
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(10, 264)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.ReadOnly = True
        Me.dgDatos.RowHeadersVisible = False
        Me.dgDatos.Size = New System.Drawing.Size(694, 184)
        Me.dgDatos.TabIndex = 110
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.dgDatos
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle1.MappingName = ""
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Location = New System.Drawing.Point(8, 256)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(696, 4)
        Me.Panel5.TabIndex = 100
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 580)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(726, 24)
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
        Me.sbpMensaje.Width = 607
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
        Me.Panel1.Size = New System.Drawing.Size(712, 32)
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
        Me.Label1.Size = New System.Drawing.Size(710, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Vales de Despensa ACCOR"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones1.Controls.Add(Me.btnExportar)
        Me.pnlBotones1.Controls.Add(Me.btnSalir)
        Me.pnlBotones1.Controls.Add(Me.btnAceptar)
        Me.pnlBotones1.Location = New System.Drawing.Point(376, 528)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(344, 48)
        Me.pnlBotones1.TabIndex = 5
        '
        'btnExportar
        '
        Me.btnExportar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExportar.Image = CType(resources.GetObject("btnExportar.Image"), System.Drawing.Image)
        Me.btnExportar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar.Location = New System.Drawing.Point(120, 8)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(104, 32)
        Me.btnExportar.TabIndex = 8
        Me.btnExportar.Text = "         &Exportar"
        '
        'btnSalir
        '
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(232, 8)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(104, 32)
        Me.btnSalir.TabIndex = 7
        Me.btnSalir.Text = "       &Salir"
        '
        'btnAceptar
        '
        Me.btnAceptar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(104, 32)
        Me.btnAceptar.TabIndex = 6
        Me.btnAceptar.Text = "       &Aceptar"
        '
        'btnReporte
        '
        Me.btnReporte.Enabled = False
        Me.btnReporte.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReporte.Image = CType(resources.GetObject("btnReporte.Image"), System.Drawing.Image)
        Me.btnReporte.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReporte.Location = New System.Drawing.Point(16, 536)
        Me.btnReporte.Name = "btnReporte"
        Me.btnReporte.Size = New System.Drawing.Size(104, 32)
        Me.btnReporte.TabIndex = 9
        Me.btnReporte.Text = "     &Reporte"
        Me.btnReporte.Visible = False
        '
        'NLACCOR
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.btnSalir
        Me.ClientSize = New System.Drawing.Size(726, 604)
        Me.Controls.Add(Me.pnlBotones1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnReporte)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NLACCOR"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NLACCOR"
        Me.Panel3.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.pnlBotones1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
