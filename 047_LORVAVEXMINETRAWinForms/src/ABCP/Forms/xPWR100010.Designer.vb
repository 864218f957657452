Namespace ABCP.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xPWR100010
    Inherits eBookGeneralRibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xPWR100010))
        Me.HeaderPanelControl = New DevExpress.XtraEditors.PanelControl()
        Me.DateLabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.TitleLabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.IconPictureEdit = New DevExpress.XtraEditors.PictureEdit()
        Me.FlagsGridControl = New DevExpress.XtraGrid.GridControl()
        Me.FlagsBindingSource = New System.Windows.Forms.BindingSource()
        Me.FlagsGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SubjectGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FlagHipelinkRepositoryItemHyperLinkEdit = New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit()
        Me.ScheduleCodeGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ScheduleCodeRepositoryItemHyperLinkEdit = New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit()
        Me.ActivityIdGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SmallImageCollection = New DevExpress.Utils.ImageCollection()
        Me.FlagRepositoryItemHyperLinkEdit = New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit()
        Me.FooterPanelControl = New DevExpress.XtraEditors.PanelControl()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeaderPanelControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HeaderPanelControl.SuspendLayout()
        CType(Me.IconPictureEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FlagsGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FlagsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FlagsGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FlagHipelinkRepositoryItemHyperLinkEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ScheduleCodeRepositoryItemHyperLinkEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FlagRepositoryItemHyperLinkEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FooterPanelControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FooterPanelControl.SuspendLayout()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        '
        '
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Size = New System.Drawing.Size(543, 27)
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.FlagsGridControl)
        Me.ClientPanel.Controls.Add(Me.FooterPanelControl)
        Me.ClientPanel.Controls.Add(Me.HeaderPanelControl)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 27)
        Me.ClientPanel.Size = New System.Drawing.Size(543, 323)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "exit_24_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(1, "user_32.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(2, "win_32_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(3, "Help.png")
        '
        'HeaderPanelControl
        '
        Me.HeaderPanelControl.Controls.Add(Me.DateLabelControl)
        Me.HeaderPanelControl.Controls.Add(Me.TitleLabelControl)
        Me.HeaderPanelControl.Controls.Add(Me.IconPictureEdit)
        Me.HeaderPanelControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanelControl.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanelControl.Name = "HeaderPanelControl"
        Me.HeaderPanelControl.Size = New System.Drawing.Size(543, 79)
        Me.HeaderPanelControl.TabIndex = 0
        '
        'DateLabelControl
        '
        Me.DateLabelControl.Location = New System.Drawing.Point(93, 43)
        Me.DateLabelControl.Name = "DateLabelControl"
        Me.DateLabelControl.Size = New System.Drawing.Size(29, 13)
        Me.DateLabelControl.TabIndex = 2
        Me.DateLabelControl.Text = "Fecha"
        '
        'TitleLabelControl
        '
        Me.TitleLabelControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TitleLabelControl.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
        Me.TitleLabelControl.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TitleLabelControl.Location = New System.Drawing.Point(92, 13)
        Me.TitleLabelControl.Name = "TitleLabelControl"
        Me.TitleLabelControl.Size = New System.Drawing.Size(439, 23)
        Me.TitleLabelControl.TabIndex = 1
        Me.TitleLabelControl.Text = "Actividad"
        '
        'IconPictureEdit
        '
        Me.IconPictureEdit.EditValue = resources.GetObject("IconPictureEdit.EditValue")
        Me.IconPictureEdit.Location = New System.Drawing.Point(5, 3)
        Me.IconPictureEdit.MenuManager = Me.RibbonControl
        Me.IconPictureEdit.Name = "IconPictureEdit"
        Me.IconPictureEdit.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.IconPictureEdit.Size = New System.Drawing.Size(81, 71)
        Me.IconPictureEdit.TabIndex = 0
        '
        'FlagsGridControl
        '
        Me.FlagsGridControl.DataSource = Me.FlagsBindingSource
        Me.FlagsGridControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlagsGridControl.Location = New System.Drawing.Point(0, 79)
        Me.FlagsGridControl.MainView = Me.FlagsGridView
        Me.FlagsGridControl.MenuManager = Me.RibbonControl
        Me.FlagsGridControl.Name = "FlagsGridControl"
        Me.FlagsGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.FlagRepositoryItemHyperLinkEdit, Me.FlagHipelinkRepositoryItemHyperLinkEdit, Me.ScheduleCodeRepositoryItemHyperLinkEdit})
        Me.FlagsGridControl.Size = New System.Drawing.Size(543, 196)
        Me.FlagsGridControl.TabIndex = 1
        Me.FlagsGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.FlagsGridView})
        '
        'FlagsBindingSource
        '
        Me.FlagsBindingSource.AllowNew = True
        '
        'FlagsGridView
        '
        Me.FlagsGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.SubjectGridColumn, Me.ScheduleCodeGridColumn, Me.ActivityIdGridColumn})
        Me.FlagsGridView.GridControl = Me.FlagsGridControl
        Me.FlagsGridView.Images = Me.SmallImageCollection
        Me.FlagsGridView.Name = "FlagsGridView"
        Me.FlagsGridView.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.FlagsGridView.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.FlagsGridView.OptionsView.ShowFooter = True
        Me.FlagsGridView.OptionsView.ShowGroupPanel = False
        '
        'SubjectGridColumn
        '
        Me.SubjectGridColumn.Caption = " Aviso"
        Me.SubjectGridColumn.ColumnEdit = Me.FlagHipelinkRepositoryItemHyperLinkEdit
        Me.SubjectGridColumn.FieldName = "Asunto"
        Me.SubjectGridColumn.ImageIndex = 0
        Me.SubjectGridColumn.Name = "SubjectGridColumn"
        Me.SubjectGridColumn.Visible = True
        Me.SubjectGridColumn.VisibleIndex = 0
        '
        'FlagHipelinkRepositoryItemHyperLinkEdit
        '
        Me.FlagHipelinkRepositoryItemHyperLinkEdit.AutoHeight = False
        Me.FlagHipelinkRepositoryItemHyperLinkEdit.Name = "FlagHipelinkRepositoryItemHyperLinkEdit"
        '
        'ScheduleCodeGridColumn
        '
        Me.ScheduleCodeGridColumn.Caption = "Agenda"
        Me.ScheduleCodeGridColumn.ColumnEdit = Me.ScheduleCodeRepositoryItemHyperLinkEdit
        Me.ScheduleCodeGridColumn.FieldName = "ScheduleCode"
        Me.ScheduleCodeGridColumn.Name = "ScheduleCodeGridColumn"
        Me.ScheduleCodeGridColumn.Visible = True
        Me.ScheduleCodeGridColumn.VisibleIndex = 1
        '
        'ScheduleCodeRepositoryItemHyperLinkEdit
        '
        Me.ScheduleCodeRepositoryItemHyperLinkEdit.AutoHeight = False
        Me.ScheduleCodeRepositoryItemHyperLinkEdit.Name = "ScheduleCodeRepositoryItemHyperLinkEdit"
        '
        'ActivityIdGridColumn
        '
        Me.ActivityIdGridColumn.Caption = "Id Actividad"
        Me.ActivityIdGridColumn.FieldName = "ActivityId"
        Me.ActivityIdGridColumn.Name = "ActivityIdGridColumn"
        '
        'SmallImageCollection
        '
        Me.SmallImageCollection.ImageStream = CType(resources.GetObject("SmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.SmallImageCollection.Images.SetKeyName(0, "Calender New.png")
        '
        'FlagRepositoryItemHyperLinkEdit
        '
        Me.FlagRepositoryItemHyperLinkEdit.AutoHeight = False
        Me.FlagRepositoryItemHyperLinkEdit.Caption = "Aviso"
        Me.FlagRepositoryItemHyperLinkEdit.DisplayFormat.FormatString = "Aviso"
        Me.FlagRepositoryItemHyperLinkEdit.Name = "FlagRepositoryItemHyperLinkEdit"
        Me.FlagRepositoryItemHyperLinkEdit.NullText = "Aviso"
        '
        'FooterPanelControl
        '
        Me.FooterPanelControl.Controls.Add(Me.SimpleButton1)
        Me.FooterPanelControl.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FooterPanelControl.Location = New System.Drawing.Point(0, 275)
        Me.FooterPanelControl.Name = "FooterPanelControl"
        Me.FooterPanelControl.Size = New System.Drawing.Size(543, 48)
        Me.FooterPanelControl.TabIndex = 2
        Me.FooterPanelControl.Visible = False
        '
        'SimpleButton1
        '
        Me.SimpleButton1.Location = New System.Drawing.Point(695, 71)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.Size = New System.Drawing.Size(75, 23)
        Me.SimpleButton1.TabIndex = 0
        Me.SimpleButton1.Text = "SimpleButton1"
        '
        'xPWR100010
        '
        Me.AllowDisplayRibbon = False
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(543, 381)
        Me.KeyPreview = True
        Me.Name = "xPWR100010"
        Me.ShowInTaskbar = True
        Me.Text = "AVISOS"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeaderPanelControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HeaderPanelControl.ResumeLayout(False)
        Me.HeaderPanelControl.PerformLayout()
        CType(Me.IconPictureEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FlagsGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FlagsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FlagsGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FlagHipelinkRepositoryItemHyperLinkEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ScheduleCodeRepositoryItemHyperLinkEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FlagRepositoryItemHyperLinkEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FooterPanelControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FooterPanelControl.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FlagsGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents FlagsGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents HeaderPanelControl As DevExpress.XtraEditors.PanelControl
    Friend WithEvents FooterPanelControl As DevExpress.XtraEditors.PanelControl
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents IconPictureEdit As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents TitleLabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DateLabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SubjectGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SmallImageCollection As DevExpress.Utils.ImageCollection
    Public WithEvents FlagsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents FlagRepositoryItemHyperLinkEdit As DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
    Friend WithEvents FlagHipelinkRepositoryItemHyperLinkEdit As DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
    Friend WithEvents ScheduleCodeGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ScheduleCodeRepositoryItemHyperLinkEdit As DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
    Friend WithEvents ActivityIdGridColumn As DevExpress.XtraGrid.Columns.GridColumn
End Class
End Namespace
