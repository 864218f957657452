Partial Class Form1
    Inherits System.Windows.Forms.Form

'''<summary>
'''Required method for Designer support - do not modify
'''the contents of this method with the code editor.
'''</summary>
<System.Diagnostics.DebuggerStepThrough()>
Private Sub InitializeComponentPart5()
        Me.PieLabelsTooltipsArgumentBarItem2.Id = 60
        Me.PieLabelsTooltipsArgumentBarItem2.Name = "PieLabelsTooltipsArgumentBarItem2"
        Me.PieLabelsTooltipsValueBarItem2.Id = 61
        Me.PieLabelsTooltipsValueBarItem2.Name = "PieLabelsTooltipsValueBarItem2"
        Me.PieLabelsTooltipsArgumentAndValueBarItem2.Id = 62
        Me.PieLabelsTooltipsArgumentAndValueBarItem2.Name = "PieLabelsTooltipsArgumentAndValueBarItem2"
        Me.PieLabelsTooltipsPercentBarItem2.Id = 63
        Me.PieLabelsTooltipsPercentBarItem2.Name = "PieLabelsTooltipsPercentBarItem2"
        Me.PieLabelsTooltipsValueAndPercentBarItem2.Id = 64
        Me.PieLabelsTooltipsValueAndPercentBarItem2.Name = "PieLabelsTooltipsValueAndPercentBarItem2"
        Me.PieLabelsTooltipsArgumentAndPercentBarItem2.Id = 65
        Me.PieLabelsTooltipsArgumentAndPercentBarItem2.Name = "PieLabelsTooltipsArgumentAndPercentBarItem2"
        Me.PieLabelsTooltipsArgumentValueAndPercentBarItem2.Id = 66
        Me.PieLabelsTooltipsArgumentValueAndPercentBarItem2.Name = "PieLabelsTooltipsArgumentValueAndPercentBarItem2"
        Me.PieStylePieBarItem2.Id = 67
        Me.PieStylePieBarItem2.Name = "PieStylePieBarItem2"
        Me.PieStyleDonutBarItem2.Id = 68
        Me.PieStyleDonutBarItem2.Name = "PieStyleDonutBarItem2"
        Me.GaugeStyleFullCircularBarItem2.Id = 69
        Me.GaugeStyleFullCircularBarItem2.Name = "GaugeStyleFullCircularBarItem2"
        Me.GaugeStyleHalfCircularBarItem2.Id = 70
        Me.GaugeStyleHalfCircularBarItem2.Name = "GaugeStyleHalfCircularBarItem2"
        Me.GaugeStyleLeftQuarterCircularBarItem2.Id = 71
        Me.GaugeStyleLeftQuarterCircularBarItem2.Name = "GaugeStyleLeftQuarterCircularBarItem2"
        Me.GaugeStyleRightQuarterCircularBarItem2.Id = 72
        Me.GaugeStyleRightQuarterCircularBarItem2.Name = "GaugeStyleRightQuarterCircularBarItem2"
        Me.GaugeStyleThreeForthCircularBarItem2.Id = 73
        Me.GaugeStyleThreeForthCircularBarItem2.Name = "GaugeStyleThreeForthCircularBarItem2"
        Me.GaugeStyleLinearHorizontalBarItem2.Id = 74
        Me.GaugeStyleLinearHorizontalBarItem2.Name = "GaugeStyleLinearHorizontalBarItem2"
        Me.GaugeStyleLinearVerticalBarItem2.Id = 75
        Me.GaugeStyleLinearVerticalBarItem2.Name = "GaugeStyleLinearVerticalBarItem2"
        Me.ImageToolsBar1.Control = Me.DashboardDesigner1
        Me.ImageToolsBar1.DockCol = 2
        Me.ImageToolsBar1.DockRow = 1
        Me.ImageToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.ImageToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ImageLoadBarItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageImportBarItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageSizeModeClipBarItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageSizeModeStretchBarItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageSizeModeSqueezeBarItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageSizeModeZoomBarItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentTopLeftBarItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentCenterLeftBarItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentBottomLeftBarItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentTopCenterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentCenterCenterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentBottomCenterBarItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentTopRightBarItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentCenterRightBarItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentBottomRightBarItem2)})
        Me.ImageToolsBar1.Visible = False
        Me.ImageLoadBarItem2.Id = 82
        Me.ImageLoadBarItem2.Name = "ImageLoadBarItem2"
        Me.ImageImportBarItem2.Id = 83
        Me.ImageImportBarItem2.Name = "ImageImportBarItem2"
        Me.ImageSizeModeClipBarItem2.Id = 84
        Me.ImageSizeModeClipBarItem2.Name = "ImageSizeModeClipBarItem2"
        Me.ImageSizeModeStretchBarItem2.Id = 85
        Me.ImageSizeModeStretchBarItem2.Name = "ImageSizeModeStretchBarItem2"
        Me.ImageSizeModeSqueezeBarItem2.Id = 86
        Me.ImageSizeModeSqueezeBarItem2.Name = "ImageSizeModeSqueezeBarItem2"
        Me.ImageSizeModeZoomBarItem2.Id = 87
        Me.ImageSizeModeZoomBarItem2.Name = "ImageSizeModeZoomBarItem2"
        Me.ImageAlignmentTopLeftBarItem2.Id = 88
        Me.ImageAlignmentTopLeftBarItem2.Name = "ImageAlignmentTopLeftBarItem2"
        Me.ImageAlignmentTopLeftBarItem2.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentCenterLeftBarItem2.Id = 89
        Me.ImageAlignmentCenterLeftBarItem2.Name = "ImageAlignmentCenterLeftBarItem2"
        Me.ImageAlignmentCenterLeftBarItem2.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentBottomLeftBarItem2.Id = 90
        Me.ImageAlignmentBottomLeftBarItem2.Name = "ImageAlignmentBottomLeftBarItem2"
        Me.ImageAlignmentBottomLeftBarItem2.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentTopCenterBarItem2.Id = 91
        Me.ImageAlignmentTopCenterBarItem2.Name = "ImageAlignmentTopCenterBarItem2"
        Me.ImageAlignmentTopCenterBarItem2.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentCenterCenterBarItem2.Id = 92
        Me.ImageAlignmentCenterCenterBarItem2.Name = "ImageAlignmentCenterCenterBarItem2"
        Me.ImageAlignmentCenterCenterBarItem2.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentBottomCenterBarItem2.Id = 93
        Me.ImageAlignmentBottomCenterBarItem2.Name = "ImageAlignmentBottomCenterBarItem2"
        Me.ImageAlignmentBottomCenterBarItem2.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentTopRightBarItem2.Id = 94
        Me.ImageAlignmentTopRightBarItem2.Name = "ImageAlignmentTopRightBarItem2"
        Me.ImageAlignmentTopRightBarItem2.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentCenterRightBarItem2.Id = 95
        Me.ImageAlignmentCenterRightBarItem2.Name = "ImageAlignmentCenterRightBarItem2"
        Me.ImageAlignmentCenterRightBarItem2.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentBottomRightBarItem2.Id = 96
        Me.ImageAlignmentBottomRightBarItem2.Name = "ImageAlignmentBottomRightBarItem2"
        Me.ImageAlignmentBottomRightBarItem2.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.TextBoxToolsBar1.Control = Me.DashboardDesigner1
        Me.TextBoxToolsBar1.DockCol = 1
        Me.TextBoxToolsBar1.DockRow = 1
        Me.TextBoxToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.TextBoxToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.TextBoxEditTextBarItem2)})
        Me.TextBoxToolsBar1.Visible = False
        Me.TextBoxEditTextBarItem2.Id = 97
        Me.TextBoxEditTextBarItem2.Name = "TextBoxEditTextBarItem2"
        Me.RangeFilterLineSeriesTypeBarItem2.Id = 76
        Me.RangeFilterLineSeriesTypeBarItem2.Name = "RangeFilterLineSeriesTypeBarItem2"
        Me.RangeFilterStackedLineSeriesTypeBarItem2.Id = 77
        Me.RangeFilterStackedLineSeriesTypeBarItem2.Name = "RangeFilterStackedLineSeriesTypeBarItem2"
        Me.RangeFilterFullStackedLineSeriesTypeBarItem2.Id = 78
        Me.RangeFilterFullStackedLineSeriesTypeBarItem2.Name = "RangeFilterFullStackedLineSeriesTypeBarItem2"
        Me.RangeFilterAreaSeriesTypeBarItem2.Id = 79
        Me.RangeFilterAreaSeriesTypeBarItem2.Name = "RangeFilterAreaSeriesTypeBarItem2"
        Me.RangeFilterStackedAreaSeriesTypeBarItem2.Id = 80
        Me.RangeFilterStackedAreaSeriesTypeBarItem2.Name = "RangeFilterStackedAreaSeriesTypeBarItem2"
        Me.RangeFilterFullStackedAreaSeriesTypeBarItem2.Id = 81
        Me.RangeFilterFullStackedAreaSeriesTypeBarItem2.Name = "RangeFilterFullStackedAreaSeriesTypeBarItem2"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(888, 261)
        Me.Controls.Add(Me.DashboardDesigner1)
        Me.Controls.Add(Me.RibbonControl1)
        Me.Controls.Add(Me.DashboardBackstageViewControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "Form1"
        Me.Text = "Form1"
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DashboardBackstageViewControl1.ResumeLayout(False)
        CType(Me.DashboardBarAndDockingController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BackstageViewClientControl1.ResumeLayout(False)
        CType(Me.DashboardBarController1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemSpinEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemSpinEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
