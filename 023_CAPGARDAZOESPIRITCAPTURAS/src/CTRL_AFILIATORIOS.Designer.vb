Imports LORVAVEX.ESPIRIT


Partial Class CTRL_AFILIATORIOS
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents pnlCatalogo As System.Windows.Forms.Panel
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pnlNuevo As System.Windows.Forms.Panel
    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpImss As System.Windows.Forms.DateTimePicker
    Friend WithEvents txtDiario As System.Windows.Forms.TextBox
    Friend WithEvents txtVariable As System.Windows.Forms.TextBox
    Friend WithEvents txtIntegrado As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents pnlBotones2 As System.Windows.Forms.Panel
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents lblDescripcion As System.Windows.Forms.Label
    Friend WithEvents lblTipo As System.Windows.Forms.Label
    Friend WithEvents btnEditar As System.Windows.Forms.Button
    Friend WithEvents txtFecha As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtInfonavit As System.Windows.Forms.TextBox
    Friend WithEvents dgDatos As ExDataGrid
    Friend WithEvents dgtsMovimientos As System.Windows.Forms.DataGridTableStyle
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CTRL_AFILIATORIOS))
        Me.pnlCatalogo = New System.Windows.Forms.Panel()
        Me.pnlBotones1 = New System.Windows.Forms.Panel()
        Me.btnBorrar = New System.Windows.Forms.Button()
        Me.btnEditar = New System.Windows.Forms.Button()
        Me.pnlNuevo = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtInfonavit = New System.Windows.Forms.TextBox()
        Me.txtFecha = New System.Windows.Forms.TextBox()
        Me.lblTipo = New System.Windows.Forms.Label()
        Me.lblDescripcion = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtIntegrado = New System.Windows.Forms.TextBox()
        Me.txtVariable = New System.Windows.Forms.TextBox()
        Me.txtDiario = New System.Windows.Forms.TextBox()
        Me.dtpImss = New System.Windows.Forms.DateTimePicker()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pnlBotones2 = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnGrabar = New System.Windows.Forms.Button()
        Me.dgDatos = New ExDataGrid()
        Me.dgtsMovimientos = New System.Windows.Forms.DataGridTableStyle()
        Me.pnlCatalogo.SuspendLayout()
        Me.pnlBotones1.SuspendLayout()
        Me.pnlNuevo.SuspendLayout()
        Me.pnlBotones2.SuspendLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlCatalogo
        '
        Me.pnlCatalogo.Controls.Add(Me.dgDatos)
        Me.pnlCatalogo.Controls.Add(Me.pnlBotones1)
        Me.pnlCatalogo.Location = New System.Drawing.Point(8, 8)
        Me.pnlCatalogo.Name = "pnlCatalogo"
        Me.pnlCatalogo.Size = New System.Drawing.Size(720, 232)
        Me.pnlCatalogo.TabIndex = 0
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Controls.Add(Me.btnBorrar)
        Me.pnlBotones1.Controls.Add(Me.btnEditar)
        Me.pnlBotones1.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlBotones1.Location = New System.Drawing.Point(680, 0)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(40, 232)
        Me.pnlBotones1.TabIndex = 0
        '
        'btnBorrar
        '
        Me.btnBorrar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnBorrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBorrar.Image = CType(resources.GetObject("btnBorrar.Image"), System.Drawing.Image)
        Me.btnBorrar.Location = New System.Drawing.Point(0, 40)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(40, 40)
        Me.btnBorrar.TabIndex = 1
        '
        'btnEditar
        '
        Me.btnEditar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnEditar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditar.Image = CType(resources.GetObject("btnEditar.Image"), System.Drawing.Image)
        Me.btnEditar.Location = New System.Drawing.Point(0, 0)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(40, 40)
        Me.btnEditar.TabIndex = 0
        '
        'pnlNuevo
        '
        Me.pnlNuevo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlNuevo.Controls.Add(Me.Label8)
        Me.pnlNuevo.Controls.Add(Me.txtInfonavit)
        Me.pnlNuevo.Controls.Add(Me.txtFecha)
        Me.pnlNuevo.Controls.Add(Me.lblTipo)
        Me.pnlNuevo.Controls.Add(Me.lblDescripcion)
        Me.pnlNuevo.Controls.Add(Me.Label7)
        Me.pnlNuevo.Controls.Add(Me.Label6)
        Me.pnlNuevo.Controls.Add(Me.Label5)
        Me.pnlNuevo.Controls.Add(Me.txtIntegrado)
        Me.pnlNuevo.Controls.Add(Me.txtVariable)
        Me.pnlNuevo.Controls.Add(Me.txtDiario)
        Me.pnlNuevo.Controls.Add(Me.dtpImss)
        Me.pnlNuevo.Controls.Add(Me.dtpFecha)
        Me.pnlNuevo.Controls.Add(Me.Label4)
        Me.pnlNuevo.Controls.Add(Me.Label3)
        Me.pnlNuevo.Controls.Add(Me.Label2)
        Me.pnlNuevo.Controls.Add(Me.Label1)
        Me.pnlNuevo.Location = New System.Drawing.Point(8, 184)
        Me.pnlNuevo.Name = "pnlNuevo"
        Me.pnlNuevo.Size = New System.Drawing.Size(680, 56)
        Me.pnlNuevo.TabIndex = 1
        Me.pnlNuevo.Visible = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(619, 5)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(46, 17)
        Me.Label8.TabIndex = 19
        Me.Label8.Text = "S. Info."
        '
        'txtInfonavit
        '
        Me.txtInfonavit.Location = New System.Drawing.Point(608, 24)
        Me.txtInfonavit.Name = "txtInfonavit"
        Me.txtInfonavit.Size = New System.Drawing.Size(64, 21)
        Me.txtInfonavit.TabIndex = 12
        Me.txtInfonavit.Text = "0.00"
        Me.txtInfonavit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtFecha
        '
        Me.txtFecha.Location = New System.Drawing.Point(8, 24)
        Me.txtFecha.MaxLength = 15
        Me.txtFecha.Name = "txtFecha"
        Me.txtFecha.ReadOnly = True
        Me.txtFecha.Size = New System.Drawing.Size(88, 21)
        Me.txtFecha.TabIndex = 17
        Me.txtFecha.Text = ""
        Me.txtFecha.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblTipo
        '
        Me.lblTipo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTipo.Location = New System.Drawing.Point(184, 24)
        Me.lblTipo.Name = "lblTipo"
        Me.lblTipo.Size = New System.Drawing.Size(48, 21)
        Me.lblTipo.TabIndex = 16
        Me.lblTipo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDescripcion
        '
        Me.lblDescripcion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescripcion.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDescripcion.Location = New System.Drawing.Point(236, 24)
        Me.lblDescripcion.Name = "lblDescripcion"
        Me.lblDescripcion.Size = New System.Drawing.Size(164, 21)
        Me.lblDescripcion.TabIndex = 15
        Me.lblDescripcion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(555, 5)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(38, 17)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "S. Int."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(483, 5)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(43, 17)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "S. Var."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(411, 5)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(55, 17)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "S. Diario"
        '
        'txtIntegrado
        '
        Me.txtIntegrado.Location = New System.Drawing.Point(540, 24)
        Me.txtIntegrado.Name = "txtIntegrado"
        Me.txtIntegrado.Size = New System.Drawing.Size(64, 21)
        Me.txtIntegrado.TabIndex = 11
        Me.txtIntegrado.Text = "0.00"
        Me.txtIntegrado.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtVariable
        '
        Me.txtVariable.Location = New System.Drawing.Point(472, 24)
        Me.txtVariable.Name = "txtVariable"
        Me.txtVariable.Size = New System.Drawing.Size(64, 21)
        Me.txtVariable.TabIndex = 10
        Me.txtVariable.Text = "0.00"
        Me.txtVariable.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtDiario
        '
        Me.txtDiario.Location = New System.Drawing.Point(404, 24)
        Me.txtDiario.Name = "txtDiario"
        Me.txtDiario.Size = New System.Drawing.Size(64, 21)
        Me.txtDiario.TabIndex = 9
        Me.txtDiario.Text = "0.00"
        Me.txtDiario.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'dtpImss
        '
        Me.dtpImss.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpImss.Location = New System.Drawing.Point(96, 24)
        Me.dtpImss.Name = "dtpImss"
        Me.dtpImss.Size = New System.Drawing.Size(88, 21)
        Me.dtpImss.TabIndex = 6
        '
        'dtpFecha
        '
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(8, 24)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(88, 21)
        Me.dtpFecha.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(304, 5)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(75, 17)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Descripción"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(192, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(31, 17)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Tipo"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(112, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 17)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "F. Imss"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Fecha"
        '
        'pnlBotones2
        '
        Me.pnlBotones2.Controls.Add(Me.btnCancelar)
        Me.pnlBotones2.Controls.Add(Me.btnGrabar)
        Me.pnlBotones2.Location = New System.Drawing.Point(688, 8)
        Me.pnlBotones2.Name = "pnlBotones2"
        Me.pnlBotones2.Size = New System.Drawing.Size(40, 232)
        Me.pnlBotones2.TabIndex = 2
        '
        'btnCancelar
        '
        Me.btnCancelar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.Location = New System.Drawing.Point(0, 40)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(40, 40)
        Me.btnCancelar.TabIndex = 1
        '
        'btnGrabar
        '
        Me.btnGrabar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnGrabar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGrabar.Image = CType(resources.GetObject("btnGrabar.Image"), System.Drawing.Image)
        Me.btnGrabar.Location = New System.Drawing.Point(0, 0)
        Me.btnGrabar.Name = "btnGrabar"
        Me.btnGrabar.Size = New System.Drawing.Size(40, 40)
        Me.btnGrabar.TabIndex = 0
        '
        'dgDatos
        '
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(0, 0)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.Size = New System.Drawing.Size(680, 232)
        Me.dgDatos.TabIndex = 2
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.dgtsMovimientos})
        '
        'dgtsMovimientos
        '
        Me.dgtsMovimientos.DataGrid = Me.dgDatos
        Me.dgtsMovimientos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgtsMovimientos.MappingName = ""
        '
        'CTRL_AFILIATORIOS
        '
        Me.Controls.Add(Me.pnlNuevo)
        Me.Controls.Add(Me.pnlCatalogo)
        Me.Controls.Add(Me.pnlBotones2)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CTRL_AFILIATORIOS"
        Me.Size = New System.Drawing.Size(736, 244)
        Me.pnlCatalogo.ResumeLayout(False)
        Me.pnlBotones1.ResumeLayout(False)
        Me.pnlNuevo.ResumeLayout(False)
        Me.pnlBotones2.ResumeLayout(False)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
