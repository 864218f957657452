Namespace ZALBENO.TELVIZO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Productos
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

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCatProductos As System.Windows.Forms.Button
    Friend WithEvents txtClaveProducto As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlCatProGrid As System.Windows.Forms.Panel
    Friend WithEvents dgProductos As System.Windows.Forms.DataGrid
    Friend WithEvents pnlAlta As System.Windows.Forms.Panel
    Friend WithEvents btnAlta As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnCancelarGrid As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtCategoria As System.Windows.Forms.TextBox
    Friend WithEvents txtProducto As System.Windows.Forms.TextBox
    Friend WithEvents txtCapacidad As System.Windows.Forms.TextBox
    Friend WithEvents txtUM As System.Windows.Forms.TextBox
    Friend WithEvents txtCosto As System.Windows.Forms.TextBox
    Friend WithEvents txtStock As System.Windows.Forms.TextBox
    Friend WithEvents cmbAlmacen As System.Windows.Forms.ComboBox
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents txtCodBarra As System.Windows.Forms.TextBox
    Friend WithEvents lblvalida As System.Windows.Forms.Label
    Friend WithEvents tmrMsj As System.Windows.Forms.Timer
    Friend WithEvents txtCBAlta As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents pbError As System.Windows.Forms.PictureBox
    Friend WithEvents pbOk As System.Windows.Forms.PictureBox
    Friend WithEvents cmbTipoEntrada As System.Windows.Forms.ComboBox
    Friend WithEvents pnlMotivo As System.Windows.Forms.Panel
    Friend WithEvents chklMotivos As System.Windows.Forms.CheckedListBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents btnMGuardar As System.Windows.Forms.Button
    Friend WithEvents btnMCancelar As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Productos))
        Me.btnCatProductos = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtClaveProducto = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnlCatProGrid = New System.Windows.Forms.Panel()
        Me.dgProductos = New System.Windows.Forms.DataGrid()
        Me.btnCancelarGrid = New System.Windows.Forms.Button()
        Me.pnlAlta = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.txtCBAlta = New System.Windows.Forms.TextBox()
        Me.cmbAlmacen = New System.Windows.Forms.ComboBox()
        Me.txtStock = New System.Windows.Forms.TextBox()
        Me.txtCosto = New System.Windows.Forms.TextBox()
        Me.txtUM = New System.Windows.Forms.TextBox()
        Me.txtCapacidad = New System.Windows.Forms.TextBox()
        Me.txtProducto = New System.Windows.Forms.TextBox()
        Me.txtCategoria = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAlta = New System.Windows.Forms.Button()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.txtCodBarra = New System.Windows.Forms.TextBox()
        Me.lblvalida = New System.Windows.Forms.Label()
        Me.tmrMsj = New System.Windows.Forms.Timer(Me.components)
        Me.pbError = New System.Windows.Forms.PictureBox()
        Me.pbOk = New System.Windows.Forms.PictureBox()
        Me.cmbTipoEntrada = New System.Windows.Forms.ComboBox()
        Me.pnlMotivo = New System.Windows.Forms.Panel()
        Me.btnMGuardar = New System.Windows.Forms.Button()
        Me.btnMCancelar = New System.Windows.Forms.Button()
        Me.chklMotivos = New System.Windows.Forms.CheckedListBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.pnlCatProGrid.SuspendLayout()
        CType(Me.dgProductos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAlta.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMotivo.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCatProductos
        '
        Me.btnCatProductos.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCatProductos.Image = CType(resources.GetObject("btnCatProductos.Image"), System.Drawing.Image)
        Me.btnCatProductos.Location = New System.Drawing.Point(760, 48)
        Me.btnCatProductos.Name = "btnCatProductos"
        Me.btnCatProductos.Size = New System.Drawing.Size(48, 48)
        Me.btnCatProductos.TabIndex = 2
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
        Me.Panel1.Size = New System.Drawing.Size(800, 32)
        Me.Panel1.TabIndex = 34
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(798, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "PRODUCTOS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtClaveProducto
        '
        Me.txtClaveProducto.AutoSize = False
        Me.txtClaveProducto.Enabled = False
        Me.txtClaveProducto.Location = New System.Drawing.Point(232, 8)
        Me.txtClaveProducto.MaxLength = 7
        Me.txtClaveProducto.Name = "txtClaveProducto"
        Me.txtClaveProducto.Size = New System.Drawing.Size(96, 24)
        Me.txtClaveProducto.TabIndex = 35
        Me.txtClaveProducto.Text = ""
        Me.txtClaveProducto.Visible = False
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(128, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 36
        Me.Label2.Text = "Clave Producto"
        '
        'pnlCatProGrid
        '
        Me.pnlCatProGrid.Controls.Add(Me.dgProductos)
        Me.pnlCatProGrid.Controls.Add(Me.btnCancelarGrid)
        Me.pnlCatProGrid.Location = New System.Drawing.Point(8, 104)
        Me.pnlCatProGrid.Name = "pnlCatProGrid"
        Me.pnlCatProGrid.Size = New System.Drawing.Size(800, 296)
        Me.pnlCatProGrid.TabIndex = 37
        '
        'dgProductos
        '
        Me.dgProductos.CaptionVisible = False
        Me.dgProductos.DataMember = ""
        Me.dgProductos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgProductos.Location = New System.Drawing.Point(8, 8)
        Me.dgProductos.Name = "dgProductos"
        Me.dgProductos.ReadOnly = True
        Me.dgProductos.RowHeadersVisible = False
        Me.dgProductos.Size = New System.Drawing.Size(784, 232)
        Me.dgProductos.TabIndex = 0
        '
        'btnCancelarGrid
        '
        Me.btnCancelarGrid.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCancelarGrid.Image = CType(resources.GetObject("btnCancelarGrid.Image"), System.Drawing.Image)
        Me.btnCancelarGrid.Location = New System.Drawing.Point(752, 240)
        Me.btnCancelarGrid.Name = "btnCancelarGrid"
        Me.btnCancelarGrid.Size = New System.Drawing.Size(48, 48)
        Me.btnCancelarGrid.TabIndex = 42
        '
        'pnlAlta
        '
        Me.pnlAlta.Controls.Add(Me.PictureBox1)
        Me.pnlAlta.Controls.Add(Me.txtCBAlta)
        Me.pnlAlta.Controls.Add(Me.cmbAlmacen)
        Me.pnlAlta.Controls.Add(Me.txtStock)
        Me.pnlAlta.Controls.Add(Me.txtCosto)
        Me.pnlAlta.Controls.Add(Me.txtUM)
        Me.pnlAlta.Controls.Add(Me.txtCapacidad)
        Me.pnlAlta.Controls.Add(Me.txtProducto)
        Me.pnlAlta.Controls.Add(Me.txtCategoria)
        Me.pnlAlta.Controls.Add(Me.Label9)
        Me.pnlAlta.Controls.Add(Me.Label8)
        Me.pnlAlta.Controls.Add(Me.Label7)
        Me.pnlAlta.Controls.Add(Me.Label6)
        Me.pnlAlta.Controls.Add(Me.Label5)
        Me.pnlAlta.Controls.Add(Me.Label4)
        Me.pnlAlta.Controls.Add(Me.Label3)
        Me.pnlAlta.Controls.Add(Me.btnGuardar)
        Me.pnlAlta.Controls.Add(Me.btnCancelar)
        Me.pnlAlta.Controls.Add(Me.Label2)
        Me.pnlAlta.Controls.Add(Me.txtClaveProducto)
        Me.pnlAlta.Location = New System.Drawing.Point(8, 96)
        Me.pnlAlta.Name = "pnlAlta"
        Me.pnlAlta.Size = New System.Drawing.Size(800, 272)
        Me.pnlAlta.TabIndex = 38
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(608, 80)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(120, 72)
        Me.PictureBox1.TabIndex = 57
        Me.PictureBox1.TabStop = False
        '
        'txtCBAlta
        '
        Me.txtCBAlta.AcceptsReturn = True
        Me.txtCBAlta.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCBAlta.Location = New System.Drawing.Point(544, 160)
        Me.txtCBAlta.MaxLength = 13
        Me.txtCBAlta.Multiline = True
        Me.txtCBAlta.Name = "txtCBAlta"
        Me.txtCBAlta.Size = New System.Drawing.Size(248, 48)
        Me.txtCBAlta.TabIndex = 56
        Me.txtCBAlta.Text = ""
        '
        'cmbAlmacen
        '
        Me.cmbAlmacen.Location = New System.Drawing.Point(232, 200)
        Me.cmbAlmacen.Name = "cmbAlmacen"
        Me.cmbAlmacen.Size = New System.Drawing.Size(208, 21)
        Me.cmbAlmacen.TabIndex = 54
        '
        'txtStock
        '
        Me.txtStock.AutoSize = False
        Me.txtStock.Location = New System.Drawing.Point(232, 232)
        Me.txtStock.Name = "txtStock"
        Me.txtStock.Size = New System.Drawing.Size(96, 24)
        Me.txtStock.TabIndex = 55
        Me.txtStock.Text = ""
        '
        'txtCosto
        '
        Me.txtCosto.AutoSize = False
        Me.txtCosto.Location = New System.Drawing.Point(232, 168)
        Me.txtCosto.Name = "txtCosto"
        Me.txtCosto.Size = New System.Drawing.Size(96, 24)
        Me.txtCosto.TabIndex = 53
        Me.txtCosto.Text = ""
        '
        'txtUM
        '
        Me.txtUM.AutoSize = False
        Me.txtUM.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtUM.Location = New System.Drawing.Point(232, 136)
        Me.txtUM.MaxLength = 50
        Me.txtUM.Name = "txtUM"
        Me.txtUM.Size = New System.Drawing.Size(96, 24)
        Me.txtUM.TabIndex = 52
        Me.txtUM.Text = ""
        '
        'txtCapacidad
        '
        Me.txtCapacidad.AutoSize = False
        Me.txtCapacidad.Location = New System.Drawing.Point(232, 104)
        Me.txtCapacidad.MaxLength = 50
        Me.txtCapacidad.Name = "txtCapacidad"
        Me.txtCapacidad.Size = New System.Drawing.Size(96, 24)
        Me.txtCapacidad.TabIndex = 51
        Me.txtCapacidad.Text = ""
        '
        'txtProducto
        '
        Me.txtProducto.AutoSize = False
        Me.txtProducto.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtProducto.Location = New System.Drawing.Point(232, 72)
        Me.txtProducto.MaxLength = 50
        Me.txtProducto.Name = "txtProducto"
        Me.txtProducto.Size = New System.Drawing.Size(312, 24)
        Me.txtProducto.TabIndex = 50
        Me.txtProducto.Text = ""
        '
        'txtCategoria
        '
        Me.txtCategoria.AutoSize = False
        Me.txtCategoria.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCategoria.Location = New System.Drawing.Point(232, 40)
        Me.txtCategoria.MaxLength = 50
        Me.txtCategoria.Name = "txtCategoria"
        Me.txtCategoria.Size = New System.Drawing.Size(312, 24)
        Me.txtCategoria.TabIndex = 49
        Me.txtCategoria.Text = ""
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(128, 240)
        Me.Label9.Name = "Label9"
        Me.Label9.TabIndex = 48
        Me.Label9.Text = "Entrada"
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(128, 176)
        Me.Label8.Name = "Label8"
        Me.Label8.TabIndex = 47
        Me.Label8.Text = "Costo"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(128, 208)
        Me.Label7.Name = "Label7"
        Me.Label7.TabIndex = 46
        Me.Label7.Text = "ALMACEN"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(128, 112)
        Me.Label6.Name = "Label6"
        Me.Label6.TabIndex = 45
        Me.Label6.Text = "Capacidad"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(128, 144)
        Me.Label5.Name = "Label5"
        Me.Label5.TabIndex = 44
        Me.Label5.Text = "Unidad de Medida"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(128, 80)
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 43
        Me.Label4.Text = "Producto"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(128, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 42
        Me.Label3.Text = "Categoria"
        '
        'btnGuardar
        '
        Me.btnGuardar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnGuardar.Image = CType(resources.GetObject("btnGuardar.Image"), System.Drawing.Image)
        Me.btnGuardar.Location = New System.Drawing.Point(696, 216)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(48, 48)
        Me.btnGuardar.TabIndex = 41
        '
        'btnCancelar
        '
        Me.btnCancelar.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.Location = New System.Drawing.Point(752, 216)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(48, 48)
        Me.btnCancelar.TabIndex = 40
        '
        'btnAlta
        '
        Me.btnAlta.Image = CType(resources.GetObject("btnAlta.Image"), System.Drawing.Image)
        Me.btnAlta.Location = New System.Drawing.Point(8, 48)
        Me.btnAlta.Name = "btnAlta"
        Me.btnAlta.Size = New System.Drawing.Size(72, 40)
        Me.btnAlta.TabIndex = 39
        Me.btnAlta.Text = "Alta"
        Me.btnAlta.Visible = False
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 413)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(816, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 90
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Text = "AYUDA"
        Me.sbpEsc.Width = 58
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Width = 758
        '
        'txtCodBarra
        '
        Me.txtCodBarra.AcceptsReturn = True
        Me.txtCodBarra.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCodBarra.Location = New System.Drawing.Point(256, 48)
        Me.txtCodBarra.MaxLength = 13
        Me.txtCodBarra.Multiline = True
        Me.txtCodBarra.Name = "txtCodBarra"
        Me.txtCodBarra.Size = New System.Drawing.Size(248, 48)
        Me.txtCodBarra.TabIndex = 1
        Me.txtCodBarra.Text = ""
        '
        'lblvalida
        '
        Me.lblvalida.Location = New System.Drawing.Point(512, 56)
        Me.lblvalida.Name = "lblvalida"
        Me.lblvalida.Size = New System.Drawing.Size(24, 23)
        Me.lblvalida.TabIndex = 92
        '
        'tmrMsj
        '
        Me.tmrMsj.Interval = 2000
        '
        'pbError
        '
        Me.pbError.Image = CType(resources.GetObject("pbError.Image"), System.Drawing.Image)
        Me.pbError.Location = New System.Drawing.Point(536, 48)
        Me.pbError.Name = "pbError"
        Me.pbError.Size = New System.Drawing.Size(40, 40)
        Me.pbError.TabIndex = 93
        Me.pbError.TabStop = False
        '
        'pbOk
        '
        Me.pbOk.Image = CType(resources.GetObject("pbOk.Image"), System.Drawing.Image)
        Me.pbOk.Location = New System.Drawing.Point(536, 48)
        Me.pbOk.Name = "pbOk"
        Me.pbOk.Size = New System.Drawing.Size(40, 40)
        Me.pbOk.TabIndex = 94
        Me.pbOk.TabStop = False
        '
        'cmbTipoEntrada
        '
        Me.cmbTipoEntrada.Items.AddRange(New Object() {"Compra", "Promoción"})
        Me.cmbTipoEntrada.Location = New System.Drawing.Point(632, 64)
        Me.cmbTipoEntrada.Name = "cmbTipoEntrada"
        Me.cmbTipoEntrada.Size = New System.Drawing.Size(104, 21)
        Me.cmbTipoEntrada.TabIndex = 95
        '
        'pnlMotivo
        '
        Me.pnlMotivo.Controls.Add(Me.btnMGuardar)
        Me.pnlMotivo.Controls.Add(Me.btnMCancelar)
        Me.pnlMotivo.Controls.Add(Me.chklMotivos)
        Me.pnlMotivo.Controls.Add(Me.Panel2)
        Me.pnlMotivo.Location = New System.Drawing.Point(200, 98)
        Me.pnlMotivo.Name = "pnlMotivo"
        Me.pnlMotivo.Size = New System.Drawing.Size(416, 240)
        Me.pnlMotivo.TabIndex = 97
        Me.pnlMotivo.Visible = False
        '
        'btnMGuardar
        '
        Me.btnMGuardar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMGuardar.Image = CType(resources.GetObject("btnMGuardar.Image"), System.Drawing.Image)
        Me.btnMGuardar.Location = New System.Drawing.Point(248, 192)
        Me.btnMGuardar.Name = "btnMGuardar"
        Me.btnMGuardar.Size = New System.Drawing.Size(48, 48)
        Me.btnMGuardar.TabIndex = 43
        '
        'btnMCancelar
        '
        Me.btnMCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMCancelar.Image = CType(resources.GetObject("btnMCancelar.Image"), System.Drawing.Image)
        Me.btnMCancelar.Location = New System.Drawing.Point(304, 192)
        Me.btnMCancelar.Name = "btnMCancelar"
        Me.btnMCancelar.Size = New System.Drawing.Size(48, 48)
        Me.btnMCancelar.TabIndex = 42
        '
        'chklMotivos
        '
        Me.chklMotivos.CheckOnClick = True
        Me.chklMotivos.Location = New System.Drawing.Point(64, 40)
        Me.chklMotivos.Name = "chklMotivos"
        Me.chklMotivos.Size = New System.Drawing.Size(288, 154)
        Me.chklMotivos.TabIndex = 36
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackgroundImage = CType(resources.GetObject("Panel2.BackgroundImage"), System.Drawing.Image)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Label10)
        Me.Panel2.Location = New System.Drawing.Point(64, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(288, 32)
        Me.Panel2.TabIndex = 35
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label10.Location = New System.Drawing.Point(0, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(286, 30)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Motivo Entrada"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.Red
        Me.Label11.Location = New System.Drawing.Point(640, 48)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(80, 16)
        Me.Label11.TabIndex = 98
        Me.Label11.Text = "Tipo Entrada"
        '
        'Productos
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(816, 437)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.pnlMotivo)
        Me.Controls.Add(Me.pbOk)
        Me.Controls.Add(Me.pbError)
        Me.Controls.Add(Me.lblvalida)
        Me.Controls.Add(Me.txtCodBarra)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.btnAlta)
        Me.Controls.Add(Me.pnlAlta)
        Me.Controls.Add(Me.pnlCatProGrid)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnCatProductos)
        Me.Controls.Add(Me.cmbTipoEntrada)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Productos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Productos"
        Me.Panel1.ResumeLayout(False)
        Me.pnlCatProGrid.ResumeLayout(False)
        CType(Me.dgProductos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAlta.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMotivo.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
