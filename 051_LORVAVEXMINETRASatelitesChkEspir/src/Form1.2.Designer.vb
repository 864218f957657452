Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar mediante el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Dim GalleryItemGroup1 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItem1 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem2 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem3 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem4 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem5 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem6 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem7 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem8 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItemGroup2 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup3 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup4 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Me.DashboardBarController1.BarItems.Add(Me.DeleteItemBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.SetCurrencyCultureBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DashboardSkinsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.EditFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ClearFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MasterFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.FilterByChartSeriesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.FilterByChartArgumentsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.FilterByPieSeriesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.FilterByPieArgumentsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DrillDownBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DrillDownOnChartSeriesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DrillDownOnChartArgumentsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DrillDownOnPieSeriesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DrillDownOnPieArgumentsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ContentAutoArrangeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ContentArrangeInColumnsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ContentArrangeInRowsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ContentArrangementCountBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GridHorizontalLinesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GridVerticalLinesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GridMergeCellsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GridBandedRowsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GridColumnHeadersBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ChartRotateBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ChartShowLegendBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ChartYAxisSettingsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GalleryChartSeriesTypeItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsNoneBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelArgumentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsValueBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsArgumentAndValueBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsValueAndPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsArgumentAndPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieTooltipsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsNoneBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsArgumentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsValueBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsArgumentAndValueBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsValueAndPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsArgumentAndPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsArgumentValueAndPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieStylePieBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieStyleDonutBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleFullCircularBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleHalfCircularBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleLeftQuarterCircularBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleRightQuarterCircularBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleThreeForthCircularBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleLinearHorizontalBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleLinearVerticalBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageLoadBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageImportBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageSizeModeClipBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageSizeModeStretchBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageSizeModeSqueezeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageSizeModeZoomBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentTopLeftBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentCenterLeftBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentBottomLeftBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentTopCenterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentCenterCenterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentBottomCenterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentTopRightBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentCenterRightBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentBottomRightBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.TextBoxEditTextBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterLineSeriesTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterStackedLineSeriesTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterFullStackedLineSeriesTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterAreaSeriesTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterStackedAreaSeriesTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterFullStackedAreaSeriesTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.QuickAccessUndoBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.QuickAccessRedoBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.FileNewBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.FileOpenBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.FileSaveBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.FileSaveAsBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.UndoBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.RedoBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.NewDataSourceBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.EditDataSourceBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.DeleteDataSourceBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.InsertPivotBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.InsertGridBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.InsertChartBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.InsertPiesBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.InsertGaugesBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.InsertCardsBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.InsertImageBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.InsertTextBoxBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.InsertRangeFilterBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.DuplicateItemBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.DeleteItemBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.SetCurrencyCultureBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.DashboardSkinsBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.EditFilterBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ClearFilterBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.IgnoreMasterFiltersBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.MasterFilterBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.CrossDataSourceFilteringBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.FilterByChartSeriesBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.FilterByChartArgumentsBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.FilterByPieSeriesBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.FilterByPieArgumentsBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.DrillDownBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.DrillDownOnChartSeriesBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.DrillDownOnChartArgumentsBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.DrillDownOnPieSeriesBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.DrillDownOnPieArgumentsBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ContentAutoArrangeBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ContentArrangeInColumnsBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ContentArrangeInRowsBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ContentArrangementCountBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.GridHorizontalLinesBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.GridVerticalLinesBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.GridMergeCellsBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.GridBandedRowsBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.GridColumnHeadersBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ChartRotateBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ChartShowLegendBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ChartYAxisSettingsBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.GalleryChartSeriesTypeItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsNoneBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelArgumentBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsValueBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsArgumentAndValueBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsPercentBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsValueAndPercentBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsArgumentAndPercentBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieTooltipsBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsNoneBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsArgumentBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsValueBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsArgumentAndValueBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsPercentBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsValueAndPercentBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsArgumentAndPercentBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsArgumentValueAndPercentBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieStylePieBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.PieStyleDonutBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleFullCircularBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleHalfCircularBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleLeftQuarterCircularBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleRightQuarterCircularBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleThreeForthCircularBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleLinearHorizontalBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleLinearVerticalBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageLoadBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageImportBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageSizeModeClipBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageSizeModeStretchBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageSizeModeSqueezeBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageSizeModeZoomBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentTopLeftBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentCenterLeftBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentBottomLeftBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentTopCenterBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentCenterCenterBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentBottomCenterBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentTopRightBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentCenterRightBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentBottomRightBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.TextBoxEditTextBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterLineSeriesTypeBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterStackedLineSeriesTypeBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterFullStackedLineSeriesTypeBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterAreaSeriesTypeBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterStackedAreaSeriesTypeBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterFullStackedAreaSeriesTypeBarItem2)
        Me.DashboardBarController1.Control = Me.DashboardDesigner1
        '
        'FileRibbonPageGroup1
        '
        Me.FileRibbonPageGroup1.ItemLinks.Add(Me.FileNewBarItem1)
        Me.FileRibbonPageGroup1.ItemLinks.Add(Me.FileOpenBarItem1)
        Me.FileRibbonPageGroup1.ItemLinks.Add(Me.FileSaveBarItem1)
        Me.FileRibbonPageGroup1.ItemLinks.Add(Me.FileSaveAsBarItem1)
        Me.FileRibbonPageGroup1.Name = "FileRibbonPageGroup1"
        '
        'DashboardRibbonPage1
        '
        Me.DashboardRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FileRibbonPageGroup1, Me.HistoryRibbonPageGroup1, Me.DataSourceRibbonPageGroup1, Me.InsertRibbonPageGroup1, Me.ItemsRibbonPageGroup1, Me.FormatRibbonPageGroup1, Me.SkinsRibbonPageGroup1, Me.QuickAccessHistoryRibbonPageGroup1})
        Me.DashboardRibbonPage1.Name = "DashboardRibbonPage1"
        '
        'FileNewBarItem1
        '
        Me.FileNewBarItem1.Id = 1
        Me.FileNewBarItem1.Name = "FileNewBarItem1"
        '
        'FileOpenBarItem1
        '
        Me.FileOpenBarItem1.Id = 2
        Me.FileOpenBarItem1.Name = "FileOpenBarItem1"
        '
        'FileSaveBarItem1
        '
        Me.FileSaveBarItem1.Id = 3
        Me.FileSaveBarItem1.Name = "FileSaveBarItem1"
        '
        'FileSaveAsBarItem1
        '
        Me.FileSaveAsBarItem1.Id = 4
        Me.FileSaveAsBarItem1.Name = "FileSaveAsBarItem1"
        '
        'HistoryRibbonPageGroup1
        '
        Me.HistoryRibbonPageGroup1.ItemLinks.Add(Me.UndoBarItem1)
        Me.HistoryRibbonPageGroup1.ItemLinks.Add(Me.RedoBarItem1)
        Me.HistoryRibbonPageGroup1.Name = "HistoryRibbonPageGroup1"
        '
        'UndoBarItem1
        '
        Me.UndoBarItem1.Id = 5
        Me.UndoBarItem1.Name = "UndoBarItem1"
        '
        'RedoBarItem1
        '
        Me.RedoBarItem1.Id = 6
        Me.RedoBarItem1.Name = "RedoBarItem1"
        '
        'DataSourceRibbonPageGroup1
        '
        Me.DataSourceRibbonPageGroup1.ItemLinks.Add(Me.NewDataSourceBarItem1)
        Me.DataSourceRibbonPageGroup1.ItemLinks.Add(Me.EditDataSourceBarItem1)
        Me.DataSourceRibbonPageGroup1.ItemLinks.Add(Me.DeleteDataSourceBarItem1)
        Me.DataSourceRibbonPageGroup1.Name = "DataSourceRibbonPageGroup1"
        '
        'NewDataSourceBarItem1
        '
        Me.NewDataSourceBarItem1.Id = 7
        Me.NewDataSourceBarItem1.Name = "NewDataSourceBarItem1"
        '
        'EditDataSourceBarItem1
        '
        Me.EditDataSourceBarItem1.Id = 8
        Me.EditDataSourceBarItem1.Name = "EditDataSourceBarItem1"
        '
        'DeleteDataSourceBarItem1
        '
        Me.DeleteDataSourceBarItem1.Id = 9
        Me.DeleteDataSourceBarItem1.Name = "DeleteDataSourceBarItem1"
        '
        'InsertRibbonPageGroup1
        '
        Me.InsertRibbonPageGroup1.ItemLinks.Add(Me.InsertPivotBarItem1)
        Me.InsertRibbonPageGroup1.ItemLinks.Add(Me.InsertGridBarItem1)
        Me.InsertRibbonPageGroup1.ItemLinks.Add(Me.InsertChartBarItem1)
        Me.InsertRibbonPageGroup1.ItemLinks.Add(Me.InsertPiesBarItem1)
        Me.InsertRibbonPageGroup1.ItemLinks.Add(Me.InsertGaugesBarItem1)
        Me.InsertRibbonPageGroup1.ItemLinks.Add(Me.InsertCardsBarItem1)
        Me.InsertRibbonPageGroup1.ItemLinks.Add(Me.InsertImageBarItem1)
        Me.InsertRibbonPageGroup1.ItemLinks.Add(Me.InsertTextBoxBarItem1)
        Me.InsertRibbonPageGroup1.ItemLinks.Add(Me.InsertRangeFilterBarItem1)
        Me.InsertRibbonPageGroup1.Name = "InsertRibbonPageGroup1"
        '
        'InsertPivotBarItem1
        '
        Me.InsertPivotBarItem1.Id = 10
        Me.InsertPivotBarItem1.Name = "InsertPivotBarItem1"
        '
        'InsertGridBarItem1
        '
        Me.InsertGridBarItem1.Id = 11
        Me.InsertGridBarItem1.Name = "InsertGridBarItem1"
        '
        'InsertChartBarItem1
        '
        Me.InsertChartBarItem1.Id = 12
        Me.InsertChartBarItem1.Name = "InsertChartBarItem1"
        '
        'InsertPiesBarItem1
        '
        Me.InsertPiesBarItem1.Id = 13
        Me.InsertPiesBarItem1.Name = "InsertPiesBarItem1"
        '
        'InsertGaugesBarItem1
        '
        Me.InsertGaugesBarItem1.Id = 14
        Me.InsertGaugesBarItem1.Name = "InsertGaugesBarItem1"
        '
        'InsertCardsBarItem1
        '
        Me.InsertCardsBarItem1.Id = 15
        Me.InsertCardsBarItem1.Name = "InsertCardsBarItem1"
        '
        'InsertImageBarItem1
        '
        Me.InsertImageBarItem1.Id = 16
        Me.InsertImageBarItem1.Name = "InsertImageBarItem1"
        '
        'InsertTextBoxBarItem1
        '
        Me.InsertTextBoxBarItem1.Id = 17
        Me.InsertTextBoxBarItem1.Name = "InsertTextBoxBarItem1"
        '
        'InsertRangeFilterBarItem1
        '
        Me.InsertRangeFilterBarItem1.Id = 18
        Me.InsertRangeFilterBarItem1.Name = "InsertRangeFilterBarItem1"
        '
        'ItemsRibbonPageGroup1
        '
        Me.ItemsRibbonPageGroup1.ItemLinks.Add(Me.DuplicateItemBarItem1)
        Me.ItemsRibbonPageGroup1.ItemLinks.Add(Me.DeleteItemBarItem1)
        Me.ItemsRibbonPageGroup1.Name = "ItemsRibbonPageGroup1"
        '
        'DuplicateItemBarItem1
        '
        Me.DuplicateItemBarItem1.Id = 19
        Me.DuplicateItemBarItem1.Name = "DuplicateItemBarItem1"
        '
        'DeleteItemBarItem1
        '
        Me.DeleteItemBarItem1.Id = 20
        Me.DeleteItemBarItem1.Name = "DeleteItemBarItem1"
        '
        'FormatRibbonPageGroup1
        '
        Me.FormatRibbonPageGroup1.ItemLinks.Add(Me.SetCurrencyCultureBarItem1)
        Me.FormatRibbonPageGroup1.Name = "FormatRibbonPageGroup1"
        '
        'SetCurrencyCultureBarItem1
        '
        Me.SetCurrencyCultureBarItem1.Id = 21
        Me.SetCurrencyCultureBarItem1.Name = "SetCurrencyCultureBarItem1"
        '
        'SkinsRibbonPageGroup1
        '
        Me.SkinsRibbonPageGroup1.ItemLinks.Add(Me.DashboardSkinsBarItem1)
        Me.SkinsRibbonPageGroup1.Name = "SkinsRibbonPageGroup1"
        '
        'DashboardSkinsBarItem1
        '
        Me.DashboardSkinsBarItem1.Gallery.AllowHoverImages = True
        Me.DashboardSkinsBarItem1.Gallery.ColumnCount = 4
        Me.DashboardSkinsBarItem1.Gallery.FixedHoverImageSize = False
        GalleryItemGroup1.Caption = "Temas Estándar"
        GalleryItem1.Caption = "DevExpress Style"
        GalleryItem1.Checked = True
        GalleryItem1.Hint = "DevExpress Style"
        GalleryItem1.HoverImage = CType(resources.GetObject("GalleryItem1.HoverImage"), System.Drawing.Image)
        GalleryItem1.Image = CType(resources.GetObject("GalleryItem1.Image"), System.Drawing.Image)
        GalleryItem1.Tag = "DevExpress Style"
        GalleryItem2.Caption = "The Asphalt World"
        GalleryItem2.Hint = "The Asphalt World"
        GalleryItem2.HoverImage = CType(resources.GetObject("GalleryItem2.HoverImage"), System.Drawing.Image)
        GalleryItem2.Image = CType(resources.GetObject("GalleryItem2.Image"), System.Drawing.Image)
        GalleryItem2.Tag = "DevExpress Dark Style"
        GalleryItem3.Caption = "Seven Classic"
        GalleryItem3.Hint = "Seven Classic"
        GalleryItem3.HoverImage = CType(resources.GetObject("GalleryItem3.HoverImage"), System.Drawing.Image)
        GalleryItem3.Image = CType(resources.GetObject("GalleryItem3.Image"), System.Drawing.Image)
        GalleryItem3.Tag = "Seven Classic"
        GalleryItem4.Caption = "Office 2010 Black"
        GalleryItem4.Hint = "Office 2010 Black"
        GalleryItem4.HoverImage = CType(resources.GetObject("GalleryItem4.HoverImage"), System.Drawing.Image)
        GalleryItem4.Image = CType(resources.GetObject("GalleryItem4.Image"), System.Drawing.Image)
        GalleryItem4.Tag = "Office 2010 Black"
        GalleryItem5.Caption = "Office 2010 Blue"
        GalleryItem5.Hint = "Office 2010 Blue"
        GalleryItem5.HoverImage = CType(resources.GetObject("GalleryItem5.HoverImage"), System.Drawing.Image)
        GalleryItem5.Image = CType(resources.GetObject("GalleryItem5.Image"), System.Drawing.Image)
        GalleryItem5.Tag = "Office 2010 Blue"
        GalleryItem6.Caption = "Office 2010 Silver"
        GalleryItem6.Hint = "Office 2010 Silver"
        GalleryItem6.HoverImage = CType(resources.GetObject("GalleryItem6.HoverImage"), System.Drawing.Image)
        GalleryItem6.Image = CType(resources.GetObject("GalleryItem6.Image"), System.Drawing.Image)
        GalleryItem6.Tag = "Office 2010 Silver"
        GalleryItem7.Caption = "Office 2013"
        GalleryItem7.Hint = "Office 2013"
        GalleryItem7.HoverImage = CType(resources.GetObject("GalleryItem7.HoverImage"), System.Drawing.Image)
        GalleryItem7.Image = CType(resources.GetObject("GalleryItem7.Image"), System.Drawing.Image)
        GalleryItem7.Tag = "Office 2013"
        GalleryItem8.Caption = "VS2010"
        GalleryItem8.Hint = "VS2010"
        GalleryItem8.HoverImage = CType(resources.GetObject("GalleryItem8.HoverImage"), System.Drawing.Image)
        GalleryItem8.Image = CType(resources.GetObject("GalleryItem8.Image"), System.Drawing.Image)
        GalleryItem8.Tag = "VS2010"
        GalleryItemGroup1.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {GalleryItem1, GalleryItem2, GalleryItem3, GalleryItem4, GalleryItem5, GalleryItem6, GalleryItem7, GalleryItem8})
        GalleryItemGroup2.Caption = "Temas Adicionales"
        GalleryItemGroup2.Visible = False
        GalleryItemGroup3.Caption = "Temas Estándar"
        GalleryItemGroup3.Visible = False
        GalleryItemGroup4.Caption = "Temas Personalizados"
        GalleryItemGroup4.Visible = False
        Me.DashboardSkinsBarItem1.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {GalleryItemGroup1, GalleryItemGroup2, GalleryItemGroup3, GalleryItemGroup4})
        Me.DashboardSkinsBarItem1.Gallery.ImageSize = New System.Drawing.Size(32, 16)
        Me.DashboardSkinsBarItem1.Gallery.ItemCheckMode = DevExpress.XtraBars.Ribbon.Gallery.ItemCheckMode.SingleRadio
        Me.DashboardSkinsBarItem1.Gallery.ItemImageLocation = DevExpress.Utils.Locations.Left
        Me.DashboardSkinsBarItem1.Glyph = CType(resources.GetObject("DashboardSkinsBarItem1.Glyph"), System.Drawing.Image)
        Me.DashboardSkinsBarItem1.Id = 22
        Me.DashboardSkinsBarItem1.Name = "DashboardSkinsBarItem1"
        '
        'FilteringRibbonPageGroup1
        '
        Me.FilteringRibbonPageGroup1.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup1.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup1.Name = "FilteringRibbonPageGroup1"
        '
        'DataRibbonPage1
        '
        Me.DataRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup1, Me.MasterFilterRibbonPageGroup1})
        Me.DataRibbonPage1.Name = "DataRibbonPage1"
        Me.DataRibbonPage1.Visible = False
        '
        'PivotToolsRibbonPageCategory1
        '
        Me.PivotToolsRibbonPageCategory1.Control = Me.DashboardDesigner1
        Me.PivotToolsRibbonPageCategory1.Name = "PivotToolsRibbonPageCategory1"
        Me.PivotToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage1})
        Me.PivotToolsRibbonPageCategory1.Visible = False
        '
        'EditFilterBarItem1
        '
        Me.EditFilterBarItem1.Id = 23
        Me.EditFilterBarItem1.Name = "EditFilterBarItem1"
        '
        'ClearFilterBarItem1
        '
        Me.ClearFilterBarItem1.Id = 24
        Me.ClearFilterBarItem1.Name = "ClearFilterBarItem1"
        '
        'FilteringRibbonPageGroup2
        '
        Me.FilteringRibbonPageGroup2.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup2.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup2.Name = "FilteringRibbonPageGroup2"
        '
        'DataRibbonPage2
        '
        Me.DataRibbonPage2.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup2, Me.MasterFilterRibbonPageGroup2, Me.DrillDownRibbonPageGroup1})
        Me.DataRibbonPage2.Name = "DataRibbonPage2"
        Me.DataRibbonPage2.Visible = False
        '
        'GridToolsRibbonPageCategory1
        '
        Me.GridToolsRibbonPageCategory1.Control = Me.DashboardDesigner1
        Me.GridToolsRibbonPageCategory1.Name = "GridToolsRibbonPageCategory1"
        Me.GridToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage2, Me.LayoutAndStyleRibbonPage4})
        Me.GridToolsRibbonPageCategory1.Visible = False
        '
        'FilteringRibbonPageGroup3
        '
        Me.FilteringRibbonPageGroup3.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup3.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup3.Name = "FilteringRibbonPageGroup3"
        '
        'DataRibbonPage3
        '
        Me.DataRibbonPage3.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup3, Me.MasterFilterRibbonPageGroup3, Me.DrillDownRibbonPageGroup2})
        Me.DataRibbonPage3.Name = "DataRibbonPage3"
        Me.DataRibbonPage3.Visible = False
        '
        'ChartToolsRibbonPageCategory1
        '
        Me.ChartToolsRibbonPageCategory1.Control = Me.DashboardDesigner1
        Me.ChartToolsRibbonPageCategory1.Name = "ChartToolsRibbonPageCategory1"
        Me.ChartToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage3, Me.ChartLayoutAndStyleRibbonPage1})
        Me.ChartToolsRibbonPageCategory1.Visible = False
        '
        'FilteringRibbonPageGroup4
        '
        Me.FilteringRibbonPageGroup4.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup4.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup4.Name = "FilteringRibbonPageGroup4"
        '
        'DataRibbonPage4
        '
        Me.DataRibbonPage4.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup4, Me.MasterFilterRibbonPageGroup4, Me.DrillDownRibbonPageGroup3})
        Me.DataRibbonPage4.Name = "DataRibbonPage4"
        Me.DataRibbonPage4.Visible = False
        '
        'PiesToolsRibbonPageCategory1
        '
        Me.PiesToolsRibbonPageCategory1.Control = Me.DashboardDesigner1
        Me.PiesToolsRibbonPageCategory1.Name = "PiesToolsRibbonPageCategory1"
        Me.PiesToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage4, Me.LayoutAndStyleRibbonPage1})
        Me.PiesToolsRibbonPageCategory1.Visible = False
        '
        'FilteringRibbonPageGroup5
        '
        Me.FilteringRibbonPageGroup5.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup5.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup5.Name = "FilteringRibbonPageGroup5"
        '
        'DataRibbonPage5
        '
        Me.DataRibbonPage5.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup5, Me.MasterFilterRibbonPageGroup5, Me.DrillDownRibbonPageGroup4})
        Me.DataRibbonPage5.Name = "DataRibbonPage5"
        Me.DataRibbonPage5.Visible = False
        '
        'GaugesToolsRibbonPageCategory1
        '
        Me.GaugesToolsRibbonPageCategory1.Control = Me.DashboardDesigner1
        Me.GaugesToolsRibbonPageCategory1.Name = "GaugesToolsRibbonPageCategory1"
        Me.GaugesToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage5, Me.LayoutAndStyleRibbonPage2})
        Me.GaugesToolsRibbonPageCategory1.Visible = False
        '
        'FilteringRibbonPageGroup6
        '
        Me.FilteringRibbonPageGroup6.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup6.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup6.Name = "FilteringRibbonPageGroup6"
        '
        'DataRibbonPage6
        '
        Me.DataRibbonPage6.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup6, Me.MasterFilterRibbonPageGroup6, Me.DrillDownRibbonPageGroup5})
        Me.DataRibbonPage6.Name = "DataRibbonPage6"
        Me.DataRibbonPage6.Visible = False

    End Sub

End Class
