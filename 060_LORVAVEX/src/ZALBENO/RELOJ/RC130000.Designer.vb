Namespace ZALBENO.RELOJ
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RC130000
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
    Friend WithEvents lblClave As System.Windows.Forms.Label
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents lblInicial As System.Windows.Forms.Label
    Friend WithEvents dtpInicial As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblFinal As System.Windows.Forms.Label
    Friend WithEvents dtpFinal As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblAsunto As System.Windows.Forms.Label
    Friend WithEvents txtAsunto As System.Windows.Forms.TextBox
    Friend WithEvents lblMensaje As System.Windows.Forms.Label
    Friend WithEvents txtMensaje As System.Windows.Forms.TextBox
    Friend WithEvents chkActivo As System.Windows.Forms.CheckBox
    Friend WithEvents pnlOpciones1 As System.Windows.Forms.Panel
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents ctrlMensajes As CTRL_MENSAJES
    Friend WithEvents dgMensajes As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label13 = New System.Windows.Forms.Label
        Me.lblClave = New System.Windows.Forms.Label
        Me.txtClave = New System.Windows.Forms.TextBox
        Me.btnBuscar = New System.Windows.Forms.Button
        Me.lblNombre = New System.Windows.Forms.Label
        Me.lblInicial = New System.Windows.Forms.Label
        Me.dtpInicial = New System.Windows.Forms.DateTimePicker
        Me.lblFinal = New System.Windows.Forms.Label
        Me.dtpFinal = New System.Windows.Forms.DateTimePicker
        Me.lblAsunto = New System.Windows.Forms.Label
        Me.txtAsunto = New System.Windows.Forms.TextBox
        Me.lblMensaje = New System.Windows.Forms.Label
        Me.txtMensaje = New System.Windows.Forms.TextBox
        Me.chkActivo = New System.Windows.Forms.CheckBox
        Me.pnlOpciones1 = New System.Windows.Forms.Panel
        Me.btnGrabar = New System.Windows.Forms.Button
        Me.btnBorrar = New System.Windows.Forms.Button
        Me.btnSalir = New System.Windows.Forms.Button
        Me.ctrlMensajes = New CTRL_MENSAJES
        Me.dgMensajes = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel2.SuspendLayout()
        Me.pnlOpciones1.SuspendLayout()
        CType(Me.dgMensajes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.SteelBlue
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Label13)
        Me.Panel2.Location = New System.Drawing.Point(8, 8)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(865, 32)
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold)
        Me.Label13.ForeColor = System.Drawing.Color.White
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "MENSAJES PERSONALES"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblClave / txtClave / btnBuscar / lblNombre
        '
        Me.lblClave.Location = New System.Drawing.Point(10, 54)
        Me.lblClave.Size = New System.Drawing.Size(80, 20)
        Me.lblClave.Text = "Trabajador"
        Me.txtClave.Location = New System.Drawing.Point(95, 51)
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(100, 20)
        Me.txtClave.TabIndex = 0
        Me.btnBuscar.Location = New System.Drawing.Point(200, 49)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(80, 24)
        Me.btnBuscar.TabIndex = 1
        Me.btnBuscar.Text = "Buscar"
        Me.lblNombre.ForeColor = System.Drawing.Color.Navy
        Me.lblNombre.Location = New System.Drawing.Point(10, 80)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(390, 20)
        '
        'lblInicial / dtpInicial / lblFinal / dtpFinal
        '
        Me.lblInicial.Location = New System.Drawing.Point(10, 112)
        Me.lblInicial.Size = New System.Drawing.Size(80, 20)
        Me.lblInicial.Text = "Desde"
        Me.dtpInicial.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpInicial.Location = New System.Drawing.Point(95, 109)
        Me.dtpInicial.Name = "dtpInicial"
        Me.dtpInicial.Size = New System.Drawing.Size(110, 20)
        Me.dtpInicial.TabIndex = 2
        Me.lblFinal.Location = New System.Drawing.Point(215, 112)
        Me.lblFinal.Size = New System.Drawing.Size(50, 20)
        Me.lblFinal.Text = "Hasta"
        Me.dtpFinal.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpFinal.Location = New System.Drawing.Point(270, 109)
        Me.dtpFinal.Name = "dtpFinal"
        Me.dtpFinal.Size = New System.Drawing.Size(110, 20)
        Me.dtpFinal.TabIndex = 3
        '
        'lblAsunto / txtAsunto / lblMensaje / txtMensaje / chkActivo
        '
        Me.lblAsunto.Location = New System.Drawing.Point(10, 144)
        Me.lblAsunto.Size = New System.Drawing.Size(80, 20)
        Me.lblAsunto.Text = "Asunto"
        Me.txtAsunto.Location = New System.Drawing.Point(95, 141)
        Me.txtAsunto.MaxLength = 100
        Me.txtAsunto.Name = "txtAsunto"
        Me.txtAsunto.Size = New System.Drawing.Size(305, 20)
        Me.txtAsunto.TabIndex = 4
        Me.lblMensaje.Location = New System.Drawing.Point(10, 174)
        Me.lblMensaje.Size = New System.Drawing.Size(80, 20)
        Me.lblMensaje.Text = "Mensaje"
        Me.txtMensaje.Location = New System.Drawing.Point(95, 171)
        Me.txtMensaje.MaxLength = 500
        Me.txtMensaje.Multiline = True
        Me.txtMensaje.Name = "txtMensaje"
        Me.txtMensaje.Size = New System.Drawing.Size(305, 150)
        Me.txtMensaje.TabIndex = 5
        Me.chkActivo.Checked = True
        Me.chkActivo.Location = New System.Drawing.Point(95, 330)
        Me.chkActivo.Name = "chkActivo"
        Me.chkActivo.Size = New System.Drawing.Size(120, 20)
        Me.chkActivo.TabIndex = 6
        Me.chkActivo.Text = "Activo"
        '
        'pnlOpciones1
        '
        Me.pnlOpciones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlOpciones1.Controls.Add(Me.btnGrabar)
        Me.pnlOpciones1.Controls.Add(Me.btnBorrar)
        Me.pnlOpciones1.Controls.Add(Me.btnSalir)
        Me.pnlOpciones1.Location = New System.Drawing.Point(70, 388)
        Me.pnlOpciones1.Name = "pnlOpciones1"
        Me.pnlOpciones1.Size = New System.Drawing.Size(330, 48)
        Me.btnGrabar.Location = New System.Drawing.Point(4, 8)
        Me.btnGrabar.Name = "btnGrabar"
        Me.btnGrabar.Size = New System.Drawing.Size(104, 32)
        Me.btnGrabar.TabIndex = 7
        Me.btnGrabar.Text = "Grabar"
        Me.btnBorrar.Location = New System.Drawing.Point(112, 8)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(104, 32)
        Me.btnBorrar.TabIndex = 8
        Me.btnBorrar.Text = "Borrar"
        Me.btnSalir.Location = New System.Drawing.Point(220, 8)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(104, 32)
        Me.btnSalir.TabIndex = 9
        Me.btnSalir.Text = "Salir"
        '
        'ctrlMensajes
        '
        Me.ctrlMensajes.Location = New System.Drawing.Point(410, 46)
        Me.ctrlMensajes.Name = "ctrlMensajes"
        Me.ctrlMensajes.Size = New System.Drawing.Size(463, 396)
        Me.ctrlMensajes.TabStop = False
        '
        'dgMensajes
        '
        Me.dgMensajes.CaptionText = "Mensajes del trabajador"
        Me.dgMensajes.DataMember = ""
        Me.dgMensajes.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgMensajes.Location = New System.Drawing.Point(8, 450)
        Me.dgMensajes.Name = "dgMensajes"
        Me.dgMensajes.ReadOnly = True
        Me.dgMensajes.Size = New System.Drawing.Size(865, 170)
        Me.dgMensajes.TabIndex = 10
        Me.dgMensajes.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        Me.DataGridTableStyle1.DataGrid = Me.dgMensajes
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 628)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(880, 24)
        Me.staBar.SizingGrip = False
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        '
        'RC130000
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(880, 652)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.lblClave)
        Me.Controls.Add(Me.txtClave)
        Me.Controls.Add(Me.btnBuscar)
        Me.Controls.Add(Me.lblNombre)
        Me.Controls.Add(Me.lblInicial)
        Me.Controls.Add(Me.dtpInicial)
        Me.Controls.Add(Me.lblFinal)
        Me.Controls.Add(Me.dtpFinal)
        Me.Controls.Add(Me.lblAsunto)
        Me.Controls.Add(Me.txtAsunto)
        Me.Controls.Add(Me.lblMensaje)
        Me.Controls.Add(Me.txtMensaje)
        Me.Controls.Add(Me.chkActivo)
        Me.Controls.Add(Me.pnlOpciones1)
        Me.Controls.Add(Me.ctrlMensajes)
        Me.Controls.Add(Me.dgMensajes)
        Me.Controls.Add(Me.staBar)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RC130000"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "RC130000 - Mensajes Personales"
        Me.Panel2.ResumeLayout(False)
        Me.pnlOpciones1.ResumeLayout(False)
        CType(Me.dgMensajes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
