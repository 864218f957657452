Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Dim GalleryItemGroup37 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItem433 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem434 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem435 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem436 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem437 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem438 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem439 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem440 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItemGroup38 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup39 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup40 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup41 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem27 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem28 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem29 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup42 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem30 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem31 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem32 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem33 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem34 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem35 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup43 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem36 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem37 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem38 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem39 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem40 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem41 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem42 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup44 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem43 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem44 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup45 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem45 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup46 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem46 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem47 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem48 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        CType(TextBoxToolsRibbonPageCategory1, DevExpress.XtraBars.Commands.Ribbon.ControlCommandBasedRibbonPageCategory(Of DevExpress.DashboardWin.DashboardDesigner, DevExpress.DashboardWin.Commands.DashboardCommandId)).Control = DashboardDesigner1
        CType(TextBoxToolsRibbonPageCategory1, DevExpress.XtraBars.Ribbon.RibbonPageCategory).Name = "TextBoxToolsRibbonPageCategory1"
        CType(TextBoxToolsRibbonPageCategory1, DevExpress.XtraBars.Ribbon.RibbonPageCategory).Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {TextBoxFormatRibbonPage1})
        CType(TextBoxToolsRibbonPageCategory1, DevExpress.XtraBars.Ribbon.RibbonPageCategory).Visible = False
        CType(TextBoxEditTextBarItem1, DevExpress.XtraBars.BarItem).Id = 92
        CType(TextBoxEditTextBarItem1, DevExpress.XtraBars.BarItem).Name = "TextBoxEditTextBarItem1"
        CType(RangeFilterSeriesTypeRibbonPageGroup1, DevExpress.XtraBars.Ribbon.RibbonPageGroup).ItemLinks.Add(RangeFilterLineSeriesTypeBarItem1)
        CType(RangeFilterSeriesTypeRibbonPageGroup1, DevExpress.XtraBars.Ribbon.RibbonPageGroup).ItemLinks.Add(RangeFilterStackedLineSeriesTypeBarItem1)
        CType(RangeFilterSeriesTypeRibbonPageGroup1, DevExpress.XtraBars.Ribbon.RibbonPageGroup).ItemLinks.Add(RangeFilterFullStackedLineSeriesTypeBarItem1)
        CType(RangeFilterSeriesTypeRibbonPageGroup1, DevExpress.XtraBars.Ribbon.RibbonPageGroup).ItemLinks.Add(RangeFilterAreaSeriesTypeBarItem1)
        CType(RangeFilterSeriesTypeRibbonPageGroup1, DevExpress.XtraBars.Ribbon.RibbonPageGroup).ItemLinks.Add(RangeFilterStackedAreaSeriesTypeBarItem1)
        CType(RangeFilterSeriesTypeRibbonPageGroup1, DevExpress.XtraBars.Ribbon.RibbonPageGroup).ItemLinks.Add(RangeFilterFullStackedAreaSeriesTypeBarItem1)
        CType(RangeFilterSeriesTypeRibbonPageGroup1, DevExpress.XtraBars.Ribbon.RibbonPageGroup).Name = "RangeFilterSeriesTypeRibbonPageGroup1"
        CType(RangeFilterStyleRibbonPage1, DevExpress.XtraBars.Ribbon.RibbonPage).Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {RangeFilterSeriesTypeRibbonPageGroup1})
        CType(RangeFilterStyleRibbonPage1, DevExpress.XtraBars.Ribbon.RibbonPage).Name = "RangeFilterStyleRibbonPage1"
        CType(RangeFilterStyleRibbonPage1, DevExpress.XtraBars.Ribbon.RibbonPage).Visible = False
        CType(RangeFilterLineSeriesTypeBarItem1, DevExpress.XtraBars.BarItem).Id = 93
        CType(RangeFilterLineSeriesTypeBarItem1, DevExpress.XtraBars.BarItem).Name = "RangeFilterLineSeriesTypeBarItem1"
        CType(RangeFilterStackedLineSeriesTypeBarItem1, DevExpress.XtraBars.BarItem).Id = 94
        CType(RangeFilterStackedLineSeriesTypeBarItem1, DevExpress.XtraBars.BarItem).Name = "RangeFilterStackedLineSeriesTypeBarItem1"
        CType(RangeFilterFullStackedLineSeriesTypeBarItem1, DevExpress.XtraBars.BarItem).Id = 95
        CType(RangeFilterFullStackedLineSeriesTypeBarItem1, DevExpress.XtraBars.BarItem).Name = "RangeFilterFullStackedLineSeriesTypeBarItem1"
        CType(RangeFilterAreaSeriesTypeBarItem1, DevExpress.XtraBars.BarItem).Id = 96
        CType(RangeFilterAreaSeriesTypeBarItem1, DevExpress.XtraBars.BarItem).Name = "RangeFilterAreaSeriesTypeBarItem1"
        CType(RangeFilterStackedAreaSeriesTypeBarItem1, DevExpress.XtraBars.BarItem).Id = 97
        CType(RangeFilterStackedAreaSeriesTypeBarItem1, DevExpress.XtraBars.BarItem).Name = "RangeFilterStackedAreaSeriesTypeBarItem1"
        CType(RangeFilterFullStackedAreaSeriesTypeBarItem1, DevExpress.XtraBars.BarItem).Id = 98
        CType(RangeFilterFullStackedAreaSeriesTypeBarItem1, DevExpress.XtraBars.BarItem).Name = "RangeFilterFullStackedAreaSeriesTypeBarItem1"
        CType(QuickAccessHistoryRibbonPageGroup1, DevExpress.XtraBars.Ribbon.RibbonPageGroup).ItemLinks.Add(QuickAccessUndoBarItem1)
        CType(QuickAccessHistoryRibbonPageGroup1, DevExpress.XtraBars.Ribbon.RibbonPageGroup).ItemLinks.Add(QuickAccessRedoBarItem1)
        CType(QuickAccessHistoryRibbonPageGroup1, DevExpress.XtraBars.Ribbon.RibbonPageGroup).Name = "QuickAccessHistoryRibbonPageGroup1"
        CType(QuickAccessHistoryRibbonPageGroup1, DevExpress.XtraBars.Ribbon.RibbonPageGroup).Visible = False
        CType(QuickAccessUndoBarItem1, DevExpress.XtraBars.BarItem).Id = 99
        CType(QuickAccessUndoBarItem1, DevExpress.XtraBars.BarItem).Name = "QuickAccessUndoBarItem1"
        CType(QuickAccessRedoBarItem1, DevExpress.XtraBars.BarItem).Id = 100
        CType(QuickAccessRedoBarItem1, DevExpress.XtraBars.BarItem).Name = "QuickAccessRedoBarItem1"
        CType(DashboardBar1, DevExpress.DashboardWin.Bars.DashboardCommandBar).Control = DashboardDesigner1
        CType(DashboardBar1, DevExpress.XtraBars.Bar).DockCol = 0
        CType(DashboardBar1, DevExpress.XtraBars.Bar).DockRow = 1
        CType(DashboardBar1, DevExpress.XtraBars.Bar).DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        CType(DashboardBar1, DevExpress.XtraBars.Bar).LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(FileNewBarItem2), New DevExpress.XtraBars.LinkPersistInfo(FileOpenBarItem2), New DevExpress.XtraBars.LinkPersistInfo(FileSaveBarItem2), New DevExpress.XtraBars.LinkPersistInfo(FileSaveAsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(UndoBarItem2), New DevExpress.XtraBars.LinkPersistInfo(RedoBarItem2), New DevExpress.XtraBars.LinkPersistInfo(NewDataSourceBarItem2), New DevExpress.XtraBars.LinkPersistInfo(EditDataSourceBarItem2), New DevExpress.XtraBars.LinkPersistInfo(DeleteDataSourceBarItem2), New DevExpress.XtraBars.LinkPersistInfo(InsertPivotBarItem2), New DevExpress.XtraBars.LinkPersistInfo(InsertGridBarItem2), New DevExpress.XtraBars.LinkPersistInfo(InsertChartBarItem2), New DevExpress.XtraBars.LinkPersistInfo(InsertPiesBarItem2), New DevExpress.XtraBars.LinkPersistInfo(InsertGaugesBarItem2), New DevExpress.XtraBars.LinkPersistInfo(InsertCardsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(InsertImageBarItem2), New DevExpress.XtraBars.LinkPersistInfo(InsertTextBoxBarItem2), New DevExpress.XtraBars.LinkPersistInfo(InsertRangeFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(DuplicateItemBarItem2), New DevExpress.XtraBars.LinkPersistInfo(DeleteItemBarItem2), New DevExpress.XtraBars.LinkPersistInfo(SetCurrencyCultureBarItem2), New DevExpress.XtraBars.LinkPersistInfo(DashboardSkinsBarItem2)})
        CType(FileNewBarItem2, DevExpress.XtraBars.BarItem).Id = 0
        CType(FileNewBarItem2, DevExpress.XtraBars.BarItem).Name = "FileNewBarItem2"
        CType(FileOpenBarItem2, DevExpress.XtraBars.BarItem).Id = 1
        CType(FileOpenBarItem2, DevExpress.XtraBars.BarItem).Name = "FileOpenBarItem2"
        CType(FileSaveBarItem2, DevExpress.XtraBars.BarItem).Id = 2
        CType(FileSaveBarItem2, DevExpress.XtraBars.BarItem).Name = "FileSaveBarItem2"
        CType(FileSaveAsBarItem2, DevExpress.XtraBars.BarItem).Id = 3
        CType(FileSaveAsBarItem2, DevExpress.XtraBars.BarItem).Name = "FileSaveAsBarItem2"
        CType(UndoBarItem2, DevExpress.XtraBars.BarItem).Id = 4
        CType(UndoBarItem2, DevExpress.XtraBars.BarItem).Name = "UndoBarItem2"
        CType(RedoBarItem2, DevExpress.XtraBars.BarItem).Id = 5
        CType(RedoBarItem2, DevExpress.XtraBars.BarItem).Name = "RedoBarItem2"
        CType(NewDataSourceBarItem2, DevExpress.XtraBars.BarItem).Id = 6
        CType(NewDataSourceBarItem2, DevExpress.XtraBars.BarItem).Name = "NewDataSourceBarItem2"
        CType(EditDataSourceBarItem2, DevExpress.XtraBars.BarItem).Id = 7
        CType(EditDataSourceBarItem2, DevExpress.XtraBars.BarItem).Name = "EditDataSourceBarItem2"
        CType(DeleteDataSourceBarItem2, DevExpress.XtraBars.BarItem).Id = 8
        CType(DeleteDataSourceBarItem2, DevExpress.XtraBars.BarItem).Name = "DeleteDataSourceBarItem2"
        CType(InsertPivotBarItem2, DevExpress.XtraBars.BarItem).Id = 9
        CType(InsertPivotBarItem2, DevExpress.XtraBars.BarItem).Name = "InsertPivotBarItem2"
        CType(InsertGridBarItem2, DevExpress.XtraBars.BarItem).Id = 10
        CType(InsertGridBarItem2, DevExpress.XtraBars.BarItem).Name = "InsertGridBarItem2"
        CType(InsertChartBarItem2, DevExpress.XtraBars.BarItem).Id = 11
        CType(InsertChartBarItem2, DevExpress.XtraBars.BarItem).Name = "InsertChartBarItem2"
        CType(InsertPiesBarItem2, DevExpress.XtraBars.BarItem).Id = 12
        CType(InsertPiesBarItem2, DevExpress.XtraBars.BarItem).Name = "InsertPiesBarItem2"
        CType(InsertGaugesBarItem2, DevExpress.XtraBars.BarItem).Id = 13
        CType(InsertGaugesBarItem2, DevExpress.XtraBars.BarItem).Name = "InsertGaugesBarItem2"
        CType(InsertCardsBarItem2, DevExpress.XtraBars.BarItem).Id = 14
        CType(InsertCardsBarItem2, DevExpress.XtraBars.BarItem).Name = "InsertCardsBarItem2"
        CType(InsertImageBarItem2, DevExpress.XtraBars.BarItem).Id = 15
        CType(InsertImageBarItem2, DevExpress.XtraBars.BarItem).Name = "InsertImageBarItem2"
        CType(InsertTextBoxBarItem2, DevExpress.XtraBars.BarItem).Id = 16
        CType(InsertTextBoxBarItem2, DevExpress.XtraBars.BarItem).Name = "InsertTextBoxBarItem2"
        CType(InsertRangeFilterBarItem2, DevExpress.XtraBars.BarItem).Id = 17
        CType(InsertRangeFilterBarItem2, DevExpress.XtraBars.BarItem).Name = "InsertRangeFilterBarItem2"
        CType(DuplicateItemBarItem2, DevExpress.XtraBars.BarItem).Id = 18
        CType(DuplicateItemBarItem2, DevExpress.XtraBars.BarItem).Name = "DuplicateItemBarItem2"
        CType(DeleteItemBarItem2, DevExpress.XtraBars.BarItem).Id = 19
        CType(DeleteItemBarItem2, DevExpress.XtraBars.BarItem).Name = "DeleteItemBarItem2"
        CType(SetCurrencyCultureBarItem2, DevExpress.XtraBars.BarItem).Id = 20
        CType(SetCurrencyCultureBarItem2, DevExpress.XtraBars.BarItem).Name = "SetCurrencyCultureBarItem2"
        CType(DashboardSkinsBarItem2, DevExpress.XtraBars.RibbonGalleryBarItem).Gallery.AllowHoverImages = True
        CType(DashboardSkinsBarItem2, DevExpress.XtraBars.RibbonGalleryBarItem).Gallery.ColumnCount = 4
        CType(DashboardSkinsBarItem2, DevExpress.XtraBars.RibbonGalleryBarItem).Gallery.FixedHoverImageSize = False
        GalleryItemGroup37.Caption = "Temas Estándar"
        GalleryItem433.Caption = "DevExpress Style"
        GalleryItem433.Checked = True
        GalleryItem433.Hint = "DevExpress Style"
        GalleryItem433.HoverImage = CType(resources.GetObject("GalleryItem9.HoverImage"), System.Drawing.Image)
        GalleryItem433.Image = CType(resources.GetObject("GalleryItem9.Image"), System.Drawing.Image)
        GalleryItem433.Tag = "DevExpress Style"
        GalleryItem434.Caption = "The Asphalt World"
        GalleryItem434.Hint = "The Asphalt World"
        GalleryItem434.HoverImage = CType(resources.GetObject("GalleryItem10.HoverImage"), System.Drawing.Image)
        GalleryItem434.Image = CType(resources.GetObject("GalleryItem10.Image"), System.Drawing.Image)
        GalleryItem434.Tag = "DevExpress Dark Style"
        GalleryItem435.Caption = "Seven Classic"
        GalleryItem435.Hint = "Seven Classic"
        GalleryItem435.HoverImage = CType(resources.GetObject("GalleryItem11.HoverImage"), System.Drawing.Image)
        GalleryItem435.Image = CType(resources.GetObject("GalleryItem11.Image"), System.Drawing.Image)
        GalleryItem435.Tag = "Seven Classic"
        GalleryItem436.Caption = "Office 2010 Black"
        GalleryItem436.Hint = "Office 2010 Black"
        GalleryItem436.HoverImage = CType(resources.GetObject("GalleryItem12.HoverImage"), System.Drawing.Image)
        GalleryItem436.Image = CType(resources.GetObject("GalleryItem12.Image"), System.Drawing.Image)
        GalleryItem436.Tag = "Office 2010 Black"
        GalleryItem437.Caption = "Office 2010 Blue"
        GalleryItem437.Hint = "Office 2010 Blue"
        GalleryItem437.HoverImage = CType(resources.GetObject("GalleryItem13.HoverImage"), System.Drawing.Image)
        GalleryItem437.Image = CType(resources.GetObject("GalleryItem13.Image"), System.Drawing.Image)
        GalleryItem437.Tag = "Office 2010 Blue"
        GalleryItem438.Caption = "Office 2010 Silver"
        GalleryItem438.Hint = "Office 2010 Silver"
        GalleryItem438.HoverImage = CType(resources.GetObject("GalleryItem14.HoverImage"), System.Drawing.Image)
        GalleryItem438.Image = CType(resources.GetObject("GalleryItem14.Image"), System.Drawing.Image)
        GalleryItem438.Tag = "Office 2010 Silver"
        GalleryItem439.Caption = "Office 2013"
        GalleryItem439.Hint = "Office 2013"
        GalleryItem439.HoverImage = CType(resources.GetObject("GalleryItem15.HoverImage"), System.Drawing.Image)
        GalleryItem439.Image = CType(resources.GetObject("GalleryItem15.Image"), System.Drawing.Image)
        GalleryItem439.Tag = "Office 2013"
        GalleryItem440.Caption = "VS2010"
        GalleryItem440.Hint = "VS2010"
        GalleryItem440.HoverImage = CType(resources.GetObject("GalleryItem16.HoverImage"), System.Drawing.Image)
        GalleryItem440.Image = CType(resources.GetObject("GalleryItem16.Image"), System.Drawing.Image)
        GalleryItem440.Tag = "VS2010"
        GalleryItemGroup37.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {GalleryItem433, GalleryItem434, GalleryItem435, GalleryItem436, GalleryItem437, GalleryItem438, GalleryItem439, GalleryItem440})
        GalleryItemGroup38.Caption = "Temas Adicionales"
        GalleryItemGroup38.Visible = False
        GalleryItemGroup39.Caption = "Temas Estándar"
        GalleryItemGroup39.Visible = False
        GalleryItemGroup40.Caption = "Temas Personalizados"
        GalleryItemGroup40.Visible = False
        CType(DashboardSkinsBarItem2, DevExpress.XtraBars.RibbonGalleryBarItem).Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {GalleryItemGroup37, GalleryItemGroup38, GalleryItemGroup39, GalleryItemGroup40})
        CType(DashboardSkinsBarItem2, DevExpress.XtraBars.RibbonGalleryBarItem).Gallery.ImageSize = New System.Drawing.Size(32, 16)
        CType(DashboardSkinsBarItem2, DevExpress.XtraBars.RibbonGalleryBarItem).Gallery.ItemCheckMode = DevExpress.XtraBars.Ribbon.Gallery.ItemCheckMode.SingleRadio
        CType(DashboardSkinsBarItem2, DevExpress.XtraBars.RibbonGalleryBarItem).Gallery.ItemImageLocation = DevExpress.Utils.Locations.Right
        CType(DashboardSkinsBarItem2, DevExpress.XtraBars.RibbonGalleryBarItem).Glyph = CType(resources.GetObject("DashboardSkinsBarItem2.Glyph"), System.Drawing.Image)
        CType(DashboardSkinsBarItem2, DevExpress.XtraBars.BarItem).Id = 21
        CType(DashboardSkinsBarItem2, DevExpress.XtraBars.BarItem).Name = "DashboardSkinsBarItem2"
        CType(PivotToolsBar1, DevExpress.DashboardWin.Bars.DashboardCommandBar).Control = DashboardDesigner1
        CType(PivotToolsBar1, DevExpress.XtraBars.Bar).DockCol = 9
        CType(PivotToolsBar1, DevExpress.XtraBars.Bar).DockRow = 1
        CType(PivotToolsBar1, DevExpress.XtraBars.Bar).DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        CType(PivotToolsBar1, DevExpress.XtraBars.Bar).LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(EditFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ClearFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(IgnoreMasterFiltersBarItem2)})
        CType(PivotToolsBar1, DevExpress.XtraBars.Bar).Visible = False
        CType(EditFilterBarItem2, DevExpress.XtraBars.BarItem).Id = 22
        CType(EditFilterBarItem2, DevExpress.XtraBars.BarItem).Name = "EditFilterBarItem2"
        CType(ClearFilterBarItem2, DevExpress.XtraBars.BarItem).Id = 23
        CType(ClearFilterBarItem2, DevExpress.XtraBars.BarItem).Name = "ClearFilterBarItem2"
        CType(GridToolsBar1, DevExpress.DashboardWin.Bars.DashboardCommandBar).Control = DashboardDesigner1
        CType(GridToolsBar1, DevExpress.XtraBars.Bar).DockCol = 8
        CType(GridToolsBar1, DevExpress.XtraBars.Bar).DockRow = 1
        CType(GridToolsBar1, DevExpress.XtraBars.Bar).DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        CType(GridToolsBar1, DevExpress.XtraBars.Bar).LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(EditFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ClearFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(MasterFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(CrossDataSourceFilteringBarItem2), New DevExpress.XtraBars.LinkPersistInfo(IgnoreMasterFiltersBarItem2), New DevExpress.XtraBars.LinkPersistInfo(DrillDownBarItem2), New DevExpress.XtraBars.LinkPersistInfo(GridHorizontalLinesBarItem2), New DevExpress.XtraBars.LinkPersistInfo(GridVerticalLinesBarItem2), New DevExpress.XtraBars.LinkPersistInfo(GridMergeCellsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(GridBandedRowsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(GridColumnHeadersBarItem2)})
        CType(GridToolsBar1, DevExpress.XtraBars.Bar).Visible = False
        CType(ChartToolsBar1, DevExpress.DashboardWin.Bars.DashboardCommandBar).Control = DashboardDesigner1
        CType(ChartToolsBar1, DevExpress.XtraBars.Bar).DockCol = 7
        CType(ChartToolsBar1, DevExpress.XtraBars.Bar).DockRow = 1
        CType(ChartToolsBar1, DevExpress.XtraBars.Bar).DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        CType(ChartToolsBar1, DevExpress.XtraBars.Bar).LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(EditFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ClearFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(FilterByChartSeriesBarItem2), New DevExpress.XtraBars.LinkPersistInfo(FilterByChartArgumentsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(CrossDataSourceFilteringBarItem2), New DevExpress.XtraBars.LinkPersistInfo(IgnoreMasterFiltersBarItem2), New DevExpress.XtraBars.LinkPersistInfo(DrillDownOnChartSeriesBarItem2), New DevExpress.XtraBars.LinkPersistInfo(DrillDownOnChartArgumentsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ChartRotateBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ChartShowLegendBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ChartYAxisSettingsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(GalleryChartSeriesTypeItem2)})
        CType(ChartToolsBar1, DevExpress.XtraBars.Bar).Visible = False
        CType(PiesToolsBar1, DevExpress.DashboardWin.Bars.DashboardCommandBar).Control = DashboardDesigner1
        CType(PiesToolsBar1, DevExpress.XtraBars.Bar).DockCol = 6
        CType(PiesToolsBar1, DevExpress.XtraBars.Bar).DockRow = 1
        CType(PiesToolsBar1, DevExpress.XtraBars.Bar).DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        CType(PiesToolsBar1, DevExpress.XtraBars.Bar).LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(EditFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ClearFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(FilterByPieSeriesBarItem2), New DevExpress.XtraBars.LinkPersistInfo(FilterByPieArgumentsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(CrossDataSourceFilteringBarItem2), New DevExpress.XtraBars.LinkPersistInfo(IgnoreMasterFiltersBarItem2), New DevExpress.XtraBars.LinkPersistInfo(DrillDownOnPieSeriesBarItem2), New DevExpress.XtraBars.LinkPersistInfo(DrillDownOnPieArgumentsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ContentAutoArrangeBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ContentArrangeInColumnsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ContentArrangeInRowsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ContentArrangementCountBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsDataLabelsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieTooltipsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieStylePieBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieStyleDonutBarItem2)})
        CType(PiesToolsBar1, DevExpress.XtraBars.Bar).Visible = False
        CType(GaugesToolsBar1, DevExpress.DashboardWin.Bars.DashboardCommandBar).Control = DashboardDesigner1
        CType(GaugesToolsBar1, DevExpress.XtraBars.Bar).DockCol = 5
        CType(GaugesToolsBar1, DevExpress.XtraBars.Bar).DockRow = 1
        CType(GaugesToolsBar1, DevExpress.XtraBars.Bar).DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        CType(GaugesToolsBar1, DevExpress.XtraBars.Bar).LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(EditFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ClearFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(MasterFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(CrossDataSourceFilteringBarItem2), New DevExpress.XtraBars.LinkPersistInfo(IgnoreMasterFiltersBarItem2), New DevExpress.XtraBars.LinkPersistInfo(DrillDownBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ContentAutoArrangeBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ContentArrangeInColumnsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ContentArrangeInRowsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ContentArrangementCountBarItem2), New DevExpress.XtraBars.LinkPersistInfo(GaugeStyleFullCircularBarItem2), New DevExpress.XtraBars.LinkPersistInfo(GaugeStyleHalfCircularBarItem2), New DevExpress.XtraBars.LinkPersistInfo(GaugeStyleLeftQuarterCircularBarItem2), New DevExpress.XtraBars.LinkPersistInfo(GaugeStyleRightQuarterCircularBarItem2), New DevExpress.XtraBars.LinkPersistInfo(GaugeStyleThreeForthCircularBarItem2), New DevExpress.XtraBars.LinkPersistInfo(GaugeStyleLinearHorizontalBarItem2), New DevExpress.XtraBars.LinkPersistInfo(GaugeStyleLinearVerticalBarItem2)})
        CType(GaugesToolsBar1, DevExpress.XtraBars.Bar).Visible = False
        CType(CardsToolsBar1, DevExpress.DashboardWin.Bars.DashboardCommandBar).Control = DashboardDesigner1
        CType(CardsToolsBar1, DevExpress.XtraBars.Bar).DockCol = 4
        CType(CardsToolsBar1, DevExpress.XtraBars.Bar).DockRow = 1
        CType(CardsToolsBar1, DevExpress.XtraBars.Bar).DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        CType(CardsToolsBar1, DevExpress.XtraBars.Bar).LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(EditFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ClearFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(MasterFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(CrossDataSourceFilteringBarItem2), New DevExpress.XtraBars.LinkPersistInfo(IgnoreMasterFiltersBarItem2), New DevExpress.XtraBars.LinkPersistInfo(DrillDownBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ContentAutoArrangeBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ContentArrangeInColumnsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ContentArrangeInRowsBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ContentArrangementCountBarItem2)})
        CType(CardsToolsBar1, DevExpress.XtraBars.Bar).Visible = False
        CType(RangeFilterToolsBar1, DevExpress.DashboardWin.Bars.DashboardCommandBar).Control = DashboardDesigner1
        CType(RangeFilterToolsBar1, DevExpress.XtraBars.Bar).DockCol = 3
        CType(RangeFilterToolsBar1, DevExpress.XtraBars.Bar).DockRow = 1
        CType(RangeFilterToolsBar1, DevExpress.XtraBars.Bar).DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        CType(RangeFilterToolsBar1, DevExpress.XtraBars.Bar).LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(EditFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(ClearFilterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(CrossDataSourceFilteringBarItem2), New DevExpress.XtraBars.LinkPersistInfo(RangeFilterLineSeriesTypeBarItem2), New DevExpress.XtraBars.LinkPersistInfo(RangeFilterStackedLineSeriesTypeBarItem2), New DevExpress.XtraBars.LinkPersistInfo(RangeFilterFullStackedLineSeriesTypeBarItem2), New DevExpress.XtraBars.LinkPersistInfo(RangeFilterAreaSeriesTypeBarItem2), New DevExpress.XtraBars.LinkPersistInfo(RangeFilterStackedAreaSeriesTypeBarItem2), New DevExpress.XtraBars.LinkPersistInfo(RangeFilterFullStackedAreaSeriesTypeBarItem2)})
        CType(RangeFilterToolsBar1, DevExpress.XtraBars.Bar).Visible = False
        CType(IgnoreMasterFiltersBarItem2, DevExpress.XtraBars.BarItem).Id = 24
        CType(IgnoreMasterFiltersBarItem2, DevExpress.XtraBars.BarItem).Name = "IgnoreMasterFiltersBarItem2"
        CType(MasterFilterBarItem2, DevExpress.XtraBars.BarItem).Id = 25
        CType(MasterFilterBarItem2, DevExpress.XtraBars.BarItem).Name = "MasterFilterBarItem2"
        CType(CrossDataSourceFilteringBarItem2, DevExpress.XtraBars.BarItem).Id = 26
        CType(CrossDataSourceFilteringBarItem2, DevExpress.XtraBars.BarItem).Name = "CrossDataSourceFilteringBarItem2"
        CType(FilterByChartSeriesBarItem2, DevExpress.XtraBars.BarItem).Id = 33
        CType(FilterByChartSeriesBarItem2, DevExpress.XtraBars.BarItem).Name = "FilterByChartSeriesBarItem2"
        CType(FilterByChartArgumentsBarItem2, DevExpress.XtraBars.BarItem).Id = 34
        CType(FilterByChartArgumentsBarItem2, DevExpress.XtraBars.BarItem).Name = "FilterByChartArgumentsBarItem2"
        CType(FilterByPieSeriesBarItem2, DevExpress.XtraBars.BarItem).Id = 41
        CType(FilterByPieSeriesBarItem2, DevExpress.XtraBars.BarItem).Name = "FilterByPieSeriesBarItem2"
        CType(FilterByPieArgumentsBarItem2, DevExpress.XtraBars.BarItem).Id = 42
        CType(FilterByPieArgumentsBarItem2, DevExpress.XtraBars.BarItem).Name = "FilterByPieArgumentsBarItem2"
        CType(DrillDownBarItem2, DevExpress.XtraBars.BarItem).Id = 27
        CType(DrillDownBarItem2, DevExpress.XtraBars.BarItem).Name = "DrillDownBarItem2"
        CType(DrillDownOnChartSeriesBarItem2, DevExpress.XtraBars.BarItem).Id = 35
        CType(DrillDownOnChartSeriesBarItem2, DevExpress.XtraBars.BarItem).Name = "DrillDownOnChartSeriesBarItem2"
        CType(DrillDownOnChartArgumentsBarItem2, DevExpress.XtraBars.BarItem).Id = 36
        CType(DrillDownOnChartArgumentsBarItem2, DevExpress.XtraBars.BarItem).Name = "DrillDownOnChartArgumentsBarItem2"
        CType(DrillDownOnPieSeriesBarItem2, DevExpress.XtraBars.BarItem).Id = 43
        CType(DrillDownOnPieSeriesBarItem2, DevExpress.XtraBars.BarItem).Name = "DrillDownOnPieSeriesBarItem2"
        CType(DrillDownOnPieArgumentsBarItem2, DevExpress.XtraBars.BarItem).Id = 44
        CType(DrillDownOnPieArgumentsBarItem2, DevExpress.XtraBars.BarItem).Name = "DrillDownOnPieArgumentsBarItem2"
        CType(ContentAutoArrangeBarItem2, DevExpress.XtraBars.BarItem).Id = 45
        CType(ContentAutoArrangeBarItem2, DevExpress.XtraBars.BarItem).Name = "ContentAutoArrangeBarItem2"
        CType(ContentArrangeInColumnsBarItem2, DevExpress.XtraBars.BarItem).Id = 46
        CType(ContentArrangeInColumnsBarItem2, DevExpress.XtraBars.BarItem).Name = "ContentArrangeInColumnsBarItem2"
        CType(ContentArrangeInRowsBarItem2, DevExpress.XtraBars.BarItem).Id = 47
        CType(ContentArrangeInRowsBarItem2, DevExpress.XtraBars.BarItem).Name = "ContentArrangeInRowsBarItem2"
        CType(ContentArrangementCountBarItem2, DevExpress.XtraBars.BarEditItem).Edit = RepositoryItemSpinEdit2
        CType(ContentArrangementCountBarItem2, DevExpress.XtraBars.BarItem).Id = 48
        CType(ContentArrangementCountBarItem2, DevExpress.XtraBars.BarItem).Name = "ContentArrangementCountBarItem2"
        CType(RepositoryItemSpinEdit2, DevExpress.XtraEditors.Repository.RepositoryItem).AutoHeight = False
        CType(RepositoryItemSpinEdit2, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        CType(RepositoryItemSpinEdit2, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).IsFloatValue = False
        CType(RepositoryItemSpinEdit2, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.EditMask = "N00"
        CType(RepositoryItemSpinEdit2, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).MaxValue = New Decimal(New Integer() {10000, 0, 0, 0})
        CType(RepositoryItemSpinEdit2, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        CType(RepositoryItemSpinEdit2, DevExpress.XtraEditors.Repository.RepositoryItem).Name = "RepositoryItemSpinEdit2"
        CType(GridHorizontalLinesBarItem2, DevExpress.XtraBars.BarItem).Id = 28
        CType(GridHorizontalLinesBarItem2, DevExpress.XtraBars.BarItem).Name = "GridHorizontalLinesBarItem2"
        CType(GridVerticalLinesBarItem2, DevExpress.XtraBars.BarItem).Id = 29
        CType(GridVerticalLinesBarItem2, DevExpress.XtraBars.BarItem).Name = "GridVerticalLinesBarItem2"
        CType(GridMergeCellsBarItem2, DevExpress.XtraBars.BarItem).Id = 30
        CType(GridMergeCellsBarItem2, DevExpress.XtraBars.BarItem).Name = "GridMergeCellsBarItem2"
        CType(GridBandedRowsBarItem2, DevExpress.XtraBars.BarItem).Id = 31
        CType(GridBandedRowsBarItem2, DevExpress.XtraBars.BarItem).Name = "GridBandedRowsBarItem2"
        CType(GridColumnHeadersBarItem2, DevExpress.XtraBars.BarItem).Id = 32
        CType(GridColumnHeadersBarItem2, DevExpress.XtraBars.BarItem).Name = "GridColumnHeadersBarItem2"
        CType(ChartRotateBarItem2, DevExpress.XtraBars.BarItem).Id = 37
        CType(ChartRotateBarItem2, DevExpress.XtraBars.BarItem).Name = "ChartRotateBarItem2"
        CType(ChartShowLegendBarItem2, DevExpress.XtraBars.BarItem).Id = 38
        CType(ChartShowLegendBarItem2, DevExpress.XtraBars.BarItem).Name = "ChartShowLegendBarItem2"
        CType(ChartYAxisSettingsBarItem2, DevExpress.XtraBars.BarItem).Id = 39
        CType(ChartYAxisSettingsBarItem2, DevExpress.XtraBars.BarItem).Name = "ChartYAxisSettingsBarItem2"
        GalleryItemGroup41.Caption = "Bar"
        CType(ChartSeriesTypeGalleryItem27, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Bar"
        CType(ChartSeriesTypeGalleryItem27, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem23.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem27.SeriesTypeCaption = "Bar"
        CType(ChartSeriesTypeGalleryItem28, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Stacked Bar"
        CType(ChartSeriesTypeGalleryItem28, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem24.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem28.SeriesTypeCaption = "Stacked Bar"
        CType(ChartSeriesTypeGalleryItem29, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Full-Stacked Bar"
        CType(ChartSeriesTypeGalleryItem29, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem25.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem29.SeriesTypeCaption = "Full-Stacked Bar"
        GalleryItemGroup41.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem27, ChartSeriesTypeGalleryItem28, ChartSeriesTypeGalleryItem29})
        GalleryItemGroup42.Caption = "Point / Line"
        CType(ChartSeriesTypeGalleryItem30, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Point"
        CType(ChartSeriesTypeGalleryItem30, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem26.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem30.SeriesTypeCaption = "Point"
        CType(ChartSeriesTypeGalleryItem31, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Line"
        CType(ChartSeriesTypeGalleryItem31, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem27.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem31.SeriesTypeCaption = "Line"
        CType(ChartSeriesTypeGalleryItem32, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Stacked Line"
        CType(ChartSeriesTypeGalleryItem32, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem28.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem32.SeriesTypeCaption = "Stacked Line"
        CType(ChartSeriesTypeGalleryItem33, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Full-Stacked Line"
        CType(ChartSeriesTypeGalleryItem33, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem29.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem33.SeriesTypeCaption = "Full-Stacked Line"
        CType(ChartSeriesTypeGalleryItem34, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Step Line"
        CType(ChartSeriesTypeGalleryItem34, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem30.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem34.SeriesTypeCaption = "Step Line"
        CType(ChartSeriesTypeGalleryItem35, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Spline"
        CType(ChartSeriesTypeGalleryItem35, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem31.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem35.SeriesTypeCaption = "Spline"
        GalleryItemGroup42.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem30, ChartSeriesTypeGalleryItem31, ChartSeriesTypeGalleryItem32, ChartSeriesTypeGalleryItem33, ChartSeriesTypeGalleryItem34, ChartSeriesTypeGalleryItem35})
        GalleryItemGroup43.Caption = "Area"
        CType(ChartSeriesTypeGalleryItem36, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Area"
        CType(ChartSeriesTypeGalleryItem36, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem32.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem36.SeriesTypeCaption = "Area"
        CType(ChartSeriesTypeGalleryItem37, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Stacked Area"
        CType(ChartSeriesTypeGalleryItem37, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem33.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem37.SeriesTypeCaption = "Stacked Area"
        CType(ChartSeriesTypeGalleryItem38, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Full-Stacked Area"
        CType(ChartSeriesTypeGalleryItem38, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem34.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem38.SeriesTypeCaption = "Full-Stacked Area"
        CType(ChartSeriesTypeGalleryItem39, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Step Area"
        CType(ChartSeriesTypeGalleryItem39, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem35.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem39.SeriesTypeCaption = "Step Area"
        CType(ChartSeriesTypeGalleryItem40, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Spline Area"
        CType(ChartSeriesTypeGalleryItem40, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem36.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem40.SeriesTypeCaption = "Spline Area"
        CType(ChartSeriesTypeGalleryItem41, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Stacked Spline Area"
        CType(ChartSeriesTypeGalleryItem41, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem37.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem41.SeriesTypeCaption = "Stacked Spline Area"
        CType(ChartSeriesTypeGalleryItem42, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Full-Stacked Spline Area"
        CType(ChartSeriesTypeGalleryItem42, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem38.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem42.SeriesTypeCaption = "Full-Stacked Spline Area"
        GalleryItemGroup43.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem36, ChartSeriesTypeGalleryItem37, ChartSeriesTypeGalleryItem38, ChartSeriesTypeGalleryItem39, ChartSeriesTypeGalleryItem40, ChartSeriesTypeGalleryItem41, ChartSeriesTypeGalleryItem42})
        GalleryItemGroup44.Caption = "Range"
        CType(ChartSeriesTypeGalleryItem43, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Range Bar Side-by-Side"
        CType(ChartSeriesTypeGalleryItem43, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem39.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem43.SeriesTypeCaption = "Range Bar Side-by-Side"
        CType(ChartSeriesTypeGalleryItem44, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Range Area"
        CType(ChartSeriesTypeGalleryItem44, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem40.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem44.SeriesTypeCaption = "Range Area"
        GalleryItemGroup44.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem43, ChartSeriesTypeGalleryItem44})
        GalleryItemGroup45.Caption = "Bubble"
        CType(ChartSeriesTypeGalleryItem45, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Bubble"
        CType(ChartSeriesTypeGalleryItem45, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem41.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem45.SeriesTypeCaption = "Bubble"
        GalleryItemGroup45.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem45})
        GalleryItemGroup46.Caption = "Financial"
        CType(ChartSeriesTypeGalleryItem46, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "High-Low-Close"
        CType(ChartSeriesTypeGalleryItem46, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem42.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem46.SeriesTypeCaption = "High-Low-Close"
        CType(ChartSeriesTypeGalleryItem47, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Open-High-Low-Close (Candle Stick)"
        CType(ChartSeriesTypeGalleryItem47, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem43.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem47.SeriesTypeCaption = "Open-High-Low-Close (Candle Stick)"
        CType(ChartSeriesTypeGalleryItem48, DevExpress.XtraBars.Ribbon.GalleryItem).Hint = "Open-High-Low-Close (Stock)"
        CType(ChartSeriesTypeGalleryItem48, DevExpress.XtraBars.Ribbon.GalleryItem).Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem44.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem48.SeriesTypeCaption = "Open-High-Low-Close (Stock)"
        GalleryItemGroup46.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem46, ChartSeriesTypeGalleryItem47, ChartSeriesTypeGalleryItem48})
        CType(GalleryChartSeriesTypeItem2, DevExpress.XtraBars.RibbonGalleryBarItem).Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {GalleryItemGroup41, GalleryItemGroup42, GalleryItemGroup43, GalleryItemGroup44, GalleryItemGroup45, GalleryItemGroup46})
        CType(GalleryChartSeriesTypeItem2, DevExpress.XtraBars.RibbonGalleryBarItem).Gallery.ImageSize = New System.Drawing.Size(32, 32)
        CType(GalleryChartSeriesTypeItem2, DevExpress.XtraBars.RibbonGalleryBarItem).Gallery.RowCount = 8
        CType(GalleryChartSeriesTypeItem2, DevExpress.XtraBars.BarItem).Id = 40
        CType(GalleryChartSeriesTypeItem2, DevExpress.XtraBars.BarItem).Name = "GalleryChartSeriesTypeItem2"
        CType(PieLabelsDataLabelsBarItem2, DevExpress.XtraBars.BarItem).Id = 49
        CType(PieLabelsDataLabelsBarItem2, DevExpress.XtraBars.BarLinkContainerItem).LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(PieLabelsDataLabelsNoneBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsDataLabelArgumentBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsDataLabelsValueBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsDataLabelsArgumentAndValueBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsDataLabelsPercentBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsDataLabelsValueAndPercentBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsDataLabelsArgumentAndPercentBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsDataLabelsArgumentValueAndPercentBarItem2)})
        CType(PieLabelsDataLabelsBarItem2, DevExpress.XtraBars.BarItem).Name = "PieLabelsDataLabelsBarItem2"
        CType(PieLabelsDataLabelsBarItem2, DevExpress.XtraBars.BarItem).PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        CType(PieLabelsDataLabelsNoneBarItem2, DevExpress.XtraBars.BarItem).Id = 50
        CType(PieLabelsDataLabelsNoneBarItem2, DevExpress.XtraBars.BarItem).Name = "PieLabelsDataLabelsNoneBarItem2"
        CType(PieLabelsDataLabelArgumentBarItem2, DevExpress.XtraBars.BarItem).Id = 51
        CType(PieLabelsDataLabelArgumentBarItem2, DevExpress.XtraBars.BarItem).Name = "PieLabelsDataLabelArgumentBarItem2"
        CType(PieLabelsDataLabelsValueBarItem2, DevExpress.XtraBars.BarItem).Id = 52
        CType(PieLabelsDataLabelsValueBarItem2, DevExpress.XtraBars.BarItem).Name = "PieLabelsDataLabelsValueBarItem2"
        CType(PieLabelsDataLabelsArgumentAndValueBarItem2, DevExpress.XtraBars.BarItem).Id = 53
        CType(PieLabelsDataLabelsArgumentAndValueBarItem2, DevExpress.XtraBars.BarItem).Name = "PieLabelsDataLabelsArgumentAndValueBarItem2"
        CType(PieLabelsDataLabelsPercentBarItem2, DevExpress.XtraBars.BarItem).Id = 54
        CType(PieLabelsDataLabelsPercentBarItem2, DevExpress.XtraBars.BarItem).Name = "PieLabelsDataLabelsPercentBarItem2"
        CType(PieLabelsDataLabelsValueAndPercentBarItem2, DevExpress.XtraBars.BarItem).Id = 55
        CType(PieLabelsDataLabelsValueAndPercentBarItem2, DevExpress.XtraBars.BarItem).Name = "PieLabelsDataLabelsValueAndPercentBarItem2"
        CType(PieLabelsDataLabelsArgumentAndPercentBarItem2, DevExpress.XtraBars.BarItem).Id = 56
        CType(PieLabelsDataLabelsArgumentAndPercentBarItem2, DevExpress.XtraBars.BarItem).Name = "PieLabelsDataLabelsArgumentAndPercentBarItem2"
        CType(PieLabelsDataLabelsArgumentValueAndPercentBarItem2, DevExpress.XtraBars.BarItem).Id = 57
        CType(PieLabelsDataLabelsArgumentValueAndPercentBarItem2, DevExpress.XtraBars.BarItem).Name = "PieLabelsDataLabelsArgumentValueAndPercentBarItem2"
        CType(PieTooltipsBarItem2, DevExpress.XtraBars.BarItem).Id = 58
        CType(PieTooltipsBarItem2, DevExpress.XtraBars.BarLinkContainerItem).LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(PieLabelsTooltipsNoneBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsTooltipsArgumentBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsTooltipsValueBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsTooltipsArgumentAndValueBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsTooltipsPercentBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsTooltipsValueAndPercentBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsTooltipsArgumentAndPercentBarItem2), New DevExpress.XtraBars.LinkPersistInfo(PieLabelsTooltipsArgumentValueAndPercentBarItem2)})
        CType(PieTooltipsBarItem2, DevExpress.XtraBars.BarItem).Name = "PieTooltipsBarItem2"
        CType(PieTooltipsBarItem2, DevExpress.XtraBars.BarItem).PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        CType(PieLabelsTooltipsNoneBarItem2, DevExpress.XtraBars.BarItem).Id = 59
        CType(PieLabelsTooltipsNoneBarItem2, DevExpress.XtraBars.BarItem).Name = "PieLabelsTooltipsNoneBarItem2"
    End Sub

End Class
