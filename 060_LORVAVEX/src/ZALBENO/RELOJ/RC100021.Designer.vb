Namespace ZALBENO.RELOJ
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RC100021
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

    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents pgHandPunch As System.Windows.Forms.PropertyGrid
    Friend WithEvents btnImportar As System.Windows.Forms.Button
    Friend WithEvents btnDescargar As System.Windows.Forms.Button
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dgChecadas As System.Windows.Forms.DataGrid
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label13 = New System.Windows.Forms.Label
        Me.pgHandPunch = New System.Windows.Forms.PropertyGrid
        Me.btnImportar = New System.Windows.Forms.Button
        Me.btnDescargar = New System.Windows.Forms.Button
        Me.btnSalir = New System.Windows.Forms.Button
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.dgChecadas = New System.Windows.Forms.DataGrid
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.SteelBlue
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Label13)
        Me.Panel2.Location = New System.Drawing.Point(8, 8)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(844, 32)
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold)
        Me.Label13.ForeColor = System.Drawing.Color.White
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "CHECADAS HANDPUNCH"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pgHandPunch
        '
        Me.pgHandPunch.Name = "pgHandPunch"
        Me.pgHandPunch.Location = New System.Drawing.Point(8, 48)
        Me.pgHandPunch.Size = New System.Drawing.Size(844, 210)
        Me.pgHandPunch.ToolbarVisible = False
        Me.pgHandPunch.TabIndex = 1
        '
        'btnImportar
        '
        Me.btnImportar.Name = "btnImportar"
        Me.btnImportar.Location = New System.Drawing.Point(424, 266)
        Me.btnImportar.Size = New System.Drawing.Size(104, 32)
        Me.btnImportar.Text = "Importar"
        Me.btnImportar.TabIndex = 2
        '
        'btnDescargar
        '
        Me.btnDescargar.Name = "btnDescargar"
        Me.btnDescargar.Location = New System.Drawing.Point(532, 266)
        Me.btnDescargar.Size = New System.Drawing.Size(104, 32)
        Me.btnDescargar.Text = "Descargar"
        Me.btnDescargar.TabIndex = 3
        '
        'btnSalir
        '
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Location = New System.Drawing.Point(640, 266)
        Me.btnSalir.Size = New System.Drawing.Size(104, 32)
        Me.btnSalir.Text = "Salir"
        Me.btnSalir.TabIndex = 4
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'dgChecadas
        '
        Me.dgChecadas.Name = "dgChecadas"
        Me.dgChecadas.Location = New System.Drawing.Point(8, 306)
        Me.dgChecadas.Size = New System.Drawing.Size(844, 262)
        Me.dgChecadas.CaptionText = "Última checada de cada trabajador"
        Me.dgChecadas.DataMember = ""
        Me.dgChecadas.ReadOnly = True
        Me.dgChecadas.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgChecadas.TableStyles.Add(Me.DataGridTableStyle1)
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 576)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(860, 24)
        Me.staBar.SizingGrip = False
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        '
        'RC100021
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(860, 600)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.pgHandPunch)
        Me.Controls.Add(Me.btnImportar)
        Me.Controls.Add(Me.btnDescargar)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.dgChecadas)
        Me.Controls.Add(Me.staBar)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RC100021"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "RC100021 - Checadas Handpunch"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
