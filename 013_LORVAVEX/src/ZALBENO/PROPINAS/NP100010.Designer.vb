Namespace ZALBENO.PROPINAS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NP100010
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents clbAusentismos As System.Windows.Forms.CheckedListBox
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnCalculoPTU As System.Windows.Forms.Button
    Friend WithEvents btnSeleccionar1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtMonto As System.Windows.Forms.TextBox
    Friend WithEvents clbRamasIMSS As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccionar2 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents dtpFechaI As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblFechaI As System.Windows.Forms.Label
    Friend WithEvents lblFechaF As System.Windows.Forms.Label
    Friend WithEvents dtpFechaF As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblPuntuacion As System.Windows.Forms.Label
    Friend WithEvents txtPuntuacion As System.Windows.Forms.TextBox
    Friend WithEvents BtnABCPropinas As System.Windows.Forms.Button
    Friend WithEvents lblSeptimo As System.Windows.Forms.Label
    Friend WithEvents btnSeptimo As Button
    Friend WithEvents ClbSeptimo As CheckedListBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NP100010))
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lblSeptimo = New System.Windows.Forms.Label()
        Me.btnSeptimo = New System.Windows.Forms.Button()
        Me.ClbSeptimo = New System.Windows.Forms.CheckedListBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnSeleccionar2 = New System.Windows.Forms.Button()
        Me.clbRamasIMSS = New System.Windows.Forms.CheckedListBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BtnABCPropinas = New System.Windows.Forms.Button()
        Me.txtPuntuacion = New System.Windows.Forms.TextBox()
        Me.dtpFechaF = New System.Windows.Forms.DateTimePicker()
        Me.lblFechaF = New System.Windows.Forms.Label()
        Me.dtpFechaI = New System.Windows.Forms.DateTimePicker()
        Me.lblPuntuacion = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtMonto = New System.Windows.Forms.TextBox()
        Me.lblFechaI = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnSeleccionar1 = New System.Windows.Forms.Button()
        Me.clbAusentismos = New System.Windows.Forms.CheckedListBox()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.pnlBotones1 = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnCalculoPTU = New System.Windows.Forms.Button()
        Me.Panel2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.pnlBotones1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.lblSeptimo)
        Me.Panel2.Controls.Add(Me.btnSeptimo)
        Me.Panel2.Controls.Add(Me.ClbSeptimo)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.btnSeleccionar2)
        Me.Panel2.Controls.Add(Me.clbRamasIMSS)
        Me.Panel2.Controls.Add(Me.GroupBox1)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.btnSeleccionar1)
        Me.Panel2.Controls.Add(Me.clbAusentismos)
        Me.Panel2.Location = New System.Drawing.Point(8, 48)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(944, 256)
        Me.Panel2.TabIndex = 1
        '
        'lblSeptimo
        '
        Me.lblSeptimo.AutoSize = True
        Me.lblSeptimo.Location = New System.Drawing.Point(464, 16)
        Me.lblSeptimo.Name = "lblSeptimo"
        Me.lblSeptimo.Size = New System.Drawing.Size(189, 14)
        Me.lblSeptimo.TabIndex = 103
        Me.lblSeptimo.Text = "Ausentismos a considerar 7° Dia:"
        '
        'btnSeptimo
        '
        Me.btnSeptimo.Location = New System.Drawing.Point(464, 208)
        Me.btnSeptimo.Name = "btnSeptimo"
        Me.btnSeptimo.Size = New System.Drawing.Size(208, 23)
        Me.btnSeptimo.TabIndex = 104
        Me.btnSeptimo.Text = "Deselecionar Todo"
        '
        'ClbSeptimo
        '
        Me.ClbSeptimo.CheckOnClick = True
        Me.ClbSeptimo.Location = New System.Drawing.Point(464, 40)
        Me.ClbSeptimo.Name = "ClbSeptimo"
        Me.ClbSeptimo.Size = New System.Drawing.Size(208, 164)
        Me.ClbSeptimo.TabIndex = 102
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(240, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(139, 14)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Tipos de Incapacidades:"
        '
        'btnSeleccionar2
        '
        Me.btnSeleccionar2.Location = New System.Drawing.Point(240, 208)
        Me.btnSeleccionar2.Name = "btnSeleccionar2"
        Me.btnSeleccionar2.Size = New System.Drawing.Size(208, 23)
        Me.btnSeleccionar2.TabIndex = 101
        Me.btnSeleccionar2.Text = "Deselecionar Todo"
        '
        'clbRamasIMSS
        '
        Me.clbRamasIMSS.CheckOnClick = True
        Me.clbRamasIMSS.Location = New System.Drawing.Point(240, 40)
        Me.clbRamasIMSS.Name = "clbRamasIMSS"
        Me.clbRamasIMSS.Size = New System.Drawing.Size(208, 164)
        Me.clbRamasIMSS.TabIndex = 4
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.BtnABCPropinas)
        Me.GroupBox1.Controls.Add(Me.txtPuntuacion)
        Me.GroupBox1.Controls.Add(Me.dtpFechaF)
        Me.GroupBox1.Controls.Add(Me.lblFechaF)
        Me.GroupBox1.Controls.Add(Me.dtpFechaI)
        Me.GroupBox1.Controls.Add(Me.lblPuntuacion)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtMonto)
        Me.GroupBox1.Controls.Add(Me.lblFechaI)
        Me.GroupBox1.Location = New System.Drawing.Point(680, 32)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(256, 200)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        '
        'BtnABCPropinas
        '
        Me.BtnABCPropinas.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnABCPropinas.Location = New System.Drawing.Point(104, 128)
        Me.BtnABCPropinas.Name = "BtnABCPropinas"
        Me.BtnABCPropinas.Size = New System.Drawing.Size(32, 23)
        Me.BtnABCPropinas.TabIndex = 85
        Me.BtnABCPropinas.Text = "..."
        '
        'txtPuntuacion
        '
        Me.txtPuntuacion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPuntuacion.Location = New System.Drawing.Point(120, 136)
        Me.txtPuntuacion.MaxLength = 20
        Me.txtPuntuacion.Name = "txtPuntuacion"
        Me.txtPuntuacion.Size = New System.Drawing.Size(120, 20)
        Me.txtPuntuacion.TabIndex = 84
        Me.txtPuntuacion.Visible = False
        '
        'dtpFechaF
        '
        Me.dtpFechaF.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaF.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaF.Location = New System.Drawing.Point(120, 64)
        Me.dtpFechaF.Name = "dtpFechaF"
        Me.dtpFechaF.Size = New System.Drawing.Size(120, 20)
        Me.dtpFechaF.TabIndex = 82
        '
        'lblFechaF
        '
        Me.lblFechaF.AutoSize = True
        Me.lblFechaF.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFechaF.Location = New System.Drawing.Point(32, 64)
        Me.lblFechaF.Name = "lblFechaF"
        Me.lblFechaF.Size = New System.Drawing.Size(70, 14)
        Me.lblFechaF.TabIndex = 81
        Me.lblFechaF.Text = "Fecha Final:"
        '
        'dtpFechaI
        '
        Me.dtpFechaI.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaI.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaI.Location = New System.Drawing.Point(120, 24)
        Me.dtpFechaI.Name = "dtpFechaI"
        Me.dtpFechaI.Size = New System.Drawing.Size(120, 20)
        Me.dtpFechaI.TabIndex = 80
        '
        'lblPuntuacion
        '
        Me.lblPuntuacion.AutoSize = True
        Me.lblPuntuacion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPuntuacion.Location = New System.Drawing.Point(24, 136)
        Me.lblPuntuacion.Name = "lblPuntuacion"
        Me.lblPuntuacion.Size = New System.Drawing.Size(71, 14)
        Me.lblPuntuacion.TabIndex = 79
        Me.lblPuntuacion.Text = "Puntuacion:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(16, 104)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(92, 14)
        Me.Label3.TabIndex = 78
        Me.Label3.Text = "Monto Repartir:"
        '
        'txtMonto
        '
        Me.txtMonto.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMonto.Location = New System.Drawing.Point(120, 96)
        Me.txtMonto.MaxLength = 20
        Me.txtMonto.Name = "txtMonto"
        Me.txtMonto.Size = New System.Drawing.Size(120, 20)
        Me.txtMonto.TabIndex = 83
        '
        'lblFechaI
        '
        Me.lblFechaI.AutoSize = True
        Me.lblFechaI.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFechaI.Location = New System.Drawing.Point(32, 24)
        Me.lblFechaI.Name = "lblFechaI"
        Me.lblFechaI.Size = New System.Drawing.Size(76, 14)
        Me.lblFechaI.TabIndex = 76
        Me.lblFechaI.Text = "Fecha Inicial:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(157, 14)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Ausentismos a considerar:"
        '
        'btnSeleccionar1
        '
        Me.btnSeleccionar1.Location = New System.Drawing.Point(16, 208)
        Me.btnSeleccionar1.Name = "btnSeleccionar1"
        Me.btnSeleccionar1.Size = New System.Drawing.Size(208, 23)
        Me.btnSeleccionar1.TabIndex = 100
        Me.btnSeleccionar1.Text = "Deselecionar Todo"
        '
        'clbAusentismos
        '
        Me.clbAusentismos.CheckOnClick = True
        Me.clbAusentismos.Location = New System.Drawing.Point(16, 40)
        Me.clbAusentismos.Name = "clbAusentismos"
        Me.clbAusentismos.Size = New System.Drawing.Size(208, 164)
        Me.clbAusentismos.TabIndex = 2
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 364)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(958, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 39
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
        Me.sbpMensaje.Width = 839
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.LinkLabel1)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(944, 32)
        Me.Panel1.TabIndex = 38
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(910, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "CÁLCULO DE PROPINAS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LinkLabel1
        '
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.LinkLabel1.Image = CType(resources.GetObject("LinkLabel1.Image"), System.Drawing.Image)
        Me.LinkLabel1.Location = New System.Drawing.Point(910, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(32, 30)
        Me.LinkLabel1.TabIndex = 15
        Me.LinkLabel1.Visible = False
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones1.Controls.Add(Me.btnCancelar)
        Me.pnlBotones1.Controls.Add(Me.btnCalculoPTU)
        Me.pnlBotones1.Location = New System.Drawing.Point(736, 310)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(216, 48)
        Me.pnlBotones1.TabIndex = 10
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 86
        Me.btnCancelar.Text = "      Cancelar"
        '
        'btnCalculoPTU
        '
        Me.btnCalculoPTU.Image = CType(resources.GetObject("btnCalculoPTU.Image"), System.Drawing.Image)
        Me.btnCalculoPTU.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCalculoPTU.Location = New System.Drawing.Point(8, 8)
        Me.btnCalculoPTU.Name = "btnCalculoPTU"
        Me.btnCalculoPTU.Size = New System.Drawing.Size(96, 32)
        Me.btnCalculoPTU.TabIndex = 85
        Me.btnCalculoPTU.Text = "      &Cálculo"
        '
        'NP100010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(958, 388)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlBotones1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NP100010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NP100010"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.pnlBotones1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
