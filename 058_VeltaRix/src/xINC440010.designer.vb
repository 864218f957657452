<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class xINC440010
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xINC440010))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.GridControlXMLxEmp = New DevExpress.XtraGrid.GridControl()
        Me.GridViewXMLxEmp = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumnIdRecNom = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnSerie = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnFolio = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnUUID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnNumEmpleado = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnNombre = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnPerPago = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnPerDesc = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnTipoNomina = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnTotPerc = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnTotDec = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnTotOtPag = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnTotal = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnImpConcepto = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.GridColumnNumDiaPag = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.GridControlXMLxEmp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewXMLxEmp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItem1, Me.BarButtonItem2})
        Me.RibbonControl.MaxItemId = 12
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Left
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(800, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(800, 289)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "exit_24_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(1, "user_32.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(2, "win_32_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(3, "Help.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(4, "1412975925_Revert.png")
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "General"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItem1)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItem2)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Opciones"
        '
        'BarButtonItem1
        '
        Me.BarButtonItem1.Caption = "Ver XML"
        Me.BarButtonItem1.Id = 10
        Me.BarButtonItem1.ImageOptions.Image = CType(resources.GetObject("BarButtonItem1.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem1.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem1.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem1.Name = "BarButtonItem1"
        '
        'BarButtonItem2
        '
        Me.BarButtonItem2.Caption = "Exportar Excel"
        Me.BarButtonItem2.Id = 11
        Me.BarButtonItem2.ImageOptions.Image = CType(resources.GetObject("BarButtonItem2.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem2.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem2.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem2.Name = "BarButtonItem2"
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.GridControlXMLxEmp)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(800, 289)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'GridControlXMLxEmp
        '
        Me.GridControlXMLxEmp.Location = New System.Drawing.Point(12, 12)
        Me.GridControlXMLxEmp.MainView = Me.GridViewXMLxEmp
        Me.GridControlXMLxEmp.MenuManager = Me.RibbonControl
        Me.GridControlXMLxEmp.Name = "GridControlXMLxEmp"
        Me.GridControlXMLxEmp.Size = New System.Drawing.Size(776, 265)
        Me.GridControlXMLxEmp.TabIndex = 4
        Me.GridControlXMLxEmp.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewXMLxEmp})
        '
        'GridViewXMLxEmp
        '
        Me.GridViewXMLxEmp.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumnIdRecNom, Me.GridColumnSerie, Me.GridColumnFolio, Me.GridColumnUUID, Me.GridColumnNumEmpleado, Me.GridColumnNombre, Me.GridColumnPerPago, Me.GridColumnPerDesc, Me.GridColumnTipoNomina, Me.GridColumnNumDiaPag, Me.GridColumnTotPerc, Me.GridColumnTotDec, Me.GridColumnTotOtPag, Me.GridColumnTotal, Me.GridColumnImpConcepto})
        Me.GridViewXMLxEmp.GridControl = Me.GridControlXMLxEmp
        Me.GridViewXMLxEmp.Name = "GridViewXMLxEmp"
        Me.GridViewXMLxEmp.OptionsBehavior.Editable = False
        Me.GridViewXMLxEmp.OptionsBehavior.ReadOnly = True
        Me.GridViewXMLxEmp.OptionsView.ShowFooter = True
        '
        'GridColumnIdRecNom
        '
        Me.GridColumnIdRecNom.Caption = "Id"
        Me.GridColumnIdRecNom.FieldName = "IdReciboNomina"
        Me.GridColumnIdRecNom.Name = "GridColumnIdRecNom"
        Me.GridColumnIdRecNom.Visible = True
        Me.GridColumnIdRecNom.VisibleIndex = 0
        '
        'GridColumnSerie
        '
        Me.GridColumnSerie.Caption = "Serie"
        Me.GridColumnSerie.FieldName = "Serie"
        Me.GridColumnSerie.Name = "GridColumnSerie"
        Me.GridColumnSerie.Visible = True
        Me.GridColumnSerie.VisibleIndex = 1
        '
        'GridColumnFolio
        '
        Me.GridColumnFolio.Caption = "Folio"
        Me.GridColumnFolio.FieldName = "Folio"
        Me.GridColumnFolio.Name = "GridColumnFolio"
        Me.GridColumnFolio.Visible = True
        Me.GridColumnFolio.VisibleIndex = 3
        '
        'GridColumnUUID
        '
        Me.GridColumnUUID.Caption = "UUID"
        Me.GridColumnUUID.FieldName = "UUID"
        Me.GridColumnUUID.Name = "GridColumnUUID"
        Me.GridColumnUUID.Visible = True
        Me.GridColumnUUID.VisibleIndex = 2
        '
        'GridColumnNumEmpleado
        '
        Me.GridColumnNumEmpleado.Caption = "NumEmpleado"
        Me.GridColumnNumEmpleado.FieldName = "NumEmpleado"
        Me.GridColumnNumEmpleado.Name = "GridColumnNumEmpleado"
        Me.GridColumnNumEmpleado.Visible = True
        Me.GridColumnNumEmpleado.VisibleIndex = 4
        '
        'GridColumnNombre
        '
        Me.GridColumnNombre.Caption = "Nombre"
        Me.GridColumnNombre.FieldName = "Nombre"
        Me.GridColumnNombre.Name = "GridColumnNombre"
        Me.GridColumnNombre.Visible = True
        Me.GridColumnNombre.VisibleIndex = 5
        '
        'GridColumnPerPago
        '
        Me.GridColumnPerPago.Caption = "Periodicidad"
        Me.GridColumnPerPago.FieldName = "PeriodicidadPago"
        Me.GridColumnPerPago.Name = "GridColumnPerPago"
        Me.GridColumnPerPago.Visible = True
        Me.GridColumnPerPago.VisibleIndex = 6
        '
        'GridColumnPerDesc
        '
        Me.GridColumnPerDesc.Caption = "DescripcionPeriodicidad"
        Me.GridColumnPerDesc.FieldName = "PeriodicidadDescripcion"
        Me.GridColumnPerDesc.Name = "GridColumnPerDesc"
        Me.GridColumnPerDesc.Visible = True
        Me.GridColumnPerDesc.VisibleIndex = 7
        '
        'GridColumnTipoNomina
        '
        Me.GridColumnTipoNomina.Caption = "TipoNomina"
        Me.GridColumnTipoNomina.FieldName = "TipoNomina"
        Me.GridColumnTipoNomina.Name = "GridColumnTipoNomina"
        Me.GridColumnTipoNomina.Visible = True
        Me.GridColumnTipoNomina.VisibleIndex = 8
        '
        'GridColumnTotPerc
        '
        Me.GridColumnTotPerc.Caption = "TotalPercepciones"
        Me.GridColumnTotPerc.DisplayFormat.FormatString = "c2"
        Me.GridColumnTotPerc.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnTotPerc.FieldName = "TotalPercepciones"
        Me.GridColumnTotPerc.Name = "GridColumnTotPerc"
        Me.GridColumnTotPerc.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TotalPercepciones", "{0:c2}")})
        Me.GridColumnTotPerc.Visible = True
        Me.GridColumnTotPerc.VisibleIndex = 10
        '
        'GridColumnTotDec
        '
        Me.GridColumnTotDec.Caption = "TotalDeducciones"
        Me.GridColumnTotDec.DisplayFormat.FormatString = "c2"
        Me.GridColumnTotDec.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnTotDec.FieldName = "TotalDeducciones"
        Me.GridColumnTotDec.Name = "GridColumnTotDec"
        Me.GridColumnTotDec.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TotalDeducciones", "{0:c2}")})
        Me.GridColumnTotDec.Visible = True
        Me.GridColumnTotDec.VisibleIndex = 11
        '
        'GridColumnTotOtPag
        '
        Me.GridColumnTotOtPag.Caption = "TotalOtrosPagos"
        Me.GridColumnTotOtPag.DisplayFormat.FormatString = "c2"
        Me.GridColumnTotOtPag.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnTotOtPag.FieldName = "TotalOtrosPagos"
        Me.GridColumnTotOtPag.Name = "GridColumnTotOtPag"
        Me.GridColumnTotOtPag.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TotalOtrosPagos", "{0:c2}")})
        Me.GridColumnTotOtPag.Visible = True
        Me.GridColumnTotOtPag.VisibleIndex = 12
        '
        'GridColumnTotal
        '
        Me.GridColumnTotal.Caption = "Total"
        Me.GridColumnTotal.DisplayFormat.FormatString = "c2"
        Me.GridColumnTotal.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnTotal.FieldName = "Total"
        Me.GridColumnTotal.Name = "GridColumnTotal"
        Me.GridColumnTotal.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Total", "{0:c2}")})
        Me.GridColumnTotal.Visible = True
        Me.GridColumnTotal.VisibleIndex = 13
        '
        'GridColumnImpConcepto
        '
        Me.GridColumnImpConcepto.Caption = "ImporteConcepto"
        Me.GridColumnImpConcepto.DisplayFormat.FormatString = "c2"
        Me.GridColumnImpConcepto.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnImpConcepto.FieldName = "ImporteConcepto"
        Me.GridColumnImpConcepto.Name = "GridColumnImpConcepto"
        Me.GridColumnImpConcepto.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "ImporteConcepto", "{0:c2}")})
        Me.GridColumnImpConcepto.Visible = True
        Me.GridColumnImpConcepto.VisibleIndex = 14
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(800, 289)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.GridControlXMLxEmp
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(780, 269)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'GridColumnNumDiaPag
        '
        Me.GridColumnNumDiaPag.Caption = "NumDiasPagados"
        Me.GridColumnNumDiaPag.FieldName = "NumDiasPagados"
        Me.GridColumnNumDiaPag.Name = "GridColumnNumDiaPag"
        Me.GridColumnNumDiaPag.Visible = True
        Me.GridColumnNumDiaPag.VisibleIndex = 9
        '
        'xINC440010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.IconOptions.Icon = CType(resources.GetObject("xINC440010.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "xINC440010"
        Me.Text = "xINC440010"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.GridControlXMLxEmp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewXMLxEmp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents GridControlXMLxEmp As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewXMLxEmp As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents GridColumnIdRecNom As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnSerie As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnFolio As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnNumEmpleado As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnNombre As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnTotPerc As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnTotDec As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnTotOtPag As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnTotal As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnUUID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnPerPago As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnPerDesc As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnTipoNomina As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnImpConcepto As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnNumDiaPag As DevExpress.XtraGrid.Columns.GridColumn
End Class
