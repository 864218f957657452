<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class xINC420010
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xINC420010))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.TextEditCveConcepto = New DevExpress.XtraEditors.TextEdit()
        Me.GridControlLayout = New DevExpress.XtraGrid.GridControl()
        Me.GridViewLayout = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumnCveTrab = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnCveSAT = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnCLAVE_CONCEPTO = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnTipo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnDescripcion = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnConcepto = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.TextEditCveConcepto.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControlLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewLayout, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItem1})
        Me.RibbonControl.MaxItemId = 11
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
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
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.TextEditCveConcepto)
        Me.LayoutControl1.Controls.Add(Me.GridControlLayout)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Nullable(Of System.Drawing.Rectangle)(New System.Drawing.Rectangle(-1068, 127, 650, 400))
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
        'GridControlLayout
        '
        Me.GridControlLayout.Location = New System.Drawing.Point(12, 36)
        Me.GridControlLayout.MainView = Me.GridViewLayout
        Me.GridControlLayout.MenuManager = Me.RibbonControl
        Me.GridControlLayout.Name = "GridControlLayout"
        Me.GridControlLayout.Size = New System.Drawing.Size(776, 241)
        Me.GridControlLayout.TabIndex = 4
        Me.GridControlLayout.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewLayout})
        '
        'GridViewLayout
        '
        Me.GridViewLayout.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumnCveTrab, Me.GridColumnCveSAT, Me.GridColumnCLAVE_CONCEPTO, Me.GridColumnTipo, Me.GridColumnDescripcion, Me.GridColumnConcepto})
        Me.GridViewLayout.GridControl = Me.GridControlLayout
        Me.GridViewLayout.Name = "GridViewLayout"
        Me.GridViewLayout.OptionsBehavior.Editable = False
        Me.GridViewLayout.OptionsBehavior.ReadOnly = True
        Me.GridViewLayout.OptionsView.ShowFooter = True
        '
        'GridColumnCveTrab
        '
        Me.GridColumnCveTrab.Caption = "Clave Trabajador"
        Me.GridColumnCveTrab.FieldName = "CLAVE_TRABAJADOR"
        Me.GridColumnCveTrab.Name = "GridColumnCveTrab"
        Me.GridColumnCveTrab.Visible = True
        Me.GridColumnCveTrab.VisibleIndex = 0
        '
        'GridColumnCveSAT
        '
        Me.GridColumnCveSAT.Caption = "Clave SAT"
        Me.GridColumnCveSAT.FieldName = "clave_sat"
        Me.GridColumnCveSAT.Name = "GridColumnCveSAT"
        Me.GridColumnCveSAT.Visible = True
        Me.GridColumnCveSAT.VisibleIndex = 1
        '
        'GridColumnCLAVE_CONCEPTO
        '
        Me.GridColumnCLAVE_CONCEPTO.Caption = "Clave Concepto"
        Me.GridColumnCLAVE_CONCEPTO.FieldName = "CLAVE_CONCEPTO"
        Me.GridColumnCLAVE_CONCEPTO.Name = "GridColumnCLAVE_CONCEPTO"
        Me.GridColumnCLAVE_CONCEPTO.Visible = True
        Me.GridColumnCLAVE_CONCEPTO.VisibleIndex = 2
        '
        'GridColumnTipo
        '
        Me.GridColumnTipo.Caption = "Tipo"
        Me.GridColumnTipo.FieldName = "Tipo"
        Me.GridColumnTipo.Name = "GridColumnTipo"
        Me.GridColumnTipo.Visible = True
        Me.GridColumnTipo.VisibleIndex = 3
        '
        'GridColumnDescripcion
        '
        Me.GridColumnDescripcion.Caption = "Descripción Concepto"
        Me.GridColumnDescripcion.FieldName = "Descripcion"
        Me.GridColumnDescripcion.Name = "GridColumnDescripcion"
        Me.GridColumnDescripcion.Visible = True
        Me.GridColumnDescripcion.VisibleIndex = 4
        '
        'GridColumnConcepto
        '
        Me.GridColumnConcepto.Caption = "Concepto Importe"
        Me.GridColumnConcepto.DisplayFormat.FormatString = "c2"
        Me.GridColumnConcepto.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnConcepto.FieldName = "ConceptoImporte"
        Me.GridColumnConcepto.Name = "GridColumnConcepto"
        Me.GridColumnConcepto.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "ConceptoImporte", "{0:c2}")})
        Me.GridColumnConcepto.Visible = True
        Me.GridColumnConcepto.VisibleIndex = 5
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.EmptySpaceItem1})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(800, 289)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.GridControlLayout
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
        'xINC420010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.IconOptions.Icon = CType(resources.GetObject("xINC420010.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "xINC420010"
        Me.Text = "xINC420010"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.TextEditCveConcepto.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControlLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents GridControlLayout As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewLayout As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents TextEditCveConcepto As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents GridColumnCveTrab As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnCveSAT As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnCLAVE_CONCEPTO As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnTipo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnDescripcion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnConcepto As DevExpress.XtraGrid.Columns.GridColumn
End Class
