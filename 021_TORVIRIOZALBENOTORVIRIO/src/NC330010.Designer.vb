Partial Class NC330010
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
    'Puede modificarse usando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents pnlGeneral As System.Windows.Forms.Panel
    Friend WithEvents lblBaja As System.Windows.Forms.Label
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents picFoto As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tsContratos As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dgContratos As System.Windows.Forms.DataGrid
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents pnlBotones As System.Windows.Forms.Panel
    Friend WithEvents btnImprimir As System.Windows.Forms.Button
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents lblClaveCompania As System.Windows.Forms.Label
    Friend WithEvents lblClaveSucursal As System.Windows.Forms.Label
    Friend WithEvents lblClaveCentro As System.Windows.Forms.Label
    Friend WithEvents lblNombreCompania As System.Windows.Forms.Label
    Friend WithEvents lblNombreSucursal As System.Windows.Forms.Label
    Friend WithEvents lblNombreCentro As System.Windows.Forms.Label
    Friend WithEvents lblClaveDepto As System.Windows.Forms.Label
    Friend WithEvents lblNombreDepto As System.Windows.Forms.Label
    Friend WithEvents lblClavePuesto As System.Windows.Forms.Label
    Friend WithEvents lblNombrePuesto As System.Windows.Forms.Label
    Friend WithEvents btnNuevo As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtDocumento As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoDoc As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents dtpFechaInicial As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtDuracion As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblFechaFinal As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents pnlDatos As System.Windows.Forms.Panel
    Friend WithEvents pnlCaptura As System.Windows.Forms.Panel
    Friend WithEvents lblDocumento As System.Windows.Forms.Label
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents lblFechaAlta As System.Windows.Forms.Label
    Friend WithEvents lblFechaIngreso As System.Windows.Forms.Label
    Friend WithEvents lblCalle As System.Windows.Forms.Label
    Friend WithEvents lblPoblacion As System.Windows.Forms.Label
    Friend WithEvents lblEstado As System.Windows.Forms.Label
    Friend WithEvents lblNumero As System.Windows.Forms.Label
    Friend WithEvents lblCp As System.Windows.Forms.Label
    Friend WithEvents chkDetalle As System.Windows.Forms.CheckBox
    Friend WithEvents lnkAyuda As System.Windows.Forms.LinkLabel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NC330010))
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.lnkAyuda = New System.Windows.Forms.LinkLabel
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.pnlGeneral = New System.Windows.Forms.Panel
        Me.chkDetalle = New System.Windows.Forms.CheckBox
        Me.lblFechaIngreso = New System.Windows.Forms.Label
        Me.lblFechaAlta = New System.Windows.Forms.Label
        Me.lblNombre = New System.Windows.Forms.Label
        Me.lblNombrePuesto = New System.Windows.Forms.Label
        Me.lblClavePuesto = New System.Windows.Forms.Label
        Me.lblNombreDepto = New System.Windows.Forms.Label
        Me.lblClaveDepto = New System.Windows.Forms.Label
        Me.lblNombreCentro = New System.Windows.Forms.Label
        Me.lblNombreSucursal = New System.Windows.Forms.Label
        Me.lblNombreCompania = New System.Windows.Forms.Label
        Me.lblClaveCentro = New System.Windows.Forms.Label
        Me.lblClaveSucursal = New System.Windows.Forms.Label
        Me.lblClaveCompania = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblBaja = New System.Windows.Forms.Label
        Me.txtClave = New System.Windows.Forms.TextBox
        Me.picFoto = New System.Windows.Forms.PictureBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.dgContratos = New System.Windows.Forms.DataGrid
        Me.tsContratos = New System.Windows.Forms.DataGridTableStyle
        Me.pnlBotones = New System.Windows.Forms.Panel
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.btnImprimir = New System.Windows.Forms.Button
        Me.btnSalir = New System.Windows.Forms.Button
        Me.btnBorrar = New System.Windows.Forms.Button
        Me.btnNuevo = New System.Windows.Forms.Button
        Me.pnlDatos = New System.Windows.Forms.Panel
        Me.lblCp = New System.Windows.Forms.Label
        Me.lblNumero = New System.Windows.Forms.Label
        Me.lblEstado = New System.Windows.Forms.Label
        Me.lblPoblacion = New System.Windows.Forms.Label
        Me.lblCalle = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.lblFechaFinal = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.txtDuracion = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.dtpFechaInicial = New System.Windows.Forms.DateTimePicker
        Me.Label13 = New System.Windows.Forms.Label
        Me.cmbTipoDoc = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.lblDocumento = New System.Windows.Forms.Label
        Me.txtDocumento = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnGuardar = New System.Windows.Forms.Button
        Me.pnlCaptura = New System.Windows.Forms.Panel
        Me.Panel3.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlGeneral.SuspendLayout()
        CType(Me.dgContratos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones.SuspendLayout()
        Me.pnlDatos.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlCaptura.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.lnkAyuda)
        Me.Panel3.Location = New System.Drawing.Point(8, 8)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(816, 32)
        Me.Panel3.TabIndex = 86
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(782, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "       REGISTRO DE CONTRATOS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lnkAyuda
        '
        Me.lnkAyuda.BackColor = System.Drawing.Color.Transparent
        Me.lnkAyuda.Dock = System.Windows.Forms.DockStyle.Right
        Me.lnkAyuda.Image = CType(resources.GetObject("lnkAyuda.Image"), System.Drawing.Image)
        Me.lnkAyuda.Location = New System.Drawing.Point(782, 0)
        Me.lnkAyuda.Name = "lnkAyuda"
        Me.lnkAyuda.Size = New System.Drawing.Size(32, 30)
        Me.lnkAyuda.TabIndex = 95
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 534)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(832, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 88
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
        Me.sbpMensaje.Width = 696
        '
        'pnlGeneral
        '
        Me.pnlGeneral.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlGeneral.Controls.Add(Me.chkDetalle)
        Me.pnlGeneral.Controls.Add(Me.lblFechaIngreso)
        Me.pnlGeneral.Controls.Add(Me.lblFechaAlta)
        Me.pnlGeneral.Controls.Add(Me.lblNombre)
        Me.pnlGeneral.Controls.Add(Me.lblNombrePuesto)
        Me.pnlGeneral.Controls.Add(Me.lblClavePuesto)
        Me.pnlGeneral.Controls.Add(Me.lblNombreDepto)
        Me.pnlGeneral.Controls.Add(Me.lblClaveDepto)
        Me.pnlGeneral.Controls.Add(Me.lblNombreCentro)
        Me.pnlGeneral.Controls.Add(Me.lblNombreSucursal)
        Me.pnlGeneral.Controls.Add(Me.lblNombreCompania)
        Me.pnlGeneral.Controls.Add(Me.lblClaveCentro)
        Me.pnlGeneral.Controls.Add(Me.lblClaveSucursal)
        Me.pnlGeneral.Controls.Add(Me.lblClaveCompania)
        Me.pnlGeneral.Controls.Add(Me.Label9)
        Me.pnlGeneral.Controls.Add(Me.Label8)
        Me.pnlGeneral.Controls.Add(Me.Label7)
        Me.pnlGeneral.Controls.Add(Me.Label5)
        Me.pnlGeneral.Controls.Add(Me.Label3)
        Me.pnlGeneral.Controls.Add(Me.lblBaja)
        Me.pnlGeneral.Controls.Add(Me.txtClave)
        Me.pnlGeneral.Controls.Add(Me.picFoto)
        Me.pnlGeneral.Controls.Add(Me.Label6)
        Me.pnlGeneral.Controls.Add(Me.Label4)
        Me.pnlGeneral.Controls.Add(Me.Label2)
        Me.pnlGeneral.Location = New System.Drawing.Point(8, 48)
        Me.pnlGeneral.Name = "pnlGeneral"
        Me.pnlGeneral.Size = New System.Drawing.Size(816, 160)
        Me.pnlGeneral.TabIndex = 90
        '
        'chkDetalle
        '
        Me.chkDetalle.Location = New System.Drawing.Point(384, 128)
        Me.chkDetalle.Name = "chkDetalle"
        Me.chkDetalle.Size = New System.Drawing.Size(296, 16)
        Me.chkDetalle.TabIndex = 30
        Me.chkDetalle.Text = "Detalle de contratos"
        '
        'lblFechaIngreso
        '
        Me.lblFechaIngreso.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFechaIngreso.Location = New System.Drawing.Point(488, 40)
        Me.lblFechaIngreso.Name = "lblFechaIngreso"
        Me.lblFechaIngreso.Size = New System.Drawing.Size(80, 16)
        Me.lblFechaIngreso.TabIndex = 29
        Me.lblFechaIngreso.Text = "01/01/1900"
        Me.lblFechaIngreso.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFechaAlta
        '
        Me.lblFechaAlta.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFechaAlta.Location = New System.Drawing.Point(488, 16)
        Me.lblFechaAlta.Name = "lblFechaAlta"
        Me.lblFechaAlta.Size = New System.Drawing.Size(80, 16)
        Me.lblFechaAlta.TabIndex = 28
        Me.lblFechaAlta.Text = "01/01/1900"
        Me.lblFechaAlta.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNombre
        '
        Me.lblNombre.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombre.Location = New System.Drawing.Point(96, 40)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(272, 16)
        Me.lblNombre.TabIndex = 27
        Me.lblNombre.Text = "NOMBRE"
        '
        'lblNombrePuesto
        '
        Me.lblNombrePuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombrePuesto.Location = New System.Drawing.Point(488, 104)
        Me.lblNombrePuesto.Name = "lblNombrePuesto"
        Me.lblNombrePuesto.Size = New System.Drawing.Size(192, 16)
        Me.lblNombrePuesto.TabIndex = 24
        Me.lblNombrePuesto.Text = "Label16"
        '
        'lblClavePuesto
        '
        Me.lblClavePuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClavePuesto.Location = New System.Drawing.Point(440, 104)
        Me.lblClavePuesto.Name = "lblClavePuesto"
        Me.lblClavePuesto.Size = New System.Drawing.Size(40, 16)
        Me.lblClavePuesto.TabIndex = 23
        Me.lblClavePuesto.Text = "Label15"
        '
        'lblNombreDepto
        '
        Me.lblNombreDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreDepto.Location = New System.Drawing.Point(488, 80)
        Me.lblNombreDepto.Name = "lblNombreDepto"
        Me.lblNombreDepto.Size = New System.Drawing.Size(192, 16)
        Me.lblNombreDepto.TabIndex = 22
        Me.lblNombreDepto.Text = "Label14"
        '
        'lblClaveDepto
        '
        Me.lblClaveDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveDepto.Location = New System.Drawing.Point(440, 80)
        Me.lblClaveDepto.Name = "lblClaveDepto"
        Me.lblClaveDepto.Size = New System.Drawing.Size(40, 16)
        Me.lblClaveDepto.TabIndex = 21
        Me.lblClaveDepto.Text = "Label13"
        '
        'lblNombreCentro
        '
        Me.lblNombreCentro.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreCentro.Location = New System.Drawing.Point(144, 128)
        Me.lblNombreCentro.Name = "lblNombreCentro"
        Me.lblNombreCentro.Size = New System.Drawing.Size(224, 16)
        Me.lblNombreCentro.TabIndex = 20
        Me.lblNombreCentro.Text = "Label15"
        '
        'lblNombreSucursal
        '
        Me.lblNombreSucursal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreSucursal.Location = New System.Drawing.Point(144, 104)
        Me.lblNombreSucursal.Name = "lblNombreSucursal"
        Me.lblNombreSucursal.Size = New System.Drawing.Size(224, 16)
        Me.lblNombreSucursal.TabIndex = 19
        Me.lblNombreSucursal.Text = "Label14"
        '
        'lblNombreCompania
        '
        Me.lblNombreCompania.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreCompania.Location = New System.Drawing.Point(144, 80)
        Me.lblNombreCompania.Name = "lblNombreCompania"
        Me.lblNombreCompania.Size = New System.Drawing.Size(224, 16)
        Me.lblNombreCompania.TabIndex = 18
        Me.lblNombreCompania.Text = "Label13"
        '
        'lblClaveCentro
        '
        Me.lblClaveCentro.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveCentro.Location = New System.Drawing.Point(96, 128)
        Me.lblClaveCentro.Name = "lblClaveCentro"
        Me.lblClaveCentro.Size = New System.Drawing.Size(40, 16)
        Me.lblClaveCentro.TabIndex = 17
        Me.lblClaveCentro.Text = "Label12"
        '
        'lblClaveSucursal
        '
        Me.lblClaveSucursal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveSucursal.Location = New System.Drawing.Point(96, 104)
        Me.lblClaveSucursal.Name = "lblClaveSucursal"
        Me.lblClaveSucursal.Size = New System.Drawing.Size(40, 16)
        Me.lblClaveSucursal.TabIndex = 16
        Me.lblClaveSucursal.Text = "Label11"
        '
        'lblClaveCompania
        '
        Me.lblClaveCompania.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveCompania.Location = New System.Drawing.Point(96, 80)
        Me.lblClaveCompania.Name = "lblClaveCompania"
        Me.lblClaveCompania.Size = New System.Drawing.Size(40, 16)
        Me.lblClaveCompania.TabIndex = 15
        Me.lblClaveCompania.Text = "Label10"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(384, 104)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(53, 17)
        Me.Label9.TabIndex = 14
        Me.Label9.Text = "Puesto :"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(384, 80)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(47, 17)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Depto :"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(16, 128)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(70, 17)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "C. Costos :"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(16, 104)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 17)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Sucursal :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(16, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 17)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Compañia :"
        '
        'lblBaja
        '
        Me.lblBaja.AutoSize = True
        Me.lblBaja.Location = New System.Drawing.Point(384, 40)
        Me.lblBaja.Name = "lblBaja"
        Me.lblBaja.Size = New System.Drawing.Size(87, 17)
        Me.lblBaja.TabIndex = 8
        Me.lblBaja.Text = "F. Reingreso :"
        '
        'txtClave
        '
        Me.txtClave.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtClave.Location = New System.Drawing.Point(96, 13)
        Me.txtClave.MaxLength = 6
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(64, 21)
        Me.txtClave.TabIndex = 1
        Me.txtClave.Text = ""
        '
        'picFoto
        '
        Me.picFoto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picFoto.Location = New System.Drawing.Point(688, 8)
        Me.picFoto.Name = "picFoto"
        Me.picFoto.Size = New System.Drawing.Size(112, 128)
        Me.picFoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFoto.TabIndex = 6
        Me.picFoto.TabStop = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(384, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(75, 17)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Fecha Alta :"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(16, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(59, 17)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Nombre :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(45, 17)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Clave :"
        '
        'dgContratos
        '
        Me.dgContratos.CaptionVisible = False
        Me.dgContratos.DataMember = ""
        Me.dgContratos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgContratos.Location = New System.Drawing.Point(8, 216)
        Me.dgContratos.Name = "dgContratos"
        Me.dgContratos.Size = New System.Drawing.Size(816, 256)
        Me.dgContratos.TabIndex = 91
        Me.dgContratos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsContratos})
        '
        'tsContratos
        '
        Me.tsContratos.DataGrid = Me.dgContratos
        Me.tsContratos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsContratos.MappingName = ""
        '
        'pnlBotones
        '
        Me.pnlBotones.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones.Controls.Add(Me.btnAceptar)
        Me.pnlBotones.Controls.Add(Me.btnImprimir)
        Me.pnlBotones.Controls.Add(Me.btnSalir)
        Me.pnlBotones.Controls.Add(Me.btnBorrar)
        Me.pnlBotones.Controls.Add(Me.btnNuevo)
        Me.pnlBotones.Location = New System.Drawing.Point(288, 480)
        Me.pnlBotones.Name = "pnlBotones"
        Me.pnlBotones.Size = New System.Drawing.Size(536, 48)
        Me.pnlBotones.TabIndex = 92
        '
        'btnAceptar
        '
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(104, 32)
        Me.btnAceptar.TabIndex = 8
        Me.btnAceptar.Text = "      &Aceptar"
        '
        'btnImprimir
        '
        Me.btnImprimir.Enabled = False
        Me.btnImprimir.Image = CType(resources.GetObject("btnImprimir.Image"), System.Drawing.Image)
        Me.btnImprimir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImprimir.Location = New System.Drawing.Point(224, 8)
        Me.btnImprimir.Name = "btnImprimir"
        Me.btnImprimir.Size = New System.Drawing.Size(96, 32)
        Me.btnImprimir.TabIndex = 5
        Me.btnImprimir.Text = "       &Imprimir"
        '
        'btnSalir
        '
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(432, 8)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(96, 32)
        Me.btnSalir.TabIndex = 7
        Me.btnSalir.Text = "    &Salir"
        '
        'btnBorrar
        '
        Me.btnBorrar.Enabled = False
        Me.btnBorrar.Image = CType(resources.GetObject("btnBorrar.Image"), System.Drawing.Image)
        Me.btnBorrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrar.Location = New System.Drawing.Point(328, 8)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(96, 32)
        Me.btnBorrar.TabIndex = 6
        Me.btnBorrar.Text = "     &Borrar"
        '
        'btnNuevo
        '
        Me.btnNuevo.Enabled = False
        Me.btnNuevo.Image = CType(resources.GetObject("btnNuevo.Image"), System.Drawing.Image)
        Me.btnNuevo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNuevo.Location = New System.Drawing.Point(120, 8)
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Size = New System.Drawing.Size(96, 32)
        Me.btnNuevo.TabIndex = 4
        Me.btnNuevo.Text = "      &Nuevo..."
        '
        'pnlDatos
        '
        Me.pnlDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDatos.Controls.Add(Me.lblCp)
        Me.pnlDatos.Controls.Add(Me.lblNumero)
        Me.pnlDatos.Controls.Add(Me.lblEstado)
        Me.pnlDatos.Controls.Add(Me.lblPoblacion)
        Me.pnlDatos.Controls.Add(Me.lblCalle)
        Me.pnlDatos.Controls.Add(Me.Label21)
        Me.pnlDatos.Controls.Add(Me.Label20)
        Me.pnlDatos.Controls.Add(Me.Label19)
        Me.pnlDatos.Controls.Add(Me.Label18)
        Me.pnlDatos.Controls.Add(Me.Label11)
        Me.pnlDatos.Controls.Add(Me.Panel2)
        Me.pnlDatos.Controls.Add(Me.lblFechaFinal)
        Me.pnlDatos.Controls.Add(Me.Label15)
        Me.pnlDatos.Controls.Add(Me.txtDuracion)
        Me.pnlDatos.Controls.Add(Me.Label14)
        Me.pnlDatos.Controls.Add(Me.dtpFechaInicial)
        Me.pnlDatos.Controls.Add(Me.Label13)
        Me.pnlDatos.Controls.Add(Me.cmbTipoDoc)
        Me.pnlDatos.Controls.Add(Me.Label12)
        Me.pnlDatos.Controls.Add(Me.lblDocumento)
        Me.pnlDatos.Controls.Add(Me.txtDocumento)
        Me.pnlDatos.Controls.Add(Me.Label10)
        Me.pnlDatos.Location = New System.Drawing.Point(0, 0)
        Me.pnlDatos.Name = "pnlDatos"
        Me.pnlDatos.Size = New System.Drawing.Size(816, 256)
        Me.pnlDatos.TabIndex = 93
        '
        'lblCp
        '
        Me.lblCp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCp.Location = New System.Drawing.Point(456, 40)
        Me.lblCp.Name = "lblCp"
        Me.lblCp.Size = New System.Drawing.Size(168, 16)
        Me.lblCp.TabIndex = 34
        Me.lblCp.Text = "CODIGO POSTAL"
        '
        'lblNumero
        '
        Me.lblNumero.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNumero.Location = New System.Drawing.Point(456, 16)
        Me.lblNumero.Name = "lblNumero"
        Me.lblNumero.Size = New System.Drawing.Size(168, 16)
        Me.lblNumero.TabIndex = 33
        Me.lblNumero.Text = "NUMERO"
        '
        'lblEstado
        '
        Me.lblEstado.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblEstado.Location = New System.Drawing.Point(104, 64)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(264, 16)
        Me.lblEstado.TabIndex = 32
        Me.lblEstado.Text = "ESTADO"
        '
        'lblPoblacion
        '
        Me.lblPoblacion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPoblacion.Location = New System.Drawing.Point(104, 40)
        Me.lblPoblacion.Name = "lblPoblacion"
        Me.lblPoblacion.Size = New System.Drawing.Size(264, 16)
        Me.lblPoblacion.TabIndex = 31
        Me.lblPoblacion.Text = "POBLACION"
        '
        'lblCalle
        '
        Me.lblCalle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCalle.Location = New System.Drawing.Point(104, 16)
        Me.lblCalle.Name = "lblCalle"
        Me.lblCalle.Size = New System.Drawing.Size(264, 16)
        Me.lblCalle.TabIndex = 30
        Me.lblCalle.Text = "CALLE"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(386, 40)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(40, 17)
        Me.Label21.TabIndex = 29
        Me.Label21.Text = "C. P. :"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(384, 16)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(59, 17)
        Me.Label20.TabIndex = 28
        Me.Label20.Text = "Número :"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(16, 64)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(53, 17)
        Me.Label19.TabIndex = 27
        Me.Label19.Text = "Estado :"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(16, 40)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(71, 17)
        Me.Label18.TabIndex = 26
        Me.Label18.Text = "Población :"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(16, 16)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(42, 17)
        Me.Label11.TabIndex = 25
        Me.Label11.Text = "Calle :"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Location = New System.Drawing.Point(8, 88)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(792, 4)
        Me.Panel2.TabIndex = 24
        '
        'lblFechaFinal
        '
        Me.lblFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFechaFinal.ForeColor = System.Drawing.Color.Navy
        Me.lblFechaFinal.Location = New System.Drawing.Point(112, 219)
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
        Me.Label15.Location = New System.Drawing.Point(16, 219)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(55, 17)
        Me.Label15.TabIndex = 20
        Me.Label15.Text = "F. Final :"
        '
        'txtDuracion
        '
        Me.txtDuracion.Location = New System.Drawing.Point(112, 189)
        Me.txtDuracion.MaxLength = 4
        Me.txtDuracion.Name = "txtDuracion"
        Me.txtDuracion.Size = New System.Drawing.Size(48, 21)
        Me.txtDuracion.TabIndex = 19
        Me.txtDuracion.Text = "1"
        Me.txtDuracion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(16, 189)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(66, 17)
        Me.Label14.TabIndex = 18
        Me.Label14.Text = "Duración :"
        '
        'dtpFechaInicial
        '
        Me.dtpFechaInicial.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaInicial.Location = New System.Drawing.Point(112, 160)
        Me.dtpFechaInicial.Name = "dtpFechaInicial"
        Me.dtpFechaInicial.Size = New System.Drawing.Size(96, 21)
        Me.dtpFechaInicial.TabIndex = 17
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(16, 162)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(61, 17)
        Me.Label13.TabIndex = 16
        Me.Label13.Text = "F. Inicial :"
        '
        'cmbTipoDoc
        '
        Me.cmbTipoDoc.Location = New System.Drawing.Point(112, 131)
        Me.cmbTipoDoc.Name = "cmbTipoDoc"
        Me.cmbTipoDoc.Size = New System.Drawing.Size(128, 23)
        Me.cmbTipoDoc.TabIndex = 15
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(16, 136)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(68, 17)
        Me.Label12.TabIndex = 14
        Me.Label12.Text = "Tipo Doc. :"
        '
        'lblDocumento
        '
        Me.lblDocumento.AutoSize = True
        Me.lblDocumento.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDocumento.Location = New System.Drawing.Point(176, 104)
        Me.lblDocumento.Name = "lblDocumento"
        Me.lblDocumento.Size = New System.Drawing.Size(147, 17)
        Me.lblDocumento.TabIndex = 13
        Me.lblDocumento.Text = "Descripcion Documento"
        '
        'txtDocumento
        '
        Me.txtDocumento.Location = New System.Drawing.Point(112, 102)
        Me.txtDocumento.MaxLength = 6
        Me.txtDocumento.Name = "txtDocumento"
        Me.txtDocumento.Size = New System.Drawing.Size(48, 21)
        Me.txtDocumento.TabIndex = 12
        Me.txtDocumento.Text = ""
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(16, 104)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(80, 17)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "Documento :"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnCancelar)
        Me.Panel1.Controls.Add(Me.btnGuardar)
        Me.Panel1.Location = New System.Drawing.Point(600, 264)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(216, 48)
        Me.Panel1.TabIndex = 94
        '
        'btnCancelar
        '
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 2
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'btnGuardar
        '
        Me.btnGuardar.Image = CType(resources.GetObject("btnGuardar.Image"), System.Drawing.Image)
        Me.btnGuardar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardar.Location = New System.Drawing.Point(8, 8)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(96, 32)
        Me.btnGuardar.TabIndex = 0
        Me.btnGuardar.Text = "      &Guardar"
        '
        'pnlCaptura
        '
        Me.pnlCaptura.Controls.Add(Me.pnlDatos)
        Me.pnlCaptura.Controls.Add(Me.Panel1)
        Me.pnlCaptura.Location = New System.Drawing.Point(8, 216)
        Me.pnlCaptura.Name = "pnlCaptura"
        Me.pnlCaptura.Size = New System.Drawing.Size(816, 312)
        Me.pnlCaptura.TabIndex = 94
        Me.pnlCaptura.Visible = False
        '
        'NC330010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.btnSalir
        Me.ClientSize = New System.Drawing.Size(832, 558)
        Me.Controls.Add(Me.pnlBotones)
        Me.Controls.Add(Me.dgContratos)
        Me.Controls.Add(Me.pnlGeneral)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.pnlCaptura)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC330010"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ESPIRIT"
        Me.Panel3.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlGeneral.ResumeLayout(False)
        CType(Me.dgContratos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones.ResumeLayout(False)
        Me.pnlDatos.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.pnlCaptura.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
