Namespace ZALBENO.RELOJ
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RM500010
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

    Friend WithEvents mnuPrincipal As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuOpciones As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSeleccion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuConfiguracion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServicio As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLectores As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHandPunch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLimpia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMensajes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNomina As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSalir As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlEncabezado As System.Windows.Forms.Panel
    Friend WithEvents lblReloj As CTRL_LABEL
    Friend WithEvents lblMensajeReloj As System.Windows.Forms.Label
    Friend WithEvents lblHora As CTRL_LABEL
    Friend WithEvents lblFecha As System.Windows.Forms.Label
    Friend WithEvents lblClave As System.Windows.Forms.Label
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents lblNombre As CTRL_LABEL
    Friend WithEvents lblEvento As CTRL_LABEL
    Friend WithEvents ctrlMensajes As CTRL_MENSAJES
    Friend WithEvents dgMovimientos As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents tmrHora As System.Windows.Forms.Timer
    Friend WithEvents tmrMensaje As System.Windows.Forms.Timer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.mnuPrincipal = New System.Windows.Forms.MenuStrip
        Me.mnuOpciones = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSeleccion = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuConfiguracion = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuServicio = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuLectores = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHandPunch = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuLimpia = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuMensajes = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuNomina = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSalir = New System.Windows.Forms.ToolStripMenuItem
        Me.pnlEncabezado = New System.Windows.Forms.Panel
        Me.lblReloj = New CTRL_LABEL
        Me.lblMensajeReloj = New System.Windows.Forms.Label
        Me.lblHora = New CTRL_LABEL
        Me.lblFecha = New System.Windows.Forms.Label
        Me.lblClave = New System.Windows.Forms.Label
        Me.txtClave = New System.Windows.Forms.TextBox
        Me.lblNombre = New CTRL_LABEL
        Me.lblEvento = New CTRL_LABEL
        Me.ctrlMensajes = New CTRL_MENSAJES
        Me.dgMovimientos = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.tmrHora = New System.Windows.Forms.Timer(Me.components)
        Me.tmrMensaje = New System.Windows.Forms.Timer(Me.components)
        Me.mnuPrincipal.SuspendLayout()
        Me.pnlEncabezado.SuspendLayout()
        CType(Me.dgMovimientos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mnuPrincipal
        '
        Me.mnuPrincipal.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpciones})
        Me.mnuPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.mnuPrincipal.Name = "mnuPrincipal"
        Me.mnuPrincipal.Size = New System.Drawing.Size(1000, 24)
        Me.mnuPrincipal.TabIndex = 0
        '
        'mnuOpciones
        '
        Me.mnuOpciones.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSeleccion, Me.mnuConfiguracion, Me.mnuServicio, New System.Windows.Forms.ToolStripSeparator, Me.mnuLectores, Me.mnuHandPunch, Me.mnuLimpia, New System.Windows.Forms.ToolStripSeparator, Me.mnuMensajes, Me.mnuNomina, New System.Windows.Forms.ToolStripSeparator, Me.mnuSalir})
        Me.mnuOpciones.Name = "mnuOpciones"
        Me.mnuOpciones.Text = "&Opciones"
        Me.mnuSeleccion.Name = "mnuSeleccion"
        Me.mnuSeleccion.Text = "Selección de reloj (12)"
        Me.mnuConfiguracion.Name = "mnuConfiguracion"
        Me.mnuConfiguracion.Text = "Configuración de relojes (11.11)"
        Me.mnuServicio.Name = "mnuServicio"
        Me.mnuServicio.Text = "Configuración del servicio (10.20)"
        Me.mnuLectores.Name = "mnuLectores"
        Me.mnuLectores.Text = "Interface lectores (41)"
        Me.mnuHandPunch.Name = "mnuHandPunch"
        Me.mnuHandPunch.Text = "Checadas HandPunch (10.21)"
        Me.mnuLimpia.Name = "mnuLimpia"
        Me.mnuLimpia.Text = "Limpia TBCHECA (40)"
        Me.mnuMensajes.Name = "mnuMensajes"
        Me.mnuMensajes.Text = "Mensajes personales (13)"
        Me.mnuNomina.Name = "mnuNomina"
        Me.mnuNomina.Text = "Nómina actual (10.22)"
        Me.mnuSalir.Name = "mnuSalir"
        Me.mnuSalir.Text = "Salir"
        '
        'pnlEncabezado
        '
        Me.pnlEncabezado.BackColor = System.Drawing.Color.MidnightBlue
        Me.pnlEncabezado.Controls.Add(Me.lblReloj)
        Me.pnlEncabezado.Controls.Add(Me.lblMensajeReloj)
        Me.pnlEncabezado.Controls.Add(Me.lblHora)
        Me.pnlEncabezado.Controls.Add(Me.lblFecha)
        Me.pnlEncabezado.Location = New System.Drawing.Point(0, 24)
        Me.pnlEncabezado.Name = "pnlEncabezado"
        Me.pnlEncabezado.Size = New System.Drawing.Size(1000, 110)
        Me.pnlEncabezado.TabIndex = 1
        '
        'lblReloj
        '
        Me.lblReloj.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold)
        Me.lblReloj.ForeColor = System.Drawing.Color.White
        Me.lblReloj.ShodowColor = System.Drawing.Color.SteelBlue
        Me.lblReloj.Location = New System.Drawing.Point(10, 8)
        Me.lblReloj.Name = "lblReloj"
        Me.lblReloj.Size = New System.Drawing.Size(600, 45)
        Me.lblReloj.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMensajeReloj
        '
        Me.lblMensajeReloj.Font = New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblMensajeReloj.ForeColor = System.Drawing.Color.Gold
        Me.lblMensajeReloj.Location = New System.Drawing.Point(10, 60)
        Me.lblMensajeReloj.Name = "lblMensajeReloj"
        Me.lblMensajeReloj.Size = New System.Drawing.Size(600, 40)
        Me.lblMensajeReloj.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHora
        '
        Me.lblHora.Font = New System.Drawing.Font("Arial", 36.0!, System.Drawing.FontStyle.Bold)
        Me.lblHora.ForeColor = System.Drawing.Color.White
        Me.lblHora.ShodowColor = System.Drawing.Color.SteelBlue
        Me.lblHora.Location = New System.Drawing.Point(620, 4)
        Me.lblHora.Name = "lblHora"
        Me.lblHora.Size = New System.Drawing.Size(370, 66)
        Me.lblHora.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFecha
        '
        Me.lblFecha.Font = New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblFecha.ForeColor = System.Drawing.Color.White
        Me.lblFecha.Location = New System.Drawing.Point(620, 72)
        Me.lblFecha.Name = "lblFecha"
        Me.lblFecha.Size = New System.Drawing.Size(370, 30)
        Me.lblFecha.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblClave
        '
        Me.lblClave.Font = New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblClave.Location = New System.Drawing.Point(20, 148)
        Me.lblClave.Name = "lblClave"
        Me.lblClave.Size = New System.Drawing.Size(300, 22)
        Me.lblClave.Text = "CLAVE DEL TRABAJADOR"
        '
        'txtClave
        '
        Me.txtClave.Font = New System.Drawing.Font("Arial", 20.0!, System.Drawing.FontStyle.Bold)
        Me.txtClave.Location = New System.Drawing.Point(20, 172)
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(300, 38)
        Me.txtClave.TabIndex = 0
        '
        'lblNombre
        '
        Me.lblNombre.Font = New System.Drawing.Font("Arial", 15.0!, System.Drawing.FontStyle.Bold)
        Me.lblNombre.ForeColor = System.Drawing.Color.Navy
        Me.lblNombre.Location = New System.Drawing.Point(20, 222)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(490, 50)
        Me.lblNombre.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblEvento
        '
        Me.lblEvento.Font = New System.Drawing.Font("Arial", 28.0!, System.Drawing.FontStyle.Bold)
        Me.lblEvento.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblEvento.Location = New System.Drawing.Point(20, 280)
        Me.lblEvento.Name = "lblEvento"
        Me.lblEvento.Size = New System.Drawing.Size(490, 66)
        Me.lblEvento.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ctrlMensajes
        '
        Me.ctrlMensajes.Location = New System.Drawing.Point(525, 145)
        Me.ctrlMensajes.Name = "ctrlMensajes"
        Me.ctrlMensajes.Size = New System.Drawing.Size(463, 396)
        Me.ctrlMensajes.Visible = False
        '
        'dgMovimientos
        '
        Me.dgMovimientos.CaptionText = "Checadas"
        Me.dgMovimientos.DataMember = ""
        Me.dgMovimientos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgMovimientos.Location = New System.Drawing.Point(20, 356)
        Me.dgMovimientos.Name = "dgMovimientos"
        Me.dgMovimientos.ReadOnly = True
        Me.dgMovimientos.Size = New System.Drawing.Size(490, 185)
        Me.dgMovimientos.TabStop = False
        Me.dgMovimientos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.dgMovimientos
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 551)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(1000, 24)
        Me.staBar.SizingGrip = False
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 1000
        '
        'tmrHora
        '
        Me.tmrHora.Interval = 1000
        '
        'tmrMensaje
        '
        Me.tmrMensaje.Interval = 5000
        '
        'RM500010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(1000, 575)
        Me.Controls.Add(Me.pnlEncabezado)
        Me.Controls.Add(Me.lblClave)
        Me.Controls.Add(Me.txtClave)
        Me.Controls.Add(Me.lblNombre)
        Me.Controls.Add(Me.lblEvento)
        Me.Controls.Add(Me.ctrlMensajes)
        Me.Controls.Add(Me.dgMovimientos)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.mnuPrincipal)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainMenuStrip = Me.mnuPrincipal
        Me.MaximizeBox = False
        Me.Name = "RM500010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Time Control"
        Me.mnuPrincipal.ResumeLayout(False)
        Me.mnuPrincipal.PerformLayout()
        Me.pnlEncabezado.ResumeLayout(False)
        CType(Me.dgMovimientos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
