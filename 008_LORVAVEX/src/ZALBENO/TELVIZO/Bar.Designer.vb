Namespace ZALBENO.TELVIZO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Bar
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents txtCodBarra As System.Windows.Forms.TextBox
    Friend WithEvents lblvalida As System.Windows.Forms.Label
    Friend WithEvents tmrMsj As System.Windows.Forms.Timer
    Friend WithEvents pbError As System.Windows.Forms.PictureBox
    Friend WithEvents pbOk As System.Windows.Forms.PictureBox
    Friend WithEvents pnlMotivo As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chklMotivos As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents lblDatos As System.Windows.Forms.Label
    Friend WithEvents pnlDatos As System.Windows.Forms.Panel
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents btnCatProductos As System.Windows.Forms.Button
    Friend WithEvents tsDatosProductos As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtEClaveProducto As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtEProducto As System.Windows.Forms.TextBox
    Friend WithEvents dtpEFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtETipoMov As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtENoBotella As System.Windows.Forms.TextBox
    Friend WithEvents txtEMotivo As System.Windows.Forms.TextBox
    Friend WithEvents btnEditarDatos As System.Windows.Forms.Button
    Friend WithEvents btnECancelar As System.Windows.Forms.Button
    Friend WithEvents btnEGuardar As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtFClave As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtFMov As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents btnEEliminar As System.Windows.Forms.Button
    Friend WithEvents chkComentario As System.Windows.Forms.CheckBox
    Friend WithEvents txtComentario As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtEComentario As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Bar))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.txtCodBarra = New System.Windows.Forms.TextBox()
        Me.lblvalida = New System.Windows.Forms.Label()
        Me.tmrMsj = New System.Windows.Forms.Timer(Me.components)
        Me.pbError = New System.Windows.Forms.PictureBox()
        Me.pbOk = New System.Windows.Forms.PictureBox()
        Me.pnlMotivo = New System.Windows.Forms.Panel()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtComentario = New System.Windows.Forms.TextBox()
        Me.chkComentario = New System.Windows.Forms.CheckBox()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.chklMotivos = New System.Windows.Forms.CheckedListBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblDatos = New System.Windows.Forms.Label()
        Me.pnlDatos = New System.Windows.Forms.Panel()
        Me.btnEEliminar = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtFMov = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.btnEGuardar = New System.Windows.Forms.Button()
        Me.btnECancelar = New System.Windows.Forms.Button()
        Me.txtEMotivo = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtENoBotella = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtETipoMov = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.dtpEFecha = New System.Windows.Forms.DateTimePicker()
        Me.txtEProducto = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtEClaveProducto = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dgDatos = New System.Windows.Forms.DataGrid()
        Me.tsDatosProductos = New System.Windows.Forms.DataGridTableStyle()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnEditarDatos = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtFClave = New System.Windows.Forms.TextBox()
        Me.btnCatProductos = New System.Windows.Forms.Button()
        Me.txtEComentario = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMotivo.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlDatos.SuspendLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.Label1.Text = "BAR"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 475)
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
        Me.sbpEsc.Text = "Msj."
        Me.sbpEsc.Width = 39
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Width = 777
        '
        'txtCodBarra
        '
        Me.txtCodBarra.AcceptsReturn = True
        Me.txtCodBarra.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCodBarra.Location = New System.Drawing.Point(256, 48)
        Me.txtCodBarra.MaxLength = 0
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
        'pnlMotivo
        '
        Me.pnlMotivo.Controls.Add(Me.Label14)
        Me.pnlMotivo.Controls.Add(Me.Label13)
        Me.pnlMotivo.Controls.Add(Me.txtComentario)
        Me.pnlMotivo.Controls.Add(Me.chkComentario)
        Me.pnlMotivo.Controls.Add(Me.btnGuardar)
        Me.pnlMotivo.Controls.Add(Me.btnCancelar)
        Me.pnlMotivo.Controls.Add(Me.chklMotivos)
        Me.pnlMotivo.Controls.Add(Me.Panel2)
        Me.pnlMotivo.Location = New System.Drawing.Point(200, 168)
        Me.pnlMotivo.Name = "pnlMotivo"
        Me.pnlMotivo.Size = New System.Drawing.Size(456, 240)
        Me.pnlMotivo.TabIndex = 96
        '
        'Label14
        '
        Me.Label14.ForeColor = System.Drawing.Color.Red
        Me.Label14.Location = New System.Drawing.Point(8, 200)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(72, 24)
        Me.Label14.TabIndex = 47
        Me.Label14.Text = "Lon Max 150"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(8, 176)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(72, 23)
        Me.Label13.TabIndex = 46
        Me.Label13.Text = "Comentario:"
        '
        'txtComentario
        '
        Me.txtComentario.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtComentario.Location = New System.Drawing.Point(88, 168)
        Me.txtComentario.MaxLength = 150
        Me.txtComentario.Multiline = True
        Me.txtComentario.Name = "txtComentario"
        Me.txtComentario.Size = New System.Drawing.Size(264, 64)
        Me.txtComentario.TabIndex = 45
        Me.txtComentario.Text = ""
        '
        'chkComentario
        '
        Me.chkComentario.Location = New System.Drawing.Point(360, 40)
        Me.chkComentario.Name = "chkComentario"
        Me.chkComentario.Size = New System.Drawing.Size(88, 24)
        Me.chkComentario.TabIndex = 44
        Me.chkComentario.Text = "Comentario"
        '
        'btnGuardar
        '
        Me.btnGuardar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnGuardar.Image = CType(resources.GetObject("btnGuardar.Image"), System.Drawing.Image)
        Me.btnGuardar.Location = New System.Drawing.Point(384, 104)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(48, 48)
        Me.btnGuardar.TabIndex = 43
        '
        'btnCancelar
        '
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.Location = New System.Drawing.Point(392, 176)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(64, 56)
        Me.btnCancelar.TabIndex = 42
        Me.btnCancelar.Visible = False
        '
        'chklMotivos
        '
        Me.chklMotivos.CheckOnClick = True
        Me.chklMotivos.Location = New System.Drawing.Point(88, 40)
        Me.chklMotivos.Name = "chklMotivos"
        Me.chklMotivos.Size = New System.Drawing.Size(264, 124)
        Me.chklMotivos.TabIndex = 36
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackgroundImage = CType(resources.GetObject("Panel2.BackgroundImage"), System.Drawing.Image)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Location = New System.Drawing.Point(88, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(264, 32)
        Me.Panel2.TabIndex = 35
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(262, 30)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Motivo Salida"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDatos
        '
        Me.lblDatos.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblDatos.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblDatos.Location = New System.Drawing.Point(120, 104)
        Me.lblDatos.Name = "lblDatos"
        Me.lblDatos.Size = New System.Drawing.Size(552, 40)
        Me.lblDatos.TabIndex = 97
        Me.lblDatos.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblDatos.Visible = False
        '
        'pnlDatos
        '
        Me.pnlDatos.Controls.Add(Me.Label12)
        Me.pnlDatos.Controls.Add(Me.txtEComentario)
        Me.pnlDatos.Controls.Add(Me.btnEEliminar)
        Me.pnlDatos.Controls.Add(Me.Label11)
        Me.pnlDatos.Controls.Add(Me.txtFMov)
        Me.pnlDatos.Controls.Add(Me.Label9)
        Me.pnlDatos.Controls.Add(Me.btnEGuardar)
        Me.pnlDatos.Controls.Add(Me.btnECancelar)
        Me.pnlDatos.Controls.Add(Me.txtEMotivo)
        Me.pnlDatos.Controls.Add(Me.Label8)
        Me.pnlDatos.Controls.Add(Me.txtENoBotella)
        Me.pnlDatos.Controls.Add(Me.Label7)
        Me.pnlDatos.Controls.Add(Me.txtETipoMov)
        Me.pnlDatos.Controls.Add(Me.Label6)
        Me.pnlDatos.Controls.Add(Me.Label5)
        Me.pnlDatos.Controls.Add(Me.dtpEFecha)
        Me.pnlDatos.Controls.Add(Me.txtEProducto)
        Me.pnlDatos.Controls.Add(Me.Label4)
        Me.pnlDatos.Controls.Add(Me.txtEClaveProducto)
        Me.pnlDatos.Controls.Add(Me.Label3)
        Me.pnlDatos.Controls.Add(Me.dgDatos)
        Me.pnlDatos.Controls.Add(Me.Button1)
        Me.pnlDatos.Controls.Add(Me.btnEditarDatos)
        Me.pnlDatos.Controls.Add(Me.PictureBox1)
        Me.pnlDatos.Controls.Add(Me.Label10)
        Me.pnlDatos.Controls.Add(Me.txtFClave)
        Me.pnlDatos.Location = New System.Drawing.Point(8, 120)
        Me.pnlDatos.Name = "pnlDatos"
        Me.pnlDatos.Size = New System.Drawing.Size(800, 352)
        Me.pnlDatos.TabIndex = 98
        Me.pnlDatos.Visible = False
        '
        'btnEEliminar
        '
        Me.btnEEliminar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnEEliminar.Image = CType(resources.GetObject("btnEEliminar.Image"), System.Drawing.Image)
        Me.btnEEliminar.Location = New System.Drawing.Point(688, 304)
        Me.btnEEliminar.Name = "btnEEliminar"
        Me.btnEEliminar.Size = New System.Drawing.Size(48, 48)
        Me.btnEEliminar.TabIndex = 117
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(136, 256)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(80, 16)
        Me.Label11.TabIndex = 116
        Me.Label11.Text = "Movimiento"
        '
        'txtFMov
        '
        Me.txtFMov.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtFMov.Location = New System.Drawing.Point(136, 272)
        Me.txtFMov.Name = "txtFMov"
        Me.txtFMov.Size = New System.Drawing.Size(80, 20)
        Me.txtFMov.TabIndex = 116
        Me.txtFMov.Text = ""
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.DarkRed
        Me.Label9.Location = New System.Drawing.Point(8, 8)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(520, 16)
        Me.Label9.TabIndex = 114
        Me.Label9.Text = "Seleccione un Registro y de Clic en EDITAR"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnEGuardar
        '
        Me.btnEGuardar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnEGuardar.Image = CType(resources.GetObject("btnEGuardar.Image"), System.Drawing.Image)
        Me.btnEGuardar.Location = New System.Drawing.Point(640, 304)
        Me.btnEGuardar.Name = "btnEGuardar"
        Me.btnEGuardar.Size = New System.Drawing.Size(40, 32)
        Me.btnEGuardar.TabIndex = 113
        '
        'btnECancelar
        '
        Me.btnECancelar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnECancelar.Image = CType(resources.GetObject("btnECancelar.Image"), System.Drawing.Image)
        Me.btnECancelar.Location = New System.Drawing.Point(744, 304)
        Me.btnECancelar.Name = "btnECancelar"
        Me.btnECancelar.Size = New System.Drawing.Size(40, 32)
        Me.btnECancelar.TabIndex = 112
        '
        'txtEMotivo
        '
        Me.txtEMotivo.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtEMotivo.Location = New System.Drawing.Point(704, 192)
        Me.txtEMotivo.MaxLength = 2
        Me.txtEMotivo.Name = "txtEMotivo"
        Me.txtEMotivo.Size = New System.Drawing.Size(80, 20)
        Me.txtEMotivo.TabIndex = 111
        Me.txtEMotivo.Text = ""
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(608, 200)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(96, 16)
        Me.Label8.TabIndex = 110
        Me.Label8.Text = "Clave Motivo:"
        '
        'txtENoBotella
        '
        Me.txtENoBotella.Location = New System.Drawing.Point(704, 160)
        Me.txtENoBotella.Name = "txtENoBotella"
        Me.txtENoBotella.Size = New System.Drawing.Size(80, 20)
        Me.txtENoBotella.TabIndex = 109
        Me.txtENoBotella.Text = ""
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(608, 168)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(96, 16)
        Me.Label7.TabIndex = 108
        Me.Label7.Text = "# Botella:"
        '
        'txtETipoMov
        '
        Me.txtETipoMov.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtETipoMov.Location = New System.Drawing.Point(704, 128)
        Me.txtETipoMov.MaxLength = 1
        Me.txtETipoMov.Name = "txtETipoMov"
        Me.txtETipoMov.Size = New System.Drawing.Size(80, 20)
        Me.txtETipoMov.TabIndex = 107
        Me.txtETipoMov.Text = ""
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(608, 136)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(96, 16)
        Me.Label6.TabIndex = 106
        Me.Label6.Text = "Tipo Movimiento:"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(608, 104)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(40, 16)
        Me.Label5.TabIndex = 105
        Me.Label5.Text = "Fecha:"
        '
        'dtpEFecha
        '
        Me.dtpEFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpEFecha.Location = New System.Drawing.Point(656, 96)
        Me.dtpEFecha.Name = "dtpEFecha"
        Me.dtpEFecha.Size = New System.Drawing.Size(128, 20)
        Me.dtpEFecha.TabIndex = 104
        '
        'txtEProducto
        '
        Me.txtEProducto.Location = New System.Drawing.Point(608, 64)
        Me.txtEProducto.Name = "txtEProducto"
        Me.txtEProducto.Size = New System.Drawing.Size(176, 20)
        Me.txtEProducto.TabIndex = 103
        Me.txtEProducto.Text = ""
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(656, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 16)
        Me.Label4.TabIndex = 102
        Me.Label4.Text = "PRODUCTO:"
        '
        'txtEClaveProducto
        '
        Me.txtEClaveProducto.Location = New System.Drawing.Point(704, 8)
        Me.txtEClaveProducto.Name = "txtEClaveProducto"
        Me.txtEClaveProducto.Size = New System.Drawing.Size(80, 20)
        Me.txtEClaveProducto.TabIndex = 101
        Me.txtEClaveProducto.Text = ""
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(608, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 16)
        Me.Label3.TabIndex = 100
        Me.Label3.Text = "Clave Producto:"
        '
        'dgDatos
        '
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(8, 32)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.ReadOnly = True
        Me.dgDatos.RowHeadersVisible = False
        Me.dgDatos.Size = New System.Drawing.Size(528, 216)
        Me.dgDatos.TabIndex = 1
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsDatosProductos})
        '
        'tsDatosProductos
        '
        Me.tsDatosProductos.DataGrid = Me.dgDatos
        Me.tsDatosProductos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsDatosProductos.MappingName = ""
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.Location = New System.Drawing.Point(536, 200)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(48, 48)
        Me.Button1.TabIndex = 99
        '
        'btnEditarDatos
        '
        Me.btnEditarDatos.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnEditarDatos.Image = CType(resources.GetObject("btnEditarDatos.Image"), System.Drawing.Image)
        Me.btnEditarDatos.Location = New System.Drawing.Point(536, 32)
        Me.btnEditarDatos.Name = "btnEditarDatos"
        Me.btnEditarDatos.Size = New System.Drawing.Size(48, 48)
        Me.btnEditarDatos.TabIndex = 100
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 256)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(40, 40)
        Me.PictureBox1.TabIndex = 99
        Me.PictureBox1.TabStop = False
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(56, 256)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(80, 16)
        Me.Label10.TabIndex = 101
        Me.Label10.Text = "Clave"
        '
        'txtFClave
        '
        Me.txtFClave.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtFClave.Location = New System.Drawing.Point(56, 272)
        Me.txtFClave.Name = "txtFClave"
        Me.txtFClave.Size = New System.Drawing.Size(80, 20)
        Me.txtFClave.TabIndex = 115
        Me.txtFClave.Text = ""
        '
        'btnCatProductos
        '
        Me.btnCatProductos.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCatProductos.Image = CType(resources.GetObject("btnCatProductos.Image"), System.Drawing.Image)
        Me.btnCatProductos.Location = New System.Drawing.Point(760, 48)
        Me.btnCatProductos.Name = "btnCatProductos"
        Me.btnCatProductos.Size = New System.Drawing.Size(48, 48)
        Me.btnCatProductos.TabIndex = 3
        '
        'txtEComentario
        '
        Me.txtEComentario.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtEComentario.Location = New System.Drawing.Point(592, 240)
        Me.txtEComentario.MaxLength = 150
        Me.txtEComentario.Multiline = True
        Me.txtEComentario.Name = "txtEComentario"
        Me.txtEComentario.Size = New System.Drawing.Size(192, 56)
        Me.txtEComentario.TabIndex = 112
        Me.txtEComentario.Text = ""
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(640, 224)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(96, 16)
        Me.Label12.TabIndex = 120
        Me.Label12.Text = "COMENTARIO:"
        '
        'Bar
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(816, 499)
        Me.Controls.Add(Me.pnlDatos)
        Me.Controls.Add(Me.lblDatos)
        Me.Controls.Add(Me.pbOk)
        Me.Controls.Add(Me.pbError)
        Me.Controls.Add(Me.lblvalida)
        Me.Controls.Add(Me.txtCodBarra)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnCatProductos)
        Me.Controls.Add(Me.pnlMotivo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Bar"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Bar"
        Me.Panel1.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMotivo.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.pnlDatos.ResumeLayout(False)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
