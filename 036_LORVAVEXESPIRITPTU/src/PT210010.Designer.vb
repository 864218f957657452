<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PT210010
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblClave As System.Windows.Forms.Label
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents dgAusentismos As System.Windows.Forms.DataGrid
    Friend WithEvents dgMovimientos As System.Windows.Forms.DataGrid
    Friend WithEvents btnCerrar As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblClave = New System.Windows.Forms.Label()
        Me.lblNombre = New System.Windows.Forms.Label()
        Me.dgAusentismos = New System.Windows.Forms.DataGrid()
        Me.dgMovimientos = New System.Windows.Forms.DataGrid()
        Me.btnCerrar = New System.Windows.Forms.Button()
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Size = New System.Drawing.Size(610, 32)
        Me.Panel1.Name = "Panel1"
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Text = "DETALLE DE PTU DEL TRABAJADOR"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label1.Name = "Label1"
        Me.Panel1.Controls.Add(Me.Label1)
        '
        'lblClave
        '
        Me.lblClave.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClave.Location = New System.Drawing.Point(8, 48)
        Me.lblClave.Size = New System.Drawing.Size(60, 18)
        Me.lblClave.Name = "lblClave"
        '
        'lblNombre
        '
        Me.lblNombre.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombre.Location = New System.Drawing.Point(76, 48)
        Me.lblNombre.Size = New System.Drawing.Size(542, 18)
        Me.lblNombre.Name = "lblNombre"
        '
        'dgAusentismos
        '
        Me.dgAusentismos.CaptionText = "Ausentismos"
        Me.dgAusentismos.DataMember = ""
        Me.dgAusentismos.Location = New System.Drawing.Point(8, 74)
        Me.dgAusentismos.ReadOnly = True
        Me.dgAusentismos.Size = New System.Drawing.Size(610, 140)
        Me.dgAusentismos.TabIndex = 1
        Me.dgAusentismos.Name = "dgAusentismos"
        '
        'dgMovimientos
        '
        Me.dgMovimientos.CaptionText = "Movimientos de salario"
        Me.dgMovimientos.DataMember = ""
        Me.dgMovimientos.Location = New System.Drawing.Point(8, 222)
        Me.dgMovimientos.ReadOnly = True
        Me.dgMovimientos.Size = New System.Drawing.Size(610, 140)
        Me.dgMovimientos.TabIndex = 2
        Me.dgMovimientos.Name = "dgMovimientos"
        '
        'btnCerrar
        '
        Me.btnCerrar.Location = New System.Drawing.Point(522, 370)
        Me.btnCerrar.Size = New System.Drawing.Size(96, 32)
        Me.btnCerrar.TabIndex = 0
        Me.btnCerrar.Text = "&Cerrar"
        Me.btnCerrar.Name = "btnCerrar"
        '
        'PT210010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(626, 410)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblClave)
        Me.Controls.Add(Me.lblNombre)
        Me.Controls.Add(Me.dgAusentismos)
        Me.Controls.Add(Me.dgMovimientos)
        Me.Controls.Add(Me.btnCerrar)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PT210010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PT210010"
        Me.CancelButton = Me.btnCerrar
    End Sub

End Class
