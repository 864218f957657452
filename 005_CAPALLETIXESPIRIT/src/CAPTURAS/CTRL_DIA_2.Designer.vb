Namespace CAPTURAS
Partial Class CTRL_DIA_2
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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

    Friend WithEvents lblDia As System.Windows.Forms.Label
    Friend WithEvents lblInsidencia As System.Windows.Forms.Label
    Friend WithEvents pnlDia As System.Windows.Forms.Panel
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblDia = New System.Windows.Forms.Label
        Me.lblInsidencia = New System.Windows.Forms.Label
        Me.pnlDia = New System.Windows.Forms.Panel
        Me.pnlDia.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDia
        '
        Me.lblDia.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDia.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDia.Location = New System.Drawing.Point(72, 3)
        Me.lblDia.Name = "lblDia"
        Me.lblDia.Size = New System.Drawing.Size(24, 16)
        Me.lblDia.TabIndex = 0
        Me.lblDia.Text = "30"
        Me.lblDia.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInsidencia
        '
        Me.lblInsidencia.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInsidencia.Location = New System.Drawing.Point(4, 28)
        Me.lblInsidencia.Name = "lblInsidencia"
        Me.lblInsidencia.Size = New System.Drawing.Size(40, 24)
        Me.lblInsidencia.TabIndex = 1
        Me.lblInsidencia.Text = "D"
        '
        'pnlDia
        '
        Me.pnlDia.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDia.Controls.Add(Me.lblDia)
        Me.pnlDia.Controls.Add(Me.lblInsidencia)
        Me.pnlDia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDia.Location = New System.Drawing.Point(0, 0)
        Me.pnlDia.Name = "pnlDia"
        Me.pnlDia.Size = New System.Drawing.Size(100, 56)
        Me.pnlDia.TabIndex = 2
        '
        'CTRL_DIA_2
        '
        Me.BackColor = System.Drawing.Color.Tan
        Me.Controls.Add(Me.pnlDia)
        Me.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CTRL_DIA_2"
        Me.Size = New System.Drawing.Size(100, 56)
        Me.pnlDia.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
