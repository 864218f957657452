' Stands in for DevExpress WinForms: DevExpress.DashboardWin (the dashboard designer, its ribbon pages, groups,
' bar items and backstage view). Designer-only: the designer is an empty control and every item a plain
' ribbon/bar item of the XtraBars stand-in.
Namespace DevExpress.DashboardWin

    ''' <summary>
    ''' In this stub the designer is an empty control: it opens, shows and edits no dashboard and
    ''' carries no ribbon or commands. The DevExpress DashboardDesigner hosts and edits a dashboard.
    ''' MenuManager is only stored and is never wired to a bar or ribbon manager.
    ''' </summary>
    Public Class DashboardDesigner
        Inherits UserControl

        Public Property MenuManager As Object
    End Class

End Namespace

Namespace DevExpress.DashboardWin.Commands
    ''' <summary>
    ''' Only None is defined here. The DevExpress enumeration has one identifier for each designer
    ''' command, so the ribbon page categories in this stub that are typed on it are bound to no
    ''' real command.
    ''' </summary>
    Public Enum DashboardCommandId
        None = 0
    End Enum
End Namespace

Namespace DevExpress.DashboardWin.Native
    Public Class DashboardBarAndDockingController
        Inherits Component
        Implements ISupportInitialize

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub. In DevExpress they bracket the
        ''' designer-generated setup so that its settings take effect together at EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace DevExpress.DashboardWin.Bars

    Public Class DashboardCommandBar
        Inherits XtraBars.Bar

        Public Property Control As DashboardDesigner
    End Class

    Public Class DashboardBar
        Inherits DashboardCommandBar
    End Class

    Public Class DashboardBarController
        Inherits Component
        Implements ISupportInitialize

        Public ReadOnly Property BarItems As New List(Of XtraBars.BarItem)
        Public Property Control As DashboardDesigner

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class DashboardBackstageButton
        Inherits Component

        Public Property Name As String = ""
        Public Property Caption As String = ""
        Public Property Glyph As Image
        Public Property DashboardDesigner As DashboardDesigner
    End Class

    Public Class DashboardBackstageNewButton
        Inherits DashboardBackstageButton
    End Class

    Public Class DashboardBackstageOpenButton
        Inherits DashboardBackstageButton
    End Class

    Public Class DashboardBackstageSaveButton
        Inherits DashboardBackstageButton
    End Class

    Public Class DashboardBackstageSaveAsButton
        Inherits DashboardBackstageButton
    End Class

    Public Class DashboardBackstageRecentTab
        Inherits DashboardBackstageButton

        Public Property ContentControl As Control
        Public Property RecentDashboardsControl As RecentDashboardsControl
        Public Property Selected As Boolean
    End Class

    ''' <summary>
    ''' In this stub this is an empty panel that lists no recently opened dashboards. The DevExpress
    ''' control shows that list for its designer.
    ''' </summary>
    Public Class RecentDashboardsControl
        Inherits Panel

        Public Property DashboardDesigner As DashboardDesigner
    End Class

    Public Class DashboardBackstageViewControl
        Inherits Panel
        Implements ISupportInitialize

        ''' <summary>
        ''' Items is a plain list that nothing in this stub reads, so adding a button here puts no
        ''' tab into any view. In DevExpress the backstage items are what the view displays.
        ''' </summary>
        Public ReadOnly Property Items As New List(Of DashboardBackstageButton)
        Public Property Controller As Object
        Public Property DashboardRecentTab As DashboardBackstageRecentTab
        Public Property Ribbon As XtraBars.Ribbon.RibbonControl
        ''' <summary>
        ''' SelectedTab and SelectedTabIndex are two separate stored values in this stub, so setting
        ''' one leaves the other unchanged. In the DevExpress backstage view both refer to the same
        ''' selected tab.
        ''' </summary>
        Public Property SelectedTab As DashboardBackstageButton
        Public Property SelectedTabIndex As Integer
        Public Property ColorScheme As XtraBars.Ribbon.RibbonControlColorScheme

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class CardsToolsBar
        Inherits DashboardCommandBar
    End Class

    Public Class CardsToolsRibbonPageCategory
        Inherits XtraBars.Commands.Ribbon.ControlCommandBasedRibbonPageCategory(Of DashboardDesigner, Commands.DashboardCommandId)
    End Class

    Public Class ChartLayoutAndStyleRibbonPage
        Inherits XtraBars.Ribbon.RibbonPage
    End Class

    Public Class ChartLayoutPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class ChartRotateBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ChartSeriesTypeGalleryItem
        Inherits XtraBars.Ribbon.GalleryItem

        Public Property SeriesTypeCaption As String = ""
    End Class

    Public Class ChartShowLegendBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ChartStylePageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class ChartToolsBar
        Inherits DashboardCommandBar
    End Class

    Public Class ChartToolsRibbonPageCategory
        Inherits XtraBars.Commands.Ribbon.ControlCommandBasedRibbonPageCategory(Of DashboardDesigner, Commands.DashboardCommandId)
    End Class

    Public Class ChartYAxisSettingsBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ClearFilterBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ContentArrangeInColumnsBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ContentArrangeInRowsBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ContentArrangementCountBarItem
        Inherits XtraBars.BarEditItem
    End Class

    Public Class ContentArrangementRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class ContentAutoArrangeBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class CrossDataSourceFilteringBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class DashboardRibbonPage
        Inherits XtraBars.Ribbon.RibbonPage
    End Class

    Public Class DashboardSkinsBarItem
        Inherits XtraBars.RibbonGalleryBarItem
    End Class

    Public Class DataRibbonPage
        Inherits XtraBars.Ribbon.RibbonPage
    End Class

    Public Class DataSourceRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class DeleteDataSourceBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class DeleteItemBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class DrillDownBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class DrillDownOnChartArgumentsBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class DrillDownOnChartSeriesBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class DrillDownOnPieArgumentsBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class DrillDownOnPieSeriesBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class DrillDownRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class DuplicateItemBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class EditDataSourceBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class EditFilterBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class FileNewBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class FileOpenBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class FileRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class FileSaveAsBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class FileSaveBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class FilterByChartArgumentsBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class FilterByChartSeriesBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class FilterByPieArgumentsBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class FilterByPieSeriesBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class FilteringRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class FormatRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class GalleryChartSeriesTypeItem
        Inherits XtraBars.RibbonGalleryBarItem
    End Class

    Public Class GaugeStyleFullCircularBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class GaugeStyleHalfCircularBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class GaugeStyleLeftQuarterCircularBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class GaugeStyleLinearHorizontalBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class GaugeStyleLinearVerticalBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class GaugeStyleRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class GaugeStyleRightQuarterCircularBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class GaugeStyleThreeForthCircularBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class GaugesToolsBar
        Inherits DashboardCommandBar
    End Class

    Public Class GaugesToolsRibbonPageCategory
        Inherits XtraBars.Commands.Ribbon.ControlCommandBasedRibbonPageCategory(Of DashboardDesigner, Commands.DashboardCommandId)
    End Class

    Public Class GridBandedRowsBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class GridCellsRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class GridColumnHeadersBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class GridHorizontalLinesBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class GridMergeCellsBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class GridToolsBar
        Inherits DashboardCommandBar
    End Class

    Public Class GridToolsRibbonPageCategory
        Inherits XtraBars.Commands.Ribbon.ControlCommandBasedRibbonPageCategory(Of DashboardDesigner, Commands.DashboardCommandId)
    End Class

    Public Class GridVerticalLinesBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class HistoryRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class IgnoreMasterFiltersBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageAlignmentBottomCenterBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageAlignmentBottomLeftBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageAlignmentBottomRightBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageAlignmentCenterCenterBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageAlignmentCenterLeftBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageAlignmentCenterRightBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageAlignmentRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class ImageAlignmentTopCenterBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageAlignmentTopLeftBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageAlignmentTopRightBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageImportBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageLoadBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageOpenRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class ImageOptionsRibbonPage
        Inherits XtraBars.Ribbon.RibbonPage
    End Class

    Public Class ImageSizeModeClipBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageSizeModeRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class ImageSizeModeSqueezeBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageSizeModeStretchBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageSizeModeZoomBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ImageToolsBar
        Inherits DashboardCommandBar
    End Class

    Public Class ImageToolsRibbonPageCategory
        Inherits XtraBars.Commands.Ribbon.ControlCommandBasedRibbonPageCategory(Of DashboardDesigner, Commands.DashboardCommandId)
    End Class

    Public Class InsertCardsBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class InsertChartBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class InsertGaugesBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class InsertGridBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class InsertImageBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class InsertPiesBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class InsertPivotBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class InsertRangeFilterBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class InsertRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class InsertTextBoxBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class ItemsRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class LayoutAndStyleRibbonPage
        Inherits XtraBars.Ribbon.RibbonPage
    End Class

    Public Class MasterFilterBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class MasterFilterRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class NewDataSourceBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsDataLabelArgumentBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsDataLabelsArgumentAndPercentBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsDataLabelsArgumentAndValueBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsDataLabelsArgumentValueAndPercentBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsDataLabelsBarItem
        Inherits XtraBars.BarLinkContainerItem
    End Class

    Public Class PieLabelsDataLabelsNoneBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsDataLabelsPercentBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsDataLabelsValueAndPercentBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsDataLabelsValueBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class PieLabelsTooltipsArgumentAndPercentBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsTooltipsArgumentAndValueBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsTooltipsArgumentBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsTooltipsArgumentValueAndPercentBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsTooltipsNoneBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsTooltipsPercentBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsTooltipsValueAndPercentBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieLabelsTooltipsValueBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieStyleDonutBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieStylePieBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class PieStyleRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class PieTooltipsBarItem
        Inherits XtraBars.BarLinkContainerItem
    End Class

    Public Class PiesToolsBar
        Inherits DashboardCommandBar
    End Class

    Public Class PiesToolsRibbonPageCategory
        Inherits XtraBars.Commands.Ribbon.ControlCommandBasedRibbonPageCategory(Of DashboardDesigner, Commands.DashboardCommandId)
    End Class

    Public Class PivotToolsBar
        Inherits DashboardCommandBar
    End Class

    Public Class PivotToolsRibbonPageCategory
        Inherits XtraBars.Commands.Ribbon.ControlCommandBasedRibbonPageCategory(Of DashboardDesigner, Commands.DashboardCommandId)
    End Class

    Public Class QuickAccessHistoryRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class QuickAccessRedoBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class QuickAccessUndoBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class RangeFilterAreaSeriesTypeBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class RangeFilterFullStackedAreaSeriesTypeBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class RangeFilterFullStackedLineSeriesTypeBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class RangeFilterLineSeriesTypeBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class RangeFilterSeriesTypeRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class RangeFilterStackedAreaSeriesTypeBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class RangeFilterStackedLineSeriesTypeBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class RangeFilterStyleRibbonPage
        Inherits XtraBars.Ribbon.RibbonPage
    End Class

    Public Class RangeFilterToolsBar
        Inherits DashboardCommandBar
    End Class

    Public Class RangeFilterToolsRibbonPageCategory
        Inherits XtraBars.Commands.Ribbon.ControlCommandBasedRibbonPageCategory(Of DashboardDesigner, Commands.DashboardCommandId)
    End Class

    Public Class RedoBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class SetCurrencyCultureBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class SkinsRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class TextBoxEditTextBarItem
        Inherits XtraBars.BarButtonItem
    End Class

    Public Class TextBoxFormatRibbonPage
        Inherits XtraBars.Ribbon.RibbonPage
    End Class

    Public Class TextBoxSettingsRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class TextBoxToolsBar
        Inherits DashboardCommandBar
    End Class

    Public Class TextBoxToolsRibbonPageCategory
        Inherits XtraBars.Commands.Ribbon.ControlCommandBasedRibbonPageCategory(Of DashboardDesigner, Commands.DashboardCommandId)
    End Class

    Public Class UndoBarItem
        Inherits XtraBars.BarButtonItem
    End Class

End Namespace
