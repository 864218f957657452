<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xINC480010
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xINC480010))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItemExpExcel = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.ComboBoxEditMes = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditAnio = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GridControlISREmp = New DevExpress.XtraGrid.GridControl()
        Me.GridViewISREmp = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.ComboBoxEditMes.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditAnio.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControlISREmp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewISREmp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItemExpExcel})
        Me.RibbonControl.MaxItemId = 11
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.RibbonAreaStyle.CategoryAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Far
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(1096, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'barDockControlTop
        '
        Me.barDockControlTop.Size = New System.Drawing.Size(1096, 123)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.Size = New System.Drawing.Size(1096, 40)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 163)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 602)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.Location = New System.Drawing.Point(1096, 163)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 602)
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(1096, 564)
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
        'RibbonStatusBar
        '
        Me.RibbonStatusBar.ItemLinks.Add(Me.FormNameBarStaticItem)
        Me.RibbonStatusBar.Location = New System.Drawing.Point(0, 725)
        Me.RibbonStatusBar.Size = New System.Drawing.Size(1096, 39)
        '
        'FormNameBarStaticItem
        '
        Me.FormNameBarStaticItem.Size = New System.Drawing.Size(29, 0)
        '
        'RepositoryItemProgressBar1
        '
        Me.RepositoryItemProgressBar1.Name = "RepositoryItemProgressBar1"
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Opciones"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemExpExcel)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "General"
        '
        'BarButtonItemExpExcel
        '
        Me.BarButtonItemExpExcel.Caption = "Exportar Excel"
        Me.BarButtonItemExpExcel.Id = 10
        Me.BarButtonItemExpExcel.ImageOptions.Image = CType(resources.GetObject("BarButtonItemExpExcel.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItemExpExcel.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItemExpExcel.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItemExpExcel.Name = "BarButtonItemExpExcel"
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditMes)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditAnio)
        Me.LayoutControl1.Controls.Add(Me.GridControlISREmp)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Drawing.Rectangle(-772, 402, 650, 400)
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(1096, 564)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'ComboBoxEditMes
        '
        Me.ComboBoxEditMes.Enabled = False
        Me.ComboBoxEditMes.Location = New System.Drawing.Point(242, 12)
        Me.ComboBoxEditMes.MenuManager = Me.RibbonControl
        Me.ComboBoxEditMes.Name = "ComboBoxEditMes"
        Me.ComboBoxEditMes.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditMes.Properties.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.ComboBoxEditMes.Size = New System.Drawing.Size(175, 20)
        Me.ComboBoxEditMes.StyleController = Me.LayoutControl1
        Me.ComboBoxEditMes.TabIndex = 6
        '
        'ComboBoxEditAnio
        '
        Me.ComboBoxEditAnio.Enabled = False
        Me.ComboBoxEditAnio.Location = New System.Drawing.Point(41, 12)
        Me.ComboBoxEditAnio.MenuManager = Me.RibbonControl
        Me.ComboBoxEditAnio.Name = "ComboBoxEditAnio"
        Me.ComboBoxEditAnio.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditAnio.Size = New System.Drawing.Size(168, 20)
        Me.ComboBoxEditAnio.StyleController = Me.LayoutControl1
        Me.ComboBoxEditAnio.TabIndex = 5
        '
        'GridControlISREmp
        '
        Me.GridControlISREmp.Location = New System.Drawing.Point(12, 36)
        Me.GridControlISREmp.MainView = Me.GridViewISREmp
        Me.GridControlISREmp.MenuManager = Me.RibbonControl
        Me.GridControlISREmp.Name = "GridControlISREmp"
        Me.GridControlISREmp.Size = New System.Drawing.Size(1072, 516)
        Me.GridControlISREmp.TabIndex = 4
        Me.GridControlISREmp.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewISREmp})
        '
        'GridViewISREmp
        '
        Me.GridViewISREmp.GridControl = Me.GridControlISREmp
        Me.GridViewISREmp.Name = "GridViewISREmp"
        Me.GridViewISREmp.OptionsBehavior.Editable = False
        Me.GridViewISREmp.OptionsBehavior.ReadOnly = True
        Me.GridViewISREmp.OptionsView.ColumnAutoWidth = False
        Me.GridViewISREmp.OptionsView.ShowFooter = True
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.LayoutControlItem3, Me.EmptySpaceItem1})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(1096, 564)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.GridControlISREmp
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 24)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(1076, 520)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.ComboBoxEditAnio
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(201, 24)
        Me.LayoutControlItem2.Text = "Año: "
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(26, 13)
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.ComboBoxEditMes
        Me.LayoutControlItem3.Location = New System.Drawing.Point(201, 0)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(208, 24)
        Me.LayoutControlItem3.Text = "Mes: "
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(26, 13)
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(409, 0)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(667, 24)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'xINC480010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1096, 725)
        Me.IconOptions.Icon = CType(resources.GetObject("xINC480010.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "xINC480010"
        Me.Text = "xINC480010"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.ComboBoxEditMes.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditAnio.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControlISREmp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewISREmp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BarButtonItemExpExcel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ComboBoxEditMes As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ComboBoxEditAnio As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GridControlISREmp As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewISREmp As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem

End Class
