<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class xINC400010
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xINC400010))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItemExportarExcel = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.SimpleButtonBuscar = New DevExpress.XtraEditors.SimpleButton()
        Me.RadioGroupTConcepto = New DevExpress.XtraEditors.RadioGroup()
        Me.ComboBoxEditCveConcepto = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditCveSAT = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditMes = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditAnio = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GridControlVariacionDet = New DevExpress.XtraGrid.GridControl()
        Me.GridViewVariacionDet = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumnCveTrab = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnCveConcepto = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnCveSAT = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnConcepto = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnNombre = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnNorberia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnNomina = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnDiff = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem7 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem2 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.RadioGroupTConcepto.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditCveConcepto.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditCveSAT.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditMes.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditAnio.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControlVariacionDet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewVariacionDet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItemExportarExcel})
        Me.RibbonControl.MaxItemId = 11
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Far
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
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemExportarExcel)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Opciones"
        '
        'BarButtonItemExportarExcel
        '
        Me.BarButtonItemExportarExcel.Caption = "Exportar Excel"
        Me.BarButtonItemExportarExcel.Id = 10
        Me.BarButtonItemExportarExcel.ImageOptions.Image = CType(resources.GetObject("BarButtonItemExportarExcel.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItemExportarExcel.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItemExportarExcel.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItemExportarExcel.Name = "BarButtonItemExportarExcel"
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.SimpleButtonBuscar)
        Me.LayoutControl1.Controls.Add(Me.RadioGroupTConcepto)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditCveConcepto)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditCveSAT)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditMes)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditAnio)
        Me.LayoutControl1.Controls.Add(Me.GridControlVariacionDet)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Nullable(Of System.Drawing.Rectangle)(New System.Drawing.Rectangle(716, 127, 650, 400))
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(800, 289)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'SimpleButtonBuscar
        '
        Me.SimpleButtonBuscar.Enabled = False
        Me.SimpleButtonBuscar.ImageOptions.Image = CType(resources.GetObject("SimpleButtonBuscar.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButtonBuscar.Location = New System.Drawing.Point(728, 41)
        Me.SimpleButtonBuscar.Name = "SimpleButtonBuscar"
        Me.SimpleButtonBuscar.Size = New System.Drawing.Size(60, 22)
        Me.SimpleButtonBuscar.StyleController = Me.LayoutControl1
        Me.SimpleButtonBuscar.TabIndex = 10
        Me.SimpleButtonBuscar.Text = "Buscar"
        Me.SimpleButtonBuscar.Visible = False
        '
        'RadioGroupTConcepto
        '
        Me.RadioGroupTConcepto.Enabled = False
        Me.RadioGroupTConcepto.Location = New System.Drawing.Point(404, 12)
        Me.RadioGroupTConcepto.MenuManager = Me.RibbonControl
        Me.RadioGroupTConcepto.Name = "RadioGroupTConcepto"
        Me.RadioGroupTConcepto.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Percepción"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Deducción"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Otros Pagos")})
        Me.RadioGroupTConcepto.Size = New System.Drawing.Size(249, 25)
        Me.RadioGroupTConcepto.StyleController = Me.LayoutControl1
        Me.RadioGroupTConcepto.TabIndex = 9
        '
        'ComboBoxEditCveConcepto
        '
        Me.ComboBoxEditCveConcepto.Enabled = False
        Me.ComboBoxEditCveConcepto.Location = New System.Drawing.Point(288, 41)
        Me.ComboBoxEditCveConcepto.MenuManager = Me.RibbonControl
        Me.ComboBoxEditCveConcepto.Name = "ComboBoxEditCveConcepto"
        Me.ComboBoxEditCveConcepto.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditCveConcepto.Size = New System.Drawing.Size(112, 20)
        Me.ComboBoxEditCveConcepto.StyleController = Me.LayoutControl1
        Me.ComboBoxEditCveConcepto.TabIndex = 8
        '
        'ComboBoxEditCveSAT
        '
        Me.ComboBoxEditCveSAT.Enabled = False
        Me.ComboBoxEditCveSAT.Location = New System.Drawing.Point(95, 41)
        Me.ComboBoxEditCveSAT.MenuManager = Me.RibbonControl
        Me.ComboBoxEditCveSAT.Name = "ComboBoxEditCveSAT"
        Me.ComboBoxEditCveSAT.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditCveSAT.Size = New System.Drawing.Size(106, 20)
        Me.ComboBoxEditCveSAT.StyleController = Me.LayoutControl1
        Me.ComboBoxEditCveSAT.TabIndex = 7
        '
        'ComboBoxEditMes
        '
        Me.ComboBoxEditMes.Enabled = False
        Me.ComboBoxEditMes.Location = New System.Drawing.Point(288, 12)
        Me.ComboBoxEditMes.MenuManager = Me.RibbonControl
        Me.ComboBoxEditMes.Name = "ComboBoxEditMes"
        Me.ComboBoxEditMes.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditMes.Size = New System.Drawing.Size(112, 20)
        Me.ComboBoxEditMes.StyleController = Me.LayoutControl1
        Me.ComboBoxEditMes.TabIndex = 6
        '
        'ComboBoxEditAnio
        '
        Me.ComboBoxEditAnio.Enabled = False
        Me.ComboBoxEditAnio.Location = New System.Drawing.Point(95, 12)
        Me.ComboBoxEditAnio.MenuManager = Me.RibbonControl
        Me.ComboBoxEditAnio.Name = "ComboBoxEditAnio"
        Me.ComboBoxEditAnio.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditAnio.Size = New System.Drawing.Size(106, 20)
        Me.ComboBoxEditAnio.StyleController = Me.LayoutControl1
        Me.ComboBoxEditAnio.TabIndex = 5
        '
        'GridControlVariacionDet
        '
        Me.GridControlVariacionDet.Location = New System.Drawing.Point(12, 67)
        Me.GridControlVariacionDet.MainView = Me.GridViewVariacionDet
        Me.GridControlVariacionDet.MenuManager = Me.RibbonControl
        Me.GridControlVariacionDet.Name = "GridControlVariacionDet"
        Me.GridControlVariacionDet.Size = New System.Drawing.Size(776, 210)
        Me.GridControlVariacionDet.TabIndex = 4
        Me.GridControlVariacionDet.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewVariacionDet})
        '
        'GridViewVariacionDet
        '
        Me.GridViewVariacionDet.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumnCveTrab, Me.GridColumnCveConcepto, Me.GridColumnCveSAT, Me.GridColumnConcepto, Me.GridColumnNombre, Me.GridColumnNorberia, Me.GridColumnNomina, Me.GridColumnDiff})
        Me.GridViewVariacionDet.GridControl = Me.GridControlVariacionDet
        Me.GridViewVariacionDet.Name = "GridViewVariacionDet"
        Me.GridViewVariacionDet.OptionsBehavior.Editable = False
        Me.GridViewVariacionDet.OptionsBehavior.ReadOnly = True
        Me.GridViewVariacionDet.OptionsView.ShowFooter = True
        '
        'GridColumnCveTrab
        '
        Me.GridColumnCveTrab.Caption = "Clave Trabajador"
        Me.GridColumnCveTrab.FieldName = "CLAVE_TRABAJADOR"
        Me.GridColumnCveTrab.Name = "GridColumnCveTrab"
        Me.GridColumnCveTrab.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "CLAVE_TRABAJADOR", "{0}")})
        Me.GridColumnCveTrab.Visible = True
        Me.GridColumnCveTrab.VisibleIndex = 0
        '
        'GridColumnCveConcepto
        '
        Me.GridColumnCveConcepto.Caption = "Clave Concepto"
        Me.GridColumnCveConcepto.FieldName = "CLAVE_CONCEPTO"
        Me.GridColumnCveConcepto.Name = "GridColumnCveConcepto"
        Me.GridColumnCveConcepto.Visible = True
        Me.GridColumnCveConcepto.VisibleIndex = 1
        '
        'GridColumnCveSAT
        '
        Me.GridColumnCveSAT.Caption = "Clave SAT"
        Me.GridColumnCveSAT.FieldName = "CLAVE_SAT"
        Me.GridColumnCveSAT.Name = "GridColumnCveSAT"
        Me.GridColumnCveSAT.Visible = True
        Me.GridColumnCveSAT.VisibleIndex = 2
        '
        'GridColumnConcepto
        '
        Me.GridColumnConcepto.Caption = "Concepto"
        Me.GridColumnConcepto.FieldName = "CONCEPTO"
        Me.GridColumnConcepto.Name = "GridColumnConcepto"
        Me.GridColumnConcepto.Visible = True
        Me.GridColumnConcepto.VisibleIndex = 3
        '
        'GridColumnNombre
        '
        Me.GridColumnNombre.Caption = "Nombre"
        Me.GridColumnNombre.FieldName = "NOMBRE"
        Me.GridColumnNombre.Name = "GridColumnNombre"
        Me.GridColumnNombre.Visible = True
        Me.GridColumnNombre.VisibleIndex = 4
        '
        'GridColumnNorberia
        '
        Me.GridColumnNorberia.Caption = "XML"
        Me.GridColumnNorberia.DisplayFormat.FormatString = "c2"
        Me.GridColumnNorberia.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnNorberia.FieldName = "NORBERIA"
        Me.GridColumnNorberia.Name = "GridColumnNorberia"
        Me.GridColumnNorberia.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "NORBERIA", "{0:c2}")})
        Me.GridColumnNorberia.Visible = True
        Me.GridColumnNorberia.VisibleIndex = 5
        '
        'GridColumnNomina
        '
        Me.GridColumnNomina.Caption = "LAYOUT"
        Me.GridColumnNomina.DisplayFormat.FormatString = "c2"
        Me.GridColumnNomina.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnNomina.FieldName = "NOMINA"
        Me.GridColumnNomina.Name = "GridColumnNomina"
        Me.GridColumnNomina.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "NOMINA", "{0:c2}")})
        Me.GridColumnNomina.Visible = True
        Me.GridColumnNomina.VisibleIndex = 6
        '
        'GridColumnDiff
        '
        Me.GridColumnDiff.Caption = "VARIACION"
        Me.GridColumnDiff.DisplayFormat.FormatString = "c2"
        Me.GridColumnDiff.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnDiff.FieldName = "DIFF"
        Me.GridColumnDiff.Name = "GridColumnDiff"
        Me.GridColumnDiff.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "DIFF", "{0:c2}")})
        Me.GridColumnDiff.Visible = True
        Me.GridColumnDiff.VisibleIndex = 7
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.LayoutControlItem3, Me.LayoutControlItem4, Me.LayoutControlItem5, Me.LayoutControlItem6, Me.LayoutControlItem7, Me.EmptySpaceItem2, Me.EmptySpaceItem1})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(800, 289)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.GridControlVariacionDet
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 55)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(780, 214)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.ComboBoxEditAnio
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(193, 29)
        Me.LayoutControlItem2.Text = "Año:"
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(80, 13)
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.ComboBoxEditMes
        Me.LayoutControlItem3.Location = New System.Drawing.Point(193, 0)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(199, 29)
        Me.LayoutControlItem3.Text = "Mes:"
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(80, 13)
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.ComboBoxEditCveSAT
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 29)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(193, 26)
        Me.LayoutControlItem4.Text = "Clave SAT:"
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(80, 13)
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.ComboBoxEditCveConcepto
        Me.LayoutControlItem5.Location = New System.Drawing.Point(193, 29)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(199, 26)
        Me.LayoutControlItem5.Text = "Clave Concepto:"
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(80, 13)
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.RadioGroupTConcepto
        Me.LayoutControlItem6.Location = New System.Drawing.Point(392, 0)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(253, 29)
        Me.LayoutControlItem6.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem6.TextVisible = False
        '
        'LayoutControlItem7
        '
        Me.LayoutControlItem7.Control = Me.SimpleButtonBuscar
        Me.LayoutControlItem7.Location = New System.Drawing.Point(716, 29)
        Me.LayoutControlItem7.Name = "LayoutControlItem7"
        Me.LayoutControlItem7.Size = New System.Drawing.Size(64, 26)
        Me.LayoutControlItem7.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem7.TextVisible = False
        '
        'EmptySpaceItem2
        '
        Me.EmptySpaceItem2.AllowHotTrack = False
        Me.EmptySpaceItem2.Location = New System.Drawing.Point(392, 29)
        Me.EmptySpaceItem2.Name = "EmptySpaceItem2"
        Me.EmptySpaceItem2.Size = New System.Drawing.Size(324, 26)
        Me.EmptySpaceItem2.TextSize = New System.Drawing.Size(0, 0)
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(645, 0)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(135, 29)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'xINC400010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.IconOptions.Icon = CType(resources.GetObject("xINC400010.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "xINC400010"
        Me.Text = "xINC400010"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.RadioGroupTConcepto.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditCveConcepto.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditCveSAT.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditMes.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditAnio.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControlVariacionDet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewVariacionDet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BarButtonItemExportarExcel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents GridControlVariacionDet As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewVariacionDet As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents GridColumnCveTrab As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnCveConcepto As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnCveSAT As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnConcepto As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnNombre As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnNorberia As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnNomina As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnDiff As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SimpleButtonBuscar As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RadioGroupTConcepto As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents ComboBoxEditCveConcepto As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ComboBoxEditCveSAT As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ComboBoxEditMes As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ComboBoxEditAnio As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem7 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem2 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
End Class
