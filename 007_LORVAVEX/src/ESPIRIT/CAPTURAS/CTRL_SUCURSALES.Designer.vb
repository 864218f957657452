Namespace ESPIRIT.CAPTURAS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CTRL_SUCURSALES
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CTRL_SUCURSALES))
        Me.pnlCatalogo = New System.Windows.Forms.Panel
        Me.pnlNuevo = New System.Windows.Forms.Panel
        Me.txtClaveSucursal = New System.Windows.Forms.TextBox
        Me.lblDescripcion = New System.Windows.Forms.Label
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.dgHistSucursales = New ExDataGrid
        Me.tsHistorialPuestos = New System.Windows.Forms.DataGridTableStyle
        Me.pnlBotones1 = New System.Windows.Forms.Panel
        Me.btnBorrar = New System.Windows.Forms.Button
        Me.btnEditar = New System.Windows.Forms.Button
        Me.btnAgregar = New System.Windows.Forms.Button
        Me.pnlBotones2 = New System.Windows.Forms.Panel
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnGrabar = New System.Windows.Forms.Button
        Me.pnlCatalogo.SuspendLayout()
        Me.pnlNuevo.SuspendLayout()
        CType(Me.dgHistSucursales, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones1.SuspendLayout()
        Me.pnlBotones2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlCatalogo
        '
        Me.pnlCatalogo.Controls.Add(Me.pnlNuevo)
        Me.pnlCatalogo.Controls.Add(Me.dgHistSucursales)
        Me.pnlCatalogo.Controls.Add(Me.pnlBotones1)
        Me.pnlCatalogo.Location = New System.Drawing.Point(8, 6)
        Me.pnlCatalogo.Name = "pnlCatalogo"
        Me.pnlCatalogo.Size = New System.Drawing.Size(720, 232)
        Me.pnlCatalogo.TabIndex = 1
        '
        'pnlNuevo
        '
        Me.pnlNuevo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlNuevo.Controls.Add(Me.txtClaveSucursal)
        Me.pnlNuevo.Controls.Add(Me.lblDescripcion)
        Me.pnlNuevo.Controls.Add(Me.dtpFecha)
        Me.pnlNuevo.Controls.Add(Me.Label4)
        Me.pnlNuevo.Controls.Add(Me.Label3)
        Me.pnlNuevo.Controls.Add(Me.Label1)
        Me.pnlNuevo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlNuevo.Location = New System.Drawing.Point(0, 176)
        Me.pnlNuevo.Name = "pnlNuevo"
        Me.pnlNuevo.Size = New System.Drawing.Size(680, 56)
        Me.pnlNuevo.TabIndex = 3
        Me.pnlNuevo.Visible = False
        '
        'txtClaveSucursal
        '
        Me.txtClaveSucursal.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveSucursal.Location = New System.Drawing.Point(104, 24)
        Me.txtClaveSucursal.MaxLength = 6
        Me.txtClaveSucursal.Name = "txtClaveSucursal"
        Me.txtClaveSucursal.Size = New System.Drawing.Size(56, 20)
        Me.txtClaveSucursal.TabIndex = 9
        Me.txtClaveSucursal.Text = ""
        '
        'lblDescripcion
        '
        Me.lblDescripcion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescripcion.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescripcion.Location = New System.Drawing.Point(168, 25)
        Me.lblDescripcion.Name = "lblDescripcion"
        Me.lblDescripcion.Size = New System.Drawing.Size(496, 21)
        Me.lblDescripcion.TabIndex = 8
        Me.lblDescripcion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtpFecha
        '
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(8, 24)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(88, 20)
        Me.dtpFecha.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(168, 5)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(69, 16)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Descripción"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(104, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Sucursal"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Fecha"
        '
        'dgHistSucursales
        '
        Me.dgHistSucursales.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgHistSucursales.CaptionVisible = False
        Me.dgHistSucursales.DataMember = ""
        Me.dgHistSucursales.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgHistSucursales.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgHistSucursales.Location = New System.Drawing.Point(0, 0)
        Me.dgHistSucursales.Name = "dgHistSucursales"
        Me.dgHistSucursales.Size = New System.Drawing.Size(680, 232)
        Me.dgHistSucursales.TabIndex = 2
        Me.dgHistSucursales.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsHistorialPuestos})
        '
        'tsHistorialPuestos
        '
        Me.tsHistorialPuestos.DataGrid = Me.dgHistSucursales
        Me.tsHistorialPuestos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsHistorialPuestos.MappingName = ""
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Controls.Add(Me.btnBorrar)
        Me.pnlBotones1.Controls.Add(Me.btnEditar)
        Me.pnlBotones1.Controls.Add(Me.btnAgregar)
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
        Me.btnBorrar.Location = New System.Drawing.Point(0, 80)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(40, 40)
        Me.btnBorrar.TabIndex = 10
        '
        'btnEditar
        '
        Me.btnEditar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnEditar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditar.Image = CType(resources.GetObject("btnEditar.Image"), System.Drawing.Image)
        Me.btnEditar.Location = New System.Drawing.Point(0, 40)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(40, 40)
        Me.btnEditar.TabIndex = 5
        '
        'btnAgregar
        '
        Me.btnAgregar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnAgregar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAgregar.Image = CType(resources.GetObject("btnAgregar.Image"), System.Drawing.Image)
        Me.btnAgregar.Location = New System.Drawing.Point(0, 0)
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Size = New System.Drawing.Size(40, 40)
        Me.btnAgregar.TabIndex = 1
        '
        'pnlBotones2
        '
        Me.pnlBotones2.Controls.Add(Me.btnCancelar)
        Me.pnlBotones2.Controls.Add(Me.btnGrabar)
        Me.pnlBotones2.Location = New System.Drawing.Point(688, 6)
        Me.pnlBotones2.Name = "pnlBotones2"
        Me.pnlBotones2.Size = New System.Drawing.Size(40, 232)
        Me.pnlBotones2.TabIndex = 3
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
        'CTRL_SUCURSALES
        '
        Me.Controls.Add(Me.pnlCatalogo)
        Me.Controls.Add(Me.pnlBotones2)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CTRL_SUCURSALES"
        Me.Size = New System.Drawing.Size(736, 244)
        Me.pnlCatalogo.ResumeLayout(False)
        Me.pnlNuevo.ResumeLayout(False)
        CType(Me.dgHistSucursales, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones1.ResumeLayout(False)
        Me.pnlBotones2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlCatalogo As System.Windows.Forms.Panel
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents pnlNuevo As System.Windows.Forms.Panel
    Friend WithEvents lblDescripcion As System.Windows.Forms.Label
    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pnlBotones2 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents tsHistorialPuestos As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents btnEditar As System.Windows.Forms.Button
    Friend WithEvents dgHistSucursales As LORVAVEX.ESPIRIT.CAPTURAS.ExDataGrid
    Friend WithEvents txtClaveSucursal As System.Windows.Forms.TextBox
    Friend WithEvents btnAgregar As Windows.Forms.Button
End Class
End Namespace
