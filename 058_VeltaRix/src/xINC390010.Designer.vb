<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class xINC390010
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xINC390010))
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.TextEditCveConcepto = New DevExpress.XtraEditors.TextEdit()
        Me.GridControlXML = New DevExpress.XtraGrid.GridControl()
        Me.GridViewXML = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumnSerie = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnFolio = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnUUID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnEmisorRFC = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnERZ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnLE = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnRR = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnNombre = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnFhaTimbrado = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnNumEmpleado = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnFechaPago = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnTotalP = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnTotalD = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnTotalO = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnTotal = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnTotalConcepto = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.TextEditCveConcepto.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControlXML, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewXML, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.FormNameBarStaticItem, Me.BarButtonItem1})
        Me.RibbonControl.MaxItemId = 11
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[False]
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
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.TextEditCveConcepto)
        Me.LayoutControl1.Controls.Add(Me.GridControlXML)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Drawing.Rectangle(-1068, 125, 650, 400)
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(800, 289)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'TextEditCveConcepto
        '
        Me.TextEditCveConcepto.Enabled = False
        Me.TextEditCveConcepto.Location = New System.Drawing.Point(95, 12)
        Me.TextEditCveConcepto.MenuManager = Me.RibbonControl
        Me.TextEditCveConcepto.Name = "TextEditCveConcepto"
        Me.TextEditCveConcepto.Size = New System.Drawing.Size(303, 20)
        Me.TextEditCveConcepto.StyleController = Me.LayoutControl1
        Me.TextEditCveConcepto.TabIndex = 5
        '
        'GridControlXML
        '
        Me.GridControlXML.Location = New System.Drawing.Point(12, 36)
        Me.GridControlXML.MainView = Me.GridViewXML
        Me.GridControlXML.MenuManager = Me.RibbonControl
        Me.GridControlXML.Name = "GridControlXML"
        Me.GridControlXML.Size = New System.Drawing.Size(776, 241)
        Me.GridControlXML.TabIndex = 4
        Me.GridControlXML.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewXML})
        '
        'GridViewXML
        '
        Me.GridViewXML.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumnSerie, Me.GridColumnFolio, Me.GridColumnUUID, Me.GridColumnEmisorRFC, Me.GridColumnERZ, Me.GridColumnLE, Me.GridColumnRR, Me.GridColumnNombre, Me.GridColumnFhaTimbrado, Me.GridColumnNumEmpleado, Me.GridColumnFechaPago, Me.GridColumnTotalP, Me.GridColumnTotalD, Me.GridColumnTotalO, Me.GridColumnTotal, Me.GridColumnTotalConcepto})
        Me.GridViewXML.GridControl = Me.GridControlXML
        Me.GridViewXML.Name = "GridViewXML"
        Me.GridViewXML.OptionsBehavior.Editable = False
        Me.GridViewXML.OptionsBehavior.[ReadOnly] = True
        Me.GridViewXML.OptionsView.ColumnAutoWidth = False
        Me.GridViewXML.OptionsView.ShowFooter = True
        '
        'GridColumnSerie
        '
        Me.GridColumnSerie.Caption = "Serie"
        Me.GridColumnSerie.FieldName = "Serie"
        Me.GridColumnSerie.Name = "GridColumnSerie"
        Me.GridColumnSerie.Visible = True
        Me.GridColumnSerie.VisibleIndex = 0
        '
        'GridColumnFolio
        '
        Me.GridColumnFolio.Caption = "Folio"
        Me.GridColumnFolio.FieldName = "Folio"
        Me.GridColumnFolio.Name = "GridColumnFolio"
        Me.GridColumnFolio.Visible = True
        Me.GridColumnFolio.VisibleIndex = 1
        '
        'GridColumnUUID
        '
        Me.GridColumnUUID.Caption = "UUID"
        Me.GridColumnUUID.FieldName = "UUID"
        Me.GridColumnUUID.Name = "GridColumnUUID"
        Me.GridColumnUUID.Visible = True
        Me.GridColumnUUID.VisibleIndex = 2
        '
        'GridColumnEmisorRFC
        '
        Me.GridColumnEmisorRFC.Caption = "Emisor RFC"
        Me.GridColumnEmisorRFC.FieldName = "EmisorRFC"
        Me.GridColumnEmisorRFC.Name = "GridColumnEmisorRFC"
        Me.GridColumnEmisorRFC.Visible = True
        Me.GridColumnEmisorRFC.VisibleIndex = 3
        '
        'GridColumnERZ
        '
        Me.GridColumnERZ.Caption = "Emisor Razon Social"
        Me.GridColumnERZ.FieldName = "EmisorRazonSocial"
        Me.GridColumnERZ.Name = "GridColumnERZ"
        Me.GridColumnERZ.Visible = True
        Me.GridColumnERZ.VisibleIndex = 4
        '
        'GridColumnLE
        '
        Me.GridColumnLE.Caption = "Lugar Expedición"
        Me.GridColumnLE.FieldName = "LugarExpedicion"
        Me.GridColumnLE.Name = "GridColumnLE"
        Me.GridColumnLE.Visible = True
        Me.GridColumnLE.VisibleIndex = 5
        '
        'GridColumnRR
        '
        Me.GridColumnRR.Caption = "Receptor RFC"
        Me.GridColumnRR.FieldName = "ReceptorRFC"
        Me.GridColumnRR.Name = "GridColumnRR"
        Me.GridColumnRR.Visible = True
        Me.GridColumnRR.VisibleIndex = 6
        '
        'GridColumnNombre
        '
        Me.GridColumnNombre.Caption = "Nombre"
        Me.GridColumnNombre.FieldName = "Nombre"
        Me.GridColumnNombre.Name = "GridColumnNombre"
        Me.GridColumnNombre.Visible = True
        Me.GridColumnNombre.VisibleIndex = 7
        '
        'GridColumnFhaTimbrado
        '
        Me.GridColumnFhaTimbrado.Caption = "Fecha Timbrado"
        Me.GridColumnFhaTimbrado.FieldName = "FechaTimbrado"
        Me.GridColumnFhaTimbrado.Name = "GridColumnFhaTimbrado"
        Me.GridColumnFhaTimbrado.Visible = True
        Me.GridColumnFhaTimbrado.VisibleIndex = 8
        '
        'GridColumnNumEmpleado
        '
        Me.GridColumnNumEmpleado.Caption = "Num Empleado"
        Me.GridColumnNumEmpleado.FieldName = "NumEmpleado"
        Me.GridColumnNumEmpleado.Name = "GridColumnNumEmpleado"
        Me.GridColumnNumEmpleado.Visible = True
        Me.GridColumnNumEmpleado.VisibleIndex = 9
        '
        'GridColumnFechaPago
        '
        Me.GridColumnFechaPago.Caption = "Fecha Pago"
        Me.GridColumnFechaPago.FieldName = "FechaPago"
        Me.GridColumnFechaPago.Name = "GridColumnFechaPago"
        Me.GridColumnFechaPago.Visible = True
        Me.GridColumnFechaPago.VisibleIndex = 10
        '
        'GridColumnTotalP
        '
        Me.GridColumnTotalP.Caption = "Total Percepciones"
        Me.GridColumnTotalP.DisplayFormat.FormatString = "c2"
        Me.GridColumnTotalP.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnTotalP.FieldName = "TotalPercepciones"
        Me.GridColumnTotalP.Name = "GridColumnTotalP"
        Me.GridColumnTotalP.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TotalPercepciones", "{0:c2}")})
        Me.GridColumnTotalP.Visible = True
        Me.GridColumnTotalP.VisibleIndex = 11
        '
        'GridColumnTotalD
        '
        Me.GridColumnTotalD.Caption = "Total Deducciones"
        Me.GridColumnTotalD.DisplayFormat.FormatString = "c2"
        Me.GridColumnTotalD.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnTotalD.FieldName = "TotalDeducciones"
        Me.GridColumnTotalD.Name = "GridColumnTotalD"
        Me.GridColumnTotalD.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TotalDeducciones", "{0:c2}")})
        Me.GridColumnTotalD.Visible = True
        Me.GridColumnTotalD.VisibleIndex = 12
        '
        'GridColumnTotalO
        '
        Me.GridColumnTotalO.Caption = "Total Otros Pagos"
        Me.GridColumnTotalO.DisplayFormat.FormatString = "c2"
        Me.GridColumnTotalO.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnTotalO.FieldName = "TotalOtrosPagos"
        Me.GridColumnTotalO.Name = "GridColumnTotalO"
        Me.GridColumnTotalO.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TotalOtrosPagos", "{0:c2}")})
        Me.GridColumnTotalO.Visible = True
        Me.GridColumnTotalO.VisibleIndex = 13
        '
        'GridColumnTotal
        '
        Me.GridColumnTotal.Caption = "Total"
        Me.GridColumnTotal.DisplayFormat.FormatString = "c2"
        Me.GridColumnTotal.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnTotal.FieldName = "total"
        Me.GridColumnTotal.Name = "GridColumnTotal"
        Me.GridColumnTotal.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "total", "{0:c2}")})
        Me.GridColumnTotal.Visible = True
        Me.GridColumnTotal.VisibleIndex = 14
        '
        'GridColumnTotalConcepto
        '
        Me.GridColumnTotalConcepto.Caption = "Total Concepto"
        Me.GridColumnTotalConcepto.DisplayFormat.FormatString = "c2"
        Me.GridColumnTotalConcepto.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnTotalConcepto.FieldName = "TotalConcepto"
        Me.GridColumnTotalConcepto.Name = "GridColumnTotalConcepto"
        Me.GridColumnTotalConcepto.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TotalConcepto", "{0:c2}")})
        Me.GridColumnTotalConcepto.Visible = True
        Me.GridColumnTotalConcepto.VisibleIndex = 15
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[False]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.EmptySpaceItem1})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(800, 289)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.GridControlXML
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 24)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(780, 245)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.TextEditCveConcepto
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(390, 24)
        Me.LayoutControlItem2.Text = "Clave Concepto:"
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(80, 13)
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(390, 0)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(390, 24)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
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
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Opciones"
        '
        'BarButtonItem1
        '
        Me.BarButtonItem1.Caption = "Exportar Excel"
        Me.BarButtonItem1.Id = 10
        Me.BarButtonItem1.ImageOptions.Image = CType(resources.GetObject("BarButtonItem1.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem1.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem1.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem1.Name = "BarButtonItem1"
        '
        'xINC390010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.IconOptions.Icon = CType(resources.GetObject("xINC390010.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "xINC390010"
        Me.Text = "xINC390010"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.TextEditCveConcepto.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControlXML, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewXML, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents GridControlXML As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewXML As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents TextEditCveConcepto As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents GridColumnSerie As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnFolio As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnUUID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnEmisorRFC As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnERZ As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnLE As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnRR As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnNombre As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnFhaTimbrado As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnNumEmpleado As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnFechaPago As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnTotalP As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnTotalD As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnTotalO As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnTotal As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnTotalConcepto As DevExpress.XtraGrid.Columns.GridColumn
End Class
