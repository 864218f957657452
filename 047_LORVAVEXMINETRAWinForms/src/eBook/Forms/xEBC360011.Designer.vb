Namespace eBook.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xEBC360011
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xEBC360011))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.NuevoTableroBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.EditBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.CopyBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.DeleteBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.TreeBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.HomeBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.BackBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.DatosBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.NuevoFolderBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.NivelesBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.GeneralBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LargeImageCollection = New DevExpress.Utils.ImageCollection(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.MnuA = New System.Windows.Forms.MenuItem()
        Me.mnuB = New System.Windows.Forms.MenuItem()
        Me.mnuGuion1 = New System.Windows.Forms.MenuItem()
        Me.MnuC = New System.Windows.Forms.MenuItem()
        Me.mnuD = New System.Windows.Forms.MenuItem()
        Me.mnuE = New System.Windows.Forms.MenuItem()
        Me.lblEspera = New System.Windows.Forms.Label()
        Me.lsvTableros = New System.Windows.Forms.ListView()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LargeImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.NuevoFolderBarButtonItem, Me.NuevoTableroBarButtonItem, Me.NivelesBarButtonItem, Me.GeneralBarButtonItem, Me.DatosBarButtonItem, Me.EditBarButtonItem, Me.CopyBarButtonItem, Me.DeleteBarButtonItem, Me.TreeBarButtonItem, Me.HomeBarButtonItem, Me.BackBarButtonItem})
        Me.RibbonControl.LargeImages = Me.LargeImageCollection
        Me.RibbonControl.MaxItemId = 19
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.Size = New System.Drawing.Size(782, 131)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.lblEspera)
        Me.ClientPanel.Controls.Add(Me.lsvTableros)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 131)
        Me.ClientPanel.Size = New System.Drawing.Size(782, 417)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "exit_24_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(1, "user_32.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(2, "win_32_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(3, "Help.png")
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup2, Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Herramientas"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(Me.NuevoTableroBarButtonItem)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.EditBarButtonItem)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.CopyBarButtonItem)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.DeleteBarButtonItem)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.TreeBarButtonItem)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "ABC"
        '
        'NuevoTableroBarButtonItem
        '
        Me.NuevoTableroBarButtonItem.Caption = "Nuevo Tablero"
        Me.NuevoTableroBarButtonItem.Id = 9
        Me.NuevoTableroBarButtonItem.LargeImageIndex = 9
        Me.NuevoTableroBarButtonItem.Name = "NuevoTableroBarButtonItem"
        '
        'EditBarButtonItem
        '
        Me.EditBarButtonItem.Caption = "Editar"
        Me.EditBarButtonItem.Id = 13
        Me.EditBarButtonItem.LargeImageIndex = 7
        Me.EditBarButtonItem.Name = "EditBarButtonItem"
        '
        'CopyBarButtonItem
        '
        Me.CopyBarButtonItem.Caption = "Copiar"
        Me.CopyBarButtonItem.Id = 14
        Me.CopyBarButtonItem.LargeImageIndex = 11
        Me.CopyBarButtonItem.Name = "CopyBarButtonItem"
        '
        'DeleteBarButtonItem
        '
        Me.DeleteBarButtonItem.Caption = "Eliminar"
        Me.DeleteBarButtonItem.Id = 15
        Me.DeleteBarButtonItem.LargeImageIndex = 8
        Me.DeleteBarButtonItem.Name = "DeleteBarButtonItem"
        '
        'TreeBarButtonItem
        '
        Me.TreeBarButtonItem.Caption = "Arbol"
        Me.TreeBarButtonItem.Id = 16
        Me.TreeBarButtonItem.LargeImageIndex = 6
        Me.TreeBarButtonItem.Name = "TreeBarButtonItem"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.HomeBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BackBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.DatosBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.NuevoFolderBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.NivelesBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.GeneralBarButtonItem)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Tableros de Control"
        '
        'HomeBarButtonItem
        '
        Me.HomeBarButtonItem.Caption = "Inicio"
        Me.HomeBarButtonItem.Id = 17
        Me.HomeBarButtonItem.LargeImageIndex = 12
        Me.HomeBarButtonItem.Name = "HomeBarButtonItem"
        '
        'BackBarButtonItem
        '
        Me.BackBarButtonItem.Caption = "Regresar"
        Me.BackBarButtonItem.Id = 18
        Me.BackBarButtonItem.LargeImageIndex = 13
        Me.BackBarButtonItem.Name = "BackBarButtonItem"
        '
        'DatosBarButtonItem
        '
        Me.DatosBarButtonItem.Caption = "Datos"
        Me.DatosBarButtonItem.Id = 12
        Me.DatosBarButtonItem.LargeImageIndex = 5
        Me.DatosBarButtonItem.Name = "DatosBarButtonItem"
        '
        'NuevoFolderBarButtonItem
        '
        Me.NuevoFolderBarButtonItem.Caption = "Nuevo Folder"
        Me.NuevoFolderBarButtonItem.Id = 8
        Me.NuevoFolderBarButtonItem.LargeImageIndex = 1
        Me.NuevoFolderBarButtonItem.Name = "NuevoFolderBarButtonItem"
        '
        'NivelesBarButtonItem
        '
        Me.NivelesBarButtonItem.Caption = "Niveles"
        Me.NivelesBarButtonItem.Id = 10
        Me.NivelesBarButtonItem.LargeImageIndex = 3
        Me.NivelesBarButtonItem.Name = "NivelesBarButtonItem"
        '
        'GeneralBarButtonItem
        '
        Me.GeneralBarButtonItem.Caption = "General"
        Me.GeneralBarButtonItem.Id = 11
        Me.GeneralBarButtonItem.LargeImageIndex = 4
        Me.GeneralBarButtonItem.Name = "GeneralBarButtonItem"
        '
        'LargeImageCollection
        '
        Me.LargeImageCollection.ImageSize = New System.Drawing.Size(32, 32)
        Me.LargeImageCollection.ImageStream = CType(resources.GetObject("LargeImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.LargeImageCollection.Images.SetKeyName(0, "1370299471_Dashcode.png")
        Me.LargeImageCollection.Images.SetKeyName(1, "1370317841_Folder.png")
        Me.LargeImageCollection.Images.SetKeyName(2, "1370318081_Dashboard.png")
        Me.LargeImageCollection.Images.SetKeyName(3, "1370318144_binary-tree.png")
        Me.LargeImageCollection.Images.SetKeyName(4, "1370318524_Settings.png")
        Me.LargeImageCollection.Images.SetKeyName(5, "1370318571_data_management.png")
        Me.LargeImageCollection.Images.SetKeyName(6, "1370319741_folders_explorer.png")
        Me.LargeImageCollection.Images.SetKeyName(7, "1370378480_15-Dashboa.png")
        Me.LargeImageCollection.Images.SetKeyName(8, "1370378480_15-Dashboar.png")
        Me.LargeImageCollection.Images.SetKeyName(9, "1370378480_15-Dashboard .png")
        Me.LargeImageCollection.Images.SetKeyName(10, "1370378480_15-Dashboasrd.png")
        Me.LargeImageCollection.Images.SetKeyName(11, "1370378480_15-Das.png")
        Me.LargeImageCollection.Images.SetKeyName(12, "1370319658_Home.png")
        Me.LargeImageCollection.Images.SetKeyName(13, "1370319718_go-back.png")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "1370380371_inode-directory.png")
        Me.ImageList1.Images.SetKeyName(1, "1370380339_Dashboard.png")
        Me.ImageList1.Images.SetKeyName(2, "")
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MnuA, Me.mnuB, Me.mnuGuion1, Me.MnuC, Me.mnuD, Me.mnuE})
        '
        'MnuA
        '
        Me.MnuA.Index = 0
        Me.MnuA.Text = "&A. Editar"
        '
        'mnuB
        '
        Me.mnuB.Index = 1
        Me.mnuB.Text = "&B. Eliminar"
        '
        'mnuGuion1
        '
        Me.mnuGuion1.Index = 2
        Me.mnuGuion1.Text = "-"
        '
        'MnuC
        '
        Me.MnuC.Index = 3
        Me.MnuC.Text = "&C. Configuración General"
        '
        'mnuD
        '
        Me.mnuD.Index = 4
        Me.mnuD.Text = "&D. Configuración de Niveles"
        '
        'mnuE
        '
        Me.mnuE.Index = 5
        Me.mnuE.Text = "&E. Configuración de Datos"
        '
        'lblEspera
        '
        Me.lblEspera.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEspera.BackColor = System.Drawing.Color.White
        Me.lblEspera.Font = New System.Drawing.Font("Arial", 14.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEspera.ForeColor = System.Drawing.Color.Navy
        Me.lblEspera.Location = New System.Drawing.Point(33, 167)
        Me.lblEspera.Name = "lblEspera"
        Me.lblEspera.Size = New System.Drawing.Size(728, 38)
        Me.lblEspera.TabIndex = 3
        Me.lblEspera.Text = "Espere un momento por favor..."
        Me.lblEspera.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lsvTableros
        '
        Me.lsvTableros.AllowDrop = True
        Me.lsvTableros.AutoArrange = False
        Me.lsvTableros.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lsvTableros.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lsvTableros.HoverSelection = True
        Me.lsvTableros.LargeImageList = Me.ImageList1
        Me.lsvTableros.Location = New System.Drawing.Point(0, 0)
        Me.lsvTableros.MultiSelect = False
        Me.lsvTableros.Name = "lsvTableros"
        Me.lsvTableros.Size = New System.Drawing.Size(782, 417)
        Me.lsvTableros.TabIndex = 2
        Me.lsvTableros.UseCompatibleStateImageBehavior = False
        '
        'xEBC360011
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(782, 579)
        Me.Name = "xEBC360011"
        Me.Text = "Configuracion de Tableros de Control"
        Me.UrlDocumentation = "http://docs.example/Extranet/FindDocumentation.aspx?MN=Suite&FN=eBookGene" & _
            "ralRibbonForm"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LargeImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents NuevoFolderBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents NuevoTableroBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents NivelesBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents GeneralBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents DatosBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents LargeImageCollection As DevExpress.Utils.ImageCollection
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents MnuA As System.Windows.Forms.MenuItem
    Friend WithEvents mnuB As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGuion1 As System.Windows.Forms.MenuItem
    Friend WithEvents MnuC As System.Windows.Forms.MenuItem
    Friend WithEvents mnuD As System.Windows.Forms.MenuItem
    Friend WithEvents mnuE As System.Windows.Forms.MenuItem
    Friend WithEvents EditBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CopyBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents DeleteBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents TreeBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents HomeBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BackBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents lblEspera As System.Windows.Forms.Label
    Friend WithEvents lsvTableros As System.Windows.Forms.ListView

End Class
End Namespace
