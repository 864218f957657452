Namespace ESPIRIT.LAYOUTS
Partial Class NL9I0010
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NL9I0010))
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.cmbImpDispersar = New System.Windows.Forms.ComboBox()
        Me.txtProdNomina = New System.Windows.Forms.TextBox()
        Me.txtCtaCargo = New System.Windows.Forms.TextBox()
        Me.txtGestora = New System.Windows.Forms.TextBox()
        Me.txtContrato = New System.Windows.Forms.TextBox()
        Me.txtCliente = New System.Windows.Forms.TextBox()
        Me.txtClaveBanco = New System.Windows.Forms.TextBox()
        Me.txtSucursal = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtSucursalKit = New System.Windows.Forms.TextBox()
        Me.cmbEstadoFin = New System.Windows.Forms.ComboBox()
        Me.txtProdVales = New System.Windows.Forms.TextBox()
        Me.cmbCategorias = New System.Windows.Forms.ComboBox()
        Me.cmbFrecuenciasPago = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ckbEmpleados = New System.Windows.Forms.CheckedListBox()
        Me.btnSelEmp = New System.Windows.Forms.Button()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtlote = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.dtpAl = New System.Windows.Forms.DateTimePicker()
        Me.dtpDel = New System.Windows.Forms.DateTimePicker()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cmbFormaPago = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmbBancos = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtConsecutivo = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lblPeriodo = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.dtpFechaAplica = New System.Windows.Forms.DateTimePicker()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cmbTipoNomina = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.cmbOperacion = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnSucursales = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chklSucursales = New System.Windows.Forms.CheckedListBox()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbProducto = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.btnExaminar = New System.Windows.Forms.Button()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.pnlBotones1 = New System.Windows.Forms.Panel()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.sfdDestino = New System.Windows.Forms.SaveFileDialog()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dgDatos = New System.Windows.Forms.DataGrid()
        Me.tsDatos = New System.Windows.Forms.DataGridTableStyle()
        Me.GridControlBR = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Panel3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControlBR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label27)
        Me.Panel3.Controls.Add(Me.cmbImpDispersar)
        Me.Panel3.Controls.Add(Me.txtProdNomina)
        Me.Panel3.Controls.Add(Me.txtCtaCargo)
        Me.Panel3.Controls.Add(Me.txtGestora)
        Me.Panel3.Controls.Add(Me.txtContrato)
        Me.Panel3.Controls.Add(Me.txtCliente)
        Me.Panel3.Controls.Add(Me.txtClaveBanco)
        Me.Panel3.Controls.Add(Me.txtSucursal)
        Me.Panel3.Controls.Add(Me.Label26)
        Me.Panel3.Controls.Add(Me.txtSucursalKit)
        Me.Panel3.Controls.Add(Me.cmbEstadoFin)
        Me.Panel3.Controls.Add(Me.txtProdVales)
        Me.Panel3.Controls.Add(Me.cmbCategorias)
        Me.Panel3.Controls.Add(Me.cmbFrecuenciasPago)
        Me.Panel3.Controls.Add(Me.Label25)
        Me.Panel3.Controls.Add(Me.Label22)
        Me.Panel3.Controls.Add(Me.GroupBox1)
        Me.Panel3.Controls.Add(Me.Label24)
        Me.Panel3.Controls.Add(Me.Label23)
        Me.Panel3.Controls.Add(Me.txtlote)
        Me.Panel3.Controls.Add(Me.Label21)
        Me.Panel3.Controls.Add(Me.Label20)
        Me.Panel3.Controls.Add(Me.dtpAl)
        Me.Panel3.Controls.Add(Me.dtpDel)
        Me.Panel3.Controls.Add(Me.Label19)
        Me.Panel3.Controls.Add(Me.Label18)
        Me.Panel3.Controls.Add(Me.cmbFormaPago)
        Me.Panel3.Controls.Add(Me.Label17)
        Me.Panel3.Controls.Add(Me.Label15)
        Me.Panel3.Controls.Add(Me.Label16)
        Me.Panel3.Controls.Add(Me.Label13)
        Me.Panel3.Controls.Add(Me.Label14)
        Me.Panel3.Controls.Add(Me.Label10)
        Me.Panel3.Controls.Add(Me.cmbBancos)
        Me.Panel3.Controls.Add(Me.Label12)
        Me.Panel3.Controls.Add(Me.txtConsecutivo)
        Me.Panel3.Controls.Add(Me.Label11)
        Me.Panel3.Controls.Add(Me.lblPeriodo)
        Me.Panel3.Controls.Add(Me.Label9)
        Me.Panel3.Controls.Add(Me.dtpFechaAplica)
        Me.Panel3.Controls.Add(Me.Label8)
        Me.Panel3.Controls.Add(Me.cmbTipoNomina)
        Me.Panel3.Controls.Add(Me.Label7)
        Me.Panel3.Controls.Add(Me.Panel4)
        Me.Panel3.Controls.Add(Me.cmbOperacion)
        Me.Panel3.Controls.Add(Me.Label6)
        Me.Panel3.Controls.Add(Me.Panel2)
        Me.Panel3.Controls.Add(Me.btnSucursales)
        Me.Panel3.Controls.Add(Me.Label5)
        Me.Panel3.Controls.Add(Me.chklSucursales)
        Me.Panel3.Controls.Add(Me.cmbEmpresa)
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Controls.Add(Me.cmbProducto)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.Panel5)
        Me.Panel3.Controls.Add(Me.btnExaminar)
        Me.Panel3.Controls.Add(Me.txtPath)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Location = New System.Drawing.Point(8, 48)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(921, 500)
        Me.Panel3.TabIndex = 31
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(289, 108)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(117, 14)
        Me.Label27.TabIndex = 162
        Me.Label27.Text = "Importe a Dispersar"
        '
        'cmbImpDispersar
        '
        Me.cmbImpDispersar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbImpDispersar.FormattingEnabled = True
        Me.cmbImpDispersar.Items.AddRange(New Object() {"Nomina", "Sindicato", "Derechos de Autor", "Pagos en Servicios ", "Honorarios Asimilados", "Sobre Sueldo"})
        Me.cmbImpDispersar.Location = New System.Drawing.Point(414, 104)
        Me.cmbImpDispersar.Name = "cmbImpDispersar"
        Me.cmbImpDispersar.Size = New System.Drawing.Size(174, 22)
        Me.cmbImpDispersar.TabIndex = 161
        '
        'txtProdNomina
        '
        Me.txtProdNomina.Location = New System.Drawing.Point(573, 232)
        Me.txtProdNomina.Name = "txtProdNomina"
        Me.txtProdNomina.Size = New System.Drawing.Size(59, 20)
        Me.txtProdNomina.TabIndex = 45
        '
        'txtCtaCargo
        '
        Me.txtCtaCargo.Location = New System.Drawing.Point(358, 209)
        Me.txtCtaCargo.Name = "txtCtaCargo"
        Me.txtCtaCargo.Size = New System.Drawing.Size(100, 20)
        Me.txtCtaCargo.TabIndex = 160
        '
        'txtGestora
        '
        Me.txtGestora.Location = New System.Drawing.Point(532, 208)
        Me.txtGestora.Name = "txtGestora"
        Me.txtGestora.Size = New System.Drawing.Size(100, 20)
        Me.txtGestora.TabIndex = 44
        '
        'txtContrato
        '
        Me.txtContrato.Location = New System.Drawing.Point(358, 184)
        Me.txtContrato.Name = "txtContrato"
        Me.txtContrato.Size = New System.Drawing.Size(100, 20)
        Me.txtContrato.TabIndex = 159
        '
        'txtCliente
        '
        Me.txtCliente.Location = New System.Drawing.Point(532, 184)
        Me.txtCliente.Name = "txtCliente"
        Me.txtCliente.Size = New System.Drawing.Size(100, 20)
        Me.txtCliente.TabIndex = 43
        '
        'txtClaveBanco
        '
        Me.txtClaveBanco.Location = New System.Drawing.Point(358, 160)
        Me.txtClaveBanco.Name = "txtClaveBanco"
        Me.txtClaveBanco.Size = New System.Drawing.Size(100, 20)
        Me.txtClaveBanco.TabIndex = 158
        '
        'txtSucursal
        '
        Me.txtSucursal.Location = New System.Drawing.Point(532, 158)
        Me.txtSucursal.Name = "txtSucursal"
        Me.txtSucursal.Size = New System.Drawing.Size(100, 20)
        Me.txtSucursal.TabIndex = 42
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(496, 10)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(44, 14)
        Me.Label26.TabIndex = 157
        Me.Label26.Text = "Estado"
        '
        'txtSucursalKit
        '
        Me.txtSucursalKit.Location = New System.Drawing.Point(365, 256)
        Me.txtSucursalKit.Name = "txtSucursalKit"
        Me.txtSucursalKit.Size = New System.Drawing.Size(93, 20)
        Me.txtSucursalKit.TabIndex = 41
        '
        'cmbEstadoFin
        '
        Me.cmbEstadoFin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEstadoFin.FormattingEnabled = True
        Me.cmbEstadoFin.Items.AddRange(New Object() {"Cerrados", "Abiertos", "Ambos"})
        Me.cmbEstadoFin.Location = New System.Drawing.Point(547, 6)
        Me.cmbEstadoFin.Name = "cmbEstadoFin"
        Me.cmbEstadoFin.Size = New System.Drawing.Size(84, 22)
        Me.cmbEstadoFin.TabIndex = 156
        '
        'txtProdVales
        '
        Me.txtProdVales.Location = New System.Drawing.Point(396, 233)
        Me.txtProdVales.Name = "txtProdVales"
        Me.txtProdVales.Size = New System.Drawing.Size(62, 20)
        Me.txtProdVales.TabIndex = 40
        '
        'cmbCategorias
        '
        Me.cmbCategorias.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCategorias.Items.AddRange(New Object() {"SEMANAL", "DECENAL", "CATORCENAL", "QUINCENAL", "MENSUAL"})
        Me.cmbCategorias.Location = New System.Drawing.Point(383, 338)
        Me.cmbCategorias.Name = "cmbCategorias"
        Me.cmbCategorias.Size = New System.Drawing.Size(153, 22)
        Me.cmbCategorias.TabIndex = 155
        '
        'cmbFrecuenciasPago
        '
        Me.cmbFrecuenciasPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFrecuenciasPago.Items.AddRange(New Object() {"POR TIPOS DE NOMINA", "POR CATEGORIAS DE NOMINA"})
        Me.cmbFrecuenciasPago.Location = New System.Drawing.Point(420, 310)
        Me.cmbFrecuenciasPago.Name = "cmbFrecuenciasPago"
        Me.cmbFrecuenciasPago.Size = New System.Drawing.Size(211, 22)
        Me.cmbFrecuenciasPago.TabIndex = 154
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(289, 313)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(126, 16)
        Me.Label25.TabIndex = 153
        Me.Label25.Text = "Frecuencias de Pago"
        '
        'Label22
        '
        Me.Label22.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(289, 258)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(65, 16)
        Me.Label22.TabIndex = 151
        Me.Label22.Text = "Sucursal Kit"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ckbEmpleados)
        Me.GroupBox1.Controls.Add(Me.btnSelEmp)
        Me.GroupBox1.Location = New System.Drawing.Point(640, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(272, 484)
        Me.GroupBox1.TabIndex = 150
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Seleccion de Trabajadores"
        '
        'ckbEmpleados
        '
        Me.ckbEmpleados.Location = New System.Drawing.Point(6, 24)
        Me.ckbEmpleados.Name = "ckbEmpleados"
        Me.ckbEmpleados.Size = New System.Drawing.Size(258, 424)
        Me.ckbEmpleados.TabIndex = 143
        '
        'btnSelEmp
        '
        Me.btnSelEmp.Location = New System.Drawing.Point(8, 454)
        Me.btnSelEmp.Name = "btnSelEmp"
        Me.btnSelEmp.Size = New System.Drawing.Size(257, 23)
        Me.btnSelEmp.TabIndex = 145
        Me.btnSelEmp.Text = "Deseleccionar todos"
        '
        'Label24
        '
        Me.Label24.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(464, 235)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(106, 16)
        Me.Label24.TabIndex = 147
        Me.Label24.Text = "Clave Prod. Nomina"
        '
        'Label23
        '
        Me.Label23.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(289, 235)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(95, 16)
        Me.Label23.TabIndex = 146
        Me.Label23.Text = "Clave Prod. Vales"
        '
        'txtlote
        '
        Me.txtlote.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtlote.Location = New System.Drawing.Point(187, 432)
        Me.txtlote.MaxLength = 30
        Me.txtlote.Name = "txtlote"
        Me.txtlote.Size = New System.Drawing.Size(444, 20)
        Me.txtlote.TabIndex = 141
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(6, 434)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(177, 16)
        Me.Label21.TabIndex = 140
        Me.Label21.Text = "Afiliacion - Descripcion de lote"
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(465, 211)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(70, 16)
        Me.Label20.TabIndex = 138
        Me.Label20.Text = "Of. Gestora"
        '
        'dtpAl
        '
        Me.dtpAl.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpAl.Location = New System.Drawing.Point(501, 133)
        Me.dtpAl.Name = "dtpAl"
        Me.dtpAl.Size = New System.Drawing.Size(88, 20)
        Me.dtpAl.TabIndex = 137
        '
        'dtpDel
        '
        Me.dtpDel.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDel.Location = New System.Drawing.Point(381, 133)
        Me.dtpDel.Name = "dtpDel"
        Me.dtpDel.Size = New System.Drawing.Size(88, 20)
        Me.dtpDel.TabIndex = 136
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(474, 135)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(21, 16)
        Me.Label19.TabIndex = 135
        Me.Label19.Text = "Al"
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(289, 135)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(86, 16)
        Me.Label18.TabIndex = 134
        Me.Label18.Text = "Altas        Del"
        '
        'cmbFormaPago
        '
        Me.cmbFormaPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFormaPago.Location = New System.Drawing.Point(346, 280)
        Me.cmbFormaPago.Name = "cmbFormaPago"
        Me.cmbFormaPago.Size = New System.Drawing.Size(285, 22)
        Me.cmbFormaPago.TabIndex = 133
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(288, 283)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(74, 16)
        Me.Label17.TabIndex = 132
        Me.Label17.Text = "Pago en"
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(288, 211)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(70, 16)
        Me.Label15.TabIndex = 130
        Me.Label15.Text = "Cta. Cargo"
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(464, 187)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(70, 16)
        Me.Label16.TabIndex = 128
        Me.Label16.Text = "Cliente"
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(288, 187)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(70, 16)
        Me.Label13.TabIndex = 126
        Me.Label13.Text = "Contrato"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(464, 162)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(70, 16)
        Me.Label14.TabIndex = 124
        Me.Label14.Text = "Sucursal"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(288, 163)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(70, 16)
        Me.Label10.TabIndex = 122
        Me.Label10.Text = "Clave Banco"
        '
        'cmbBancos
        '
        Me.cmbBancos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBancos.Location = New System.Drawing.Point(346, 75)
        Me.cmbBancos.Name = "cmbBancos"
        Me.cmbBancos.Size = New System.Drawing.Size(286, 22)
        Me.cmbBancos.TabIndex = 121
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(288, 78)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(44, 16)
        Me.Label12.TabIndex = 120
        Me.Label12.Text = "Banco"
        '
        'txtConsecutivo
        '
        Me.txtConsecutivo.Location = New System.Drawing.Point(542, 394)
        Me.txtConsecutivo.MaxLength = 2
        Me.txtConsecutivo.Name = "txtConsecutivo"
        Me.txtConsecutivo.Size = New System.Drawing.Size(40, 20)
        Me.txtConsecutivo.TabIndex = 119
        Me.txtConsecutivo.Text = "01"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(470, 397)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(64, 16)
        Me.Label11.TabIndex = 118
        Me.Label11.Text = "Secuencia"
        '
        'lblPeriodo
        '
        Me.lblPeriodo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPeriodo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPeriodo.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblPeriodo.Location = New System.Drawing.Point(384, 370)
        Me.lblPeriodo.Name = "lblPeriodo"
        Me.lblPeriodo.Size = New System.Drawing.Size(200, 17)
        Me.lblPeriodo.TabIndex = 117
        Me.lblPeriodo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(289, 371)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(78, 16)
        Me.Label9.TabIndex = 116
        Me.Label9.Text = "Periodo Actual"
        '
        'dtpFechaAplica
        '
        Me.dtpFechaAplica.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaAplica.Location = New System.Drawing.Point(351, 394)
        Me.dtpFechaAplica.Name = "dtpFechaAplica"
        Me.dtpFechaAplica.Size = New System.Drawing.Size(96, 20)
        Me.dtpFechaAplica.TabIndex = 115
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(288, 397)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(64, 16)
        Me.Label8.TabIndex = 114
        Me.Label8.Text = "Aplicar"
        '
        'cmbTipoNomina
        '
        Me.cmbTipoNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoNomina.Location = New System.Drawing.Point(383, 338)
        Me.cmbTipoNomina.Name = "cmbTipoNomina"
        Me.cmbTipoNomina.Size = New System.Drawing.Size(153, 22)
        Me.cmbTipoNomina.TabIndex = 113
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(288, 341)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(88, 16)
        Me.Label7.TabIndex = 112
        Me.Label7.Text = "Nomina"
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Controls.Add(Me.Panel6)
        Me.Panel4.Location = New System.Drawing.Point(281, 70)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(4, 351)
        Me.Panel4.TabIndex = 111
        '
        'Panel6
        '
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel6.Location = New System.Drawing.Point(-2, -2)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(4, 253)
        Me.Panel6.TabIndex = 112
        '
        'cmbOperacion
        '
        Me.cmbOperacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperacion.Items.AddRange(New Object() {"DISPERCION DEPOSITOS", "AFILIACION TRABAJADORES"})
        Me.cmbOperacion.Location = New System.Drawing.Point(72, 6)
        Me.cmbOperacion.Name = "cmbOperacion"
        Me.cmbOperacion.Size = New System.Drawing.Size(184, 22)
        Me.cmbOperacion.TabIndex = 110
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(6, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 16)
        Me.Label6.TabIndex = 109
        Me.Label6.Text = "Operacion"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Location = New System.Drawing.Point(7, 67)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(626, 4)
        Me.Panel2.TabIndex = 108
        '
        'btnSucursales
        '
        Me.btnSucursales.Location = New System.Drawing.Point(48, 395)
        Me.btnSucursales.Name = "btnSucursales"
        Me.btnSucursales.Size = New System.Drawing.Size(192, 23)
        Me.btnSucursales.TabIndex = 107
        Me.btnSucursales.Text = "Deseleccionar Todos"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(10, 77)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 16)
        Me.Label5.TabIndex = 106
        Me.Label5.Text = "Sucursales"
        '
        'chklSucursales
        '
        Me.chklSucursales.Location = New System.Drawing.Point(12, 99)
        Me.chklSucursales.Name = "chklSucursales"
        Me.chklSucursales.Size = New System.Drawing.Size(264, 289)
        Me.chklSucursales.TabIndex = 105
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(71, 35)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(561, 22)
        Me.cmbEmpresa.TabIndex = 104
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(7, 38)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 16)
        Me.Label3.TabIndex = 103
        Me.Label3.Text = "Empresa"
        '
        'cmbProducto
        '
        Me.cmbProducto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProducto.Items.AddRange(New Object() {"NOMINA", "VALES DESPENSA", "FINIQUITOS", "FONDO AHORRO", "SPEI"})
        Me.cmbProducto.Location = New System.Drawing.Point(336, 6)
        Me.cmbProducto.Name = "cmbProducto"
        Me.cmbProducto.Size = New System.Drawing.Size(134, 22)
        Me.cmbProducto.TabIndex = 102
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(274, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 16)
        Me.Label2.TabIndex = 101
        Me.Label2.Text = "Producto"
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Location = New System.Drawing.Point(8, 422)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(624, 4)
        Me.Panel5.TabIndex = 100
        '
        'btnExaminar
        '
        Me.btnExaminar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExaminar.Location = New System.Drawing.Point(552, 464)
        Me.btnExaminar.Name = "btnExaminar"
        Me.btnExaminar.Size = New System.Drawing.Size(80, 24)
        Me.btnExaminar.TabIndex = 4
        Me.btnExaminar.Text = "&Examinar..."
        '
        'txtPath
        '
        Me.txtPath.Cursor = System.Windows.Forms.Cursors.Hand
        Me.txtPath.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPath.Location = New System.Drawing.Point(62, 466)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(483, 20)
        Me.txtPath.TabIndex = 3
        Me.txtPath.Text = "c:\banco.txt"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(5, 469)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 14)
        Me.Label4.TabIndex = 80
        Me.Label4.Text = "Destino:"
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 607)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(934, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 34
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 119
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.[Spring]
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 815
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones1.Controls.Add(Me.btnSalir)
        Me.pnlBotones1.Controls.Add(Me.btnAceptar)
        Me.pnlBotones1.Location = New System.Drawing.Point(696, 555)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(233, 48)
        Me.pnlBotones1.TabIndex = 5
        '
        'btnSalir
        '
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(120, 8)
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
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(921, 32)
        Me.Panel1.TabIndex = 38
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(16, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(888, 25)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "INTERFACE BANCOS INTEGRAL"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dgDatos
        '
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(10, 555)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.ReadOnly = True
        Me.dgDatos.Size = New System.Drawing.Size(193, 48)
        Me.dgDatos.TabIndex = 39
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsDatos})
        Me.dgDatos.Visible = False
        '
        'tsDatos
        '
        Me.tsDatos.DataGrid = Me.dgDatos
        Me.tsDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'GridControlBR
        '
        Me.GridControlBR.Location = New System.Drawing.Point(209, 555)
        Me.GridControlBR.MainView = Me.GridView1
        Me.GridControlBR.Name = "GridControlBR"
        Me.GridControlBR.Size = New System.Drawing.Size(107, 22)
        Me.GridControlBR.TabIndex = 40
        Me.GridControlBR.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        Me.GridControlBR.Visible = False
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridControlBR
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'NL9I0010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.CancelButton = Me.btnSalir
        Me.ClientSize = New System.Drawing.Size(934, 631)
        Me.Controls.Add(Me.GridControlBR)
        Me.Controls.Add(Me.dgDatos)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.pnlBotones1)
        Me.Controls.Add(Me.Panel3)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NL9I0010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NL9I0010"
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControlBR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
