<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xINC450010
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xINC450010))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.ComboBoxEditMes = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditAnio = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GridControlTOTReg = New DevExpress.XtraGrid.GridControl()
        Me.GridViewTOTReg = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumnTimbSAT = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnTimbEsp = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnDif = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.ComboBoxEditMes.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditAnio.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControlTOTReg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewTOTReg, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItem1, Me.BarButtonItem2})
        Me.RibbonControl.MaxItemId = 12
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
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItem2)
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
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditMes)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditAnio)
        Me.LayoutControl1.Controls.Add(Me.GridControlTOTReg)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Drawing.Rectangle(-1068, 127, 650, 400)
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(800, 289)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'ComboBoxEditMes
        '
        Me.ComboBoxEditMes.Enabled = False
        Me.ComboBoxEditMes.Location = New System.Drawing.Point(225, 12)
        Me.ComboBoxEditMes.MenuManager = Me.RibbonControl
        Me.ComboBoxEditMes.Name = "ComboBoxEditMes"
        Me.ComboBoxEditMes.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditMes.Size = New System.Drawing.Size(174, 20)
        Me.ComboBoxEditMes.StyleController = Me.LayoutControl1
        Me.ComboBoxEditMes.TabIndex = 6
        '
        'ComboBoxEditAnio
        '
        Me.ComboBoxEditAnio.Enabled = False
        Me.ComboBoxEditAnio.Location = New System.Drawing.Point(38, 12)
        Me.ComboBoxEditAnio.MenuManager = Me.RibbonControl
        Me.ComboBoxEditAnio.Name = "ComboBoxEditAnio"
        Me.ComboBoxEditAnio.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditAnio.Size = New System.Drawing.Size(157, 20)
        Me.ComboBoxEditAnio.StyleController = Me.LayoutControl1
        Me.ComboBoxEditAnio.TabIndex = 5
        '
        'GridControlTOTReg
        '
        Me.GridControlTOTReg.Location = New System.Drawing.Point(12, 36)
        Me.GridControlTOTReg.MainView = Me.GridViewTOTReg
        Me.GridControlTOTReg.MenuManager = Me.RibbonControl
        Me.GridControlTOTReg.Name = "GridControlTOTReg"
        Me.GridControlTOTReg.Size = New System.Drawing.Size(776, 241)
        Me.GridControlTOTReg.TabIndex = 4
        Me.GridControlTOTReg.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewTOTReg})
        '
        'GridViewTOTReg
        '
        Me.GridViewTOTReg.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumnTimbSAT, Me.GridColumnTimbEsp, Me.GridColumnDif})
        Me.GridViewTOTReg.GridControl = Me.GridControlTOTReg
        Me.GridViewTOTReg.Name = "GridViewTOTReg"
        Me.GridViewTOTReg.OptionsBehavior.Editable = False
        Me.GridViewTOTReg.OptionsBehavior.ReadOnly = True
        '
        'GridColumnTimbSAT
        '
        Me.GridColumnTimbSAT.Caption = "Timbres SAT"
        Me.GridColumnTimbSAT.DisplayFormat.FormatString = "n0"
        Me.GridColumnTimbSAT.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnTimbSAT.FieldName = "TimbresSAT"
        Me.GridColumnTimbSAT.Name = "GridColumnTimbSAT"
        Me.GridColumnTimbSAT.Visible = True
        Me.GridColumnTimbSAT.VisibleIndex = 0
        '
        'GridColumnTimbEsp
        '
        Me.GridColumnTimbEsp.Caption = "Timbres Esperados"
        Me.GridColumnTimbEsp.DisplayFormat.FormatString = "n0"
        Me.GridColumnTimbEsp.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnTimbEsp.FieldName = "TimbresEsperados"
        Me.GridColumnTimbEsp.Name = "GridColumnTimbEsp"
        Me.GridColumnTimbEsp.Visible = True
        Me.GridColumnTimbEsp.VisibleIndex = 1
        '
        'GridColumnDif
        '
        Me.GridColumnDif.Caption = "Diferencia"
        Me.GridColumnDif.DisplayFormat.FormatString = "n0"
        Me.GridColumnDif.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnDif.FieldName = "Diferencia"
        Me.GridColumnDif.Name = "GridColumnDif"
        Me.GridColumnDif.Visible = True
        Me.GridColumnDif.VisibleIndex = 2
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.LayoutControlItem3, Me.EmptySpaceItem1})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(800, 289)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.GridControlTOTReg
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 24)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(780, 245)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.ComboBoxEditAnio
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(187, 24)
        Me.LayoutControlItem2.Text = "Año:"
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(23, 13)
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.ComboBoxEditMes
        Me.LayoutControlItem3.Location = New System.Drawing.Point(187, 0)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(204, 24)
        Me.LayoutControlItem3.Text = "Mes:"
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(23, 13)
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(391, 0)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(389, 24)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'BarButtonItem2
        '
        Me.BarButtonItem2.Caption = "Ver Detallado"
        Me.BarButtonItem2.Id = 11
        Me.BarButtonItem2.ImageOptions.Image = CType(resources.GetObject("BarButtonItem2.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem2.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem2.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem2.Name = "BarButtonItem2"
        '
        'xINC450010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.IconOptions.Icon = CType(resources.GetObject("xINC450010.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "xINC450010"
        Me.Text = "xINC450010"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.ComboBoxEditMes.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditAnio.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControlTOTReg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewTOTReg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents GridControlTOTReg As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewTOTReg As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ComboBoxEditMes As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ComboBoxEditAnio As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents GridColumnTimbSAT As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnTimbEsp As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnDif As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
End Class
