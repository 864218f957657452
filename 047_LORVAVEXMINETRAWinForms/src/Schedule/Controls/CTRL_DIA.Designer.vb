Namespace Schedule.Controls
Partial Class CTRL_DIA
    Inherits System.Windows.Forms.UserControl

    'UserControl1 reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblEncabezado As System.Windows.Forms.Label
    Friend WithEvents lblNumeroDia As System.Windows.Forms.Label
    Friend WithEvents lvActividades As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents dtpMoveItem As System.Windows.Forms.DateTimePicker

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblEncabezado = New System.Windows.Forms.Label()
        Me.lblNumeroDia = New System.Windows.Forms.Label()
        Me.lvActividades = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.dtpMoveItem = New System.Windows.Forms.DateTimePicker()
        Me.SuspendLayout()
        '
        'lblEncabezado
        '
        Me.lblEncabezado.BackColor = System.Drawing.Color.Blue
        Me.lblEncabezado.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblEncabezado.ForeColor = System.Drawing.Color.White
        Me.lblEncabezado.Location = New System.Drawing.Point(0, 0)
        Me.lblEncabezado.Name = "lblEncabezado"
        Me.lblEncabezado.Size = New System.Drawing.Size(304, 16)
        Me.lblEncabezado.TabIndex = 0
        Me.lblEncabezado.Text = "fecha"
        Me.lblEncabezado.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNumeroDia
        '
        Me.lblNumeroDia.BackColor = System.Drawing.Color.White
        Me.lblNumeroDia.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblNumeroDia.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNumeroDia.Location = New System.Drawing.Point(0, 16)
        Me.lblNumeroDia.Name = "lblNumeroDia"
        Me.lblNumeroDia.Size = New System.Drawing.Size(304, 16)
        Me.lblNumeroDia.TabIndex = 1
        Me.lblNumeroDia.Text = "6"
        Me.lblNumeroDia.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lvActividades
        '
        Me.lvActividades.AllowDrop = True
        Me.lvActividades.BackColor = System.Drawing.Color.White
        Me.lvActividades.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lvActividades.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.lvActividades.ContextMenu = Me.ContextMenu1
        Me.lvActividades.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvActividades.Location = New System.Drawing.Point(0, 32)
        Me.lvActividades.MultiSelect = False
        Me.lvActividades.Name = "lvActividades"
        Me.lvActividades.Size = New System.Drawing.Size(304, 144)
        Me.lvActividades.TabIndex = 3
        Me.lvActividades.View = System.Windows.Forms.View.SmallIcon
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Width = 277
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.Text = "Mover a fecha..."
        '
        'dtpMoveItem
        '
        Me.dtpMoveItem.Location = New System.Drawing.Point(72, 56)
        Me.dtpMoveItem.Name = "dtpMoveItem"
        Me.dtpMoveItem.TabIndex = 4
        Me.dtpMoveItem.Visible = False
        '
        'CTRL_DIA
        '
        Me.Controls.Add(Me.dtpMoveItem)
        Me.Controls.Add(Me.lvActividades)
        Me.Controls.Add(Me.lblNumeroDia)
        Me.Controls.Add(Me.lblEncabezado)
        Me.Name = "CTRL_DIA"
        Me.Size = New System.Drawing.Size(304, 176)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
