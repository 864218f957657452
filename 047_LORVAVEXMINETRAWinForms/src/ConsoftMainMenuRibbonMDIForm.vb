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

    ''' <summary>
    ''' Al abrir, agrega a la cinta la de los módulos que escriben sus verificadores en dbRIBBON (p. ej. Espirit1.exe CHK):
    ''' una página por grupo, un grupo por menú y un botón por opción, que abre el programa de su opción de menú (dbMENU)
    ''' con "&amp;USR &amp;PASS" del usuario firmado. Las opciones sin programa (books) no llevan botón.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If Not DesignMode Then AgregaCintaModulos()
        MyBase.OnLoad(e)
    End Sub

    Private Sub AgregaCintaModulos()
        Try
            Dim Cinta As DataTable = New LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration().GetRibbonMenu()
            For Each Grupo As DataRow In Cinta.Select("ParentId = 0")
                Dim Pagina As New DevExpress.XtraBars.Ribbon.RibbonPage(CStr(Grupo("Description")))
                For Each Submenu As DataRow In Cinta.Select("ParentId = " & CInt(Grupo("Id")))
                    Dim GrupoPagina As New DevExpress.XtraBars.Ribbon.RibbonPageGroup(CStr(Submenu("Description")))
                    For Each Opcion As DataRow In Cinta.Select("ParentId = " & CInt(Submenu("Id")))
                        Dim Programa As String = If(IsDBNull(Opcion("Ejecutable")), "", CStr(Opcion("Ejecutable")).Trim)
                        Dim Argumentos As String = If(IsDBNull(Opcion("Parametros")), "", CStr(Opcion("Parametros")))
                        If Programa = "" Then Continue For
                        Dim Boton As New DevExpress.XtraBars.BarButtonItem With {.Caption = CStr(Opcion("Description"))}
                        AddHandler Boton.ItemClick, Sub(s, a) AbreOpcion(Programa, Argumentos)
                        GrupoPagina.ItemLinks.Add(Boton)
                    Next
                    Pagina.Groups.Add(GrupoPagina)
                Next
                RibbonControl.Pages.Add(Pagina)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Menú principal", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub AbreOpcion(ByVal Programa As String, ByVal Argumentos As String)
        Try
            Dim Usuario = LORVAVEX.PROCNASA.GLOBAL.gUsuario
            ' El programa se busca en la carpeta de los programas sin distinguir mayúsculas, como en Windows (los renglones
            ' del menú lo escriben RepNom.exe, REPNOM.EXE, ...); si no está ahí, se inicia como lo escribe el renglón.
            Dim Archivo As String = IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory).FirstOrDefault(Function(f) String.Equals(IO.Path.GetFileName(f), Programa, StringComparison.OrdinalIgnoreCase))
            Process.Start(If(Archivo, Programa), Argumentos.Replace("&USR", Usuario.Login).Replace("&PASS", Usuario.Password))
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}: {1}", Programa, ex.Message), "Menú principal", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
