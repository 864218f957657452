<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConceptoNewForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConceptoNewForm))
        Me.BarButtonItemGuardar = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.TipoCalculoLookUpEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.ConceptosLookUpEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.TipoCalculoLabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.ConceptoLabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.OrdenLabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.OrdenSpinEdit = New DevExpress.XtraEditors.SpinEdit()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TipoCalculoLookUpEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConceptosLookUpEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OrdenSpinEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        '
        '
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItemGuardar})
        Me.RibbonControl.MaxItemId = 10
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.Size = New System.Drawing.Size(423, 131)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.OrdenSpinEdit)
        Me.ClientPanel.Controls.Add(Me.OrdenLabelControl)
        Me.ClientPanel.Controls.Add(Me.ConceptoLabelControl)
        Me.ClientPanel.Controls.Add(Me.TipoCalculoLabelControl)
        Me.ClientPanel.Controls.Add(Me.ConceptosLookUpEdit)
        Me.ClientPanel.Controls.Add(Me.TipoCalculoLookUpEdit)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 131)
        Me.ClientPanel.Size = New System.Drawing.Size(423, 349)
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
        'BarButtonItemGuardar
        '
        Me.BarButtonItemGuardar.Caption = "Guardar"
        Me.BarButtonItemGuardar.Id = 9
        Me.BarButtonItemGuardar.LargeGlyph = My.Resources.Resources.Save_2
        Me.BarButtonItemGuardar.Name = "BarButtonItemGuardar"
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Principal"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemGuardar)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Prinicipal"
        '
        'TipoCalculoLookUpEdit
        '
        Me.TipoCalculoLookUpEdit.Location = New System.Drawing.Point(125, 20)
        Me.TipoCalculoLookUpEdit.MenuManager = Me.RibbonControl
        Me.TipoCalculoLookUpEdit.Name = "TipoCalculoLookUpEdit"
        Me.TipoCalculoLookUpEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TipoCalculoLookUpEdit.Size = New System.Drawing.Size(268, 20)
        Me.TipoCalculoLookUpEdit.TabIndex = 1
        '
        'ConceptosLookUpEdit
        '
        Me.ConceptosLookUpEdit.Location = New System.Drawing.Point(125, 46)
        Me.ConceptosLookUpEdit.MenuManager = Me.RibbonControl
        Me.ConceptosLookUpEdit.Name = "ConceptosLookUpEdit"
        Me.ConceptosLookUpEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ConceptosLookUpEdit.Size = New System.Drawing.Size(268, 20)
        Me.ConceptosLookUpEdit.TabIndex = 2
        '
        'TipoCalculoLabelControl
        '
        Me.TipoCalculoLabelControl.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TipoCalculoLabelControl.Location = New System.Drawing.Point(13, 27)
        Me.TipoCalculoLabelControl.Name = "TipoCalculoLabelControl"
        Me.TipoCalculoLabelControl.Size = New System.Drawing.Size(84, 13)
        Me.TipoCalculoLabelControl.TabIndex = 3
        Me.TipoCalculoLabelControl.Text = "Tipo de Calculo"
        '
        'ConceptoLabelControl
        '
        Me.ConceptoLabelControl.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ConceptoLabelControl.Location = New System.Drawing.Point(13, 53)
        Me.ConceptoLabelControl.Name = "ConceptoLabelControl"
        Me.ConceptoLabelControl.Size = New System.Drawing.Size(53, 13)
        Me.ConceptoLabelControl.TabIndex = 4
        Me.ConceptoLabelControl.Text = "Concepto"
        '
        'OrdenLabelControl
        '
        Me.OrdenLabelControl.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.OrdenLabelControl.Location = New System.Drawing.Point(13, 83)
        Me.OrdenLabelControl.Name = "OrdenLabelControl"
        Me.OrdenLabelControl.Size = New System.Drawing.Size(34, 13)
        Me.OrdenLabelControl.TabIndex = 5
        Me.OrdenLabelControl.Text = "Orden"
        '
        'OrdenSpinEdit
        '
        Me.OrdenSpinEdit.EditValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.OrdenSpinEdit.Location = New System.Drawing.Point(125, 73)
        Me.OrdenSpinEdit.MenuManager = Me.RibbonControl
        Me.OrdenSpinEdit.Name = "OrdenSpinEdit"
        Me.OrdenSpinEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.OrdenSpinEdit.Properties.MaxValue = New Decimal(New Integer() {200, 0, 0, 0})
        Me.OrdenSpinEdit.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.OrdenSpinEdit.Size = New System.Drawing.Size(100, 20)
        Me.OrdenSpinEdit.TabIndex = 6
        '
        'xNOC010001
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(423, 511)
        Me.Name = "xNOC010001"
        Me.Text = "xNOC010001"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        Me.ClientPanel.PerformLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TipoCalculoLookUpEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConceptosLookUpEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OrdenSpinEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BarButtonItemGuardar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents TipoCalculoLookUpEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents ConceptosLookUpEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents OrdenLabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ConceptoLabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TipoCalculoLabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OrdenSpinEdit As DevExpress.XtraEditors.SpinEdit
End Class
