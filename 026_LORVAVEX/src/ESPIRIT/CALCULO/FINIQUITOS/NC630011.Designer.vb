Namespace ESPIRIT.CALCULO.FINIQUITOS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC630011
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblNombre As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents pnlDatos As System.Windows.Forms.Panel
    Friend WithEvents dgFiniquitos As System.Windows.Forms.DataGrid
    Friend WithEvents pnlBotones As System.Windows.Forms.Panel
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnConsultar As System.Windows.Forms.Button
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents lnkAyuda As System.Windows.Forms.LinkLabel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC630011))
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lnkAyuda = New System.Windows.Forms.LinkLabel()
        Me.lblNombre = New System.Windows.Forms.Panel()
        Me.lblNombreEmp = New System.Windows.Forms.Label()
        Me.txtClave = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnlDatos = New System.Windows.Forms.Panel()
        Me.dgFiniquitos = New System.Windows.Forms.DataGrid()
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle()
        Me.pnlBotones = New System.Windows.Forms.Panel()
        Me.btnOtraConsulta = New System.Windows.Forms.Button()
        Me.btnDesacumular = New System.Windows.Forms.Button()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnConsultar = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.lblNombre.SuspendLayout()
        Me.pnlDatos.SuspendLayout()
        CType(Me.dgFiniquitos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 494)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(662, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 5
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
        Me.sbpMensaje.Width = 543
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.lnkAyuda)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(648, 32)
        Me.Panel1.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(614, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "      CONSULTA DE FINIQUITOS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lnkAyuda
        '
        Me.lnkAyuda.BackColor = System.Drawing.Color.Transparent
        Me.lnkAyuda.Dock = System.Windows.Forms.DockStyle.Right
        Me.lnkAyuda.Image = CType(resources.GetObject("lnkAyuda.Image"), System.Drawing.Image)
        Me.lnkAyuda.Location = New System.Drawing.Point(614, 0)
        Me.lnkAyuda.Name = "lnkAyuda"
        Me.lnkAyuda.Size = New System.Drawing.Size(32, 30)
        Me.lnkAyuda.TabIndex = 9
        '
        'lblNombre
        '
        Me.lblNombre.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNombre.Controls.Add(Me.lblNombreEmp)
        Me.lblNombre.Controls.Add(Me.txtClave)
        Me.lblNombre.Controls.Add(Me.Label2)
        Me.lblNombre.Location = New System.Drawing.Point(8, 93)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(648, 48)
        Me.lblNombre.TabIndex = 6
        '
        'lblNombreEmp
        '
        Me.lblNombreEmp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreEmp.Location = New System.Drawing.Point(217, 12)
        Me.lblNombreEmp.Name = "lblNombreEmp"
        Me.lblNombreEmp.Size = New System.Drawing.Size(365, 21)
        Me.lblNombreEmp.TabIndex = 3
        Me.lblNombreEmp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtClave
        '
        Me.txtClave.Location = New System.Drawing.Point(136, 12)
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(64, 20)
        Me.txtClave.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Clave trabajador :"
        '
        'pnlDatos
        '
        Me.pnlDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDatos.Controls.Add(Me.dgFiniquitos)
        Me.pnlDatos.Location = New System.Drawing.Point(7, 168)
        Me.pnlDatos.Name = "pnlDatos"
        Me.pnlDatos.Size = New System.Drawing.Size(648, 264)
        Me.pnlDatos.TabIndex = 7
        '
        'dgFiniquitos
        '
        Me.dgFiniquitos.CaptionVisible = False
        Me.dgFiniquitos.DataMember = ""
        Me.dgFiniquitos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgFiniquitos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgFiniquitos.Location = New System.Drawing.Point(0, 0)
        Me.dgFiniquitos.Name = "dgFiniquitos"
        Me.dgFiniquitos.Size = New System.Drawing.Size(646, 262)
        Me.dgFiniquitos.TabIndex = 2
        Me.dgFiniquitos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.dgFiniquitos
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'pnlBotones
        '
        Me.pnlBotones.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones.Controls.Add(Me.btnOtraConsulta)
        Me.pnlBotones.Controls.Add(Me.btnDesacumular)
        Me.pnlBotones.Controls.Add(Me.btnSalir)
        Me.pnlBotones.Controls.Add(Me.btnConsultar)
        Me.pnlBotones.Location = New System.Drawing.Point(219, 440)
        Me.pnlBotones.Name = "pnlBotones"
        Me.pnlBotones.Size = New System.Drawing.Size(436, 48)
        Me.pnlBotones.TabIndex = 8
        '
        'btnOtraConsulta
        '
        Me.btnOtraConsulta.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnOtraConsulta.Image = CType(resources.GetObject("btnOtraConsulta.Image"), System.Drawing.Image)
        Me.btnOtraConsulta.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOtraConsulta.Location = New System.Drawing.Point(3, 3)
        Me.btnOtraConsulta.Name = "btnOtraConsulta"
        Me.btnOtraConsulta.Size = New System.Drawing.Size(104, 40)
        Me.btnOtraConsulta.TabIndex = 9
        Me.btnOtraConsulta.Text = "          Otra Consulta"
        Me.btnOtraConsulta.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnOtraConsulta.UseVisualStyleBackColor = True
        '
        'btnDesacumular
        '
        Me.btnDesacumular.Enabled = False
        Me.btnDesacumular.Image = CType(resources.GetObject("btnDesacumular.Image"), System.Drawing.Image)
        Me.btnDesacumular.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDesacumular.Location = New System.Drawing.Point(110, 3)
        Me.btnDesacumular.Name = "btnDesacumular"
        Me.btnDesacumular.Size = New System.Drawing.Size(104, 40)
        Me.btnDesacumular.TabIndex = 8
        Me.btnDesacumular.Text = "Desacumula"
        Me.btnDesacumular.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDesacumular.UseVisualStyleBackColor = True
        '
        'btnSalir
        '
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(326, 3)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(104, 40)
        Me.btnSalir.TabIndex = 7
        Me.btnSalir.Text = "      &Salir"
        '
        'btnConsultar
        '
        Me.btnConsultar.Enabled = False
        Me.btnConsultar.Image = CType(resources.GetObject("btnConsultar.Image"), System.Drawing.Image)
        Me.btnConsultar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnConsultar.Location = New System.Drawing.Point(218, 3)
        Me.btnConsultar.Name = "btnConsultar"
        Me.btnConsultar.Size = New System.Drawing.Size(104, 40)
        Me.btnConsultar.TabIndex = 4
        Me.btnConsultar.Text = "Consultar Calculo"
        Me.btnConsultar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(294, 58)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 14)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Label3"
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(88, 50)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(121, 22)
        Me.ComboBox1.TabIndex = 10
        '
        'NC630011
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(662, 518)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.pnlBotones)
        Me.Controls.Add(Me.pnlDatos)
        Me.Controls.Add(Me.lblNombre)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC630011"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC630011"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.lblNombre.ResumeLayout(False)
        Me.lblNombre.PerformLayout()
        Me.pnlDatos.ResumeLayout(False)
        CType(Me.dgFiniquitos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnDesacumular As System.Windows.Forms.Button
    Friend WithEvents btnOtraConsulta As Button
    Friend WithEvents lblNombreEmp As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents ComboBox1 As ComboBox
End Class
End Namespace
