Namespace ESPIRIT.CAPTURAS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC820010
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
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents DatosDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents EditButton As System.Windows.Forms.Button
    Friend WithEvents deleteButton As System.Windows.Forms.Button
    Friend WithEvents ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Activo As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Nombres As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents apellido_Paterno As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents apellido_Materno As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cve_Empresa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cve_Sucursal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cve_Departamento As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cve_Puesto As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tipo_Empleado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TipoRequisicionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC820010))
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.DatosDataGridView = New System.Windows.Forms.DataGridView()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Activo = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Nombres = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.apellido_Paterno = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.apellido_Materno = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cve_Empresa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cve_Sucursal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cve_Departamento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cve_Puesto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tipo_Empleado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.deleteButton = New System.Windows.Forms.Button()
        Me.AddButton = New System.Windows.Forms.Button()
        Me.EditButton = New System.Windows.Forms.Button()
        Me.TipoRequisicionComboBox = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel5.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DatosDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel5
        '
        Me.Panel5.BackgroundImage = CType(resources.GetObject("Panel5.BackgroundImage"), System.Drawing.Image)
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.Label4)
        Me.Panel5.Location = New System.Drawing.Point(8, 8)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(896, 32)
        Me.Panel5.TabIndex = 89
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label4.Location = New System.Drawing.Point(0, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(894, 30)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "REQUISICIONES DE TRABAJADOR"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 548)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(906, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 90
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
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 787
        '
        'DatosDataGridView
        '
        Me.DatosDataGridView.AllowUserToDeleteRows = False
        Me.DatosDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DatosDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ID, Me.Activo, Me.Nombres, Me.apellido_Paterno, Me.apellido_Materno, Me.cve_Empresa, Me.cve_Sucursal, Me.cve_Departamento, Me.cve_Puesto, Me.tipo_Empleado})
        Me.DatosDataGridView.Location = New System.Drawing.Point(8, 90)
        Me.DatosDataGridView.Name = "DatosDataGridView"
        Me.DatosDataGridView.ReadOnly = True
        Me.DatosDataGridView.RowHeadersWidth = 49
        Me.DatosDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DatosDataGridView.Size = New System.Drawing.Size(895, 379)
        Me.DatosDataGridView.TabIndex = 91
        '
        'ID
        '
        Me.ID.DataPropertyName = "ID"
        Me.ID.FillWeight = 2.0!
        Me.ID.HeaderText = "ID"
        Me.ID.MinimumWidth = 2
        Me.ID.Name = "ID"
        Me.ID.ReadOnly = True
        Me.ID.Width = 2
        '
        'Activo
        '
        Me.Activo.DataPropertyName = "Activo"
        Me.Activo.HeaderText = "Activo"
        Me.Activo.Name = "Activo"
        Me.Activo.ReadOnly = True
        Me.Activo.Width = 50
        '
        'Nombres
        '
        Me.Nombres.DataPropertyName = "Nombres"
        Me.Nombres.HeaderText = "Nombre"
        Me.Nombres.Name = "Nombres"
        Me.Nombres.ReadOnly = True
        '
        'apellido_Paterno
        '
        Me.apellido_Paterno.DataPropertyName = "apellido_Paterno"
        Me.apellido_Paterno.HeaderText = "Apellido Paterno"
        Me.apellido_Paterno.Name = "apellido_Paterno"
        Me.apellido_Paterno.ReadOnly = True
        '
        'apellido_Materno
        '
        Me.apellido_Materno.DataPropertyName = "apellido_Materno"
        Me.apellido_Materno.HeaderText = "Apellido Materno"
        Me.apellido_Materno.Name = "apellido_Materno"
        Me.apellido_Materno.ReadOnly = True
        '
        'cve_Empresa
        '
        Me.cve_Empresa.DataPropertyName = "cve_Empresa"
        Me.cve_Empresa.HeaderText = "Empresa"
        Me.cve_Empresa.Name = "cve_Empresa"
        Me.cve_Empresa.ReadOnly = True
        '
        'cve_Sucursal
        '
        Me.cve_Sucursal.DataPropertyName = "cve_Sucursal"
        Me.cve_Sucursal.HeaderText = "Sucursal"
        Me.cve_Sucursal.Name = "cve_Sucursal"
        Me.cve_Sucursal.ReadOnly = True
        '
        'cve_Departamento
        '
        Me.cve_Departamento.DataPropertyName = "cve_Departamento"
        Me.cve_Departamento.HeaderText = "Departamento"
        Me.cve_Departamento.Name = "cve_Departamento"
        Me.cve_Departamento.ReadOnly = True
        '
        'cve_Puesto
        '
        Me.cve_Puesto.DataPropertyName = "cve_Puesto"
        Me.cve_Puesto.HeaderText = "Puesto"
        Me.cve_Puesto.Name = "cve_Puesto"
        Me.cve_Puesto.ReadOnly = True
        '
        'tipo_Empleado
        '
        Me.tipo_Empleado.DataPropertyName = "tipo_Empleado"
        Me.tipo_Empleado.HeaderText = "Tipo empleado"
        Me.tipo_Empleado.Name = "tipo_Empleado"
        Me.tipo_Empleado.ReadOnly = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.deleteButton)
        Me.Panel1.Controls.Add(Me.AddButton)
        Me.Panel1.Controls.Add(Me.EditButton)
        Me.Panel1.Location = New System.Drawing.Point(511, 490)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(392, 52)
        Me.Panel1.TabIndex = 92
        '
        'deleteButton
        '
        Me.deleteButton.Location = New System.Drawing.Point(257, 8)
        Me.deleteButton.Name = "deleteButton"
        Me.deleteButton.Size = New System.Drawing.Size(108, 32)
        Me.deleteButton.TabIndex = 2
        Me.deleteButton.Text = "Eliminar"
        Me.deleteButton.UseVisualStyleBackColor = True
        '
        'AddButton
        '
        Me.AddButton.Location = New System.Drawing.Point(29, 8)
        Me.AddButton.Name = "AddButton"
        Me.AddButton.Size = New System.Drawing.Size(108, 32)
        Me.AddButton.TabIndex = 1
        Me.AddButton.Text = "Agregar"
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'EditButton
        '
        Me.EditButton.Location = New System.Drawing.Point(143, 8)
        Me.EditButton.Name = "EditButton"
        Me.EditButton.Size = New System.Drawing.Size(108, 32)
        Me.EditButton.TabIndex = 0
        Me.EditButton.Text = "Editar"
        Me.EditButton.UseVisualStyleBackColor = True
        '
        'TipoRequisicionComboBox
        '
        Me.TipoRequisicionComboBox.FormattingEnabled = True
        Me.TipoRequisicionComboBox.Items.AddRange(New Object() {"ACTIVAS", "INACTIVAS"})
        Me.TipoRequisicionComboBox.Location = New System.Drawing.Point(108, 62)
        Me.TipoRequisicionComboBox.Name = "TipoRequisicionComboBox"
        Me.TipoRequisicionComboBox.Size = New System.Drawing.Size(157, 22)
        Me.TipoRequisicionComboBox.TabIndex = 93
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 65)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(91, 14)
        Me.Label1.TabIndex = 94
        Me.Label1.Text = "Requisiciones :"
        '
        'NC820010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(906, 572)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TipoRequisicionComboBox)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.DatosDataGridView)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel5)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "NC820010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC820010"
        Me.Panel5.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DatosDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
