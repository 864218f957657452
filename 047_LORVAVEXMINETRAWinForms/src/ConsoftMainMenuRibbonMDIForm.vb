''' <summary>
''' Menú principal de un programa: una forma con cinta (eBookGeneralRibbonForm) que es contenedor
''' MDI. Da a la forma derivada las colecciones de imágenes grandes y de la barra de estado, el menú
''' del botón de aplicación, la apariencia por omisión y la barra de herramientas lateral
''' (XtraConsoftToolBar1) que su diseñador coloca.
''' </summary>
Public Class ConsoftMainMenuRibbonMDIForm
    Inherits eBookGeneralRibbonForm

    Protected Friend WithEvents LargeImage As DevExpress.Utils.ImageCollection
    Protected Friend WithEvents SmallImageStatus As DevExpress.Utils.ImageCollection
    Protected Friend WithEvents MainApplicationMenu As DevExpress.XtraBars.Ribbon.ApplicationMenu
    Protected Friend WithEvents MainDefaultLookAndFeel As DevExpress.LookAndFeel.DefaultLookAndFeel
    Protected Friend WithEvents XtraConsoftToolBar1 As DevExpress.XtraEditors.PanelControl

    Private ReadOnly components As System.ComponentModel.IContainer = New System.ComponentModel.Container

    Public Sub New()
        MyBase.New()
        LargeImage = New DevExpress.Utils.ImageCollection
        SmallImageStatus = New DevExpress.Utils.ImageCollection
        MainApplicationMenu = New DevExpress.XtraBars.Ribbon.ApplicationMenu
        MainDefaultLookAndFeel = New DevExpress.LookAndFeel.DefaultLookAndFeel
        XtraConsoftToolBar1 = New DevExpress.XtraEditors.PanelControl With {.Dock = DockStyle.Right, .Width = 47}
        components.Add(LargeImage)
        components.Add(SmallImageStatus)
        components.Add(MainApplicationMenu)
        components.Add(MainDefaultLookAndFeel)
        SuspendLayout()
        ' Las formas de las opciones se abren dentro del área MDI; el panel de trabajo de la forma
        ' base no se usa en el menú principal.
        IsMdiContainer = True
        ClientPanel.Visible = False
        Controls.Add(XtraConsoftToolBar1)
        ' La barra lateral se acomoda después de la cinta (queda debajo de ella).
        XtraConsoftToolBar1.SendToBack()
        RibbonControl.SendToBack()
        ResumeLayout(False)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
