Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class xINC380010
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
    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentResourceManager(GetType(xINC380010))
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem1 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem1 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemTotTimbrados = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemISREmp = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem3 = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.SimpleButtonBuscar = New DevExpress.XtraEditors.SimpleButton()
        Me.RadioGroup1 = New DevExpress.XtraEditors.RadioGroup()
        Me.ComboBoxEditMonth = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditYear = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditBusiness = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GridControlResumen = New DevExpress.XtraGrid.GridControl()
        Me.GridViewResumen = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumnCatSAT = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnConc = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnXML = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnLayout = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnVAR = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.RadioGroup1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditMonth.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditYear.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditBusiness.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControlResumen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewResumen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItem1, Me.BarButtonItem2, Me.BarButtonItemTotTimbrados, Me.BarButtonItemISREmp, Me.BarButtonItem3})
        Me.RibbonControl.MaxItemId = 15
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(1190, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(1190, 624)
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
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1, Me.RibbonPageGroup2})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "General"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItem1)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemTotTimbrados)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemISREmp)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Opciones"
        '
        'BarButtonItem1
        '
        Me.BarButtonItem1.Caption = "Ver Detalles XML"
        Me.BarButtonItem1.Id = 10
        Me.BarButtonItem1.ImageOptions.Image = CType(resources.GetObject("BarButtonItem1.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem1.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem1.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem1.Name = "BarButtonItem1"
        Me.BarButtonItem1.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BarButtonItemTotTimbrados
        '
        Me.BarButtonItemTotTimbrados.Caption = "Totales Timbrados"
        Me.BarButtonItemTotTimbrados.Id = 12
        Me.BarButtonItemTotTimbrados.ImageOptions.Image = CType(resources.GetObject("BarButtonItemTotTimbrados.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItemTotTimbrados.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItemTotTimbrados.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItemTotTimbrados.Name = "BarButtonItemTotTimbrados"
        '
        'BarButtonItemISREmp
        '
        Me.BarButtonItemISREmp.Caption = "ISR Empleados"
        Me.BarButtonItemISREmp.Id = 13
        Me.BarButtonItemISREmp.ImageOptions.Image = CType(resources.GetObject("BarButtonItemISREmp.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItemISREmp.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItemISREmp.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItemISREmp.Name = "BarButtonItemISREmp"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarButtonItem2)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarButtonItem3)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Exportar"
        '
        'BarButtonItem2
        '
        Me.BarButtonItem2.Caption = "Exportar Excel"
        Me.BarButtonItem2.Id = 11
        Me.BarButtonItem2.ImageOptions.Image = CType(resources.GetObject("BarButtonItem2.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem2.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem2.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem2.Name = "BarButtonItem2"
        '
        'BarButtonItem3
        '
        Me.BarButtonItem3.Caption = "Exportar Excel (Sin formato)"
        Me.BarButtonItem3.Id = 14
        Me.BarButtonItem3.ImageOptions.Image = CType(resources.GetObject("BarButtonItem3.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem3.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem3.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem3.Name = "BarButtonItem3"
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.SimpleButtonBuscar)
        Me.LayoutControl1.Controls.Add(Me.RadioGroup1)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditMonth)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditYear)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditBusiness)
        Me.LayoutControl1.Controls.Add(Me.GridControlResumen)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Nullable(Of System.Drawing.Rectangle)(New System.Drawing.Rectangle(-1078, 250, 650, 400))
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(1190, 624)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'SimpleButtonBuscar
        '
        Me.SimpleButtonBuscar.ImageOptions.Image = CType(resources.GetObject("SimpleButtonBuscar.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButtonBuscar.Location = New System.Drawing.Point(958, 36)
        Me.SimpleButtonBuscar.Name = "SimpleButtonBuscar"
        Me.SimpleButtonBuscar.Size = New System.Drawing.Size(119, 22)
        Me.SimpleButtonBuscar.StyleController = Me.LayoutControl1
        Me.SimpleButtonBuscar.TabIndex = 9
        Me.SimpleButtonBuscar.Text = "Buscar"
        '
        'RadioGroup1
        '
        Me.RadioGroup1.Location = New System.Drawing.Point(596, 36)
        Me.RadioGroup1.MenuManager = Me.RibbonControl
        Me.RadioGroup1.Name = "RadioGroup1"
        Me.RadioGroup1.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.RadioGroup1.Properties.Appearance.Options.UseBackColor = True
        Me.RadioGroup1.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Fecha Pago"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Fecha Timbrado")})
        Me.RadioGroup1.Size = New System.Drawing.Size(358, 25)
        Me.RadioGroup1.StyleController = Me.LayoutControl1
        ToolTipTitleItem1.Text = "VELTARIX"
        ToolTipItem1.LeftIndent = 6
        ToolTipItem1.Text = "Tipo de Filtro"
        SuperToolTip1.Items.Add(ToolTipTitleItem1)
        SuperToolTip1.Items.Add(ToolTipItem1)
        Me.RadioGroup1.SuperTip = SuperToolTip1
        Me.RadioGroup1.TabIndex = 8
        '
        'ComboBoxEditMonth
        '
        Me.ComboBoxEditMonth.Location = New System.Drawing.Point(335, 36)
        Me.ComboBoxEditMonth.MenuManager = Me.RibbonControl
        Me.ComboBoxEditMonth.Name = "ComboBoxEditMonth"
        Me.ComboBoxEditMonth.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditMonth.Properties.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.ComboBoxEditMonth.Size = New System.Drawing.Size(257, 20)
        Me.ComboBoxEditMonth.StyleController = Me.LayoutControl1
        Me.ComboBoxEditMonth.TabIndex = 7
        '
        'ComboBoxEditYear
        '
        Me.ComboBoxEditYear.Location = New System.Drawing.Point(60, 36)
        Me.ComboBoxEditYear.MenuManager = Me.RibbonControl
        Me.ComboBoxEditYear.Name = "ComboBoxEditYear"
        Me.ComboBoxEditYear.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditYear.Size = New System.Drawing.Size(223, 20)
        Me.ComboBoxEditYear.StyleController = Me.LayoutControl1
        Me.ComboBoxEditYear.TabIndex = 6
        '
        'ComboBoxEditBusiness
        '
        Me.ComboBoxEditBusiness.Location = New System.Drawing.Point(60, 12)
        Me.ComboBoxEditBusiness.MenuManager = Me.RibbonControl
        Me.ComboBoxEditBusiness.Name = "ComboBoxEditBusiness"
        Me.ComboBoxEditBusiness.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditBusiness.Size = New System.Drawing.Size(1118, 20)
        Me.ComboBoxEditBusiness.StyleController = Me.LayoutControl1
        Me.ComboBoxEditBusiness.TabIndex = 5
        '
        'GridControlResumen
        '
        Me.GridControlResumen.Location = New System.Drawing.Point(12, 65)
        Me.GridControlResumen.MainView = Me.GridViewResumen
        Me.GridControlResumen.MenuManager = Me.RibbonControl
        Me.GridControlResumen.Name = "GridControlResumen"
        Me.GridControlResumen.Size = New System.Drawing.Size(1166, 547)
        Me.GridControlResumen.TabIndex = 4
        Me.GridControlResumen.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewResumen})
        '
        'GridViewResumen
        '
        Me.GridViewResumen.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumnCatSAT, Me.GridColumnConc, Me.GridColumnXML, Me.GridColumnLayout, Me.GridColumnVAR})
        Me.GridViewResumen.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridViewResumen.GridControl = Me.GridControlResumen
        Me.GridViewResumen.GroupCount = 1
        Me.GridViewResumen.GroupSummary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Sum, "XML", Me.GridColumnXML, "XML={0:c2}"), New DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Sum, "LAYOUT", Me.GridColumnLayout, "LAYOUT={0:c2}"), New DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Sum, "VARIACION", Me.GridColumnVAR, "VARIACION={0:c2}")})
        Me.GridViewResumen.Name = "GridViewResumen"
        Me.GridViewResumen.OptionsBehavior.Editable = False
        Me.GridViewResumen.OptionsBehavior.ReadOnly = True
        Me.GridViewResumen.OptionsView.ShowFooter = True
        Me.GridViewResumen.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.GridColumnCatSAT, DevExpress.Data.ColumnSortOrder.Ascending)})
        '
        'GridColumnCatSAT
        '
        Me.GridColumnCatSAT.Caption = "Catalogo SAT"
        Me.GridColumnCatSAT.FieldName = "CATALOGO SAT"
        Me.GridColumnCatSAT.Name = "GridColumnCatSAT"
        Me.GridColumnCatSAT.Visible = True
        Me.GridColumnCatSAT.VisibleIndex = 0
        '
        'GridColumnConc
        '
        Me.GridColumnConc.Caption = "Concepto"
        Me.GridColumnConc.FieldName = "Concepto"
        Me.GridColumnConc.Name = "GridColumnConc"
        Me.GridColumnConc.Visible = True
        Me.GridColumnConc.VisibleIndex = 0
        '
        'GridColumnXML
        '
        Me.GridColumnXML.Caption = "XML"
        Me.GridColumnXML.DisplayFormat.FormatString = "c2"
        Me.GridColumnXML.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnXML.FieldName = "XML"
        Me.GridColumnXML.GroupFormat.FormatString = "c2"
        Me.GridColumnXML.GroupFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnXML.Name = "GridColumnXML"
        Me.GridColumnXML.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "XML", "XML={0:c2}")})
        Me.GridColumnXML.Visible = True
        Me.GridColumnXML.VisibleIndex = 1
        '
        'GridColumnLayout
        '
        Me.GridColumnLayout.Caption = "LAYOUT"
        Me.GridColumnLayout.DisplayFormat.FormatString = "c2"
        Me.GridColumnLayout.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnLayout.FieldName = "LAYOUT"
        Me.GridColumnLayout.GroupFormat.FormatString = "c2"
        Me.GridColumnLayout.GroupFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnLayout.Name = "GridColumnLayout"
        Me.GridColumnLayout.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "LAYOUT", "LAYOUT={0:c2}")})
        Me.GridColumnLayout.Visible = True
        Me.GridColumnLayout.VisibleIndex = 2
        '
        'GridColumnVAR
        '
        Me.GridColumnVAR.Caption = "VARIACION"
        Me.GridColumnVAR.DisplayFormat.FormatString = "c2"
        Me.GridColumnVAR.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnVAR.FieldName = "VARIACION"
        Me.GridColumnVAR.GroupFormat.FormatString = "c2"
        Me.GridColumnVAR.GroupFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnVAR.Name = "GridColumnVAR"
        Me.GridColumnVAR.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "VARIACION", "VARIACION={0:c2}")})
        Me.GridColumnVAR.Visible = True
        Me.GridColumnVAR.VisibleIndex = 3
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.LayoutControlItem3, Me.LayoutControlItem4, Me.LayoutControlItem5, Me.EmptySpaceItem1, Me.LayoutControlItem6})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(1190, 624)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.GridControlResumen
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 53)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(1170, 551)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.ComboBoxEditBusiness
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(1170, 24)
        Me.LayoutControlItem2.Text = "Empresa:"
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(45, 13)
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.ComboBoxEditYear
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 24)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(275, 29)
        Me.LayoutControlItem3.Text = "Ejercicio:"
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(45, 13)
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.ComboBoxEditMonth
        Me.LayoutControlItem4.Location = New System.Drawing.Point(275, 24)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(309, 29)
        Me.LayoutControlItem4.Text = "Periodo:"
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(45, 13)
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.RadioGroup1
        Me.LayoutControlItem5.Location = New System.Drawing.Point(584, 24)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(362, 29)
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem5.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(1069, 24)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(101, 29)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.SimpleButtonBuscar
        Me.LayoutControlItem6.Location = New System.Drawing.Point(946, 24)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(123, 29)
        Me.LayoutControlItem6.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem6.TextVisible = False
        '
        'xINC380010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1190, 787)
        Me.IconOptions.Icon = CType(resources.GetObject("xINC380010.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "xINC380010"
        Me.Text = "xINC380010"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.RadioGroup1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditMonth.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditYear.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditBusiness.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControlResumen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewResumen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents GridControlResumen As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewResumen As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ComboBoxEditBusiness As ComboBoxEdit
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ComboBoxEditMonth As ComboBoxEdit
    Friend WithEvents ComboBoxEditYear As ComboBoxEdit
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents RadioGroup1 As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents SimpleButtonBuscar As SimpleButton
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents GridColumnCatSAT As GridColumn
    Friend WithEvents GridColumnConc As GridColumn
    Friend WithEvents GridColumnXML As GridColumn
    Friend WithEvents GridColumnLayout As GridColumn
    Friend WithEvents GridColumnVAR As GridColumn
    Friend WithEvents BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemTotTimbrados As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemISREmp As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem3 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
End Class
