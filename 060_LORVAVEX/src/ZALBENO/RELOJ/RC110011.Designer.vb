Namespace ZALBENO.RELOJ
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RC110011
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
    Friend WithEvents lblEmpresa As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dgRelojes As System.Windows.Forms.DataGrid
    Friend WithEvents pgReloj As System.Windows.Forms.PropertyGrid
    Friend WithEvents btnNuevo As System.Windows.Forms.Button
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label13 = New System.Windows.Forms.Label
        Me.lblEmpresa = New System.Windows.Forms.Label
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.dgRelojes = New System.Windows.Forms.DataGrid
        Me.pgReloj = New System.Windows.Forms.PropertyGrid
        Me.btnNuevo = New System.Windows.Forms.Button
        Me.btnGrabar = New System.Windows.Forms.Button
        Me.btnBorrar = New System.Windows.Forms.Button
        Me.btnSalir = New System.Windows.Forms.Button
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
        Me.Label13.Text = "CONFIGURACION RELOJ"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblEmpresa
        '
        Me.lblEmpresa.Name = "lblEmpresa"
        Me.lblEmpresa.Location = New System.Drawing.Point(8, 50)
        Me.lblEmpresa.Size = New System.Drawing.Size(60, 20)
        Me.lblEmpresa.Text = "Empresa"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Location = New System.Drawing.Point(70, 47)
        Me.cmbEmpresa.Size = New System.Drawing.Size(300, 21)
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.TabIndex = 0
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'dgRelojes
        '
        Me.dgRelojes.Name = "dgRelojes"
        Me.dgRelojes.Location = New System.Drawing.Point(8, 76)
        Me.dgRelojes.Size = New System.Drawing.Size(390, 386)
        Me.dgRelojes.CaptionText = "Relojes"
        Me.dgRelojes.DataMember = ""
        Me.dgRelojes.ReadOnly = True
        Me.dgRelojes.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgRelojes.TableStyles.Add(Me.DataGridTableStyle1)
        '
        'pgReloj
        '
        Me.pgReloj.Name = "pgReloj"
        Me.pgReloj.Location = New System.Drawing.Point(406, 48)
        Me.pgReloj.Size = New System.Drawing.Size(446, 414)
        Me.pgReloj.ToolbarVisible = False
        Me.pgReloj.TabIndex = 1
        '
        'btnNuevo
        '
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Location = New System.Drawing.Point(316, 476)
        Me.btnNuevo.Size = New System.Drawing.Size(104, 32)
        Me.btnNuevo.Text = "Nuevo"
        Me.btnNuevo.TabIndex = 2
        '
        'btnGrabar
        '
        Me.btnGrabar.Name = "btnGrabar"
        Me.btnGrabar.Location = New System.Drawing.Point(424, 476)
        Me.btnGrabar.Size = New System.Drawing.Size(104, 32)
        Me.btnGrabar.Text = "Grabar"
        Me.btnGrabar.TabIndex = 3
        '
        'btnBorrar
        '
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Location = New System.Drawing.Point(532, 476)
        Me.btnBorrar.Size = New System.Drawing.Size(104, 32)
        Me.btnBorrar.Text = "Borrar"
        Me.btnBorrar.TabIndex = 4
        '
        'btnSalir
        '
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Location = New System.Drawing.Point(640, 476)
        Me.btnSalir.Size = New System.Drawing.Size(104, 32)
        Me.btnSalir.Text = "Salir"
        Me.btnSalir.TabIndex = 5
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 536)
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
        'RC110011
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(860, 560)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.lblEmpresa)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.dgRelojes)
        Me.Controls.Add(Me.pgReloj)
        Me.Controls.Add(Me.btnNuevo)
        Me.Controls.Add(Me.btnGrabar)
        Me.Controls.Add(Me.btnBorrar)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.staBar)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RC110011"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "RC110011 - Configuracion Reloj"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
