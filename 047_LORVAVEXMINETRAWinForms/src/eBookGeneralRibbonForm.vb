''' <summary>
''' Forma base de las pantallas de los programas: cinta de opciones arriba (RibbonControl), el
''' área de trabajo (ClientPanel) y una barra de estado con el nombre de la forma y el mensaje
''' del programa. bEnableEvents deja a la forma derivada apagar sus eventos mientras se llena.
''' </summary>
Public Class eBookGeneralRibbonForm
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Friend WithEvents RibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl
    Protected Friend WithEvents ClientPanel As DevExpress.XtraEditors.PanelControl
    Protected Friend WithEvents GeneralSmallImageCollection As DevExpress.Utils.ImageCollection
    Protected Friend WithEvents RepositoryItemProgressBar1 As DevExpress.XtraEditors.Repository.RepositoryItemProgressBar
    Protected Friend WithEvents FormNameBarStaticItem As DevExpress.XtraBars.BarStaticItem
    Protected Friend WithEvents ProgramMessageBarStaticItem As DevExpress.XtraBars.BarStaticItem
    ' Elementos de la cinta que las formas derivadas enlazan en su diseñador (Items / Toolbar).
    Protected Friend WithEvents ExpandCollapseItem As DevExpress.XtraBars.BarButtonItem
    Protected Friend WithEvents ShowMinimizedRibbonItem As DevExpress.XtraBars.BarButtonItem
    Protected Friend WithEvents LoadDefaultsLayoutBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Protected Friend WithEvents FullScreenItemID As DevExpress.XtraBars.BarButtonItem
    Protected Friend WithEvents minimizeRibbonBarButtonItem As DevExpress.XtraBars.BarButtonItem
    ' Zonas de acoplamiento de barras y barra de estado de la cinta que los diseñadores dimensionan.
    Protected Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Protected Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Protected Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Protected Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Protected Friend WithEvents RibbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar

    ''' <summary>La forma derivada atiende sus eventos sólo cuando es True.</summary>
    Public bEnableEvents As Boolean = True
    ''' <summary>True mientras la forma arranca (hasta que termina de mostrarse).</summary>
    Public bStart As Boolean = True

    Private ReadOnly components As System.ComponentModel.IContainer = New System.ComponentModel.Container
    Private ReadOnly BarraEstado As New StatusStrip
    Private ReadOnly EtiquetaForma As New ToolStripStatusLabel
    Private ReadOnly EtiquetaMensaje As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}

    ''' <summary>Dirección de la documentación de la forma (la pone su diseñador).</summary>
    Public Property UrlDocumentation As String = ""

    Private m_AllowDisplayRibbon As Boolean = True

    ''' <summary>False oculta la cinta de opciones (formas de sólo lista, como los avisos xPWR100010).</summary>
    Public Property AllowDisplayRibbon As Boolean
        Get
            Return m_AllowDisplayRibbon
        End Get
        Set(value As Boolean)
            m_AllowDisplayRibbon = value
            RibbonControl.Visible = value
        End Set
    End Property

    Public Sub New()
        RibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl
        ClientPanel = New DevExpress.XtraEditors.PanelControl With {.Dock = DockStyle.Fill}
        GeneralSmallImageCollection = New DevExpress.Utils.ImageCollection
        RepositoryItemProgressBar1 = New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar
        FormNameBarStaticItem = New DevExpress.XtraBars.BarStaticItem
        ProgramMessageBarStaticItem = New DevExpress.XtraBars.BarStaticItem
        ExpandCollapseItem = New DevExpress.XtraBars.BarButtonItem With {.Name = "ExpandCollapseItem"}
        ShowMinimizedRibbonItem = New DevExpress.XtraBars.BarButtonItem With {.Name = "ShowMinimizedRibbonItem", .Caption = "Mostrar cinta"}
        LoadDefaultsLayoutBarButtonItem = New DevExpress.XtraBars.BarButtonItem With {.Name = "LoadDefaultsLayoutBarButtonItem", .Caption = "Diseño original"}
        FullScreenItemID = New DevExpress.XtraBars.BarButtonItem With {.Name = "FullScreenItemID", .Caption = "Pantalla completa"}
        minimizeRibbonBarButtonItem = New DevExpress.XtraBars.BarButtonItem With {.Name = "minimizeRibbonBarButtonItem", .Caption = "Minimizar cinta"}
        barDockControlTop = New DevExpress.XtraBars.BarDockControl
        barDockControlBottom = New DevExpress.XtraBars.BarDockControl
        barDockControlLeft = New DevExpress.XtraBars.BarDockControl
        barDockControlRight = New DevExpress.XtraBars.BarDockControl
        RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar With {.Ribbon = RibbonControl}
        components.Add(GeneralSmallImageCollection)
        components.Add(RepositoryItemProgressBar1)
        components.Add(FormNameBarStaticItem)
        components.Add(ProgramMessageBarStaticItem)
        BarraEstado.Items.AddRange(New ToolStripItem() {EtiquetaForma, EtiquetaMensaje})
        SuspendLayout()
        ' El área de trabajo va primero para que la cinta y la barra de estado se acomoden antes.
        Controls.Add(ClientPanel)
        Controls.Add(RibbonControl)
        Controls.Add(BarraEstado)
        ClientSize = New Size(800, 500)
        ResumeLayout(False)
    End Sub

    ''' <summary>Borra el mensaje de la barra de estado.</summary>
    Public Sub SetProgramMessage()
        SetProgramMessage("")
    End Sub

    ''' <summary>Muestra el mensaje en la barra de estado ("" lo borra).</summary>
    Public Sub SetProgramMessage(ByVal Message As String)
        ProgramMessageBarStaticItem.Caption = Message
        EtiquetaMensaje.Text = Message
        EtiquetaForma.Text = FormNameBarStaticItem.Caption
        BarraEstado.Refresh()
    End Sub

    ''' <summary>Pantalla completa: la forma sin borde ocupa la pantalla; otro clic la regresa.</summary>
    Private Sub FullScreenItemID_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles FullScreenItemID.ItemClick
        If FormBorderStyle = FormBorderStyle.None Then
            FormBorderStyle = FormBorderStyle.Sizable
            WindowState = FormWindowState.Normal
        Else
            FormBorderStyle = FormBorderStyle.None
            WindowState = FormWindowState.Maximized
        End If
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        EtiquetaForma.Text = If(String.IsNullOrEmpty(FormNameBarStaticItem.Caption), Name, FormNameBarStaticItem.Caption)
        EtiquetaMensaje.Text = ProgramMessageBarStaticItem.Caption
        MyBase.OnShown(e)
        bStart = False
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
