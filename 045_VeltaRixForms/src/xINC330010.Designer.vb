<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xINC330010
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xINC330010))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItemGuardar = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.ComboBoxEditDependencia = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CheckedComboBoxEditRegimen = New DevExpress.XtraEditors.CheckedComboBoxEdit()
        Me.ComboBoxEditPadre = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CheckedListBoxControlLisa = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.ComboBoxEditTitulo = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditActivo = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditImporte = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditTipo = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TextEditClase = New DevExpress.XtraEditors.TextEdit()
        Me.TextEditConcepto = New DevExpress.XtraEditors.TextEdit()
        Me.TextEditclave = New DevExpress.XtraEditors.TextEdit()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem7 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem9 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem11 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem10 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem8 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.ComboBoxEditDependencia.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckedComboBoxEditRegimen.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditPadre.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckedListBoxControlLisa, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditTitulo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditActivo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditImporte.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditTipo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditClase.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditConcepto.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditclave.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem8, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItemGuardar})
        Me.RibbonControl.LargeImages = Me.GeneralSmallImageCollection
        Me.RibbonControl.MaxItemId = 10
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.Size = New System.Drawing.Size(869, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(869, 372)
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
        Me.RibbonPage1.Text = "Principal"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemGuardar)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "General"
        '
        'BarButtonItemGuardar
        '
        Me.BarButtonItemGuardar.Caption = "Guardar"
        Me.BarButtonItemGuardar.Id = 9
        Me.BarButtonItemGuardar.ImageOptions.LargeImageIndex = 0
        Me.BarButtonItemGuardar.Name = "BarButtonItemGuardar"
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditDependencia)
        Me.LayoutControl1.Controls.Add(Me.CheckedComboBoxEditRegimen)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditPadre)
        Me.LayoutControl1.Controls.Add(Me.CheckedListBoxControlLisa)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditTitulo)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditActivo)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditImporte)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditTipo)
        Me.LayoutControl1.Controls.Add(Me.TextEditClase)
        Me.LayoutControl1.Controls.Add(Me.TextEditConcepto)
        Me.LayoutControl1.Controls.Add(Me.TextEditclave)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl1.Root = Me.LayoutControlGroup1
        Me.LayoutControl1.Size = New System.Drawing.Size(869, 372)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'ComboBoxEditDependencia
        '
        Me.ComboBoxEditDependencia.Location = New System.Drawing.Point(533, 108)
        Me.ComboBoxEditDependencia.MenuManager = Me.RibbonControl
        Me.ComboBoxEditDependencia.Name = "ComboBoxEditDependencia"
        Me.ComboBoxEditDependencia.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditDependencia.Size = New System.Drawing.Size(324, 20)
        Me.ComboBoxEditDependencia.StyleController = Me.LayoutControl1
        Me.ComboBoxEditDependencia.TabIndex = 17
        '
        'CheckedComboBoxEditRegimen
        '
        Me.CheckedComboBoxEditRegimen.EditValue = ""
        Me.CheckedComboBoxEditRegimen.Location = New System.Drawing.Point(109, 108)
        Me.CheckedComboBoxEditRegimen.MenuManager = Me.RibbonControl
        Me.CheckedComboBoxEditRegimen.Name = "CheckedComboBoxEditRegimen"
        Me.CheckedComboBoxEditRegimen.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CheckedComboBoxEditRegimen.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("02", "Sueldo"), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("03", "Jubilados"), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("04", "Pensionados"), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("05", "Asimilados Miembros Sociedades Cooperativas Produccion"), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("06", "Asimilados Integrantes Sociedades Asociaciones Civiles"), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("07", "Asimilados Miembros consejos"), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("08", "Asimilados comisionistas"), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("09", "Asimilados Honorarios"), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("10", "Asimilados acciones"), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("11", "Asimilados otros"), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("12", "Jubilados o Pensionados"), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("13", "Indemnización o Separación"), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("99", "Otro Regimen")})
        Me.CheckedComboBoxEditRegimen.Properties.SynchronizeEditValueWithCheckedItems = False
        Me.CheckedComboBoxEditRegimen.Size = New System.Drawing.Size(323, 20)
        Me.CheckedComboBoxEditRegimen.StyleController = Me.LayoutControl1
        Me.CheckedComboBoxEditRegimen.TabIndex = 16
        '
        'ComboBoxEditPadre
        '
        Me.ComboBoxEditPadre.Location = New System.Drawing.Point(109, 36)
        Me.ComboBoxEditPadre.MenuManager = Me.RibbonControl
        Me.ComboBoxEditPadre.Name = "ComboBoxEditPadre"
        Me.ComboBoxEditPadre.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditPadre.Size = New System.Drawing.Size(323, 20)
        Me.ComboBoxEditPadre.StyleController = Me.LayoutControl1
        Me.ComboBoxEditPadre.TabIndex = 15
        '
        'CheckedListBoxControlLisa
        '
        Me.CheckedListBoxControlLisa.Location = New System.Drawing.Point(12, 132)
        Me.CheckedListBoxControlLisa.MultiColumn = True
        Me.CheckedListBoxControlLisa.Name = "CheckedListBoxControlLisa"
        Me.CheckedListBoxControlLisa.Size = New System.Drawing.Size(845, 200)
        Me.CheckedListBoxControlLisa.StyleController = Me.LayoutControl1
        Me.CheckedListBoxControlLisa.TabIndex = 14
        '
        'ComboBoxEditTitulo
        '
        Me.ComboBoxEditTitulo.Location = New System.Drawing.Point(533, 84)
        Me.ComboBoxEditTitulo.MenuManager = Me.RibbonControl
        Me.ComboBoxEditTitulo.Name = "ComboBoxEditTitulo"
        Me.ComboBoxEditTitulo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditTitulo.Properties.Items.AddRange(New Object() {"N", "S"})
        Me.ComboBoxEditTitulo.Size = New System.Drawing.Size(324, 20)
        Me.ComboBoxEditTitulo.StyleController = Me.LayoutControl1
        Me.ComboBoxEditTitulo.TabIndex = 12
        '
        'ComboBoxEditActivo
        '
        Me.ComboBoxEditActivo.Location = New System.Drawing.Point(109, 84)
        Me.ComboBoxEditActivo.MenuManager = Me.RibbonControl
        Me.ComboBoxEditActivo.Name = "ComboBoxEditActivo"
        Me.ComboBoxEditActivo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditActivo.Properties.Items.AddRange(New Object() {"", "S", "N"})
        Me.ComboBoxEditActivo.Size = New System.Drawing.Size(323, 20)
        Me.ComboBoxEditActivo.StyleController = Me.LayoutControl1
        Me.ComboBoxEditActivo.TabIndex = 10
        '
        'ComboBoxEditImporte
        '
        Me.ComboBoxEditImporte.Location = New System.Drawing.Point(533, 60)
        Me.ComboBoxEditImporte.MenuManager = Me.RibbonControl
        Me.ComboBoxEditImporte.Name = "ComboBoxEditImporte"
        Me.ComboBoxEditImporte.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditImporte.Properties.Items.AddRange(New Object() {"", "Gravado", "Exento"})
        Me.ComboBoxEditImporte.Size = New System.Drawing.Size(324, 20)
        Me.ComboBoxEditImporte.StyleController = Me.LayoutControl1
        Me.ComboBoxEditImporte.TabIndex = 9
        '
        'ComboBoxEditTipo
        '
        Me.ComboBoxEditTipo.Location = New System.Drawing.Point(109, 60)
        Me.ComboBoxEditTipo.MenuManager = Me.RibbonControl
        Me.ComboBoxEditTipo.Name = "ComboBoxEditTipo"
        Me.ComboBoxEditTipo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditTipo.Properties.Items.AddRange(New Object() {"", "P", "N"})
        Me.ComboBoxEditTipo.Size = New System.Drawing.Size(323, 20)
        Me.ComboBoxEditTipo.StyleController = Me.LayoutControl1
        Me.ComboBoxEditTipo.TabIndex = 8
        '
        'TextEditClase
        '
        Me.TextEditClase.Location = New System.Drawing.Point(533, 36)
        Me.TextEditClase.MenuManager = Me.RibbonControl
        Me.TextEditClase.Name = "TextEditClase"
        Me.TextEditClase.Size = New System.Drawing.Size(324, 20)
        Me.TextEditClase.StyleController = Me.LayoutControl1
        Me.TextEditClase.TabIndex = 7
        '
        'TextEditConcepto
        '
        Me.TextEditConcepto.Location = New System.Drawing.Point(533, 12)
        Me.TextEditConcepto.MenuManager = Me.RibbonControl
        Me.TextEditConcepto.Name = "TextEditConcepto"
        Me.TextEditConcepto.Size = New System.Drawing.Size(324, 20)
        Me.TextEditConcepto.StyleController = Me.LayoutControl1
        Me.TextEditConcepto.TabIndex = 5
        '
        'TextEditclave
        '
        Me.TextEditclave.Enabled = False
        Me.TextEditclave.Location = New System.Drawing.Point(109, 12)
        Me.TextEditclave.MenuManager = Me.RibbonControl
        Me.TextEditclave.Name = "TextEditclave"
        Me.TextEditclave.Size = New System.Drawing.Size(323, 20)
        Me.TextEditclave.StyleController = Me.LayoutControl1
        Me.TextEditclave.TabIndex = 4
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.EmptySpaceItem1, Me.LayoutControlItem5, Me.LayoutControlItem7, Me.LayoutControlItem2, Me.LayoutControlItem4, Me.LayoutControlItem6, Me.LayoutControlItem9, Me.LayoutControlItem11, Me.LayoutControlItem3, Me.LayoutControlItem10, Me.LayoutControlItem8})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(869, 372)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.TextEditclave
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(424, 24)
        Me.LayoutControlItem1.Text = "Clave"
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(94, 13)
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(0, 324)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(849, 28)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.ComboBoxEditTipo
        Me.LayoutControlItem5.Location = New System.Drawing.Point(0, 48)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(424, 24)
        Me.LayoutControlItem5.Text = "Tipo de Importe"
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(94, 13)
        '
        'LayoutControlItem7
        '
        Me.LayoutControlItem7.Control = Me.ComboBoxEditActivo
        Me.LayoutControlItem7.Location = New System.Drawing.Point(0, 72)
        Me.LayoutControlItem7.Name = "LayoutControlItem7"
        Me.LayoutControlItem7.Size = New System.Drawing.Size(424, 24)
        Me.LayoutControlItem7.Text = "Concepto Visible"
        Me.LayoutControlItem7.TextSize = New System.Drawing.Size(94, 13)
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.TextEditConcepto
        Me.LayoutControlItem2.Location = New System.Drawing.Point(424, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(425, 24)
        Me.LayoutControlItem2.Text = "Concepto"
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(94, 13)
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.TextEditClase
        Me.LayoutControlItem4.Location = New System.Drawing.Point(424, 24)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(425, 24)
        Me.LayoutControlItem4.Text = "Tipo de Concepto"
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(94, 13)
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.ComboBoxEditImporte
        Me.LayoutControlItem6.Location = New System.Drawing.Point(424, 48)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(425, 24)
        Me.LayoutControlItem6.Text = "Importe Valido"
        Me.LayoutControlItem6.TextSize = New System.Drawing.Size(94, 13)
        '
        'LayoutControlItem9
        '
        Me.LayoutControlItem9.Control = Me.ComboBoxEditTitulo
        Me.LayoutControlItem9.Location = New System.Drawing.Point(424, 72)
        Me.LayoutControlItem9.Name = "LayoutControlItem9"
        Me.LayoutControlItem9.Size = New System.Drawing.Size(425, 24)
        Me.LayoutControlItem9.Text = "Concepto tipo titulo"
        Me.LayoutControlItem9.TextSize = New System.Drawing.Size(94, 13)
        '
        'LayoutControlItem11
        '
        Me.LayoutControlItem11.Control = Me.CheckedListBoxControlLisa
        Me.LayoutControlItem11.Location = New System.Drawing.Point(0, 120)
        Me.LayoutControlItem11.Name = "LayoutControlItem11"
        Me.LayoutControlItem11.Size = New System.Drawing.Size(849, 204)
        Me.LayoutControlItem11.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem11.TextVisible = False
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.ComboBoxEditPadre
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 24)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(424, 24)
        Me.LayoutControlItem3.Text = "Agrupamiento"
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(94, 13)
        '
        'LayoutControlItem10
        '
        Me.LayoutControlItem10.Control = Me.CheckedComboBoxEditRegimen
        Me.LayoutControlItem10.Location = New System.Drawing.Point(0, 96)
        Me.LayoutControlItem10.Name = "LayoutControlItem10"
        Me.LayoutControlItem10.Size = New System.Drawing.Size(424, 24)
        Me.LayoutControlItem10.Text = "Tipo Regimen"
        Me.LayoutControlItem10.TextSize = New System.Drawing.Size(94, 13)
        '
        'LayoutControlItem8
        '
        Me.LayoutControlItem8.Control = Me.ComboBoxEditDependencia
        Me.LayoutControlItem8.Location = New System.Drawing.Point(424, 96)
        Me.LayoutControlItem8.Name = "LayoutControlItem8"
        Me.LayoutControlItem8.Size = New System.Drawing.Size(425, 24)
        Me.LayoutControlItem8.Text = "Dep. Importe"
        Me.LayoutControlItem8.TextSize = New System.Drawing.Size(94, 13)
        '
        'xINC330010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(869, 533)
        Me.Name = "xINC330010"
        Me.Text = "xINC320010"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.ComboBoxEditDependencia.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckedComboBoxEditRegimen.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditPadre.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckedListBoxControlLisa, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditTitulo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditActivo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditImporte.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditTipo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditClase.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditConcepto.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditclave.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem8, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarButtonItemGuardar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents CheckedListBoxControlLisa As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents ComboBoxEditTitulo As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ComboBoxEditActivo As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ComboBoxEditImporte As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ComboBoxEditTipo As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TextEditClase As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TextEditConcepto As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TextEditclave As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem7 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem9 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem11 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ComboBoxEditPadre As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents CheckedComboBoxEditRegimen As DevExpress.XtraEditors.CheckedComboBoxEdit
    Friend WithEvents LayoutControlItem10 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ComboBoxEditDependencia As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LayoutControlItem8 As DevExpress.XtraLayout.LayoutControlItem
End Class
