Namespace ESPIRIT.CAPTURAS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CTRL_DEPTOS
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
    Friend WithEvents dgHistDeptos As ExDataGrid
    Friend WithEvents txtClaveDepto As System.Windows.Forms.TextBox
    Friend WithEvents btnAgregar As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CTRL_DEPTOS))
        Me.pnlCatalogo = New System.Windows.Forms.Panel
        Me.pnlNuevo = New System.Windows.Forms.Panel
        Me.txtClaveDepto = New System.Windows.Forms.TextBox
        Me.lblDescripcion = New System.Windows.Forms.Label
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.dgHistDeptos = New LORVAVEX.ESPIRIT.CAPTURAS.ExDataGrid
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
        CType(Me.dgHistDeptos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones1.SuspendLayout()
        Me.pnlBotones2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlCatalogo
        '
        Me.pnlCatalogo.Controls.Add(Me.pnlNuevo)
        Me.pnlCatalogo.Controls.Add(Me.dgHistDeptos)
        Me.pnlCatalogo.Controls.Add(Me.pnlBotones1)
        Me.pnlCatalogo.Location = New System.Drawing.Point(8, 6)
        Me.pnlCatalogo.Name = "pnlCatalogo"
        Me.pnlCatalogo.Size = New System.Drawing.Size(720, 232)
        Me.pnlCatalogo.TabIndex = 1
        '
        'pnlNuevo
        '
        Me.pnlNuevo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlNuevo.Controls.Add(Me.txtClaveDepto)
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
        'txtClaveDepto
        '
        Me.txtClaveDepto.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveDepto.Location = New System.Drawing.Point(104, 24)
        Me.txtClaveDepto.MaxLength = 6
        Me.txtClaveDepto.Name = "txtClaveDepto"
        Me.txtClaveDepto.Size = New System.Drawing.Size(56, 20)
        Me.txtClaveDepto.TabIndex = 9
        Me.txtClaveDepto.Text = ""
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
        Me.Label4.Size = New System.Drawing.Size(80, 16)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Departamento"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(110, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(36, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Depto"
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
        'dgHistDeptos
        '
        Me.dgHistDeptos.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgHistDeptos.CaptionVisible = False
        Me.dgHistDeptos.DataMember = ""
        Me.dgHistDeptos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgHistDeptos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgHistDeptos.Location = New System.Drawing.Point(0, 0)
        Me.dgHistDeptos.Name = "dgHistDeptos"
        Me.dgHistDeptos.Size = New System.Drawing.Size(680, 232)
        Me.dgHistDeptos.TabIndex = 2
        Me.dgHistDeptos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsHistorialPuestos})
        '
        'tsHistorialPuestos
        '
        Me.tsHistorialPuestos.DataGrid = CType(Me.dgHistDeptos, System.Windows.Forms.DataGrid)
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
        Me.btnBorrar.TabIndex = 2
        '
        'btnEditar
        '
        Me.btnEditar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnEditar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditar.Image = CType(resources.GetObject("btnEditar.Image"), System.Drawing.Image)
        Me.btnEditar.Location = New System.Drawing.Point(0, 40)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(40, 40)
        Me.btnEditar.TabIndex = 1
        '
        'btnAgregar
        '
        Me.btnAgregar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnAgregar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAgregar.Image = CType(resources.GetObject("btnAgregar.Image"), System.Drawing.Image)
        Me.btnAgregar.Location = New System.Drawing.Point(0, 0)
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Size = New System.Drawing.Size(40, 40)
        Me.btnAgregar.TabIndex = 3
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
        'CTRL_DEPTOS
        '
        Me.Controls.Add(Me.pnlCatalogo)
        Me.Controls.Add(Me.pnlBotones2)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CTRL_DEPTOS"
        Me.Size = New System.Drawing.Size(736, 244)
        Me.pnlCatalogo.ResumeLayout(False)
        Me.pnlNuevo.ResumeLayout(False)
        CType(Me.dgHistDeptos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones1.ResumeLayout(False)
        Me.pnlBotones2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
