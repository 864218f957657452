<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xINC300010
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xINC300010))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItemStart = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemStop = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.GridControlImportAutomatic = New DevExpress.XtraGrid.GridControl()
        Me.GridViewImportAutomatic = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Fecha = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TipoImportacion = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.OrigenDato = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.UsuarioLogin = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Idproyecto = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EstatusImportacion = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Mese = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.AnioImportacion = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ProcesoImportacion = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Progreso = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemProgressBar = New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar()
        Me.ID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.NotifyIconImport = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.TimerProcess = New System.Windows.Forms.Timer(Me.components)
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.GridControlImportAutomatic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewImportAutomatic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItemStart, Me.BarButtonItemStop})
        Me.RibbonControl.LargeImages = Me.GeneralSmallImageCollection
        Me.RibbonControl.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.RibbonControl.MaxItemId = 11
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
        Me.ClientPanel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ClientPanel.Size = New System.Drawing.Size(778, 421)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageSize = New System.Drawing.Size(32, 32)
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "Navigation Next.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(1, "Navigation Stop.png")
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Opciones Generales"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemStart)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemStop)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        '
        'BarButtonItemStart
        '
        Me.BarButtonItemStart.Caption = "Inicio"
        Me.BarButtonItemStart.Id = 9
        Me.BarButtonItemStart.ImageOptions.LargeImageIndex = 0
        Me.BarButtonItemStart.Name = "BarButtonItemStart"
        '
        'BarButtonItemStop
        '
        Me.BarButtonItemStop.Caption = "Detener"
        Me.BarButtonItemStop.Id = 10
        Me.BarButtonItemStop.ImageOptions.LargeImageIndex = 1
        Me.BarButtonItemStop.Name = "BarButtonItemStop"
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.GridControlImportAutomatic)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl1.Root = Me.LayoutControlGroup1
        Me.LayoutControl1.Size = New System.Drawing.Size(778, 421)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'GridControlImportAutomatic
        '
        Me.GridControlImportAutomatic.Location = New System.Drawing.Point(12, 12)
        Me.GridControlImportAutomatic.MainView = Me.GridViewImportAutomatic
        Me.GridControlImportAutomatic.MenuManager = Me.RibbonControl
        Me.GridControlImportAutomatic.Name = "GridControlImportAutomatic"
        Me.GridControlImportAutomatic.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemProgressBar})
        Me.GridControlImportAutomatic.Size = New System.Drawing.Size(754, 397)
        Me.GridControlImportAutomatic.TabIndex = 4
        Me.GridControlImportAutomatic.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewImportAutomatic})
        '
        'GridViewImportAutomatic
        '
        Me.GridViewImportAutomatic.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.Fecha, Me.TipoImportacion, Me.OrigenDato, Me.UsuarioLogin, Me.Idproyecto, Me.EstatusImportacion, Me.Mese, Me.AnioImportacion, Me.ProcesoImportacion, Me.Progreso, Me.ID, Me.GridColumn1, Me.GridColumn2})
        Me.GridViewImportAutomatic.GridControl = Me.GridControlImportAutomatic
        Me.GridViewImportAutomatic.Name = "GridViewImportAutomatic"
        '
        'Fecha
        '
        Me.Fecha.Caption = "Fecha Importación "
        Me.Fecha.FieldName = "Fecha"
        Me.Fecha.Name = "Fecha"
        Me.Fecha.Visible = True
        Me.Fecha.VisibleIndex = 0
        '
        'TipoImportacion
        '
        Me.TipoImportacion.Caption = "Tipo Importación"
        Me.TipoImportacion.FieldName = "TipoImportacion"
        Me.TipoImportacion.Name = "TipoImportacion"
        Me.TipoImportacion.Visible = True
        Me.TipoImportacion.VisibleIndex = 4
        '
        'OrigenDato
        '
        Me.OrigenDato.Caption = "Origen de Importación"
        Me.OrigenDato.FieldName = "OrigenDato"
        Me.OrigenDato.Name = "OrigenDato"
        Me.OrigenDato.Visible = True
        Me.OrigenDato.VisibleIndex = 2
        '
        'UsuarioLogin
        '
        Me.UsuarioLogin.Caption = "Usuario"
        Me.UsuarioLogin.FieldName = "UsuarioLogin"
        Me.UsuarioLogin.Name = "UsuarioLogin"
        Me.UsuarioLogin.Visible = True
        Me.UsuarioLogin.VisibleIndex = 1
        '
        'Idproyecto
        '
        Me.Idproyecto.Caption = "Id Proyecto"
        Me.Idproyecto.FieldName = "IdProyecto"
        Me.Idproyecto.Name = "Idproyecto"
        Me.Idproyecto.Visible = True
        Me.Idproyecto.VisibleIndex = 3
        '
        'EstatusImportacion
        '
        Me.EstatusImportacion.Caption = "Estatus"
        Me.EstatusImportacion.FieldName = "Estatus"
        Me.EstatusImportacion.Name = "EstatusImportacion"
        Me.EstatusImportacion.Visible = True
        Me.EstatusImportacion.VisibleIndex = 11
        '
        'Mese
        '
        Me.Mese.Caption = "Mes de importacion"
        Me.Mese.FieldName = "Meses"
        Me.Mese.Name = "Mese"
        Me.Mese.Visible = True
        Me.Mese.VisibleIndex = 8
        '
        'AnioImportacion
        '
        Me.AnioImportacion.Caption = "Año de importación"
        Me.AnioImportacion.FieldName = "anio"
        Me.AnioImportacion.Name = "AnioImportacion"
        Me.AnioImportacion.Visible = True
        Me.AnioImportacion.VisibleIndex = 9
        '
        'ProcesoImportacion
        '
        Me.ProcesoImportacion.Caption = "Proceso"
        Me.ProcesoImportacion.FieldName = "Proceso"
        Me.ProcesoImportacion.Name = "ProcesoImportacion"
        Me.ProcesoImportacion.Visible = True
        Me.ProcesoImportacion.VisibleIndex = 5
        '
        'Progreso
        '
        Me.Progreso.Caption = "Progreso"
        Me.Progreso.ColumnEdit = Me.RepositoryItemProgressBar
        Me.Progreso.FieldName = "Progreso"
        Me.Progreso.Name = "Progreso"
        Me.Progreso.Visible = True
        Me.Progreso.VisibleIndex = 10
        '
        'RepositoryItemProgressBar
        '
        Me.RepositoryItemProgressBar.Name = "RepositoryItemProgressBar"
        Me.RepositoryItemProgressBar.ShowTitle = True
        '
        'ID
        '
        Me.ID.Caption = "Id Importacion"
        Me.ID.FieldName = "NUM_DOC"
        Me.ID.Name = "ID"
        '
        'GridColumn1
        '
        Me.GridColumn1.Caption = "Total de Comprobantes"
        Me.GridColumn1.FieldName = "TotalComprobantes"
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.Visible = True
        Me.GridColumn1.VisibleIndex = 6
        '
        'GridColumn2
        '
        Me.GridColumn2.Caption = "Total de Trabajadores"
        Me.GridColumn2.FieldName = "TotalTrabajadores"
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 7
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(778, 421)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.GridControlImportAutomatic
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(758, 401)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'NotifyIconImport
        '
        Me.NotifyIconImport.Icon = CType(resources.GetObject("NotifyIconImport.Icon"), System.Drawing.Icon)
        '
        'TimerProcess
        '
        Me.TimerProcess.Enabled = True
        Me.TimerProcess.Interval = 10000
        '
        'xINC300010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 582)
        Me.IconOptions.Icon = CType(resources.GetObject("xINC300010.IconOptions.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "xINC300010"
        Me.Text = "Monitor de importación XML"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.GridControlImportAutomatic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewImportAutomatic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BarButtonItemStart As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItemStop As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents GridControlImportAutomatic As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewImportAutomatic As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents Fecha As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TipoImportacion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents OrigenDato As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents UsuarioLogin As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Idproyecto As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EstatusImportacion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Mese As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents AnioImportacion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ProcesoImportacion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Progreso As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemProgressBar As DevExpress.XtraEditors.Repository.RepositoryItemProgressBar
    Friend WithEvents NotifyIconImport As System.Windows.Forms.NotifyIcon
    Friend WithEvents ID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TimerProcess As System.Windows.Forms.Timer
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn2 As DevExpress.XtraGrid.Columns.GridColumn
End Class
