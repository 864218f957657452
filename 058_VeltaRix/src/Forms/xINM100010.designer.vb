Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xINM100010
    Inherits LORVAVEX.MINETRA.WinForms.ConsoftMainMenuRibbonMDIForm

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xINM100010))
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem3 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem3 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipSeparatorItem1 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem()
        Dim ToolTipTitleItem4 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Me.Procesos = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItemCHK = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemCHKP = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemConfG = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemClear = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemNotCar = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemConfronta = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemConfig = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPage2 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup4 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItemImport = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemCatAcum = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemEspirit = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem7 = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup3 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItemACUM = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemRecibos = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemImp = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemNominaSAt = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemDuplicado = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemImpuestos = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItem3 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemGNL = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemAnual = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem4 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem5 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemTotalesCatalogsAt = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemSubsidioEmpleado = New DevExpress.XtraBars.BarButtonItem()
        Me.n = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup5 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItem6 = New DevExpress.XtraBars.BarButtonItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LargeImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SmallImageStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MainApplicationMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        '
        '
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItemCHK, Me.BarButtonItem1, Me.BarButtonItemConfig, Me.BarButtonItemImport, Me.n, Me.BarButtonItemConfG, Me.BarButtonItemClear, Me.BarButtonItemNotCar, Me.BarButtonItemCHKP, Me.BarButtonItemCatAcum, Me.BarButtonItemConfronta, Me.BarButtonItemACUM, Me.BarButtonItemRecibos, Me.BarButtonItem2, Me.BarButtonItem3, Me.BarButtonItemGNL, Me.BarButtonItemAnual, Me.BarButtonItem4, Me.BarButtonItem5, Me.BarButtonItemTotalesCatalogsAt, Me.BarButtonItemSubsidioEmpleado, Me.BarButtonItemEspirit, Me.BarButtonItemImp, Me.BarButtonItemNominaSAt, Me.BarButtonItem6, Me.BarButtonItemDuplicado, Me.BarButtonItemImpuestos, Me.BarButtonItem7})
        Me.RibbonControl.MaxItemId = 81
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.Procesos, Me.RibbonPage2, Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Far
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        '
        '
        '
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(962, 143)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'MainDefaultLookAndFeel
        '
        Me.MainDefaultLookAndFeel.LookAndFeel.SkinName = "DevExpress Style"
        '
        'LargeImage
        '
        Me.LargeImage.ImageStream = CType(resources.GetObject("LargeImage.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.LargeImage.Images.SetKeyName(0, "Documents New_32x32.png")
        Me.LargeImage.Images.SetKeyName(1, "Documents Timestamp_32x32.png")
        Me.LargeImage.Images.SetKeyName(2, "Documents Check Out_32x32.png")
        Me.LargeImage.Images.SetKeyName(3, "Documents Check_32x32.png")
        Me.LargeImage.Images.SetKeyName(4, "Documents Delete_32x32.png")
        Me.LargeImage.Images.SetKeyName(5, "Perspective Save Configuration_32x32.png")
        Me.LargeImage.Images.SetKeyName(6, "Group_32x32.png")
        Me.LargeImage.Images.SetKeyName(7, "Shipping 2.png")
        Me.LargeImage.Images.SetKeyName(8, "Software.png")
        Me.LargeImage.Images.SetKeyName(9, "Bank 2 Add_32x32.png")
        Me.LargeImage.Images.SetKeyName(10, "Building_32x32.png")
        Me.LargeImage.Images.SetKeyName(11, "Graphic-Design_32x32.png")
        Me.LargeImage.Images.SetKeyName(12, "Industrial_32x32.png")
        Me.LargeImage.Images.SetKeyName(13, "Industrial-2_32x32.png")
        Me.LargeImage.Images.SetKeyName(14, "Mathematics_32x32.png")
        Me.LargeImage.Images.SetKeyName(15, "Printing-and-Publishing_32x32.png")
        Me.LargeImage.Images.SetKeyName(16, "Security_32x32.png")
        Me.LargeImage.Images.SetKeyName(17, "Mail List.png")
        Me.LargeImage.Images.SetKeyName(18, "Logout.png")
        Me.LargeImage.Images.SetKeyName(19, "Check Book.png")
        Me.LargeImage.Images.SetKeyName(20, "confg_32.png")
        Me.LargeImage.Images.SetKeyName(21, "Tools 4.png")
        Me.LargeImage.Images.SetKeyName(22, "Configuration_Wizard.png")
        Me.LargeImage.Images.SetKeyName(23, "Symbol Warning 3.png")
        Me.LargeImage.Images.SetKeyName(24, "CardHolder 2.png")
        Me.LargeImage.Images.SetKeyName(25, "Contact Search.png")
        Me.LargeImage.Images.SetKeyName(26, "Contact Search.png")
        Me.LargeImage.Images.SetKeyName(27, "Documents Search.png")
        Me.LargeImage.Images.SetKeyName(28, "Bar Chart 4.png")
        Me.LargeImage.Images.SetKeyName(29, "Company-icon2.png")
        Me.LargeImage.Images.SetKeyName(30, "ClearDatabase.png")
        '
        'SmallImageStatus
        '
        Me.SmallImageStatus.ImageStream = CType(resources.GetObject("SmallImageStatus.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.SmallImageStatus.Images.SetKeyName(0, "User 3_12x12.png")
        Me.SmallImageStatus.Images.SetKeyName(1, "Software.png")
        Me.SmallImageStatus.Images.SetKeyName(2, "Window.png")
        Me.SmallImageStatus.Images.SetKeyName(3, "Symbol New.png")
        Me.SmallImageStatus.Images.SetKeyName(4, "Symbol Information 2.png")
        Me.SmallImageStatus.Images.SetKeyName(5, "Email Edit 2.png")
        Me.SmallImageStatus.Images.SetKeyName(6, "Flag.png")
        '
        'XtraConsoftToolBar1
        '
        Me.XtraConsoftToolBar1.Location = New System.Drawing.Point(915, 143)
        Me.XtraConsoftToolBar1.Size = New System.Drawing.Size(47, 288)
        '
        'MainApplicationMenu
        '
        '
        'Procesos
        '
        Me.Procesos.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.Procesos.Name = "Procesos"
        Me.Procesos.Text = "Configuración"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemCHK)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemCHKP)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemConfG)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemClear)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemNotCar)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        '
        'BarButtonItemCHK
        '
        Me.BarButtonItemCHK.Caption = "Verificar Tablas Proyecto Norberia[CHK_NORBERIA]"
        '
        '
        '
        Me.BarButtonItemCHK.Id = 49
        Me.BarButtonItemCHK.ImageOptions.LargeImageIndex = 21
        Me.BarButtonItemCHK.Name = "BarButtonItemCHK"
        '
        'BarButtonItemCHKP
        '
        Me.BarButtonItemCHKP.Caption = "Verifica Tablas TMP[CHK]"
        '
        '
        '
        Me.BarButtonItemCHKP.Id = 57
        Me.BarButtonItemCHKP.ImageOptions.LargeImageIndex = 21
        Me.BarButtonItemCHKP.Name = "BarButtonItemCHKP"
        Me.BarButtonItemCHKP.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BarButtonItemConfG
        '
        Me.BarButtonItemConfG.Caption = "Configuración[AAA]"
        '
        '
        '
        Me.BarButtonItemConfG.Id = 54
        Me.BarButtonItemConfG.ImageOptions.LargeImageIndex = 20
        Me.BarButtonItemConfG.Name = "BarButtonItemConfG"
        '
        'BarButtonItemClear
        '
        Me.BarButtonItemClear.Caption = "Limpiar Tablas[AAC]"
        '
        '
        '
        Me.BarButtonItemClear.Id = 55
        Me.BarButtonItemClear.ImageOptions.LargeImageIndex = 30
        Me.BarButtonItemClear.Name = "BarButtonItemClear"
        '
        'BarButtonItemNotCar
        '
        Me.BarButtonItemNotCar.Caption = "Activar Carga Inicial[AAD]"
        '
        '
        '
        Me.BarButtonItemNotCar.Id = 56
        Me.BarButtonItemNotCar.ImageOptions.LargeImageIndex = 24
        Me.BarButtonItemNotCar.Name = "BarButtonItemNotCar"
        '
        'BarButtonItemConfronta
        '
        Me.BarButtonItemConfronta.Caption = " Confronta XML VS Acumulado nomina[AAG]"
        '
        '
        '
        Me.BarButtonItemConfronta.Id = 60
        Me.BarButtonItemConfronta.ImageOptions.LargeImageIndex = 25
        Me.BarButtonItemConfronta.Name = "BarButtonItemConfronta"
        '
        'BarButtonItem1
        '
        Me.BarButtonItem1.Caption = "BarButtonItem1"
        '
        '
        '
        Me.BarButtonItem1.Id = 50
        Me.BarButtonItem1.Name = "BarButtonItem1"
        '
        'BarButtonItemConfig
        '
        Me.BarButtonItemConfig.Caption = "Configuracion"
        '
        '
        '
        Me.BarButtonItemConfig.Id = 51
        Me.BarButtonItemConfig.Name = "BarButtonItemConfig"
        '
        'RibbonPage2
        '
        Me.RibbonPage2.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup4, Me.RibbonPageGroup3, Me.RibbonPageGroup2})
        Me.RibbonPage2.Name = "RibbonPage2"
        Me.RibbonPage2.Text = "Aplicaciones"
        '
        'RibbonPageGroup4
        '
        Me.RibbonPageGroup4.ItemLinks.Add(Me.BarButtonItemImport)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.BarButtonItemCatAcum)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.BarButtonItem2)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.BarButtonItemEspirit)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.BarButtonItem7)
        Me.RibbonPageGroup4.Name = "RibbonPageGroup4"
        Me.RibbonPageGroup4.Text = "Importación"
        '
        'BarButtonItemImport
        '
        Me.BarButtonItemImport.Caption = "Importación Norberia[AAB]"
        '
        '
        '
        Me.BarButtonItemImport.Id = 52
        Me.BarButtonItemImport.ImageOptions.LargeImageIndex = 9
        Me.BarButtonItemImport.Name = "BarButtonItemImport"
        '
        'BarButtonItemCatAcum
        '
        Me.BarButtonItemCatAcum.Caption = "Importación Nomina[AAE]"
        '
        '
        '
        Me.BarButtonItemCatAcum.Id = 58
        Me.BarButtonItemCatAcum.ImageOptions.LargeImageIndex = 9
        Me.BarButtonItemCatAcum.Name = "BarButtonItemCatAcum"
        '
        'BarButtonItem2
        '
        Me.BarButtonItem2.Caption = "Archivos Visor SAT Nomina[AAJ]"
        '
        '
        '
        Me.BarButtonItem2.Id = 63
        Me.BarButtonItem2.ImageOptions.LargeImageIndex = 9
        Me.BarButtonItem2.Name = "BarButtonItem2"
        '
        'BarButtonItemEspirit
        '
        Me.BarButtonItemEspirit.Caption = "Migración Espirit - VeltaRix[AAR]"
        '
        '
        '
        Me.BarButtonItemEspirit.Id = 73
        Me.BarButtonItemEspirit.ImageOptions.LargeImageIndex = 9
        Me.BarButtonItemEspirit.Name = "BarButtonItemEspirit"
        '
        'BarButtonItem7
        '
        Me.BarButtonItem7.Caption = "Importación por lotes xml[AEE]"
        '
        '
        '
        Me.BarButtonItem7.Id = 80
        Me.BarButtonItem7.ImageOptions.LargeImageIndex = 9
        Me.BarButtonItem7.Name = "BarButtonItem7"
        '
        'RibbonPageGroup3
        '
        Me.RibbonPageGroup3.ItemLinks.Add(Me.BarButtonItemConfronta)
        Me.RibbonPageGroup3.ItemLinks.Add(Me.BarButtonItemACUM)
        Me.RibbonPageGroup3.ItemLinks.Add(Me.BarButtonItemRecibos)
        Me.RibbonPageGroup3.ItemLinks.Add(Me.BarButtonItemImp)
        Me.RibbonPageGroup3.ItemLinks.Add(Me.BarButtonItemNominaSAt)
        Me.RibbonPageGroup3.ItemLinks.Add(Me.BarButtonItemDuplicado)
        Me.RibbonPageGroup3.ItemLinks.Add(Me.BarButtonItemImpuestos)
        Me.RibbonPageGroup3.Name = "RibbonPageGroup3"
        Me.RibbonPageGroup3.Text = "Reportes"
        '
        'BarButtonItemACUM
        '
        Me.BarButtonItemACUM.Caption = "Acumulados Trabajadores[AAH]"
        '
        '
        '
        Me.BarButtonItemACUM.Id = 61
        Me.BarButtonItemACUM.ImageOptions.LargeImageIndex = 26
        Me.BarButtonItemACUM.Name = "BarButtonItemACUM"
        '
        'BarButtonItemRecibos
        '
        Me.BarButtonItemRecibos.Caption = "Recibos Importados[AAI]"
        '
        '
        '
        Me.BarButtonItemRecibos.Id = 62
        Me.BarButtonItemRecibos.ImageOptions.LargeImageIndex = 27
        Me.BarButtonItemRecibos.Name = "BarButtonItemRecibos"
        '
        'BarButtonItemImp
        '
        Me.BarButtonItemImp.Caption = "Reporte de Impuestos[AAS]"
        '
        '
        '
        Me.BarButtonItemImp.Id = 75
        Me.BarButtonItemImp.ImageOptions.LargeImageIndex = 26
        Me.BarButtonItemImp.Name = "BarButtonItemImp"
        '
        'BarButtonItemNominaSAt
        '
        Me.BarButtonItemNominaSAt.Caption = "Conceptos Nomina/SAT"
        '
        '
        '
        Me.BarButtonItemNominaSAt.Id = 76
        Me.BarButtonItemNominaSAt.ImageOptions.LargeImageIndex = 25
        Me.BarButtonItemNominaSAt.Name = "BarButtonItemNominaSAt"
        '
        'BarButtonItemDuplicado
        '
        Me.BarButtonItemDuplicado.Caption = "Recibo Duplicados"
        '
        '
        '
        Me.BarButtonItemDuplicado.Id = 78
        Me.BarButtonItemDuplicado.ImageOptions.LargeImageIndex = 28
        Me.BarButtonItemDuplicado.Name = "BarButtonItemDuplicado"
        '
        'BarButtonItemImpuestos
        '
        Me.BarButtonItemImpuestos.Caption = "Solo Impuestos"
        '
        '
        '
        Me.BarButtonItemImpuestos.Id = 79
        Me.BarButtonItemImpuestos.Name = "BarButtonItemImpuestos"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarButtonItem3)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarButtonItemGNL)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarButtonItemAnual)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarButtonItem4)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarButtonItem5)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarButtonItemTotalesCatalogsAt)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarButtonItemSubsidioEmpleado)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Visor Nomina"
        '
        'BarButtonItem3
        '
        Me.BarButtonItem3.Caption = "Calcula Visor Nomina[AAK]"
        '
        '
        '
        Me.BarButtonItem3.Id = 64
        Me.BarButtonItem3.ImageOptions.LargeImageIndex = 29
        Me.BarButtonItem3.Name = "BarButtonItem3"
        '
        'BarButtonItemGNL
        '
        Me.BarButtonItemGNL.Caption = "Reporte General[AAL]"
        '
        '
        '
        Me.BarButtonItemGNL.Id = 65
        Me.BarButtonItemGNL.ImageOptions.LargeImageIndex = 28
        Me.BarButtonItemGNL.Name = "BarButtonItemGNL"
        '
        'BarButtonItemAnual
        '
        Me.BarButtonItemAnual.Caption = "Resumen Anual[AAM]"
        '
        '
        '
        Me.BarButtonItemAnual.Id = 66
        Me.BarButtonItemAnual.ImageOptions.LargeImageIndex = 28
        Me.BarButtonItemAnual.Name = "BarButtonItemAnual"
        '
        'BarButtonItem4
        '
        Me.BarButtonItem4.Caption = "Resumen Mensual[AAN]"
        '
        '
        '
        Me.BarButtonItem4.Id = 69
        Me.BarButtonItem4.ImageOptions.LargeImageIndex = 28
        Me.BarButtonItem4.Name = "BarButtonItem4"
        '
        'BarButtonItem5
        '
        Me.BarButtonItem5.Caption = "Varifica Recibos[AAO]"
        '
        '
        '
        Me.BarButtonItem5.Id = 70
        Me.BarButtonItem5.ImageOptions.LargeImageIndex = 28
        Me.BarButtonItem5.Name = "BarButtonItem5"
        '
        'BarButtonItemTotalesCatalogsAt
        '
        Me.BarButtonItemTotalesCatalogsAt.Caption = "Totales Catalogos Sat[AAP]"
        '
        '
        '
        Me.BarButtonItemTotalesCatalogsAt.Id = 71
        Me.BarButtonItemTotalesCatalogsAt.ImageOptions.LargeImageIndex = 28
        Me.BarButtonItemTotalesCatalogsAt.Name = "BarButtonItemTotalesCatalogsAt"
        ToolTipTitleItem3.Text = "IVENRTNOMINA"
        '
        'ToolTipItem3
        '
        ToolTipItem3.LeftIndent = 6
        ToolTipItem3.Text = "Reporte para  consultar los totales de importacion por catalogos sat."
        ToolTipTitleItem4.LeftIndent = 6
        ToolTipTitleItem4.Text = "IVENRTNOMINA"
        SuperToolTip1.Items.Add(ToolTipTitleItem3)
        SuperToolTip1.Items.Add(ToolTipItem3)
        SuperToolTip1.Items.Add(ToolTipSeparatorItem1)
        SuperToolTip1.Items.Add(ToolTipTitleItem4)
        Me.BarButtonItemTotalesCatalogsAt.SuperTip = SuperToolTip1
        '
        'BarButtonItemSubsidioEmpleado
        '
        Me.BarButtonItemSubsidioEmpleado.Caption = "Subsidio al Empleo [AAQ]"
        '
        '
        '
        Me.BarButtonItemSubsidioEmpleado.Id = 72
        Me.BarButtonItemSubsidioEmpleado.Name = "BarButtonItemSubsidioEmpleado"
        '
        'n
        '
        Me.n.Caption = "BarButtonItem2"
        '
        '
        '
        Me.n.Id = 53
        Me.n.Name = "n"
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup5})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Otros"
        '
        'RibbonPageGroup5
        '
        Me.RibbonPageGroup5.ItemLinks.Add(Me.BarButtonItem6)
        Me.RibbonPageGroup5.Name = "RibbonPageGroup5"
        Me.RibbonPageGroup5.Text = "General"
        '
        'BarButtonItem6
        '
        Me.BarButtonItem6.Caption = "Conceptos Visor"
        '
        '
        '
        Me.BarButtonItem6.Id = 77
        Me.BarButtonItem6.Name = "BarButtonItem6"
        '
        'xINM100010
        '
        Me.Appearance.Image = CType(resources.GetObject("xINM100010.Appearance.Image"), System.Drawing.Image)
        Me.Appearance.Options.UseImage = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(962, 462)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.IconOptions.Icon = CType(resources.GetObject("xINM100010.IconOptions.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "xINM100010"
        Me.Text = "xINM100010"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LargeImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SmallImageStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MainApplicationMenu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BarButtonItemCHK As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Procesos As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemConfig As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemImport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage2 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup3 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents n As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemConfG As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemClear As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemNotCar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemCHKP As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemCatAcum As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemConfronta As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemACUM As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemRecibos As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem3 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarButtonItemGNL As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemAnual As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem4 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup4 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarButtonItem5 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemTotalesCatalogsAt As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemSubsidioEmpleado As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemEspirit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemImp As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemNominaSAt As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem6 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup5 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarButtonItemDuplicado As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemImpuestos As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem7 As DevExpress.XtraBars.BarButtonItem
End Class
End Namespace
