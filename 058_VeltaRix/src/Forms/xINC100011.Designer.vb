Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xINC100011
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xINC100011))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItemSave = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.TextEditProyect = New DevExpress.XtraEditors.TextEdit()
        Me.ComboBoxEditOrigin = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditTypeImport = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ButtonEditOut = New DevExpress.XtraEditors.ButtonEdit()
        Me.CheckEditMove = New DevExpress.XtraEditors.CheckEdit()
        Me.ButtonEditIn = New DevExpress.XtraEditors.ButtonEdit()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.Entrada = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.TextEditProyect.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditOrigin.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditTypeImport.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ButtonEditOut.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckEditMove.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ButtonEditIn.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Entrada, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItemSave})
        Me.RibbonControl.LargeImages = Me.GeneralSmallImageCollection
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Far
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(778, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(778, 212)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageSize = New System.Drawing.Size(32, 32)
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "Save 2.png")
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "General"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemSave)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        '
        'BarButtonItemSave
        '
        Me.BarButtonItemSave.Caption = "Guardar"
        Me.BarButtonItemSave.Id = 9
        Me.BarButtonItemSave.ImageOptions.LargeImageIndex = 0
        Me.BarButtonItemSave.Name = "BarButtonItemSave"
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.TextEditProyect)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditOrigin)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditTypeImport)
        Me.LayoutControl1.Controls.Add(Me.ButtonEditOut)
        Me.LayoutControl1.Controls.Add(Me.CheckEditMove)
        Me.LayoutControl1.Controls.Add(Me.ButtonEditIn)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl1.Root = Me.LayoutControlGroup1
        Me.LayoutControl1.Size = New System.Drawing.Size(778, 212)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'TextEditProyect
        '
        Me.TextEditProyect.Location = New System.Drawing.Point(95, 60)
        Me.TextEditProyect.MenuManager = Me.RibbonControl
        Me.TextEditProyect.Name = "TextEditProyect"
        Me.TextEditProyect.Size = New System.Drawing.Size(671, 20)
        Me.TextEditProyect.StyleController = Me.LayoutControl1
        Me.TextEditProyect.TabIndex = 10
        '
        'ComboBoxEditOrigin
        '
        Me.ComboBoxEditOrigin.Location = New System.Drawing.Point(95, 12)
        Me.ComboBoxEditOrigin.MenuManager = Me.RibbonControl
        Me.ComboBoxEditOrigin.Name = "ComboBoxEditOrigin"
        Me.ComboBoxEditOrigin.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditOrigin.Properties.Items.AddRange(New Object() {"XML", "AUDITANET", "GUARDATA"})
        Me.ComboBoxEditOrigin.Size = New System.Drawing.Size(671, 20)
        Me.ComboBoxEditOrigin.StyleController = Me.LayoutControl1
        Me.ComboBoxEditOrigin.TabIndex = 9
        '
        'ComboBoxEditTypeImport
        '
        Me.ComboBoxEditTypeImport.Location = New System.Drawing.Point(95, 36)
        Me.ComboBoxEditTypeImport.MenuManager = Me.RibbonControl
        Me.ComboBoxEditTypeImport.Name = "ComboBoxEditTypeImport"
        Me.ComboBoxEditTypeImport.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditTypeImport.Properties.Items.AddRange(New Object() {"DETALLE", "CATALOGOS SAT"})
        Me.ComboBoxEditTypeImport.Size = New System.Drawing.Size(671, 20)
        Me.ComboBoxEditTypeImport.StyleController = Me.LayoutControl1
        Me.ComboBoxEditTypeImport.TabIndex = 8
        '
        'ButtonEditOut
        '
        Me.ButtonEditOut.Location = New System.Drawing.Point(95, 131)
        Me.ButtonEditOut.MenuManager = Me.RibbonControl
        Me.ButtonEditOut.Name = "ButtonEditOut"
        Me.ButtonEditOut.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.ButtonEditOut.Size = New System.Drawing.Size(671, 20)
        Me.ButtonEditOut.StyleController = Me.LayoutControl1
        Me.ButtonEditOut.TabIndex = 7
        '
        'CheckEditMove
        '
        Me.CheckEditMove.EditValue = True
        Me.CheckEditMove.Enabled = False
        Me.CheckEditMove.Location = New System.Drawing.Point(12, 108)
        Me.CheckEditMove.MenuManager = Me.RibbonControl
        Me.CheckEditMove.Name = "CheckEditMove"
        Me.CheckEditMove.Properties.Caption = "Mover Archivos"
        Me.CheckEditMove.Size = New System.Drawing.Size(754, 19)
        Me.CheckEditMove.StyleController = Me.LayoutControl1
        Me.CheckEditMove.TabIndex = 6
        Me.CheckEditMove.Visible = False
        '
        'ButtonEditIn
        '
        Me.ButtonEditIn.Location = New System.Drawing.Point(95, 84)
        Me.ButtonEditIn.MenuManager = Me.RibbonControl
        Me.ButtonEditIn.Name = "ButtonEditIn"
        Me.ButtonEditIn.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.ButtonEditIn.Size = New System.Drawing.Size(671, 20)
        Me.ButtonEditIn.StyleController = Me.LayoutControl1
        Me.ButtonEditIn.TabIndex = 5
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.EmptySpaceItem1, Me.Entrada, Me.LayoutControlItem3, Me.LayoutControlItem4, Me.LayoutControlItem6, Me.LayoutControlItem5, Me.LayoutControlItem1})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(778, 212)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(0, 143)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(758, 49)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'Entrada
        '
        Me.Entrada.Control = Me.ButtonEditIn
        Me.Entrada.Location = New System.Drawing.Point(0, 72)
        Me.Entrada.Name = "Entrada"
        Me.Entrada.Size = New System.Drawing.Size(758, 24)
        Me.Entrada.TextSize = New System.Drawing.Size(80, 13)
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.CheckEditMove
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 96)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(758, 23)
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem3.TextVisible = False
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.ButtonEditOut
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 119)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(758, 24)
        Me.LayoutControlItem4.Text = "Salida"
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(80, 13)
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.ComboBoxEditOrigin
        Me.LayoutControlItem6.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(758, 24)
        Me.LayoutControlItem6.Text = "Tipo origen"
        Me.LayoutControlItem6.TextSize = New System.Drawing.Size(80, 13)
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.ComboBoxEditTypeImport
        Me.LayoutControlItem5.Location = New System.Drawing.Point(0, 24)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(758, 24)
        Me.LayoutControlItem5.Text = "Tipo Importación"
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(80, 13)
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.TextEditProyect
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 48)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(758, 24)
        Me.LayoutControlItem1.Text = "Id Proyecto"
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(80, 13)
        '
        'xINC100011
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 373)
        Me.IconOptions.Icon = CType(resources.GetObject("xINC100011.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "xINC100011"
        Me.Text = "xINC100010"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.TextEditProyect.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditOrigin.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditTypeImport.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ButtonEditOut.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckEditMove.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ButtonEditIn.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Entrada, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout

End Sub

    Friend WithEvents BarButtonItemSave As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ComboBoxEditOrigin As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ComboBoxEditTypeImport As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ButtonEditOut As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents CheckEditMove As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ButtonEditIn As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents Entrada As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents TextEditProyect As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem

End Class
End Namespace
