Partial Class Form1
    Inherits System.Windows.Forms.Form


    'REQUIRED BY THE WINDOWS FORM DESIGNER
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()

        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Dim GalleryItemGroup1 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem1 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem2 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem3 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup2 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem4 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem5 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem6 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem7 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem8 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem9 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup3 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem10 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem11 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem12 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem13 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem14 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem15 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem16 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup4 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem17 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem18 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup5 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem19 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup6 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem20 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem21 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem22 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        '
        'CardsToolsRibbonPageCategory1
        '
        CType(Me.CardsToolsRibbonPageCategory1, DevExpress.XtraBars.Commands.Ribbon.ControlCommandBasedRibbonPageCategory(Of DevExpress.DashboardWin.DashboardDesigner, DevExpress.DashboardWin.Commands.DashboardCommandId)).Control = Me.DashboardDesigner1
        Me.CardsToolsRibbonPageCategory1.Name = "CardsToolsRibbonPageCategory1"
        Me.CardsToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage6, Me.LayoutAndStyleRibbonPage3})
        Me.CardsToolsRibbonPageCategory1.Visible = False
        '
        'FilteringRibbonPageGroup7
        '
        Me.FilteringRibbonPageGroup7.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup7.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup7.Name = "FilteringRibbonPageGroup7"
        '
        'DataRibbonPage7
        '
        Me.DataRibbonPage7.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup7, Me.MasterFilterRibbonPageGroup7})
        Me.DataRibbonPage7.Name = "DataRibbonPage7"
        Me.DataRibbonPage7.Visible = False
        '
        'RangeFilterToolsRibbonPageCategory1
        '
        CType(Me.RangeFilterToolsRibbonPageCategory1, DevExpress.XtraBars.Commands.Ribbon.ControlCommandBasedRibbonPageCategory(Of DevExpress.DashboardWin.DashboardDesigner, DevExpress.DashboardWin.Commands.DashboardCommandId)).Control = Me.DashboardDesigner1
        Me.RangeFilterToolsRibbonPageCategory1.Name = "RangeFilterToolsRibbonPageCategory1"
        Me.RangeFilterToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage7, Me.RangeFilterStyleRibbonPage1})
        Me.RangeFilterToolsRibbonPageCategory1.Visible = False
        '
        'MasterFilterRibbonPageGroup1
        '
        Me.MasterFilterRibbonPageGroup1.ItemLinks.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.MasterFilterRibbonPageGroup1.Name = "MasterFilterRibbonPageGroup1"
        '
        'IgnoreMasterFiltersBarItem1
        '
        Me.IgnoreMasterFiltersBarItem1.Id = 25
        Me.IgnoreMasterFiltersBarItem1.Name = "IgnoreMasterFiltersBarItem1"
        '
        'MasterFilterRibbonPageGroup2
        '
        Me.MasterFilterRibbonPageGroup2.ItemLinks.Add(Me.MasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup2.ItemLinks.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.MasterFilterRibbonPageGroup2.ItemLinks.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.MasterFilterRibbonPageGroup2.Name = "MasterFilterRibbonPageGroup2"
        '
        'MasterFilterBarItem1
        '
        Me.MasterFilterBarItem1.Id = 26
        Me.MasterFilterBarItem1.Name = "MasterFilterBarItem1"
        '
        'CrossDataSourceFilteringBarItem1
        '
        Me.CrossDataSourceFilteringBarItem1.Id = 27
        Me.CrossDataSourceFilteringBarItem1.Name = "CrossDataSourceFilteringBarItem1"
        '
        'MasterFilterRibbonPageGroup3
        '
        Me.MasterFilterRibbonPageGroup3.ItemLinks.Add(Me.FilterByChartSeriesBarItem1)
        Me.MasterFilterRibbonPageGroup3.ItemLinks.Add(Me.FilterByChartArgumentsBarItem1)
        Me.MasterFilterRibbonPageGroup3.ItemLinks.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.MasterFilterRibbonPageGroup3.ItemLinks.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.MasterFilterRibbonPageGroup3.Name = "MasterFilterRibbonPageGroup3"
        '
        'FilterByChartSeriesBarItem1
        '
        Me.FilterByChartSeriesBarItem1.Id = 28
        Me.FilterByChartSeriesBarItem1.Name = "FilterByChartSeriesBarItem1"
        '
        'FilterByChartArgumentsBarItem1
        '
        Me.FilterByChartArgumentsBarItem1.Id = 29
        Me.FilterByChartArgumentsBarItem1.Name = "FilterByChartArgumentsBarItem1"
        '
        'MasterFilterRibbonPageGroup4
        '
        Me.MasterFilterRibbonPageGroup4.ItemLinks.Add(Me.FilterByPieSeriesBarItem1)
        Me.MasterFilterRibbonPageGroup4.ItemLinks.Add(Me.FilterByPieArgumentsBarItem1)
        Me.MasterFilterRibbonPageGroup4.ItemLinks.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.MasterFilterRibbonPageGroup4.ItemLinks.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.MasterFilterRibbonPageGroup4.Name = "MasterFilterRibbonPageGroup4"
        '
        'FilterByPieSeriesBarItem1
        '
        Me.FilterByPieSeriesBarItem1.Id = 30
        Me.FilterByPieSeriesBarItem1.Name = "FilterByPieSeriesBarItem1"
        '
        'FilterByPieArgumentsBarItem1
        '
        Me.FilterByPieArgumentsBarItem1.Id = 31
        Me.FilterByPieArgumentsBarItem1.Name = "FilterByPieArgumentsBarItem1"
        '
        'MasterFilterRibbonPageGroup5
        '
        Me.MasterFilterRibbonPageGroup5.ItemLinks.Add(Me.MasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup5.ItemLinks.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.MasterFilterRibbonPageGroup5.ItemLinks.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.MasterFilterRibbonPageGroup5.Name = "MasterFilterRibbonPageGroup5"
        '
        'MasterFilterRibbonPageGroup6
        '
        Me.MasterFilterRibbonPageGroup6.ItemLinks.Add(Me.MasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup6.ItemLinks.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.MasterFilterRibbonPageGroup6.ItemLinks.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.MasterFilterRibbonPageGroup6.Name = "MasterFilterRibbonPageGroup6"
        '
        'MasterFilterRibbonPageGroup7
        '
        Me.MasterFilterRibbonPageGroup7.ItemLinks.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.MasterFilterRibbonPageGroup7.Name = "MasterFilterRibbonPageGroup7"
        '
        'DrillDownRibbonPageGroup1
        '
        Me.DrillDownRibbonPageGroup1.ItemLinks.Add(Me.DrillDownBarItem1)
        Me.DrillDownRibbonPageGroup1.Name = "DrillDownRibbonPageGroup1"
        '
        'DrillDownBarItem1
        '
        Me.DrillDownBarItem1.Id = 32
        Me.DrillDownBarItem1.Name = "DrillDownBarItem1"
        '
        'DrillDownRibbonPageGroup2
        '
        Me.DrillDownRibbonPageGroup2.ItemLinks.Add(Me.DrillDownOnChartSeriesBarItem1)
        Me.DrillDownRibbonPageGroup2.ItemLinks.Add(Me.DrillDownOnChartArgumentsBarItem1)
        Me.DrillDownRibbonPageGroup2.Name = "DrillDownRibbonPageGroup2"
        '
        'DrillDownOnChartSeriesBarItem1
        '
        Me.DrillDownOnChartSeriesBarItem1.Id = 33
        Me.DrillDownOnChartSeriesBarItem1.Name = "DrillDownOnChartSeriesBarItem1"
        '
        'DrillDownOnChartArgumentsBarItem1
        '
        Me.DrillDownOnChartArgumentsBarItem1.Id = 34
        Me.DrillDownOnChartArgumentsBarItem1.Name = "DrillDownOnChartArgumentsBarItem1"
        '
        'DrillDownRibbonPageGroup3
        '
        Me.DrillDownRibbonPageGroup3.ItemLinks.Add(Me.DrillDownOnPieSeriesBarItem1)
        Me.DrillDownRibbonPageGroup3.ItemLinks.Add(Me.DrillDownOnPieArgumentsBarItem1)
        Me.DrillDownRibbonPageGroup3.Name = "DrillDownRibbonPageGroup3"
        '
        'DrillDownOnPieSeriesBarItem1
        '
        Me.DrillDownOnPieSeriesBarItem1.Id = 35
        Me.DrillDownOnPieSeriesBarItem1.Name = "DrillDownOnPieSeriesBarItem1"
        '
        'DrillDownOnPieArgumentsBarItem1
        '
        Me.DrillDownOnPieArgumentsBarItem1.Id = 36
        Me.DrillDownOnPieArgumentsBarItem1.Name = "DrillDownOnPieArgumentsBarItem1"
        '
        'DrillDownRibbonPageGroup4
        '
        Me.DrillDownRibbonPageGroup4.ItemLinks.Add(Me.DrillDownBarItem1)
        Me.DrillDownRibbonPageGroup4.Name = "DrillDownRibbonPageGroup4"
        '
        'DrillDownRibbonPageGroup5
        '
        Me.DrillDownRibbonPageGroup5.ItemLinks.Add(Me.DrillDownBarItem1)
        Me.DrillDownRibbonPageGroup5.Name = "DrillDownRibbonPageGroup5"
        '
        'ContentArrangementRibbonPageGroup1
        '
        Me.ContentArrangementRibbonPageGroup1.ItemLinks.Add(Me.ContentAutoArrangeBarItem1)
        Me.ContentArrangementRibbonPageGroup1.ItemLinks.Add(Me.ContentArrangeInColumnsBarItem1)
        Me.ContentArrangementRibbonPageGroup1.ItemLinks.Add(Me.ContentArrangeInRowsBarItem1)
        Me.ContentArrangementRibbonPageGroup1.ItemLinks.Add(Me.ContentArrangementCountBarItem1)
        Me.ContentArrangementRibbonPageGroup1.Name = "ContentArrangementRibbonPageGroup1"
        '
        'LayoutAndStyleRibbonPage1
        '
        Me.LayoutAndStyleRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.ContentArrangementRibbonPageGroup1, Me.PieLabelsRibbonPageGroup1, Me.PieStyleRibbonPageGroup1})
        Me.LayoutAndStyleRibbonPage1.Name = "LayoutAndStyleRibbonPage1"
        Me.LayoutAndStyleRibbonPage1.Visible = False
        '
        'ContentAutoArrangeBarItem1
        '
        Me.ContentAutoArrangeBarItem1.Id = 37
        Me.ContentAutoArrangeBarItem1.Name = "ContentAutoArrangeBarItem1"
        '
        'ContentArrangeInColumnsBarItem1
        '
        Me.ContentArrangeInColumnsBarItem1.Id = 38
        Me.ContentArrangeInColumnsBarItem1.Name = "ContentArrangeInColumnsBarItem1"
        '
        'ContentArrangeInRowsBarItem1
        '
        Me.ContentArrangeInRowsBarItem1.Id = 39
        Me.ContentArrangeInRowsBarItem1.Name = "ContentArrangeInRowsBarItem1"
        '
        'ContentArrangementCountBarItem1
        '
        Me.ContentArrangementCountBarItem1.Edit = Me.RepositoryItemSpinEdit1
        Me.ContentArrangementCountBarItem1.Id = 40
        Me.ContentArrangementCountBarItem1.Name = "ContentArrangementCountBarItem1"
        '
        'RepositoryItemSpinEdit1
        '
        Me.RepositoryItemSpinEdit1.AutoHeight = False
        Me.RepositoryItemSpinEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.RepositoryItemSpinEdit1.IsFloatValue = False
        Me.RepositoryItemSpinEdit1.Mask.EditMask = "N00"
        Me.RepositoryItemSpinEdit1.MaxValue = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.RepositoryItemSpinEdit1.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.RepositoryItemSpinEdit1.Name = "RepositoryItemSpinEdit1"
        '
        'ContentArrangementRibbonPageGroup2
        '
        Me.ContentArrangementRibbonPageGroup2.ItemLinks.Add(Me.ContentAutoArrangeBarItem1)
        Me.ContentArrangementRibbonPageGroup2.ItemLinks.Add(Me.ContentArrangeInColumnsBarItem1)
        Me.ContentArrangementRibbonPageGroup2.ItemLinks.Add(Me.ContentArrangeInRowsBarItem1)
        Me.ContentArrangementRibbonPageGroup2.ItemLinks.Add(Me.ContentArrangementCountBarItem1)
        Me.ContentArrangementRibbonPageGroup2.Name = "ContentArrangementRibbonPageGroup2"
        '
        'LayoutAndStyleRibbonPage2
        '
        Me.LayoutAndStyleRibbonPage2.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.ContentArrangementRibbonPageGroup2, Me.GaugeStyleRibbonPageGroup1})
        Me.LayoutAndStyleRibbonPage2.Name = "LayoutAndStyleRibbonPage2"
        Me.LayoutAndStyleRibbonPage2.Visible = False
        '
        'ContentArrangementRibbonPageGroup3
        '
        Me.ContentArrangementRibbonPageGroup3.ItemLinks.Add(Me.ContentAutoArrangeBarItem1)
        Me.ContentArrangementRibbonPageGroup3.ItemLinks.Add(Me.ContentArrangeInColumnsBarItem1)
        Me.ContentArrangementRibbonPageGroup3.ItemLinks.Add(Me.ContentArrangeInRowsBarItem1)
        Me.ContentArrangementRibbonPageGroup3.ItemLinks.Add(Me.ContentArrangementCountBarItem1)
        Me.ContentArrangementRibbonPageGroup3.Name = "ContentArrangementRibbonPageGroup3"
        '
        'LayoutAndStyleRibbonPage3
        '
        Me.LayoutAndStyleRibbonPage3.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.ContentArrangementRibbonPageGroup3})
        Me.LayoutAndStyleRibbonPage3.Name = "LayoutAndStyleRibbonPage3"
        Me.LayoutAndStyleRibbonPage3.Visible = False
        '
        'GridCellsRibbonPageGroup1
        '
        Me.GridCellsRibbonPageGroup1.ItemLinks.Add(Me.GridHorizontalLinesBarItem1)
        Me.GridCellsRibbonPageGroup1.ItemLinks.Add(Me.GridVerticalLinesBarItem1)
        Me.GridCellsRibbonPageGroup1.ItemLinks.Add(Me.GridMergeCellsBarItem1)
        Me.GridCellsRibbonPageGroup1.ItemLinks.Add(Me.GridBandedRowsBarItem1)
        Me.GridCellsRibbonPageGroup1.ItemLinks.Add(Me.GridColumnHeadersBarItem1)
        Me.GridCellsRibbonPageGroup1.Name = "GridCellsRibbonPageGroup1"
        '
        'LayoutAndStyleRibbonPage4
        '
        Me.LayoutAndStyleRibbonPage4.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.GridCellsRibbonPageGroup1})
        Me.LayoutAndStyleRibbonPage4.Name = "LayoutAndStyleRibbonPage4"
        Me.LayoutAndStyleRibbonPage4.Visible = False
        '
        'GridHorizontalLinesBarItem1
        '
        Me.GridHorizontalLinesBarItem1.Id = 41
        Me.GridHorizontalLinesBarItem1.Name = "GridHorizontalLinesBarItem1"
        '
        'GridVerticalLinesBarItem1
        '
        Me.GridVerticalLinesBarItem1.Id = 42
        Me.GridVerticalLinesBarItem1.Name = "GridVerticalLinesBarItem1"
        '
        'GridMergeCellsBarItem1
        '
        Me.GridMergeCellsBarItem1.Id = 43
        Me.GridMergeCellsBarItem1.Name = "GridMergeCellsBarItem1"
        '
        'GridBandedRowsBarItem1
        '
        Me.GridBandedRowsBarItem1.Id = 44
        Me.GridBandedRowsBarItem1.Name = "GridBandedRowsBarItem1"
        '
        'GridColumnHeadersBarItem1
        '
        Me.GridColumnHeadersBarItem1.Id = 45
        Me.GridColumnHeadersBarItem1.Name = "GridColumnHeadersBarItem1"
        '
        'ChartLayoutPageGroup1
        '
        Me.ChartLayoutPageGroup1.ItemLinks.Add(Me.ChartRotateBarItem1)
        Me.ChartLayoutPageGroup1.ItemLinks.Add(Me.ChartShowLegendBarItem1)
        Me.ChartLayoutPageGroup1.ItemLinks.Add(Me.ChartYAxisSettingsBarItem1)
        Me.ChartLayoutPageGroup1.Name = "ChartLayoutPageGroup1"
        '
        'ChartLayoutAndStyleRibbonPage1
        '
        Me.ChartLayoutAndStyleRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.ChartLayoutPageGroup1, Me.ChartStylePageGroup1})
        Me.ChartLayoutAndStyleRibbonPage1.Name = "ChartLayoutAndStyleRibbonPage1"
        Me.ChartLayoutAndStyleRibbonPage1.Visible = False
        '
        'ChartRotateBarItem1
        '
        Me.ChartRotateBarItem1.Id = 46
        Me.ChartRotateBarItem1.Name = "ChartRotateBarItem1"
        '
        'ChartShowLegendBarItem1
        '
        Me.ChartShowLegendBarItem1.Id = 47
        Me.ChartShowLegendBarItem1.Name = "ChartShowLegendBarItem1"
        '
        'ChartYAxisSettingsBarItem1
        '
        Me.ChartYAxisSettingsBarItem1.Id = 48
        Me.ChartYAxisSettingsBarItem1.Name = "ChartYAxisSettingsBarItem1"
        '
        'ChartStylePageGroup1
        '
        Me.ChartStylePageGroup1.ItemLinks.Add(Me.GalleryChartSeriesTypeItem1)
        Me.ChartStylePageGroup1.Name = "ChartStylePageGroup1"
        '
        'GalleryItemGroup1
        '
        GalleryItemGroup1.Caption = "Bar"
        '
        'ChartSeriesTypeGalleryItem1
        '
        ChartSeriesTypeGalleryItem1.Hint = "Bar"
        ChartSeriesTypeGalleryItem1.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem1.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem1.SeriesTypeCaption = "Bar"
        '
        'ChartSeriesTypeGalleryItem2
        '
        ChartSeriesTypeGalleryItem2.Hint = "Stacked Bar"
        ChartSeriesTypeGalleryItem2.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem2.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem2.SeriesTypeCaption = "Stacked Bar"
        '
        'ChartSeriesTypeGalleryItem3
        '
        ChartSeriesTypeGalleryItem3.Hint = "Full-Stacked Bar"
        ChartSeriesTypeGalleryItem3.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem3.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem3.SeriesTypeCaption = "Full-Stacked Bar"
        GalleryItemGroup1.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem1, ChartSeriesTypeGalleryItem2, ChartSeriesTypeGalleryItem3})
        '
        'GalleryItemGroup2
        '
        GalleryItemGroup2.Caption = "Point / Line"
        '
        'ChartSeriesTypeGalleryItem4
        '
        ChartSeriesTypeGalleryItem4.Hint = "Point"
        ChartSeriesTypeGalleryItem4.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem4.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem4.SeriesTypeCaption = "Point"
        '
        'ChartSeriesTypeGalleryItem5
        '
        ChartSeriesTypeGalleryItem5.Hint = "Line"
        ChartSeriesTypeGalleryItem5.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem5.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem5.SeriesTypeCaption = "Line"
        '
        'ChartSeriesTypeGalleryItem6
        '
        ChartSeriesTypeGalleryItem6.Hint = "Stacked Line"
        ChartSeriesTypeGalleryItem6.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem6.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem6.SeriesTypeCaption = "Stacked Line"
        '
        'ChartSeriesTypeGalleryItem7
        '
        ChartSeriesTypeGalleryItem7.Hint = "Full-Stacked Line"
        ChartSeriesTypeGalleryItem7.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem7.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem7.SeriesTypeCaption = "Full-Stacked Line"
        '
        'ChartSeriesTypeGalleryItem8
        '
        ChartSeriesTypeGalleryItem8.Hint = "Step Line"
        ChartSeriesTypeGalleryItem8.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem8.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem8.SeriesTypeCaption = "Step Line"
        '
        'ChartSeriesTypeGalleryItem9
        '
        ChartSeriesTypeGalleryItem9.Hint = "Spline"
        ChartSeriesTypeGalleryItem9.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem9.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem9.SeriesTypeCaption = "Spline"
        GalleryItemGroup2.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem4, ChartSeriesTypeGalleryItem5, ChartSeriesTypeGalleryItem6, ChartSeriesTypeGalleryItem7, ChartSeriesTypeGalleryItem8, ChartSeriesTypeGalleryItem9})
        '
        'GalleryItemGroup3
        '
        GalleryItemGroup3.Caption = "Area"
        '
        'ChartSeriesTypeGalleryItem10
        '
        ChartSeriesTypeGalleryItem10.Hint = "Area"
        ChartSeriesTypeGalleryItem10.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem10.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem10.SeriesTypeCaption = "Area"
        '
        'ChartSeriesTypeGalleryItem11
        '
        ChartSeriesTypeGalleryItem11.Hint = "Stacked Area"
        ChartSeriesTypeGalleryItem11.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem11.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem11.SeriesTypeCaption = "Stacked Area"
        '
        'ChartSeriesTypeGalleryItem12
        '
        ChartSeriesTypeGalleryItem12.Hint = "Full-Stacked Area"
        ChartSeriesTypeGalleryItem12.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem12.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem12.SeriesTypeCaption = "Full-Stacked Area"
        '
        'ChartSeriesTypeGalleryItem13
        '
        ChartSeriesTypeGalleryItem13.Hint = "Step Area"
        ChartSeriesTypeGalleryItem13.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem13.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem13.SeriesTypeCaption = "Step Area"
        '
        'ChartSeriesTypeGalleryItem14
        '
        ChartSeriesTypeGalleryItem14.Hint = "Spline Area"
        ChartSeriesTypeGalleryItem14.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem14.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem14.SeriesTypeCaption = "Spline Area"
        '
        'ChartSeriesTypeGalleryItem15
        '
        ChartSeriesTypeGalleryItem15.Hint = "Stacked Spline Area"
        ChartSeriesTypeGalleryItem15.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem15.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem15.SeriesTypeCaption = "Stacked Spline Area"
        '
        'ChartSeriesTypeGalleryItem16
        '
        ChartSeriesTypeGalleryItem16.Hint = "Full-Stacked Spline Area"
        ChartSeriesTypeGalleryItem16.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem16.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem16.SeriesTypeCaption = "Full-Stacked Spline Area"
        GalleryItemGroup3.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem10, ChartSeriesTypeGalleryItem11, ChartSeriesTypeGalleryItem12, ChartSeriesTypeGalleryItem13, ChartSeriesTypeGalleryItem14, ChartSeriesTypeGalleryItem15, ChartSeriesTypeGalleryItem16})
        '
        'GalleryItemGroup4
        '
        GalleryItemGroup4.Caption = "Range"
        '
        'ChartSeriesTypeGalleryItem17
        '
        ChartSeriesTypeGalleryItem17.Hint = "Range Bar Side-by-Side"
        ChartSeriesTypeGalleryItem17.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem17.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem17.SeriesTypeCaption = "Range Bar Side-by-Side"
        '
        'ChartSeriesTypeGalleryItem18
        '
        ChartSeriesTypeGalleryItem18.Hint = "Range Area"
        ChartSeriesTypeGalleryItem18.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem18.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem18.SeriesTypeCaption = "Range Area"
        GalleryItemGroup4.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem17, ChartSeriesTypeGalleryItem18})
        '
        'GalleryItemGroup5
        '
        GalleryItemGroup5.Caption = "Bubble"
        '
        'ChartSeriesTypeGalleryItem19
        '
        ChartSeriesTypeGalleryItem19.Hint = "Bubble"
        ChartSeriesTypeGalleryItem19.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem19.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem19.SeriesTypeCaption = "Bubble"
        GalleryItemGroup5.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem19})
        '
        'GalleryItemGroup6
        '
        GalleryItemGroup6.Caption = "Financial"
        '
        'ChartSeriesTypeGalleryItem20
        '
        ChartSeriesTypeGalleryItem20.Hint = "High-Low-Close"
        ChartSeriesTypeGalleryItem20.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem20.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem20.SeriesTypeCaption = "High-Low-Close"
        '
        'ChartSeriesTypeGalleryItem21
        '
        ChartSeriesTypeGalleryItem21.Hint = "Open-High-Low-Close (Candle Stick)"
        ChartSeriesTypeGalleryItem21.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem21.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem21.SeriesTypeCaption = "Open-High-Low-Close (Candle Stick)"
        '
        'ChartSeriesTypeGalleryItem22
        '
        ChartSeriesTypeGalleryItem22.Hint = "Open-High-Low-Close (Stock)"
        ChartSeriesTypeGalleryItem22.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem22.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem22.SeriesTypeCaption = "Open-High-Low-Close (Stock)"
        GalleryItemGroup6.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem20, ChartSeriesTypeGalleryItem21, ChartSeriesTypeGalleryItem22})
        '
        'GalleryChartSeriesTypeItem1
        '
        Me.GalleryChartSeriesTypeItem1.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {GalleryItemGroup1, GalleryItemGroup2, GalleryItemGroup3, GalleryItemGroup4, GalleryItemGroup5, GalleryItemGroup6})
        Me.GalleryChartSeriesTypeItem1.Gallery.ImageSize = New System.Drawing.Size(32, 32)
        Me.GalleryChartSeriesTypeItem1.Gallery.RowCount = 8
        Me.GalleryChartSeriesTypeItem1.Id = 49
        Me.GalleryChartSeriesTypeItem1.Name = "GalleryChartSeriesTypeItem1"
        '
        'PieLabelsRibbonPageGroup1
        '
        Me.PieLabelsRibbonPageGroup1.ItemLinks.Add(Me.PieLabelsDataLabelsBarItem1)
        Me.PieLabelsRibbonPageGroup1.ItemLinks.Add(Me.PieTooltipsBarItem1)
        Me.PieLabelsRibbonPageGroup1.Name = "PieLabelsRibbonPageGroup1"
        '
        'PieLabelsDataLabelsBarItem1
        '
        Me.PieLabelsDataLabelsBarItem1.Id = 50
        Me.PieLabelsDataLabelsBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsNoneBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelArgumentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsValueBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsArgumentAndValueBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsPercentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsValueAndPercentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsArgumentAndPercentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem1)})
        Me.PieLabelsDataLabelsBarItem1.Name = "PieLabelsDataLabelsBarItem1"
        Me.PieLabelsDataLabelsBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        '
        'PieLabelsDataLabelsNoneBarItem1
        '
        Me.PieLabelsDataLabelsNoneBarItem1.Id = 51
        Me.PieLabelsDataLabelsNoneBarItem1.Name = "PieLabelsDataLabelsNoneBarItem1"
        '
        'PieLabelsDataLabelArgumentBarItem1
        '
        Me.PieLabelsDataLabelArgumentBarItem1.Id = 52
        Me.PieLabelsDataLabelArgumentBarItem1.Name = "PieLabelsDataLabelArgumentBarItem1"
        '
        'PieLabelsDataLabelsValueBarItem1
        '
        Me.PieLabelsDataLabelsValueBarItem1.Id = 53
        Me.PieLabelsDataLabelsValueBarItem1.Name = "PieLabelsDataLabelsValueBarItem1"
        '
        'PieLabelsDataLabelsArgumentAndValueBarItem1
        '
        Me.PieLabelsDataLabelsArgumentAndValueBarItem1.Id = 54
        Me.PieLabelsDataLabelsArgumentAndValueBarItem1.Name = "PieLabelsDataLabelsArgumentAndValueBarItem1"
        '
        'PieLabelsDataLabelsPercentBarItem1
        '
        Me.PieLabelsDataLabelsPercentBarItem1.Id = 55
        Me.PieLabelsDataLabelsPercentBarItem1.Name = "PieLabelsDataLabelsPercentBarItem1"
        '
        'PieLabelsDataLabelsValueAndPercentBarItem1
        '
        Me.PieLabelsDataLabelsValueAndPercentBarItem1.Id = 56
        Me.PieLabelsDataLabelsValueAndPercentBarItem1.Name = "PieLabelsDataLabelsValueAndPercentBarItem1"
        '
        'PieLabelsDataLabelsArgumentAndPercentBarItem1
        '
        Me.PieLabelsDataLabelsArgumentAndPercentBarItem1.Id = 57
        Me.PieLabelsDataLabelsArgumentAndPercentBarItem1.Name = "PieLabelsDataLabelsArgumentAndPercentBarItem1"
        '
        'PieLabelsDataLabelsArgumentValueAndPercentBarItem1
        '
        Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem1.Id = 58
        Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem1.Name = "PieLabelsDataLabelsArgumentValueAndPercentBarItem1"
        '
        'PieTooltipsBarItem1
        '
        Me.PieTooltipsBarItem1.Id = 59
        Me.PieTooltipsBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsNoneBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsArgumentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsValueBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsArgumentAndValueBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsPercentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsValueAndPercentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsArgumentAndPercentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsArgumentValueAndPercentBarItem1)})
        Me.PieTooltipsBarItem1.Name = "PieTooltipsBarItem1"
        Me.PieTooltipsBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        '
        'PieLabelsTooltipsNoneBarItem1
        '
        Me.PieLabelsTooltipsNoneBarItem1.Id = 60
        Me.PieLabelsTooltipsNoneBarItem1.Name = "PieLabelsTooltipsNoneBarItem1"
        '
        'PieLabelsTooltipsArgumentBarItem1
        '
        Me.PieLabelsTooltipsArgumentBarItem1.Id = 61
        Me.PieLabelsTooltipsArgumentBarItem1.Name = "PieLabelsTooltipsArgumentBarItem1"
        '
        'PieLabelsTooltipsValueBarItem1
        '
        Me.PieLabelsTooltipsValueBarItem1.Id = 62
        Me.PieLabelsTooltipsValueBarItem1.Name = "PieLabelsTooltipsValueBarItem1"
        '
        'PieLabelsTooltipsArgumentAndValueBarItem1
        '
        Me.PieLabelsTooltipsArgumentAndValueBarItem1.Id = 63
        Me.PieLabelsTooltipsArgumentAndValueBarItem1.Name = "PieLabelsTooltipsArgumentAndValueBarItem1"
        '
        'PieLabelsTooltipsPercentBarItem1
        '
        Me.PieLabelsTooltipsPercentBarItem1.Id = 64
        Me.PieLabelsTooltipsPercentBarItem1.Name = "PieLabelsTooltipsPercentBarItem1"
        '
        'PieLabelsTooltipsValueAndPercentBarItem1
        '
        Me.PieLabelsTooltipsValueAndPercentBarItem1.Id = 65
        Me.PieLabelsTooltipsValueAndPercentBarItem1.Name = "PieLabelsTooltipsValueAndPercentBarItem1"
        '
        'PieLabelsTooltipsArgumentAndPercentBarItem1
        '
        Me.PieLabelsTooltipsArgumentAndPercentBarItem1.Id = 66
        Me.PieLabelsTooltipsArgumentAndPercentBarItem1.Name = "PieLabelsTooltipsArgumentAndPercentBarItem1"
        '
        'PieLabelsTooltipsArgumentValueAndPercentBarItem1
        '
        Me.PieLabelsTooltipsArgumentValueAndPercentBarItem1.Id = 67
        Me.PieLabelsTooltipsArgumentValueAndPercentBarItem1.Name = "PieLabelsTooltipsArgumentValueAndPercentBarItem1"
        '
        'PieStyleRibbonPageGroup1
        '
        Me.PieStyleRibbonPageGroup1.ItemLinks.Add(Me.PieStylePieBarItem1)
        Me.PieStyleRibbonPageGroup1.ItemLinks.Add(Me.PieStyleDonutBarItem1)
        Me.PieStyleRibbonPageGroup1.Name = "PieStyleRibbonPageGroup1"
        '
        'PieStylePieBarItem1
        '
        Me.PieStylePieBarItem1.Id = 68
        Me.PieStylePieBarItem1.Name = "PieStylePieBarItem1"
        '
        'PieStyleDonutBarItem1
        '
        Me.PieStyleDonutBarItem1.Id = 69
        Me.PieStyleDonutBarItem1.Name = "PieStyleDonutBarItem1"
        '
        'GaugeStyleRibbonPageGroup1
        '
        Me.GaugeStyleRibbonPageGroup1.ItemLinks.Add(Me.GaugeStyleFullCircularBarItem1)
        Me.GaugeStyleRibbonPageGroup1.ItemLinks.Add(Me.GaugeStyleHalfCircularBarItem1)
        Me.GaugeStyleRibbonPageGroup1.ItemLinks.Add(Me.GaugeStyleLeftQuarterCircularBarItem1)
        Me.GaugeStyleRibbonPageGroup1.ItemLinks.Add(Me.GaugeStyleRightQuarterCircularBarItem1)
        Me.GaugeStyleRibbonPageGroup1.ItemLinks.Add(Me.GaugeStyleThreeForthCircularBarItem1)
        Me.GaugeStyleRibbonPageGroup1.ItemLinks.Add(Me.GaugeStyleLinearHorizontalBarItem1)
        Me.GaugeStyleRibbonPageGroup1.ItemLinks.Add(Me.GaugeStyleLinearVerticalBarItem1)
        Me.GaugeStyleRibbonPageGroup1.Name = "GaugeStyleRibbonPageGroup1"
        '
        'GaugeStyleFullCircularBarItem1
        '
        Me.GaugeStyleFullCircularBarItem1.Id = 70
        Me.GaugeStyleFullCircularBarItem1.Name = "GaugeStyleFullCircularBarItem1"
        '
        'GaugeStyleHalfCircularBarItem1
        '
        Me.GaugeStyleHalfCircularBarItem1.Id = 71
        Me.GaugeStyleHalfCircularBarItem1.Name = "GaugeStyleHalfCircularBarItem1"
        '
        'GaugeStyleLeftQuarterCircularBarItem1
        '
        Me.GaugeStyleLeftQuarterCircularBarItem1.Id = 72
        Me.GaugeStyleLeftQuarterCircularBarItem1.Name = "GaugeStyleLeftQuarterCircularBarItem1"
        '
        'GaugeStyleRightQuarterCircularBarItem1
        '
        Me.GaugeStyleRightQuarterCircularBarItem1.Id = 73
        Me.GaugeStyleRightQuarterCircularBarItem1.Name = "GaugeStyleRightQuarterCircularBarItem1"
        '
        'GaugeStyleThreeForthCircularBarItem1
        '
        Me.GaugeStyleThreeForthCircularBarItem1.Id = 74
        Me.GaugeStyleThreeForthCircularBarItem1.Name = "GaugeStyleThreeForthCircularBarItem1"
        '
        'GaugeStyleLinearHorizontalBarItem1
        '
        Me.GaugeStyleLinearHorizontalBarItem1.Id = 75
        Me.GaugeStyleLinearHorizontalBarItem1.Name = "GaugeStyleLinearHorizontalBarItem1"
        '
        'GaugeStyleLinearVerticalBarItem1
        '
        Me.GaugeStyleLinearVerticalBarItem1.Id = 76
        Me.GaugeStyleLinearVerticalBarItem1.Name = "GaugeStyleLinearVerticalBarItem1"
        '
        'ImageOpenRibbonPageGroup1
        '
        Me.ImageOpenRibbonPageGroup1.ItemLinks.Add(Me.ImageLoadBarItem1)
        Me.ImageOpenRibbonPageGroup1.ItemLinks.Add(Me.ImageImportBarItem1)
        Me.ImageOpenRibbonPageGroup1.Name = "ImageOpenRibbonPageGroup1"
        '
        'ImageOptionsRibbonPage1
        '
        Me.ImageOptionsRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.ImageOpenRibbonPageGroup1, Me.ImageSizeModeRibbonPageGroup1, Me.ImageAlignmentRibbonPageGroup1})
        Me.ImageOptionsRibbonPage1.Name = "ImageOptionsRibbonPage1"
        Me.ImageOptionsRibbonPage1.Visible = False
        '
        'ImageToolsRibbonPageCategory1
        '
        CType(Me.ImageToolsRibbonPageCategory1, DevExpress.XtraBars.Commands.Ribbon.ControlCommandBasedRibbonPageCategory(Of DevExpress.DashboardWin.DashboardDesigner, DevExpress.DashboardWin.Commands.DashboardCommandId)).Control = Me.DashboardDesigner1
        Me.ImageToolsRibbonPageCategory1.Name = "ImageToolsRibbonPageCategory1"
        Me.ImageToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.ImageOptionsRibbonPage1})
        Me.ImageToolsRibbonPageCategory1.Visible = False
        '
        'ImageLoadBarItem1
        '
        Me.ImageLoadBarItem1.Id = 77
        Me.ImageLoadBarItem1.Name = "ImageLoadBarItem1"
        '
        'ImageImportBarItem1
        '
        Me.ImageImportBarItem1.Id = 78
        Me.ImageImportBarItem1.Name = "ImageImportBarItem1"
        '
        'ImageSizeModeRibbonPageGroup1
        '
        Me.ImageSizeModeRibbonPageGroup1.ItemLinks.Add(Me.ImageSizeModeClipBarItem1)
        Me.ImageSizeModeRibbonPageGroup1.ItemLinks.Add(Me.ImageSizeModeStretchBarItem1)
        Me.ImageSizeModeRibbonPageGroup1.ItemLinks.Add(Me.ImageSizeModeSqueezeBarItem1)
        Me.ImageSizeModeRibbonPageGroup1.ItemLinks.Add(Me.ImageSizeModeZoomBarItem1)
        Me.ImageSizeModeRibbonPageGroup1.Name = "ImageSizeModeRibbonPageGroup1"
        '
        'ImageSizeModeClipBarItem1
        '
        Me.ImageSizeModeClipBarItem1.Id = 79
        Me.ImageSizeModeClipBarItem1.Name = "ImageSizeModeClipBarItem1"
        '
        'ImageSizeModeStretchBarItem1
        '
        Me.ImageSizeModeStretchBarItem1.Id = 80
        Me.ImageSizeModeStretchBarItem1.Name = "ImageSizeModeStretchBarItem1"
        '
        'ImageSizeModeSqueezeBarItem1
        '
        Me.ImageSizeModeSqueezeBarItem1.Id = 81
        Me.ImageSizeModeSqueezeBarItem1.Name = "ImageSizeModeSqueezeBarItem1"
        '
        'ImageSizeModeZoomBarItem1
        '
        Me.ImageSizeModeZoomBarItem1.Id = 82
        Me.ImageSizeModeZoomBarItem1.Name = "ImageSizeModeZoomBarItem1"
        '
        'ImageAlignmentRibbonPageGroup1
        '
        Me.ImageAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ImageAlignmentTopLeftBarItem1)
        Me.ImageAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ImageAlignmentCenterLeftBarItem1)
        Me.ImageAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ImageAlignmentBottomLeftBarItem1)
        Me.ImageAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ImageAlignmentTopCenterBarItem1)
        Me.ImageAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ImageAlignmentCenterCenterBarItem1)
        Me.ImageAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ImageAlignmentBottomCenterBarItem1)
        Me.ImageAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ImageAlignmentTopRightBarItem1)
        Me.ImageAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ImageAlignmentCenterRightBarItem1)
        Me.ImageAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ImageAlignmentBottomRightBarItem1)
        Me.ImageAlignmentRibbonPageGroup1.Name = "ImageAlignmentRibbonPageGroup1"
        '
        'ImageAlignmentTopLeftBarItem1
        '
        Me.ImageAlignmentTopLeftBarItem1.Id = 83
        Me.ImageAlignmentTopLeftBarItem1.Name = "ImageAlignmentTopLeftBarItem1"
        Me.ImageAlignmentTopLeftBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        '
        'ImageAlignmentCenterLeftBarItem1
        '
        Me.ImageAlignmentCenterLeftBarItem1.Id = 84
        Me.ImageAlignmentCenterLeftBarItem1.Name = "ImageAlignmentCenterLeftBarItem1"
        Me.ImageAlignmentCenterLeftBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        '
        'ImageAlignmentBottomLeftBarItem1
        '
        Me.ImageAlignmentBottomLeftBarItem1.Id = 85
        Me.ImageAlignmentBottomLeftBarItem1.Name = "ImageAlignmentBottomLeftBarItem1"
        Me.ImageAlignmentBottomLeftBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        '
        'ImageAlignmentTopCenterBarItem1
        '
        Me.ImageAlignmentTopCenterBarItem1.Id = 86
        Me.ImageAlignmentTopCenterBarItem1.Name = "ImageAlignmentTopCenterBarItem1"
        Me.ImageAlignmentTopCenterBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        '
        'ImageAlignmentCenterCenterBarItem1
        '
        Me.ImageAlignmentCenterCenterBarItem1.Id = 87
        Me.ImageAlignmentCenterCenterBarItem1.Name = "ImageAlignmentCenterCenterBarItem1"
        Me.ImageAlignmentCenterCenterBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        '
        'ImageAlignmentBottomCenterBarItem1
        '
        Me.ImageAlignmentBottomCenterBarItem1.Id = 88
        Me.ImageAlignmentBottomCenterBarItem1.Name = "ImageAlignmentBottomCenterBarItem1"
        Me.ImageAlignmentBottomCenterBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        '
        'ImageAlignmentTopRightBarItem1
        '
        Me.ImageAlignmentTopRightBarItem1.Id = 89
        Me.ImageAlignmentTopRightBarItem1.Name = "ImageAlignmentTopRightBarItem1"
        Me.ImageAlignmentTopRightBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        '
        'ImageAlignmentCenterRightBarItem1
        '
        Me.ImageAlignmentCenterRightBarItem1.Id = 90
        Me.ImageAlignmentCenterRightBarItem1.Name = "ImageAlignmentCenterRightBarItem1"
        Me.ImageAlignmentCenterRightBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        '
        'ImageAlignmentBottomRightBarItem1
        '
        Me.ImageAlignmentBottomRightBarItem1.Id = 91
        Me.ImageAlignmentBottomRightBarItem1.Name = "ImageAlignmentBottomRightBarItem1"
        Me.ImageAlignmentBottomRightBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        '
        'TextBoxSettingsRibbonPageGroup1
        '
        Me.TextBoxSettingsRibbonPageGroup1.ItemLinks.Add(Me.TextBoxEditTextBarItem1)
        Me.TextBoxSettingsRibbonPageGroup1.Name = "TextBoxSettingsRibbonPageGroup1"
        '
        'TextBoxFormatRibbonPage1
        '
        Me.TextBoxFormatRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.TextBoxSettingsRibbonPageGroup1})
        Me.TextBoxFormatRibbonPage1.Name = "TextBoxFormatRibbonPage1"
        Me.TextBoxFormatRibbonPage1.Visible = False

    End Sub

End Class
