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

    ''' <summary>La forma derivada atiende sus eventos sólo cuando es True.</summary>
    Public bEnableEvents As Boolean = True
    ''' <summary>True mientras la forma arranca (hasta que termina de mostrarse).</summary>
    Public bStart As Boolean = True

    Private ReadOnly components As System.ComponentModel.IContainer = New System.ComponentModel.Container
    Private ReadOnly BarraEstado As New StatusStrip
    Private ReadOnly EtiquetaForma As New ToolStripStatusLabel
    Private ReadOnly EtiquetaMensaje As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}

    Public Sub New()
        RibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl
        ClientPanel = New DevExpress.XtraEditors.PanelControl With {.Dock = DockStyle.Fill}
        GeneralSmallImageCollection = New DevExpress.Utils.ImageCollection
        RepositoryItemProgressBar1 = New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar
        FormNameBarStaticItem = New DevExpress.XtraBars.BarStaticItem
        ProgramMessageBarStaticItem = New DevExpress.XtraBars.BarStaticItem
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

    ''' <summary>Muestra el mensaje en la barra de estado ("" lo borra).</summary>
    Public Sub SetProgramMessage(ByVal Message As String)
        ProgramMessageBarStaticItem.Caption = Message
        EtiquetaMensaje.Text = Message
        EtiquetaForma.Text = FormNameBarStaticItem.Caption
        BarraEstado.Refresh()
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
