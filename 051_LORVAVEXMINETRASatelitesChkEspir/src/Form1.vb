Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.Bar1 = New DevExpress.XtraBars.Bar()
        Me.Bar2 = New DevExpress.XtraBars.Bar()
        Me.Bar3 = New DevExpress.XtraBars.Bar()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.DashboardDesigner1 = New DevExpress.DashboardWin.DashboardDesigner()
        Me.RibbonControl1 = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.DashboardBackstageViewControl1 = New DevExpress.DashboardWin.Bars.DashboardBackstageViewControl()
        Me.DashboardBarAndDockingController1 = New DevExpress.DashboardWin.Native.DashboardBarAndDockingController(Me.components)
        Me.DashboardBackstageNewButton1 = New DevExpress.DashboardWin.Bars.DashboardBackstageNewButton()
        Me.DashboardBackstageOpenButton1 = New DevExpress.DashboardWin.Bars.DashboardBackstageOpenButton()
        Me.DashboardBackstageSaveButton1 = New DevExpress.DashboardWin.Bars.DashboardBackstageSaveButton()
        Me.DashboardBackstageSaveAsButton1 = New DevExpress.DashboardWin.Bars.DashboardBackstageSaveAsButton()
        Me.DashboardBackstageRecentTab1 = New DevExpress.DashboardWin.Bars.DashboardBackstageRecentTab()
        Me.BackstageViewClientControl1 = New DevExpress.XtraBars.Ribbon.BackstageViewClientControl()
        Me.RecentDashboardsControl1 = New DevExpress.DashboardWin.Bars.RecentDashboardsControl()
        Me.DashboardBarController1 = New DevExpress.DashboardWin.Bars.DashboardBarController()
        Me.FileRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.FileRibbonPageGroup()
        Me.DashboardRibbonPage1 = New DevExpress.DashboardWin.Bars.DashboardRibbonPage()
        Me.FileNewBarItem1 = New DevExpress.DashboardWin.Bars.FileNewBarItem()
        Me.FileOpenBarItem1 = New DevExpress.DashboardWin.Bars.FileOpenBarItem()
        Me.FileSaveBarItem1 = New DevExpress.DashboardWin.Bars.FileSaveBarItem()
        Me.FileSaveAsBarItem1 = New DevExpress.DashboardWin.Bars.FileSaveAsBarItem()
        Me.HistoryRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.HistoryRibbonPageGroup()
        Me.UndoBarItem1 = New DevExpress.DashboardWin.Bars.UndoBarItem()
        Me.RedoBarItem1 = New DevExpress.DashboardWin.Bars.RedoBarItem()
        Me.DataSourceRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.DataSourceRibbonPageGroup()
        Me.NewDataSourceBarItem1 = New DevExpress.DashboardWin.Bars.NewDataSourceBarItem()
        Me.EditDataSourceBarItem1 = New DevExpress.DashboardWin.Bars.EditDataSourceBarItem()
        Me.DeleteDataSourceBarItem1 = New DevExpress.DashboardWin.Bars.DeleteDataSourceBarItem()
        Me.InsertRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.InsertRibbonPageGroup()
        Me.InsertPivotBarItem1 = New DevExpress.DashboardWin.Bars.InsertPivotBarItem()
        Me.InsertGridBarItem1 = New DevExpress.DashboardWin.Bars.InsertGridBarItem()
        Me.InsertChartBarItem1 = New DevExpress.DashboardWin.Bars.InsertChartBarItem()
        Me.InsertPiesBarItem1 = New DevExpress.DashboardWin.Bars.InsertPiesBarItem()
        Me.InsertGaugesBarItem1 = New DevExpress.DashboardWin.Bars.InsertGaugesBarItem()
        Me.InsertCardsBarItem1 = New DevExpress.DashboardWin.Bars.InsertCardsBarItem()
        Me.InsertImageBarItem1 = New DevExpress.DashboardWin.Bars.InsertImageBarItem()
        Me.InsertTextBoxBarItem1 = New DevExpress.DashboardWin.Bars.InsertTextBoxBarItem()
        Me.InsertRangeFilterBarItem1 = New DevExpress.DashboardWin.Bars.InsertRangeFilterBarItem()
        Me.ItemsRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.ItemsRibbonPageGroup()
        Me.DuplicateItemBarItem1 = New DevExpress.DashboardWin.Bars.DuplicateItemBarItem()
        Me.DeleteItemBarItem1 = New DevExpress.DashboardWin.Bars.DeleteItemBarItem()
        Me.FormatRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.FormatRibbonPageGroup()
        Me.SetCurrencyCultureBarItem1 = New DevExpress.DashboardWin.Bars.SetCurrencyCultureBarItem()
        Me.SkinsRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.SkinsRibbonPageGroup()
        Me.DashboardSkinsBarItem1 = New DevExpress.DashboardWin.Bars.DashboardSkinsBarItem()
        Me.FilteringRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.FilteringRibbonPageGroup()
        Me.DataRibbonPage1 = New DevExpress.DashboardWin.Bars.DataRibbonPage()
        Me.PivotToolsRibbonPageCategory1 = New DevExpress.DashboardWin.Bars.PivotToolsRibbonPageCategory()
        Me.EditFilterBarItem1 = New DevExpress.DashboardWin.Bars.EditFilterBarItem()
        Me.ClearFilterBarItem1 = New DevExpress.DashboardWin.Bars.ClearFilterBarItem()
        Me.FilteringRibbonPageGroup2 = New DevExpress.DashboardWin.Bars.FilteringRibbonPageGroup()
        Me.DataRibbonPage2 = New DevExpress.DashboardWin.Bars.DataRibbonPage()
        Me.GridToolsRibbonPageCategory1 = New DevExpress.DashboardWin.Bars.GridToolsRibbonPageCategory()
        Me.FilteringRibbonPageGroup3 = New DevExpress.DashboardWin.Bars.FilteringRibbonPageGroup()
        Me.DataRibbonPage3 = New DevExpress.DashboardWin.Bars.DataRibbonPage()
        Me.ChartToolsRibbonPageCategory1 = New DevExpress.DashboardWin.Bars.ChartToolsRibbonPageCategory()
        Me.FilteringRibbonPageGroup4 = New DevExpress.DashboardWin.Bars.FilteringRibbonPageGroup()
        Me.DataRibbonPage4 = New DevExpress.DashboardWin.Bars.DataRibbonPage()
        Me.PiesToolsRibbonPageCategory1 = New DevExpress.DashboardWin.Bars.PiesToolsRibbonPageCategory()
        Me.FilteringRibbonPageGroup5 = New DevExpress.DashboardWin.Bars.FilteringRibbonPageGroup()
        Me.DataRibbonPage5 = New DevExpress.DashboardWin.Bars.DataRibbonPage()
        Me.GaugesToolsRibbonPageCategory1 = New DevExpress.DashboardWin.Bars.GaugesToolsRibbonPageCategory()
        Me.FilteringRibbonPageGroup6 = New DevExpress.DashboardWin.Bars.FilteringRibbonPageGroup()
        Me.DataRibbonPage6 = New DevExpress.DashboardWin.Bars.DataRibbonPage()
        Me.CardsToolsRibbonPageCategory1 = New DevExpress.DashboardWin.Bars.CardsToolsRibbonPageCategory()
        Me.FilteringRibbonPageGroup7 = New DevExpress.DashboardWin.Bars.FilteringRibbonPageGroup()
        Me.DataRibbonPage7 = New DevExpress.DashboardWin.Bars.DataRibbonPage()
        Me.RangeFilterToolsRibbonPageCategory1 = New DevExpress.DashboardWin.Bars.RangeFilterToolsRibbonPageCategory()
        Me.MasterFilterRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.MasterFilterRibbonPageGroup()
        Me.IgnoreMasterFiltersBarItem1 = New DevExpress.DashboardWin.Bars.IgnoreMasterFiltersBarItem()
        Me.MasterFilterRibbonPageGroup2 = New DevExpress.DashboardWin.Bars.MasterFilterRibbonPageGroup()
        Me.MasterFilterBarItem1 = New DevExpress.DashboardWin.Bars.MasterFilterBarItem()
        Me.CrossDataSourceFilteringBarItem1 = New DevExpress.DashboardWin.Bars.CrossDataSourceFilteringBarItem()
        Me.MasterFilterRibbonPageGroup3 = New DevExpress.DashboardWin.Bars.MasterFilterRibbonPageGroup()
        Me.FilterByChartSeriesBarItem1 = New DevExpress.DashboardWin.Bars.FilterByChartSeriesBarItem()
        Me.FilterByChartArgumentsBarItem1 = New DevExpress.DashboardWin.Bars.FilterByChartArgumentsBarItem()
        Me.MasterFilterRibbonPageGroup4 = New DevExpress.DashboardWin.Bars.MasterFilterRibbonPageGroup()
        Me.FilterByPieSeriesBarItem1 = New DevExpress.DashboardWin.Bars.FilterByPieSeriesBarItem()
        Me.FilterByPieArgumentsBarItem1 = New DevExpress.DashboardWin.Bars.FilterByPieArgumentsBarItem()
        Me.MasterFilterRibbonPageGroup5 = New DevExpress.DashboardWin.Bars.MasterFilterRibbonPageGroup()
        Me.MasterFilterRibbonPageGroup6 = New DevExpress.DashboardWin.Bars.MasterFilterRibbonPageGroup()
        Me.MasterFilterRibbonPageGroup7 = New DevExpress.DashboardWin.Bars.MasterFilterRibbonPageGroup()
        Me.DrillDownRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.DrillDownRibbonPageGroup()
        Me.DrillDownBarItem1 = New DevExpress.DashboardWin.Bars.DrillDownBarItem()
        Me.DrillDownRibbonPageGroup2 = New DevExpress.DashboardWin.Bars.DrillDownRibbonPageGroup()
        Me.DrillDownOnChartSeriesBarItem1 = New DevExpress.DashboardWin.Bars.DrillDownOnChartSeriesBarItem()
        Me.DrillDownOnChartArgumentsBarItem1 = New DevExpress.DashboardWin.Bars.DrillDownOnChartArgumentsBarItem()
        Me.DrillDownRibbonPageGroup3 = New DevExpress.DashboardWin.Bars.DrillDownRibbonPageGroup()
        Me.DrillDownOnPieSeriesBarItem1 = New DevExpress.DashboardWin.Bars.DrillDownOnPieSeriesBarItem()
        Me.DrillDownOnPieArgumentsBarItem1 = New DevExpress.DashboardWin.Bars.DrillDownOnPieArgumentsBarItem()
        Me.DrillDownRibbonPageGroup4 = New DevExpress.DashboardWin.Bars.DrillDownRibbonPageGroup()
        Me.DrillDownRibbonPageGroup5 = New DevExpress.DashboardWin.Bars.DrillDownRibbonPageGroup()
        Me.ContentArrangementRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.ContentArrangementRibbonPageGroup()
        Me.LayoutAndStyleRibbonPage1 = New DevExpress.DashboardWin.Bars.LayoutAndStyleRibbonPage()
        Me.ContentAutoArrangeBarItem1 = New DevExpress.DashboardWin.Bars.ContentAutoArrangeBarItem()
        Me.ContentArrangeInColumnsBarItem1 = New DevExpress.DashboardWin.Bars.ContentArrangeInColumnsBarItem()
        Me.ContentArrangeInRowsBarItem1 = New DevExpress.DashboardWin.Bars.ContentArrangeInRowsBarItem()
        Me.ContentArrangementCountBarItem1 = New DevExpress.DashboardWin.Bars.ContentArrangementCountBarItem()
        Me.RepositoryItemSpinEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.ContentArrangementRibbonPageGroup2 = New DevExpress.DashboardWin.Bars.ContentArrangementRibbonPageGroup()
        Me.LayoutAndStyleRibbonPage2 = New DevExpress.DashboardWin.Bars.LayoutAndStyleRibbonPage()
        Me.ContentArrangementRibbonPageGroup3 = New DevExpress.DashboardWin.Bars.ContentArrangementRibbonPageGroup()
        Me.LayoutAndStyleRibbonPage3 = New DevExpress.DashboardWin.Bars.LayoutAndStyleRibbonPage()
        Me.GridCellsRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.GridCellsRibbonPageGroup()
        Me.LayoutAndStyleRibbonPage4 = New DevExpress.DashboardWin.Bars.LayoutAndStyleRibbonPage()
        Me.GridHorizontalLinesBarItem1 = New DevExpress.DashboardWin.Bars.GridHorizontalLinesBarItem()
        Me.GridVerticalLinesBarItem1 = New DevExpress.DashboardWin.Bars.GridVerticalLinesBarItem()
        Me.GridMergeCellsBarItem1 = New DevExpress.DashboardWin.Bars.GridMergeCellsBarItem()
        Me.GridBandedRowsBarItem1 = New DevExpress.DashboardWin.Bars.GridBandedRowsBarItem()
        Me.GridColumnHeadersBarItem1 = New DevExpress.DashboardWin.Bars.GridColumnHeadersBarItem()
        Me.ChartLayoutPageGroup1 = New DevExpress.DashboardWin.Bars.ChartLayoutPageGroup()
        Me.ChartLayoutAndStyleRibbonPage1 = New DevExpress.DashboardWin.Bars.ChartLayoutAndStyleRibbonPage()
        Me.ChartRotateBarItem1 = New DevExpress.DashboardWin.Bars.ChartRotateBarItem()
        Me.ChartShowLegendBarItem1 = New DevExpress.DashboardWin.Bars.ChartShowLegendBarItem()
        Me.ChartYAxisSettingsBarItem1 = New DevExpress.DashboardWin.Bars.ChartYAxisSettingsBarItem()
        Me.ChartStylePageGroup1 = New DevExpress.DashboardWin.Bars.ChartStylePageGroup()
        Me.GalleryChartSeriesTypeItem1 = New DevExpress.DashboardWin.Bars.GalleryChartSeriesTypeItem()
        Me.PieLabelsRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.PieLabelsRibbonPageGroup()
        Me.PieLabelsDataLabelsBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsBarItem()
        Me.PieLabelsDataLabelsNoneBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsNoneBarItem()
        Me.PieLabelsDataLabelArgumentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelArgumentBarItem()
        Me.PieLabelsDataLabelsValueBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsValueBarItem()
        Me.PieLabelsDataLabelsArgumentAndValueBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsArgumentAndValueBarItem()
        Me.PieLabelsDataLabelsPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsPercentBarItem()
        Me.PieLabelsDataLabelsValueAndPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsValueAndPercentBarItem()
        Me.PieLabelsDataLabelsArgumentAndPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsArgumentAndPercentBarItem()
        Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsArgumentValueAndPercentBarItem()
        Me.PieTooltipsBarItem1 = New DevExpress.DashboardWin.Bars.PieTooltipsBarItem()
        Me.PieLabelsTooltipsNoneBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsNoneBarItem()
        Me.PieLabelsTooltipsArgumentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsArgumentBarItem()
        Me.PieLabelsTooltipsValueBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsValueBarItem()
        Me.PieLabelsTooltipsArgumentAndValueBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsArgumentAndValueBarItem()
        Me.PieLabelsTooltipsPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsPercentBarItem()
        Me.PieLabelsTooltipsValueAndPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsValueAndPercentBarItem()
        Me.PieLabelsTooltipsArgumentAndPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsArgumentAndPercentBarItem()
        Me.PieLabelsTooltipsArgumentValueAndPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsArgumentValueAndPercentBarItem()
        Me.PieStyleRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.PieStyleRibbonPageGroup()
        Me.PieStylePieBarItem1 = New DevExpress.DashboardWin.Bars.PieStylePieBarItem()
        Me.PieStyleDonutBarItem1 = New DevExpress.DashboardWin.Bars.PieStyleDonutBarItem()
        Me.GaugeStyleRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.GaugeStyleRibbonPageGroup()
        Me.GaugeStyleFullCircularBarItem1 = New DevExpress.DashboardWin.Bars.GaugeStyleFullCircularBarItem()
        Me.GaugeStyleHalfCircularBarItem1 = New DevExpress.DashboardWin.Bars.GaugeStyleHalfCircularBarItem()
        Me.GaugeStyleLeftQuarterCircularBarItem1 = New DevExpress.DashboardWin.Bars.GaugeStyleLeftQuarterCircularBarItem()
        Me.GaugeStyleRightQuarterCircularBarItem1 = New DevExpress.DashboardWin.Bars.GaugeStyleRightQuarterCircularBarItem()
        Me.GaugeStyleThreeForthCircularBarItem1 = New DevExpress.DashboardWin.Bars.GaugeStyleThreeForthCircularBarItem()
        Me.GaugeStyleLinearHorizontalBarItem1 = New DevExpress.DashboardWin.Bars.GaugeStyleLinearHorizontalBarItem()
        Me.GaugeStyleLinearVerticalBarItem1 = New DevExpress.DashboardWin.Bars.GaugeStyleLinearVerticalBarItem()
        Me.ImageOpenRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.ImageOpenRibbonPageGroup()
        Me.ImageOptionsRibbonPage1 = New DevExpress.DashboardWin.Bars.ImageOptionsRibbonPage()
        Me.ImageToolsRibbonPageCategory1 = New DevExpress.DashboardWin.Bars.ImageToolsRibbonPageCategory()
        Me.ImageLoadBarItem1 = New DevExpress.DashboardWin.Bars.ImageLoadBarItem()
        Me.ImageImportBarItem1 = New DevExpress.DashboardWin.Bars.ImageImportBarItem()
        Me.ImageSizeModeRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.ImageSizeModeRibbonPageGroup()
        Me.ImageSizeModeClipBarItem1 = New DevExpress.DashboardWin.Bars.ImageSizeModeClipBarItem()
        Me.ImageSizeModeStretchBarItem1 = New DevExpress.DashboardWin.Bars.ImageSizeModeStretchBarItem()
        Me.ImageSizeModeSqueezeBarItem1 = New DevExpress.DashboardWin.Bars.ImageSizeModeSqueezeBarItem()
        Me.ImageSizeModeZoomBarItem1 = New DevExpress.DashboardWin.Bars.ImageSizeModeZoomBarItem()
        Me.ImageAlignmentRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.ImageAlignmentRibbonPageGroup()
        Me.ImageAlignmentTopLeftBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentTopLeftBarItem()
        Me.ImageAlignmentCenterLeftBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentCenterLeftBarItem()
        Me.ImageAlignmentBottomLeftBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentBottomLeftBarItem()
        Me.ImageAlignmentTopCenterBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentTopCenterBarItem()
        Me.ImageAlignmentCenterCenterBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentCenterCenterBarItem()
        Me.ImageAlignmentBottomCenterBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentBottomCenterBarItem()
        Me.ImageAlignmentTopRightBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentTopRightBarItem()
        Me.ImageAlignmentCenterRightBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentCenterRightBarItem()
        Me.ImageAlignmentBottomRightBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentBottomRightBarItem()
        Me.TextBoxSettingsRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.TextBoxSettingsRibbonPageGroup()
        Me.TextBoxFormatRibbonPage1 = New DevExpress.DashboardWin.Bars.TextBoxFormatRibbonPage()
        Me.TextBoxToolsRibbonPageCategory1 = New DevExpress.DashboardWin.Bars.TextBoxToolsRibbonPageCategory()
        Me.TextBoxEditTextBarItem1 = New DevExpress.DashboardWin.Bars.TextBoxEditTextBarItem()
        Me.RangeFilterSeriesTypeRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.RangeFilterSeriesTypeRibbonPageGroup()
        Me.RangeFilterStyleRibbonPage1 = New DevExpress.DashboardWin.Bars.RangeFilterStyleRibbonPage()
        Me.RangeFilterLineSeriesTypeBarItem1 = New DevExpress.DashboardWin.Bars.RangeFilterLineSeriesTypeBarItem()
        Me.RangeFilterStackedLineSeriesTypeBarItem1 = New DevExpress.DashboardWin.Bars.RangeFilterStackedLineSeriesTypeBarItem()
        Me.RangeFilterFullStackedLineSeriesTypeBarItem1 = New DevExpress.DashboardWin.Bars.RangeFilterFullStackedLineSeriesTypeBarItem()
        Me.RangeFilterAreaSeriesTypeBarItem1 = New DevExpress.DashboardWin.Bars.RangeFilterAreaSeriesTypeBarItem()
        Me.RangeFilterStackedAreaSeriesTypeBarItem1 = New DevExpress.DashboardWin.Bars.RangeFilterStackedAreaSeriesTypeBarItem()
        Me.RangeFilterFullStackedAreaSeriesTypeBarItem1 = New DevExpress.DashboardWin.Bars.RangeFilterFullStackedAreaSeriesTypeBarItem()
        Me.QuickAccessHistoryRibbonPageGroup1 = New DevExpress.DashboardWin.Bars.QuickAccessHistoryRibbonPageGroup()
        Me.QuickAccessUndoBarItem1 = New DevExpress.DashboardWin.Bars.QuickAccessUndoBarItem()
        Me.QuickAccessRedoBarItem1 = New DevExpress.DashboardWin.Bars.QuickAccessRedoBarItem()
        Me.DashboardBar1 = New DevExpress.DashboardWin.Bars.DashboardBar()
        Me.FileNewBarItem2 = New DevExpress.DashboardWin.Bars.FileNewBarItem()
        Me.FileOpenBarItem2 = New DevExpress.DashboardWin.Bars.FileOpenBarItem()
        Me.FileSaveBarItem2 = New DevExpress.DashboardWin.Bars.FileSaveBarItem()
        Me.FileSaveAsBarItem2 = New DevExpress.DashboardWin.Bars.FileSaveAsBarItem()
        Me.UndoBarItem2 = New DevExpress.DashboardWin.Bars.UndoBarItem()
        Me.RedoBarItem2 = New DevExpress.DashboardWin.Bars.RedoBarItem()
        Me.NewDataSourceBarItem2 = New DevExpress.DashboardWin.Bars.NewDataSourceBarItem()
        Me.EditDataSourceBarItem2 = New DevExpress.DashboardWin.Bars.EditDataSourceBarItem()
        Me.DeleteDataSourceBarItem2 = New DevExpress.DashboardWin.Bars.DeleteDataSourceBarItem()
        Me.InsertPivotBarItem2 = New DevExpress.DashboardWin.Bars.InsertPivotBarItem()
        Me.InsertGridBarItem2 = New DevExpress.DashboardWin.Bars.InsertGridBarItem()
        Me.InsertChartBarItem2 = New DevExpress.DashboardWin.Bars.InsertChartBarItem()
        Me.InsertPiesBarItem2 = New DevExpress.DashboardWin.Bars.InsertPiesBarItem()
        Me.InsertGaugesBarItem2 = New DevExpress.DashboardWin.Bars.InsertGaugesBarItem()
        Me.InsertCardsBarItem2 = New DevExpress.DashboardWin.Bars.InsertCardsBarItem()
        Me.InsertImageBarItem2 = New DevExpress.DashboardWin.Bars.InsertImageBarItem()
        Me.InsertTextBoxBarItem2 = New DevExpress.DashboardWin.Bars.InsertTextBoxBarItem()
        Me.InsertRangeFilterBarItem2 = New DevExpress.DashboardWin.Bars.InsertRangeFilterBarItem()
        Me.DuplicateItemBarItem2 = New DevExpress.DashboardWin.Bars.DuplicateItemBarItem()
        Me.DeleteItemBarItem2 = New DevExpress.DashboardWin.Bars.DeleteItemBarItem()
        Me.SetCurrencyCultureBarItem2 = New DevExpress.DashboardWin.Bars.SetCurrencyCultureBarItem()
        Me.DashboardSkinsBarItem2 = New DevExpress.DashboardWin.Bars.DashboardSkinsBarItem()
        Me.PivotToolsBar1 = New DevExpress.DashboardWin.Bars.PivotToolsBar()
        Me.EditFilterBarItem2 = New DevExpress.DashboardWin.Bars.EditFilterBarItem()
        Me.ClearFilterBarItem2 = New DevExpress.DashboardWin.Bars.ClearFilterBarItem()
        Me.GridToolsBar1 = New DevExpress.DashboardWin.Bars.GridToolsBar()
        Me.ChartToolsBar1 = New DevExpress.DashboardWin.Bars.ChartToolsBar()
        Me.PiesToolsBar1 = New DevExpress.DashboardWin.Bars.PiesToolsBar()
        Me.GaugesToolsBar1 = New DevExpress.DashboardWin.Bars.GaugesToolsBar()
        Me.CardsToolsBar1 = New DevExpress.DashboardWin.Bars.CardsToolsBar()
        Me.RangeFilterToolsBar1 = New DevExpress.DashboardWin.Bars.RangeFilterToolsBar()
        Me.IgnoreMasterFiltersBarItem2 = New DevExpress.DashboardWin.Bars.IgnoreMasterFiltersBarItem()
        Me.MasterFilterBarItem2 = New DevExpress.DashboardWin.Bars.MasterFilterBarItem()
        Me.CrossDataSourceFilteringBarItem2 = New DevExpress.DashboardWin.Bars.CrossDataSourceFilteringBarItem()
        Me.FilterByChartSeriesBarItem2 = New DevExpress.DashboardWin.Bars.FilterByChartSeriesBarItem()
        Me.FilterByChartArgumentsBarItem2 = New DevExpress.DashboardWin.Bars.FilterByChartArgumentsBarItem()
        Me.FilterByPieSeriesBarItem2 = New DevExpress.DashboardWin.Bars.FilterByPieSeriesBarItem()
        Me.FilterByPieArgumentsBarItem2 = New DevExpress.DashboardWin.Bars.FilterByPieArgumentsBarItem()
        Me.DrillDownBarItem2 = New DevExpress.DashboardWin.Bars.DrillDownBarItem()
        Me.DrillDownOnChartSeriesBarItem2 = New DevExpress.DashboardWin.Bars.DrillDownOnChartSeriesBarItem()
        Me.DrillDownOnChartArgumentsBarItem2 = New DevExpress.DashboardWin.Bars.DrillDownOnChartArgumentsBarItem()
        Me.DrillDownOnPieSeriesBarItem2 = New DevExpress.DashboardWin.Bars.DrillDownOnPieSeriesBarItem()
        Me.DrillDownOnPieArgumentsBarItem2 = New DevExpress.DashboardWin.Bars.DrillDownOnPieArgumentsBarItem()
        Me.ContentAutoArrangeBarItem2 = New DevExpress.DashboardWin.Bars.ContentAutoArrangeBarItem()
        Me.ContentArrangeInColumnsBarItem2 = New DevExpress.DashboardWin.Bars.ContentArrangeInColumnsBarItem()
        Me.ContentArrangeInRowsBarItem2 = New DevExpress.DashboardWin.Bars.ContentArrangeInRowsBarItem()
        Me.ContentArrangementCountBarItem2 = New DevExpress.DashboardWin.Bars.ContentArrangementCountBarItem()
        Me.RepositoryItemSpinEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.GridHorizontalLinesBarItem2 = New DevExpress.DashboardWin.Bars.GridHorizontalLinesBarItem()
        Me.GridVerticalLinesBarItem2 = New DevExpress.DashboardWin.Bars.GridVerticalLinesBarItem()
        Me.GridMergeCellsBarItem2 = New DevExpress.DashboardWin.Bars.GridMergeCellsBarItem()
        Me.GridBandedRowsBarItem2 = New DevExpress.DashboardWin.Bars.GridBandedRowsBarItem()
        Me.GridColumnHeadersBarItem2 = New DevExpress.DashboardWin.Bars.GridColumnHeadersBarItem()
        Me.ChartRotateBarItem2 = New DevExpress.DashboardWin.Bars.ChartRotateBarItem()
        Me.ChartShowLegendBarItem2 = New DevExpress.DashboardWin.Bars.ChartShowLegendBarItem()
        Me.ChartYAxisSettingsBarItem2 = New DevExpress.DashboardWin.Bars.ChartYAxisSettingsBarItem()
        Me.GalleryChartSeriesTypeItem2 = New DevExpress.DashboardWin.Bars.GalleryChartSeriesTypeItem()
        Me.PieLabelsDataLabelsBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsBarItem()
        Me.PieLabelsDataLabelsNoneBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsNoneBarItem()
        Me.PieLabelsDataLabelArgumentBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelArgumentBarItem()
        Me.PieLabelsDataLabelsValueBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsValueBarItem()
        Me.PieLabelsDataLabelsArgumentAndValueBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsArgumentAndValueBarItem()
        Me.PieLabelsDataLabelsPercentBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsPercentBarItem()
        Me.PieLabelsDataLabelsValueAndPercentBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsValueAndPercentBarItem()
        Me.PieLabelsDataLabelsArgumentAndPercentBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsArgumentAndPercentBarItem()
        Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsArgumentValueAndPercentBarItem()
        Me.PieTooltipsBarItem2 = New DevExpress.DashboardWin.Bars.PieTooltipsBarItem()
        Me.PieLabelsTooltipsNoneBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsNoneBarItem()
        Me.PieLabelsTooltipsArgumentBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsArgumentBarItem()
        Me.PieLabelsTooltipsValueBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsValueBarItem()
        Me.PieLabelsTooltipsArgumentAndValueBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsArgumentAndValueBarItem()
        Me.PieLabelsTooltipsPercentBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsPercentBarItem()
        Me.PieLabelsTooltipsValueAndPercentBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsValueAndPercentBarItem()
        Me.PieLabelsTooltipsArgumentAndPercentBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsArgumentAndPercentBarItem()
        Me.PieLabelsTooltipsArgumentValueAndPercentBarItem2 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsArgumentValueAndPercentBarItem()
        Me.PieStylePieBarItem2 = New DevExpress.DashboardWin.Bars.PieStylePieBarItem()
        Me.PieStyleDonutBarItem2 = New DevExpress.DashboardWin.Bars.PieStyleDonutBarItem()
        Me.GaugeStyleFullCircularBarItem2 = New DevExpress.DashboardWin.Bars.GaugeStyleFullCircularBarItem()
        Me.GaugeStyleHalfCircularBarItem2 = New DevExpress.DashboardWin.Bars.GaugeStyleHalfCircularBarItem()
        Me.GaugeStyleLeftQuarterCircularBarItem2 = New DevExpress.DashboardWin.Bars.GaugeStyleLeftQuarterCircularBarItem()
        Me.GaugeStyleRightQuarterCircularBarItem2 = New DevExpress.DashboardWin.Bars.GaugeStyleRightQuarterCircularBarItem()
        Me.GaugeStyleThreeForthCircularBarItem2 = New DevExpress.DashboardWin.Bars.GaugeStyleThreeForthCircularBarItem()
        Me.GaugeStyleLinearHorizontalBarItem2 = New DevExpress.DashboardWin.Bars.GaugeStyleLinearHorizontalBarItem()
        Me.GaugeStyleLinearVerticalBarItem2 = New DevExpress.DashboardWin.Bars.GaugeStyleLinearVerticalBarItem()
        Me.ImageToolsBar1 = New DevExpress.DashboardWin.Bars.ImageToolsBar()
        Me.ImageLoadBarItem2 = New DevExpress.DashboardWin.Bars.ImageLoadBarItem()
        Me.ImageImportBarItem2 = New DevExpress.DashboardWin.Bars.ImageImportBarItem()
        Me.ImageSizeModeClipBarItem2 = New DevExpress.DashboardWin.Bars.ImageSizeModeClipBarItem()
        Me.ImageSizeModeStretchBarItem2 = New DevExpress.DashboardWin.Bars.ImageSizeModeStretchBarItem()
        Me.ImageSizeModeSqueezeBarItem2 = New DevExpress.DashboardWin.Bars.ImageSizeModeSqueezeBarItem()
        Me.ImageSizeModeZoomBarItem2 = New DevExpress.DashboardWin.Bars.ImageSizeModeZoomBarItem()
        Me.ImageAlignmentTopLeftBarItem2 = New DevExpress.DashboardWin.Bars.ImageAlignmentTopLeftBarItem()
        Me.ImageAlignmentCenterLeftBarItem2 = New DevExpress.DashboardWin.Bars.ImageAlignmentCenterLeftBarItem()
        Me.ImageAlignmentBottomLeftBarItem2 = New DevExpress.DashboardWin.Bars.ImageAlignmentBottomLeftBarItem()
        Me.ImageAlignmentTopCenterBarItem2 = New DevExpress.DashboardWin.Bars.ImageAlignmentTopCenterBarItem()
        Me.ImageAlignmentCenterCenterBarItem2 = New DevExpress.DashboardWin.Bars.ImageAlignmentCenterCenterBarItem()
        Me.ImageAlignmentBottomCenterBarItem2 = New DevExpress.DashboardWin.Bars.ImageAlignmentBottomCenterBarItem()
        Me.ImageAlignmentTopRightBarItem2 = New DevExpress.DashboardWin.Bars.ImageAlignmentTopRightBarItem()
        Me.ImageAlignmentCenterRightBarItem2 = New DevExpress.DashboardWin.Bars.ImageAlignmentCenterRightBarItem()
        Me.ImageAlignmentBottomRightBarItem2 = New DevExpress.DashboardWin.Bars.ImageAlignmentBottomRightBarItem()
        Me.TextBoxToolsBar1 = New DevExpress.DashboardWin.Bars.TextBoxToolsBar()
        Me.TextBoxEditTextBarItem2 = New DevExpress.DashboardWin.Bars.TextBoxEditTextBarItem()
        Me.RangeFilterLineSeriesTypeBarItem2 = New DevExpress.DashboardWin.Bars.RangeFilterLineSeriesTypeBarItem()
        Me.RangeFilterStackedLineSeriesTypeBarItem2 = New DevExpress.DashboardWin.Bars.RangeFilterStackedLineSeriesTypeBarItem()
        Me.RangeFilterFullStackedLineSeriesTypeBarItem2 = New DevExpress.DashboardWin.Bars.RangeFilterFullStackedLineSeriesTypeBarItem()
        Me.RangeFilterAreaSeriesTypeBarItem2 = New DevExpress.DashboardWin.Bars.RangeFilterAreaSeriesTypeBarItem()
        Me.RangeFilterStackedAreaSeriesTypeBarItem2 = New DevExpress.DashboardWin.Bars.RangeFilterStackedAreaSeriesTypeBarItem()
        Me.RangeFilterFullStackedAreaSeriesTypeBarItem2 = New DevExpress.DashboardWin.Bars.RangeFilterFullStackedAreaSeriesTypeBarItem()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DashboardBackstageViewControl1.SuspendLayout()
        CType(Me.DashboardBarAndDockingController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BackstageViewClientControl1.SuspendLayout()
        CType(Me.DashboardBarController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemSpinEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemSpinEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BarManager1
        '
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar1, Me.Bar2, Me.Bar3, Me.DashboardBar1, Me.PivotToolsBar1, Me.GridToolsBar1, Me.ChartToolsBar1, Me.PiesToolsBar1, Me.GaugesToolsBar1, Me.CardsToolsBar1, Me.RangeFilterToolsBar1, Me.ImageToolsBar1, Me.TextBoxToolsBar1})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.FileNewBarItem2, Me.FileOpenBarItem2, Me.FileSaveBarItem2, Me.FileSaveAsBarItem2, Me.UndoBarItem2, Me.RedoBarItem2, Me.NewDataSourceBarItem2, Me.EditDataSourceBarItem2, Me.DeleteDataSourceBarItem2, Me.InsertPivotBarItem2, Me.InsertGridBarItem2, Me.InsertChartBarItem2, Me.InsertPiesBarItem2, Me.InsertGaugesBarItem2, Me.InsertCardsBarItem2, Me.InsertImageBarItem2, Me.InsertTextBoxBarItem2, Me.InsertRangeFilterBarItem2, Me.DuplicateItemBarItem2, Me.DeleteItemBarItem2, Me.SetCurrencyCultureBarItem2, Me.DashboardSkinsBarItem2, Me.EditFilterBarItem2, Me.ClearFilterBarItem2, Me.IgnoreMasterFiltersBarItem2, Me.MasterFilterBarItem2, Me.CrossDataSourceFilteringBarItem2, Me.FilterByChartSeriesBarItem2, Me.FilterByChartArgumentsBarItem2, Me.FilterByPieSeriesBarItem2, Me.FilterByPieArgumentsBarItem2, Me.DrillDownBarItem2, Me.DrillDownOnChartSeriesBarItem2, Me.DrillDownOnChartArgumentsBarItem2, Me.DrillDownOnPieSeriesBarItem2, Me.DrillDownOnPieArgumentsBarItem2, Me.ContentAutoArrangeBarItem2, Me.ContentArrangeInColumnsBarItem2, Me.ContentArrangeInRowsBarItem2, Me.ContentArrangementCountBarItem2, Me.GridHorizontalLinesBarItem2, Me.GridVerticalLinesBarItem2, Me.GridMergeCellsBarItem2, Me.GridBandedRowsBarItem2, Me.GridColumnHeadersBarItem2, Me.ChartRotateBarItem2, Me.ChartShowLegendBarItem2, Me.ChartYAxisSettingsBarItem2, Me.GalleryChartSeriesTypeItem2, Me.PieLabelsDataLabelsBarItem2, Me.PieLabelsDataLabelsNoneBarItem2, Me.PieLabelsDataLabelArgumentBarItem2, Me.PieLabelsDataLabelsValueBarItem2, Me.PieLabelsDataLabelsArgumentAndValueBarItem2, Me.PieLabelsDataLabelsPercentBarItem2, Me.PieLabelsDataLabelsValueAndPercentBarItem2, Me.PieLabelsDataLabelsArgumentAndPercentBarItem2, Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem2, Me.PieTooltipsBarItem2, Me.PieLabelsTooltipsNoneBarItem2, Me.PieLabelsTooltipsArgumentBarItem2, Me.PieLabelsTooltipsValueBarItem2, Me.PieLabelsTooltipsArgumentAndValueBarItem2, Me.PieLabelsTooltipsPercentBarItem2, Me.PieLabelsTooltipsValueAndPercentBarItem2, Me.PieLabelsTooltipsArgumentAndPercentBarItem2, Me.PieLabelsTooltipsArgumentValueAndPercentBarItem2, Me.PieStylePieBarItem2, Me.PieStyleDonutBarItem2, Me.GaugeStyleFullCircularBarItem2, Me.GaugeStyleHalfCircularBarItem2, Me.GaugeStyleLeftQuarterCircularBarItem2, Me.GaugeStyleRightQuarterCircularBarItem2, Me.GaugeStyleThreeForthCircularBarItem2, Me.GaugeStyleLinearHorizontalBarItem2, Me.GaugeStyleLinearVerticalBarItem2, Me.ImageLoadBarItem2, Me.ImageImportBarItem2, Me.ImageSizeModeClipBarItem2, Me.ImageSizeModeStretchBarItem2, Me.ImageSizeModeSqueezeBarItem2, Me.ImageSizeModeZoomBarItem2, Me.ImageAlignmentTopLeftBarItem2, Me.ImageAlignmentCenterLeftBarItem2, Me.ImageAlignmentBottomLeftBarItem2, Me.ImageAlignmentTopCenterBarItem2, Me.ImageAlignmentCenterCenterBarItem2, Me.ImageAlignmentBottomCenterBarItem2, Me.ImageAlignmentTopRightBarItem2, Me.ImageAlignmentCenterRightBarItem2, Me.ImageAlignmentBottomRightBarItem2, Me.TextBoxEditTextBarItem2, Me.RangeFilterLineSeriesTypeBarItem2, Me.RangeFilterStackedLineSeriesTypeBarItem2, Me.RangeFilterFullStackedLineSeriesTypeBarItem2, Me.RangeFilterAreaSeriesTypeBarItem2, Me.RangeFilterStackedAreaSeriesTypeBarItem2, Me.RangeFilterFullStackedAreaSeriesTypeBarItem2})
        Me.BarManager1.MainMenu = Me.Bar2
        Me.BarManager1.MaxItemId = 98
        Me.BarManager1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemSpinEdit2})
        Me.BarManager1.StatusBar = Me.Bar3
        '
        'Bar1
        '
        Me.Bar1.BarName = "Herramientas"
        Me.Bar1.DockCol = 10
        Me.Bar1.DockRow = 1
        Me.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar1.Text = "Herramientas"
        '
        'Bar2
        '
        Me.Bar2.BarName = "Menú principal"
        Me.Bar2.DockCol = 0
        Me.Bar2.DockRow = 0
        Me.Bar2.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar2.OptionsBar.MultiLine = True
        Me.Bar2.OptionsBar.UseWholeRow = True
        Me.Bar2.Text = "Menú principal"
        '
        'Bar3
        '
        Me.Bar3.BarName = "Barra de estado"
        Me.Bar3.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Bottom
        Me.Bar3.DockCol = 0
        Me.Bar3.DockRow = 0
        Me.Bar3.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.Bar3.OptionsBar.AllowQuickCustomization = False
        Me.Bar3.OptionsBar.DrawDragBorder = False
        Me.Bar3.OptionsBar.UseWholeRow = True
        Me.Bar3.Text = "Barra de estado"
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(888, 53)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 238)
        Me.barDockControlBottom.Size = New System.Drawing.Size(888, 23)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 53)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 185)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(888, 53)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 185)
        '
        'DashboardDesigner1
        '
        Me.DashboardDesigner1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DashboardDesigner1.Location = New System.Drawing.Point(0, 195)
        Me.DashboardDesigner1.MenuManager = Me.RibbonControl1
        Me.DashboardDesigner1.Name = "DashboardDesigner1"
        Me.DashboardDesigner1.Size = New System.Drawing.Size(888, 43)
        Me.DashboardDesigner1.TabIndex = 5
        '
        'RibbonControl1
        '
        Me.RibbonControl1.ApplicationButtonDropDownControl = Me.DashboardBackstageViewControl1
        Me.RibbonControl1.Controller = Me.DashboardBarAndDockingController1
        Me.RibbonControl1.ExpandCollapseItem.Id = 0
        Me.RibbonControl1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl1.ExpandCollapseItem, Me.FileNewBarItem1, Me.FileOpenBarItem1, Me.FileSaveBarItem1, Me.FileSaveAsBarItem1, Me.UndoBarItem1, Me.RedoBarItem1, Me.NewDataSourceBarItem1, Me.EditDataSourceBarItem1, Me.DeleteDataSourceBarItem1, Me.InsertPivotBarItem1, Me.InsertGridBarItem1, Me.InsertChartBarItem1, Me.InsertPiesBarItem1, Me.InsertGaugesBarItem1, Me.InsertCardsBarItem1, Me.InsertImageBarItem1, Me.InsertTextBoxBarItem1, Me.InsertRangeFilterBarItem1, Me.DuplicateItemBarItem1, Me.DeleteItemBarItem1, Me.SetCurrencyCultureBarItem1, Me.DashboardSkinsBarItem1, Me.EditFilterBarItem1, Me.ClearFilterBarItem1, Me.IgnoreMasterFiltersBarItem1, Me.MasterFilterBarItem1, Me.CrossDataSourceFilteringBarItem1, Me.FilterByChartSeriesBarItem1, Me.FilterByChartArgumentsBarItem1, Me.FilterByPieSeriesBarItem1, Me.FilterByPieArgumentsBarItem1, Me.DrillDownBarItem1, Me.DrillDownOnChartSeriesBarItem1, Me.DrillDownOnChartArgumentsBarItem1, Me.DrillDownOnPieSeriesBarItem1, Me.DrillDownOnPieArgumentsBarItem1, Me.ContentAutoArrangeBarItem1, Me.ContentArrangeInColumnsBarItem1, Me.ContentArrangeInRowsBarItem1, Me.ContentArrangementCountBarItem1, Me.GridHorizontalLinesBarItem1, Me.GridVerticalLinesBarItem1, Me.GridMergeCellsBarItem1, Me.GridBandedRowsBarItem1, Me.GridColumnHeadersBarItem1, Me.ChartRotateBarItem1, Me.ChartShowLegendBarItem1, Me.ChartYAxisSettingsBarItem1, Me.GalleryChartSeriesTypeItem1, Me.PieLabelsDataLabelsBarItem1, Me.PieLabelsDataLabelsNoneBarItem1, Me.PieLabelsDataLabelArgumentBarItem1, Me.PieLabelsDataLabelsValueBarItem1, Me.PieLabelsDataLabelsArgumentAndValueBarItem1, Me.PieLabelsDataLabelsPercentBarItem1, Me.PieLabelsDataLabelsValueAndPercentBarItem1, Me.PieLabelsDataLabelsArgumentAndPercentBarItem1, Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem1, Me.PieTooltipsBarItem1, Me.PieLabelsTooltipsNoneBarItem1, Me.PieLabelsTooltipsArgumentBarItem1, Me.PieLabelsTooltipsValueBarItem1, Me.PieLabelsTooltipsArgumentAndValueBarItem1, Me.PieLabelsTooltipsPercentBarItem1, Me.PieLabelsTooltipsValueAndPercentBarItem1, Me.PieLabelsTooltipsArgumentAndPercentBarItem1, Me.PieLabelsTooltipsArgumentValueAndPercentBarItem1, Me.PieStylePieBarItem1, Me.PieStyleDonutBarItem1, Me.GaugeStyleFullCircularBarItem1, Me.GaugeStyleHalfCircularBarItem1, Me.GaugeStyleLeftQuarterCircularBarItem1, Me.GaugeStyleRightQuarterCircularBarItem1, Me.GaugeStyleThreeForthCircularBarItem1, Me.GaugeStyleLinearHorizontalBarItem1, Me.GaugeStyleLinearVerticalBarItem1, Me.ImageLoadBarItem1, Me.ImageImportBarItem1, Me.ImageSizeModeClipBarItem1, Me.ImageSizeModeStretchBarItem1, Me.ImageSizeModeSqueezeBarItem1, Me.ImageSizeModeZoomBarItem1, Me.ImageAlignmentTopLeftBarItem1, Me.ImageAlignmentCenterLeftBarItem1, Me.ImageAlignmentBottomLeftBarItem1, Me.ImageAlignmentTopCenterBarItem1, Me.ImageAlignmentCenterCenterBarItem1, Me.ImageAlignmentBottomCenterBarItem1, Me.ImageAlignmentTopRightBarItem1, Me.ImageAlignmentCenterRightBarItem1, Me.ImageAlignmentBottomRightBarItem1, Me.TextBoxEditTextBarItem1, Me.RangeFilterLineSeriesTypeBarItem1, Me.RangeFilterStackedLineSeriesTypeBarItem1, Me.RangeFilterFullStackedLineSeriesTypeBarItem1, Me.RangeFilterAreaSeriesTypeBarItem1, Me.RangeFilterStackedAreaSeriesTypeBarItem1, Me.RangeFilterFullStackedAreaSeriesTypeBarItem1, Me.QuickAccessUndoBarItem1, Me.QuickAccessRedoBarItem1})
        Me.RibbonControl1.Location = New System.Drawing.Point(0, 53)
        Me.RibbonControl1.MaxItemId = 101
        Me.RibbonControl1.Name = "RibbonControl1"
        Me.RibbonControl1.PageCategories.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageCategory() {Me.PivotToolsRibbonPageCategory1, Me.GridToolsRibbonPageCategory1, Me.ChartToolsRibbonPageCategory1, Me.PiesToolsRibbonPageCategory1, Me.GaugesToolsRibbonPageCategory1, Me.CardsToolsRibbonPageCategory1, Me.RangeFilterToolsRibbonPageCategory1, Me.ImageToolsRibbonPageCategory1, Me.TextBoxToolsRibbonPageCategory1})
        Me.RibbonControl1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DashboardRibbonPage1})
        Me.RibbonControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemSpinEdit1})
        Me.RibbonControl1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office2010
        Me.RibbonControl1.Size = New System.Drawing.Size(888, 142)
        Me.RibbonControl1.Toolbar.ItemLinks.Add(Me.FileSaveBarItem1)
        Me.RibbonControl1.Toolbar.ItemLinks.Add(Me.QuickAccessUndoBarItem1)
        Me.RibbonControl1.Toolbar.ItemLinks.Add(Me.QuickAccessRedoBarItem1)
        Me.RibbonControl1.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Above
        '
        'DashboardBackstageViewControl1
        '
        Me.DashboardBackstageViewControl1.ColorScheme = DevExpress.XtraBars.Ribbon.RibbonControlColorScheme.Yellow
        Me.DashboardBackstageViewControl1.Controller = Me.DashboardBarAndDockingController1
        Me.DashboardBackstageViewControl1.Controls.Add(Me.BackstageViewClientControl1)
        Me.DashboardBackstageViewControl1.DashboardRecentTab = Me.DashboardBackstageRecentTab1
        Me.DashboardBackstageViewControl1.Items.Add(Me.DashboardBackstageNewButton1)
        Me.DashboardBackstageViewControl1.Items.Add(Me.DashboardBackstageOpenButton1)
        Me.DashboardBackstageViewControl1.Items.Add(Me.DashboardBackstageSaveButton1)
        Me.DashboardBackstageViewControl1.Items.Add(Me.DashboardBackstageSaveAsButton1)
        Me.DashboardBackstageViewControl1.Items.Add(Me.DashboardBackstageRecentTab1)
        Me.DashboardBackstageViewControl1.Location = New System.Drawing.Point(0, 0)
        Me.DashboardBackstageViewControl1.Name = "DashboardBackstageViewControl1"
        Me.DashboardBackstageViewControl1.Ribbon = Me.RibbonControl1
        Me.DashboardBackstageViewControl1.SelectedTab = Me.DashboardBackstageRecentTab1
        Me.DashboardBackstageViewControl1.SelectedTabIndex = 4
        Me.DashboardBackstageViewControl1.Size = New System.Drawing.Size(240, 150)
        Me.DashboardBackstageViewControl1.TabIndex = 7
        '
        'DashboardBackstageNewButton1
        '
        Me.DashboardBackstageNewButton1.Caption = "New"
        Me.DashboardBackstageNewButton1.DashboardDesigner = Me.DashboardDesigner1
        Me.DashboardBackstageNewButton1.Glyph = CType(resources.GetObject("DashboardBackstageNewButton1.Glyph"), System.Drawing.Image)
        Me.DashboardBackstageNewButton1.Name = "DashboardBackstageNewButton1"
        '
        'DashboardBackstageOpenButton1
        '
        Me.DashboardBackstageOpenButton1.Caption = "Open"
        Me.DashboardBackstageOpenButton1.DashboardDesigner = Me.DashboardDesigner1
        Me.DashboardBackstageOpenButton1.Glyph = CType(resources.GetObject("DashboardBackstageOpenButton1.Glyph"), System.Drawing.Image)
        Me.DashboardBackstageOpenButton1.Name = "DashboardBackstageOpenButton1"
        '
        'DashboardBackstageSaveButton1
        '
        Me.DashboardBackstageSaveButton1.Caption = "Save"
        Me.DashboardBackstageSaveButton1.DashboardDesigner = Me.DashboardDesigner1
        Me.DashboardBackstageSaveButton1.Glyph = CType(resources.GetObject("DashboardBackstageSaveButton1.Glyph"), System.Drawing.Image)
        Me.DashboardBackstageSaveButton1.Name = "DashboardBackstageSaveButton1"
        '
        'DashboardBackstageSaveAsButton1
        '
        Me.DashboardBackstageSaveAsButton1.Caption = "Save As"
        Me.DashboardBackstageSaveAsButton1.DashboardDesigner = Me.DashboardDesigner1
        Me.DashboardBackstageSaveAsButton1.Glyph = CType(resources.GetObject("DashboardBackstageSaveAsButton1.Glyph"), System.Drawing.Image)
        Me.DashboardBackstageSaveAsButton1.Name = "DashboardBackstageSaveAsButton1"
        '
        'DashboardBackstageRecentTab1
        '
        Me.DashboardBackstageRecentTab1.Caption = "Recent"
        Me.DashboardBackstageRecentTab1.ContentControl = Me.BackstageViewClientControl1
        Me.DashboardBackstageRecentTab1.Name = "DashboardBackstageRecentTab1"
        Me.DashboardBackstageRecentTab1.RecentDashboardsControl = Me.RecentDashboardsControl1
        Me.DashboardBackstageRecentTab1.Selected = True
        '
        'BackstageViewClientControl1
        '
        Me.BackstageViewClientControl1.Controls.Add(Me.RecentDashboardsControl1)
        Me.BackstageViewClientControl1.Location = New System.Drawing.Point(132, 0)
        Me.BackstageViewClientControl1.Name = "BackstageViewClientControl1"
        Me.BackstageViewClientControl1.Size = New System.Drawing.Size(108, 150)
        Me.BackstageViewClientControl1.TabIndex = 0
        '
        'RecentDashboardsControl1
        '
        Me.RecentDashboardsControl1.DashboardDesigner = Me.DashboardDesigner1
        Me.RecentDashboardsControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RecentDashboardsControl1.ForeColor = System.Drawing.Color.Transparent
        Me.RecentDashboardsControl1.Location = New System.Drawing.Point(0, 0)
        Me.RecentDashboardsControl1.Name = "RecentDashboardsControl1"
        Me.RecentDashboardsControl1.Size = New System.Drawing.Size(108, 150)
        Me.RecentDashboardsControl1.TabIndex = 0
        '
        'DashboardBarController1
        '
        Me.DashboardBarController1.BarItems.Add(Me.FileNewBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.FileOpenBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.FileSaveBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.FileSaveAsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.UndoBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RedoBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.NewDataSourceBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.EditDataSourceBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DeleteDataSourceBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertPivotBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertGridBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertChartBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertPiesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertGaugesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertCardsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertImageBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertTextBoxBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertRangeFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DuplicateItemBarItem1)
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()
    End Sub

End Class
