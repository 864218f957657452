Namespace ESPIRIT.CALCULO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NM100010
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

    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlRight As System.Windows.Forms.Panel
    Friend WithEvents pnlCenter As System.Windows.Forms.Panel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpForma As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpVersion As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpUsuario As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensajes As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpBanderas As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpFecha As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpHora As System.Windows.Forms.StatusBarPanel
    Friend WithEvents tbTools As System.Windows.Forms.ToolBar
    Friend WithEvents imgAcceso As System.Windows.Forms.ImageList
    Friend WithEvents imgTools As System.Windows.Forms.ImageList
    Friend WithEvents tbbAyuda As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbCalculadora As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbCalendario As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbMensajes As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbAgenda As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbPreguntas As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbPassword As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbSalir As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbAcceso As System.Windows.Forms.ToolBar
    Friend WithEvents tbbInicio As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbCalculo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbEspacio As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuMenu As System.Windows.Forms.MainMenu
    Friend WithEvents mnuI As System.Windows.Forms.MenuItem
    Friend WithEvents mnuB As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRaya1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBA As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBB As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZ As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents Button1 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NM100010))
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.tbAcceso = New System.Windows.Forms.ToolBar()
        Me.tbbInicio = New System.Windows.Forms.ToolBarButton()
        Me.tbbEspacio = New System.Windows.Forms.ToolBarButton()
        Me.tbbCalculo = New System.Windows.Forms.ToolBarButton()
        Me.imgAcceso = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpForma = New System.Windows.Forms.StatusBarPanel()
        Me.sbpVersion = New System.Windows.Forms.StatusBarPanel()
        Me.sbpUsuario = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensajes = New System.Windows.Forms.StatusBarPanel()
        Me.sbpBanderas = New System.Windows.Forms.StatusBarPanel()
        Me.sbpFecha = New System.Windows.Forms.StatusBarPanel()
        Me.sbpHora = New System.Windows.Forms.StatusBarPanel()
        Me.pnlRight = New System.Windows.Forms.Panel()
        Me.tbTools = New System.Windows.Forms.ToolBar()
        Me.tbbAyuda = New System.Windows.Forms.ToolBarButton()
        Me.tbbCalculadora = New System.Windows.Forms.ToolBarButton()
        Me.tbbCalendario = New System.Windows.Forms.ToolBarButton()
        Me.tbbMensajes = New System.Windows.Forms.ToolBarButton()
        Me.tbbAgenda = New System.Windows.Forms.ToolBarButton()
        Me.tbbPreguntas = New System.Windows.Forms.ToolBarButton()
        Me.tbbPassword = New System.Windows.Forms.ToolBarButton()
        Me.tbbSalir = New System.Windows.Forms.ToolBarButton()
        Me.imgTools = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlCenter = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.mnuMenu = New System.Windows.Forms.MainMenu()
        Me.mnuI = New System.Windows.Forms.MenuItem()
        Me.mnuB = New System.Windows.Forms.MenuItem()
        Me.mnuBA = New System.Windows.Forms.MenuItem()
        Me.mnuBB = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.mnuRaya1 = New System.Windows.Forms.MenuItem()
        Me.mnuZ = New System.Windows.Forms.MenuItem()
        Me.pnlTop.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        CType(Me.sbpForma, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpVersion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpUsuario, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensajes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpBanderas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpFecha, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpHora, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRight.SuspendLayout()
        Me.pnlCenter.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.tbAcceso)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(618, 48)
        Me.pnlTop.TabIndex = 0
        '
        'tbAcceso
        '
        Me.tbAcceso.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbAcceso.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbbInicio, Me.tbbEspacio, Me.tbbCalculo})
        Me.tbAcceso.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbAcceso.DropDownArrows = True
        Me.tbAcceso.ImageList = Me.imgAcceso
        Me.tbAcceso.Location = New System.Drawing.Point(0, 0)
        Me.tbAcceso.Name = "tbAcceso"
        Me.tbAcceso.ShowToolTips = True
        Me.tbAcceso.Size = New System.Drawing.Size(618, 45)
        Me.tbAcceso.TabIndex = 0
        '
        'tbbInicio
        '
        Me.tbbInicio.ImageIndex = 0
        '
        'tbbEspacio
        '
        Me.tbbEspacio.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbCalculo
        '
        Me.tbbCalculo.Enabled = False
        Me.tbbCalculo.ImageIndex = 1
        '
        'imgAcceso
        '
        Me.imgAcceso.ImageSize = New System.Drawing.Size(32, 32)
        Me.imgAcceso.ImageStream = CType(resources.GetObject("imgAcceso.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgAcceso.TransparentColor = System.Drawing.Color.Transparent
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.staBar)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 424)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(618, 24)
        Me.pnlBottom.TabIndex = 1
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 0)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpForma, Me.sbpVersion, Me.sbpUsuario, Me.sbpMensajes, Me.sbpBanderas, Me.sbpFecha, Me.sbpHora})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(618, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 1
        Me.staBar.Text = "staBar"
        '
        'sbpForma
        '
        Me.sbpForma.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpForma.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpForma.Text = "NM100010"
        Me.sbpForma.Width = 70
        '
        'sbpVersion
        '
        Me.sbpVersion.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpVersion.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpVersion.Text = "Versión"
        Me.sbpVersion.Width = 53
        '
        'sbpUsuario
        '
        Me.sbpUsuario.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpUsuario.Text = "USUARIO"
        Me.sbpUsuario.Width = 205
        '
        'sbpMensajes
        '
        Me.sbpMensajes.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpMensajes.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpMensajes.MinWidth = 95
        Me.sbpMensajes.Width = 95
        '
        'sbpBanderas
        '
        Me.sbpBanderas.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpBanderas.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpBanderas.MinWidth = 95
        Me.sbpBanderas.Width = 95
        '
        'sbpFecha
        '
        Me.sbpFecha.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpFecha.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpFecha.Text = "FECHA"
        Me.sbpFecha.Width = 53
        '
        'sbpHora
        '
        Me.sbpHora.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpHora.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpHora.Text = "HORA"
        Me.sbpHora.Width = 47
        '
        'pnlRight
        '
        Me.pnlRight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlRight.Controls.Add(Me.tbTools)
        Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlRight.Location = New System.Drawing.Point(578, 48)
        Me.pnlRight.Name = "pnlRight"
        Me.pnlRight.Size = New System.Drawing.Size(40, 376)
        Me.pnlRight.TabIndex = 2
        '
        'tbTools
        '
        Me.tbTools.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbbAyuda, Me.tbbCalculadora, Me.tbbCalendario, Me.tbbMensajes, Me.tbbAgenda, Me.tbbPreguntas, Me.tbbPassword, Me.tbbSalir})
        Me.tbTools.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbTools.DropDownArrows = True
        Me.tbTools.ImageList = Me.imgTools
        Me.tbTools.Location = New System.Drawing.Point(0, 0)
        Me.tbTools.Name = "tbTools"
        Me.tbTools.ShowToolTips = True
        Me.tbTools.Size = New System.Drawing.Size(38, 348)
        Me.tbTools.TabIndex = 0
        '
        'tbbAyuda
        '
        Me.tbbAyuda.ImageIndex = 0
        '
        'tbbCalculadora
        '
        Me.tbbCalculadora.ImageIndex = 1
        '
        'tbbCalendario
        '
        Me.tbbCalendario.ImageIndex = 2
        '
        'tbbMensajes
        '
        Me.tbbMensajes.ImageIndex = 3
        '
        'tbbAgenda
        '
        Me.tbbAgenda.ImageIndex = 4
        '
        'tbbPreguntas
        '
        Me.tbbPreguntas.ImageIndex = 5
        '
        'tbbPassword
        '
        Me.tbbPassword.ImageIndex = 6
        '
        'tbbSalir
        '
        Me.tbbSalir.ImageIndex = 7
        '
        'imgTools
        '
        Me.imgTools.ImageSize = New System.Drawing.Size(32, 32)
        Me.imgTools.ImageStream = CType(resources.GetObject("imgTools.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgTools.TransparentColor = System.Drawing.Color.Transparent
        '
        'pnlCenter
        '
        Me.pnlCenter.BackgroundImage = CType(resources.GetObject("pnlCenter.BackgroundImage"), System.Drawing.Image)
        Me.pnlCenter.Controls.Add(Me.Button1)
        Me.pnlCenter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCenter.Location = New System.Drawing.Point(0, 48)
        Me.pnlCenter.Name = "pnlCenter"
        Me.pnlCenter.Size = New System.Drawing.Size(578, 376)
        Me.pnlCenter.TabIndex = 3
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(304, 24)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(128, 24)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Button1"
        '
        'mnuMenu
        '
        Me.mnuMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuI})
        '
        'mnuI
        '
        Me.mnuI.Index = 0
        Me.mnuI.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuB, Me.MenuItem1, Me.mnuRaya1, Me.mnuZ})
        Me.mnuI.Text = "Menú pr&incipal"
        '
        'mnuB
        '
        Me.mnuB.Index = 0
        Me.mnuB.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuBA, Me.mnuBB})
        Me.mnuB.Text = "&A. Cálculo de nomina"
        '
        'mnuBA
        '
        Me.mnuBA.Index = 0
        Me.mnuBA.Text = "&A. Cálculo individual"
        '
        'mnuBB
        '
        Me.mnuBB.Index = 1
        Me.mnuBB.Text = "&B. Cálculo general"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 1
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2})
        Me.MenuItem1.Text = "&C. Miscelaneos"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.Text = "&B. Acerca de Espirit"
        '
        'mnuRaya1
        '
        Me.mnuRaya1.Index = 2
        Me.mnuRaya1.Text = "-"
        '
        'mnuZ
        '
        Me.mnuZ.Index = 3
        Me.mnuZ.Text = "&Z. Salir"
        '
        'NM100010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(618, 448)
        Me.Controls.Add(Me.pnlCenter)
        Me.Controls.Add(Me.pnlRight)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlTop)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Menu = Me.mnuMenu
        Me.Name = "NM100010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ESPIRIT"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.pnlTop.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        CType(Me.sbpForma, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpVersion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpUsuario, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensajes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpBanderas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpFecha, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpHora, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRight.ResumeLayout(False)
        Me.pnlCenter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
