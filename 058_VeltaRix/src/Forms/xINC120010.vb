' Drives a two-stage import: a prepare step loads source data into staging, from a folder of XML
' files or from a year/month/day selection, and an import step then runs the migration and writes
' log records. Each long task is started on a thread through the shared CallBack object. The
' business objects report back by raising GralCallBack, and its StepCustom value decides which
' splash shows, what the grid holds and which toolbar buttons are enabled. The buttons form a
' cycle: Prepare, then Import or Cancel, with later callback steps turning Prepare back on. The
' configuration read at load picks the origin and the hidden columns, and every later step reads
' it again.
Imports System.ComponentModel
Imports System.IO
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace Forms
Public Class xINC120010

#Region "PROPIEDADES Y VARIABLES GLOBALES"
    Dim gMaestraBAL As CLS_gMaestra_BAL
    Dim CallBack As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    Dim Splash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Dim SplashI As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Dim ConfigNorberiaInfo As CLS_NorberiaConfig_INFO
    Dim ConfigNorberiaBLL As CLS_NorberiaConfig_BAL
    ''' <summary>
    ''' Total set by the "Init" callback step and used as the denominator for the "Process" progress
    ''' percentage.
    ''' </summary>
    Dim CountRows As Integer = 0
    Dim IdBitacora As Integer = 0
    ''' <summary>
    ''' A single log record object reused for every save in this form; FINISHED clears its Id
    ''' between runs.
    ''' </summary>
    Dim Bitacora As CLS_BitacoraImportacion_INFO
    Dim BitacoraBLL As CLS_BitacoraImportacion_BAL
    Dim ImportBLL As CLS_ImportNomiva_BAL
    ''' <summary>
    ''' True once the grid has been exported to Excel; Import then skips its own export, and each
    ''' LOADDATA step sets it back to False.
    ''' </summary>
    Dim HasImport As Boolean
    Dim CheckMonth As Boolean = True

    ''' <summary>
    ''' Filled from entries 0 and 1 of the LOADDATA dictionary and copied into the log record only
    ''' when both are positive.
    ''' </summary>
    Dim CountTrabajadores As Integer
    Dim CountComprobantes As Integer
    ''' <summary>
    ''' Chooses "Automatico" over "Manual" in the log and lets the configured process year and month
    ''' replace the current date at load.
    ''' </summary>
    Private _Process As Boolean = False
    Property Process As Boolean
        Get
            Return _Process
        End Get
        Set(value As Boolean)
            _Process = value
        End Set
    End Property

    ''' <summary>
    ''' Page size passed on to InitGetReceipt during prepare.
    ''' </summary>
    Private _RowsPerPage As Integer

    Public Property RowsPerPage As Integer
        Get
            Return _RowsPerPage
        End Get
        Set(value As Integer)
            _RowsPerPage = value
        End Set
    End Property

#End Region

#Region "INICIO DEL FORMULARIO"
    Public Sub New()
        InitializeComponent()
        ' The callback handler updates controls from whichever thread raises the event, and this
        ' setting lets those calls through without the cross-thread exception.
        CheckForIllegalCrossThreadCalls = False
    End Sub

    ''' <summary>
    ''' Order matters: the configuration must be loaded before the origin branch and LoadData, and
    ''' CallBack must exist before LoadData, which does nothing while it is Nothing.
    ''' </summary>
    Private Sub xINIC120010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            FormNameBarStaticItem.Caption = Me.Name
            Bitacora = New CLS_BitacoraImportacion_INFO()
            BitacoraBLL = New CLS_BitacoraImportacion_BAL()
            CallBack = New CLS_BackgroundCallBack()
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            ' The progressive splash serves counted steps ("Init"/"Process"), while SplashI, the
            ' indeterminate one, covers steps that report no count.
            Splash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Progressive, DevExpress.Utils.HorzAlignment.Default)
            SplashI = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Indeterminate, DevExpress.Utils.HorzAlignment.Default)
            ConfigNorberiaBLL = New CLS_NorberiaConfig_BAL()
            ConfigNorberiaInfo = ConfigNorberiaBLL.GetConfig()

            gMaestraBAL = New CLS_gMaestra_BAL()
            ' Both business objects share one callback, so their progress and results all arrive
            ' in CallBack_GralCallBack.
            gMaestraBAL.CallBack = CallBack

            ImportBLL = New CLS_ImportNomiva_BAL()
            ImportBLL.CallBack = CallBack


            ' XML origin hides year and month and uses folder paths instead; the output path is
            ' filled only when MoveFile is set.
            If ConfigNorberiaInfo.Origin.Equals("XML") Then
                LayoutControlItemYear.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
                LayoutControlGroupMeses.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
                ButtonEditIn.Enabled = True
                ButtonEditOu.Enabled = False
                ButtonEditIn.Text = ConfigNorberiaInfo.InputPath
                ButtonEditOu.Text = String.Empty
                If ConfigNorberiaInfo.MoveFile Then
                    ButtonEditOu.Text = ConfigNorberiaInfo.OutputPath
                End If
            Else
                LayoutControlItem1.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
                LayoutControlItem3.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
                ComboBoxEditMonth.Enabled = True
                ComboBoxEditYear.Enabled = True
            End If


            ' Years are listed before the EditValue assignments below, which can raise
            ' SelectedIndexChanged and start GenerateDays.
            ListYear()
            LoadData()
            CheckTypeImport()
            BarButtonItemCancel.Enabled = False
            BarButtonItemImport.Enabled = False
            BarButtonItemPrepare.Enabled = True
            FormNameBarStaticItem.Caption = Me.Name
            If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                ' Unless _Process is True and the configuration has a value, the current year and
                ' month are used instead of the stored ones.
                ComboBoxEditYear.EditValue = If(String.IsNullOrEmpty(ConfigNorberiaInfo.ProcessYear) OrElse Not _Process, Date.Now.Year, ConfigNorberiaInfo.ProcessYear)
                ComboBoxEditMonth.EditValue = If(String.IsNullOrEmpty(ConfigNorberiaInfo.processMonth) OrElse Not _Process, Date.Now.Month, ConfigNorberiaInfo.processMonth)
            End If
            CheckEditValidaUUID.Checked = True
            ' Index 0 is summary and 1 is detail: empty or "Resumen" gives 0 and any other value
            ' gives 1. A change fires RadioGroup1_SelectedIndexChanged and so LoadData.
            RadioGroup1.SelectedIndex = If(String.IsNullOrEmpty(ConfigNorberiaInfo.TypeSummary), 0, If(ConfigNorberiaInfo.TypeSummary = "Resumen", 0, 1))
            ' CATALOGOSAT hides Clave and Concepto in both views; LoadData repeats this whenever
            ' it switches the main view.
            If ConfigNorberiaInfo.TypeImport.Equals("CATALOGOSAT") Then
                GridViewDetails.Columns(GridViewDetails.Columns.ColumnByFieldName("Clave").AbsoluteIndex).Visible = False
                GridViewDetails.Columns(GridViewDetails.Columns.ColumnByFieldName("Concepto").AbsoluteIndex).Visible = False
                GridViewSummary.Columns(GridViewSummary.Columns.ColumnByFieldName("Clave").AbsoluteIndex).Visible = False
                GridViewSummary.Columns(GridViewSummary.Columns.ColumnByFieldName("Concepto").AbsoluteIndex).Visible = False
            End If
        Catch ex As Exception
            ' Rethrows with the handler name put in front of the message.
            Throw New Exception(String.Format("xINIC120010_Load:{0}", ex.Message))
        End Try
    End Sub
#End Region

#Region "EVENTOS DE FORMULARIO"
    Private Sub RadioGroup1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioGroup1.SelectedIndexChanged
        Try
            LoadData()
        Catch ex As Exception
            MessageBox.Show(String.Format("RadioButtonDetail_CheckedChanged:{0}", ex.Message))
        End Try

    End Sub
    Private Sub BarButtonItemExport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExport.ItemClick
        Try
            ' Convert.ToInt32 throws on non-numeric text, and the catch below shows that as a
            ' message.
            If Convert.ToInt32(TextEditRecibos.Text) > 0 Then
                ImportExcelSummary()
                ' Marks the data as exported so Import does not export it a second time.
                HasImport = True
            Else
                MessageBox.Show("No hay datos", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemExport_ItemClick:{0}", ex.Message))
        End Try

    End Sub

    Private Sub ButtonEditIn_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditIn.ButtonClick

        Try
            Dim button As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)

            Dim myFolderDialog = New FolderBrowserDialog()
            If myFolderDialog.ShowDialog() = DialogResult.OK Then
                button.Text = myFolderDialog.SelectedPath
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditIn_ButtonClick:{0}", ex.Message))
        End Try
    End Sub
    Private Sub BarButtonItemCancel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemCancel.ItemClick
        ' Empties the staged data and reloads; the LOADDATA step that follows sets the buttons
        ' again from the row count.
        ImportBLL.TruncateBooks()
        LoadData()
        BarButtonItemImport.Enabled = False
        BarButtonItemPrepare.Enabled = True
    End Sub

    Private Sub BarButtonItemPrepare_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemPrepare.ItemClick
        Try
            ' Prepare stays off until a callback step turns it back on: ERROR, ERRORIMPORT,
            ' NO_DATA, FINISHED, or a LOADDATA with no rows.
            BarButtonItemPrepare.Enabled = False
            Dim tmpYear As Integer = 0
            Dim tmpMonth As Integer = 0
            If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                ' Year and month are read on the UI thread into locals the thread captures; day
                ' and version text are read inside the thread, with apostrophes stripped.
                tmpYear = Convert.ToInt32(ComboBoxEditYear.Text)
                tmpMonth = Convert.ToInt32(ComboBoxEditMonth.Text)
                CallBack.RunMethod(New Threading.Thread(Sub()
                                                             gMaestraBAL.InitGetReceipt(tmpYear, tmpMonth.ToString(), ComboBoxEditDay.Text.Replace("'", ""), ComboBoxEditVersionCFDI.Text.Replace("'", ""), RowsPerPage)
                                                         End Sub))
            Else
                ConfigNorberiaInfo.InputPath = ButtonEditIn.Text
                ' A new identifier for each XML run, handed to ImportXMl.
                Dim guid As String = System.Guid.NewGuid.ToString()
                ' Saves the configuration before the thread starts so the chosen input path is
                ' kept.
                ConfigNorberiaBLL.Save(ConfigNorberiaInfo)

                CallBack.RunMethod(New Threading.Thread(Sub()
                                                            ImportBLL.ImportXMl(ConfigNorberiaInfo.InputPath, guid)
                                                        End Sub))
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemPrepare_ItemClick:{0}", ex.Message))
        End Try
    End Sub

    Private Sub BarButtonItemImport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemImport.ItemClick
        Import()
    End Sub

    ''' <summary>
    ''' After the log reports an initial load (GetBitacoraCI), the "Carga Inicial" option is
    ''' disabled and index 1 is forced. LayoutControlItem11 shows only when the index is not 0.
    ''' </summary>
    Sub CheckTypeImport()
        If BitacoraBLL.GetBitacoraCI() Then
            RadioGroup2.Properties.Items.First(Function(x) x.Description = "Carga Inicial").Enabled = False
            RadioGroup2.SelectedIndex = 1
        End If
        ' Index 0 gives False; 1, and also -1 for no selection, give True.
        If Convert.ToBoolean(RadioGroup2.SelectedIndex) Then
            LayoutControlItem11.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
        Else
            LayoutControlItem11.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        End If
    End Sub

    Sub LimpiarTablasXMl()
        Try
            ImportBLL.LimpiarTablasXML()
        Catch ex As Exception
            MessageBox.Show(String.Format("LimpiaTablas:{0}", ex.Message))
        End Try
    End Sub
#End Region

#Region "METODOS PRIVADOS"
    ''' <summary>
    ''' Chooses the summary or detail view from RadioGroup1, then asks ImportBLL for the data on a
    ''' thread; the table comes back through the LOADDATA step.
    ''' </summary>
    Sub LoadData()
        Try
            If CallBack IsNot Nothing Then
                Dim isDetail As Boolean = Convert.ToBoolean(RadioGroup1.SelectedIndex)

                If isDetail Then
                    GridControlReport.MainView = GridViewDetails
                    If ConfigNorberiaInfo.TypeImport.Equals("CATALOGOSAT") Then
                        GridViewDetails.Columns(GridViewDetails.Columns.ColumnByFieldName("Clave").AbsoluteIndex).Visible = False
                        GridViewDetails.Columns(GridViewDetails.Columns.ColumnByFieldName("Concepto").AbsoluteIndex).Visible = False
                    End If
                    isDetail = True
                Else
                    GridControlReport.MainView = GridViewSummary
                    If ConfigNorberiaInfo.TypeImport.Equals("CATALOGOSAT") Then
                        GridViewSummary.Columns(GridViewSummary.Columns.ColumnByFieldName("Clave").AbsoluteIndex).Visible = False
                        GridViewSummary.Columns(GridViewSummary.Columns.ColumnByFieldName("Concepto").AbsoluteIndex).Visible = False
                    End If
                    isDetail = False
                End If
                ' The lambda captures isDetail, so the thread queries the view chosen above.
                CallBack.RunMethod(New Threading.Thread(Sub()
                                                            ImportBLL.GetSummaryDetails(isDetail)
                                                        End Sub))
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("LoadData:{0}", ex.Message))
        End Try
    End Sub

    Sub ImportExcelSummary()
        Try
            CLS_Excel.ExportAndOpenExcelFile(GridControlReport)
        Catch ex As Exception
            MessageBox.Show(String.Format("ImportExcelSummary:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Fills the shared log record, prepares the tables by import type, exports the grid if that
    ''' has not been done since the last load, starts the migration and then writes one log row per
    ''' month. ERRORIMPORT reports migration failures later and saves the same record as "ERROR".
    ''' </summary>
    Private Sub Import()
        Try

            Bitacora.Fecha = DateTime.Now
            Bitacora.Origen = ConfigNorberiaInfo.Origin
            Bitacora.UsuarioLogin = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login
            ' _Process False gives "Manual".
            Bitacora.Proceso = If(Not _Process, "Manual", "Automatico")
            If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                Bitacora.Idproyecto = ConfigNorberiaInfo.IdProject
            End If
            Bitacora.TipoImportacion = "CO"
            ' Index 0 is the initial load: the XML tables are cleared and the type becomes "CI".
            ' Otherwise the import stays "CO" and optionally checks for unique receipts.
            If Not Convert.ToBoolean(RadioGroup2.SelectedIndex) Then
                LimpiarTablasXMl()
                Bitacora.TipoImportacion = "CI"
            Else
                If CheckEditValidaUUID.Checked Then
                    ImportBLL.ValidaReciboUNICO()
                End If
            End If
            If Not HasImport Then
                ImportExcelSummary()
            End If

            ' The log rows below are written once RunMethod returns; the migration's outcome
            ' arrives separately through the callback.
            CallBack.RunMethod(New Threading.Thread(
                               Sub()
                                   ImportBLL.ExectStoredMigration()
                               End Sub))
            BarButtonItemCancel.Enabled = False
            BarButtonItemImport.Enabled = False
            BarButtonItemPrepare.Enabled = False
            Bitacora.Estatus = "OK"

            ' If either count is zero, the record keeps whatever totals it already held.
            If CountComprobantes > 0 AndAlso CountTrabajadores > 0 Then
                Bitacora.TotalTrabajadores = CountTrabajadores
                Bitacora.TotalComprobantes = CountComprobantes
            End If
            Dim tableMonths = BitacoraBLL.GetmonthsComprobante()
            Dim tmpmonths As String = String.Empty
            Dim tmpYear As Integer = 0
            ' With no month rows nothing is saved, even though the status was set to "OK".
            If tableMonths.Rows.Count > 0 Then
                ' One log record is saved per year/month row, all from the same Bitacora object.
                ' Each record takes its own row's year. Any row after the first forces the type
                ' to "CO", even when this run started as "CI".
                For Each Row As DataRow In tableMonths.Rows
                    If tmpYear = 0 Then
                        tmpYear = Row("Anio")
                    Else
                        Bitacora.TipoImportacion = "CO"
                    End If
                    Bitacora.Anio = Row("Anio")
                    Bitacora.Meses = Row("Mes")
                    If ConfigNorberiaInfo.Origin.Equals("XML") Then
                        Bitacora.Progreso = 100
                    End If
                    BitacoraBLL.Save(Bitacora)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Import:{0}", ex.Message))
            ' Also appends the error to a log under the "logs" folder of the current directory.
            LORVAVEX.PROCNASA.BusinessLayer.CLS_EventLog.AppendToLogFile($"Error Función Import: {ex.Message}", System.IO.Path.Combine(Environment.CurrentDirectory, "logs"))
        End Try
    End Sub

    ''' <summary>
    ''' Adds the current year and the five before it, newest first: for year Y the list is Y, Y-1
    ''' through Y-5.
    ''' </summary>
    Sub ListYear()
        Try
            Dim respuesta As Integer()
            ReDim respuesta(5)
            For i = 0 To 5
                ComboBoxEditYear.Properties.Items.Add(Now.Year - i)
            Next
        Catch ex As Exception
            MessageBox.Show(String.Format("ListYear:{0}", ex.Message))
        End Try
    End Sub

    Sub GenerateDays(ByVal Year As Integer, ByVal Month As String, Optional VersionCFDI As String = "Todos")
        Try
            Dim _idproyect As String = New CLS_gMaestra_BAL().VerifySelectProject(ConfigNorberiaInfo.IdProject)
            ComboBoxEditDay.Properties.Items.Clear()
            Dim tableMonths = New GarreVel.DataLayer.CLS_gMaestra_DAL().GetCountNominaPerDiaByModulo(Year, Month, "0", VersionCFDI, ConfigNorberiaInfo.Origin, _idproyect)
            Dim dataview = New DataView(tableMonths)
            dataview.Sort = "FECHAPAGO ASC"
            tableMonths = dataview.ToTable
            ComboBoxEditDay.Properties.Items.Add("Todos")
            For Each Row As DataRow In tableMonths.Rows
                ' The payment date is turned into a string and parsed back with the current
                ' culture before only the day is kept.
                ComboBoxEditDay.Properties.Items.Add(DateTime.Parse(CStr(Row("FECHAPAGO"))).ToString("dd"))
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GenerateDays: {0}")
        End Try
    End Sub
#End Region

#Region "EVENTOS DE CALLBACK"
    ''' <summary>
    ''' Every business-layer notification lands here, and StepCustom selects the reaction. Counted
    ''' loads run Init, Process and then FIN or NO_DATA; data queries end in LOADDATA; the import
    ''' ends in FINISHED or ERRORIMPORT.
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.SetProgressValue(0)
                    ' Shows the splash with the final messages and hides it at once, leaving both
                    ' splashes closed.
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Splash.Hide()
                    SplashI.Hide()
                    BarButtonItemPrepare.Enabled = True
                Case "ERRORIMPORT"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.SetProgressValue(0)
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Splash.Hide()
                    SplashI.Hide()
                    BarButtonItemPrepare.Enabled = True
                    ' Saves the shared log record with status "ERROR", then rechecks which import
                    ' types are allowed.
                    Bitacora.Estatus = "ERROR"
                    BitacoraBLL.Save(Bitacora)
                    CheckTypeImport()
                Case "Init"
                    ' bEnableEvents stays False from here until FIN, NO_DATA or FINISHED.
                    bEnableEvents = False
                    Splash.SetProgressValue(0)
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    CountRows = e.Response.IntValue
                Case "Process"
                    Splash.SetDescription(String.Format("Procesando {0}/{1}", e.Response.IntValue, CountRows))
                    ' For example 25 of 200 gives 12.5, which Math.Round turns into 12 by rounding
                    ' to even; Math.Max keeps a zero total from dividing by zero.
                    Dim percentageCompleted As Double = (100 * e.Response.IntValue) / Math.Max(1, CountRows)
                    Splash.SetProgressValue(Convert.ToInt32(Math.Round(percentageCompleted)))
                Case "ProcessM"
                    SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "CHECKDATA"
                    SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "LOADDATA"
                    SplashI.Hide()
                    GridControlReport.DataSource = e.Response.TableValue
                    ' A non-empty list must hold at least two entries: 0 is workers and 1 is
                    ' receipts. With only one, the index throws and the catch rethrows.
                    If e.Response.DictionaryList.Count > 0 Then
                        TextEditNumEmployee.Text = e.Response.DictionaryList(0).Value
                        TextEditRecibos.Text = e.Response.DictionaryList(1).Value
                        CountTrabajadores = e.Response.DictionaryList(0).Value
                        CountComprobantes = e.Response.DictionaryList(1).Value
                    End If

                    ' Staged rows allow Cancel and Import and block Prepare; an empty table leaves
                    ' only Prepare.
                    If e.Response.TableValue.Rows.Count > 0 Then
                        BarButtonItemCancel.Enabled = True
                        BarButtonItemPrepare.Enabled = False
                        BarButtonItemImport.Enabled = True

                    Else
                        BarButtonItemPrepare.Enabled = True
                        BarButtonItemCancel.Enabled = False
                        BarButtonItemImport.Enabled = False
                    End If
                    ' A new load needs a new export before Import, so the flag is cleared.
                    HasImport = False
                Case "LoadXMLBASE"
                    SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)

                Case "LoadXMLBASEHIDE"
                    SplashI.Hide()

                Case "FIN"
                    bEnableEvents = True
                    Splash.SetProgressValue(0)
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Splash.Hide()
                    MessageBox.Show("Carga terminada.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Refreshes the grid with what was just staged, and LOADDATA then sets the
                    ' buttons.
                    LoadData()
                    BarButtonItemImport.Enabled = True
                Case "NO_DATA"
                    bEnableEvents = True
                    Splash.SetProgressValue(0)
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Splash.Hide()
                    SplashI.Hide()
                    MessageBox.Show(String.Format("Carga no realizada: {0}", e.Response.MssgGral), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    BarButtonItemImport.Enabled = True
                    BarButtonItemPrepare.Enabled = True

                Case "FINISHED"
                    bEnableEvents = True
                    SplashI.Hide()
                    MessageBox.Show("Importación terminada.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    BarButtonItemPrepare.Enabled = True
                    ' Clears the Id so the next run's record does not carry the previous one.
                    Bitacora.Id = Nothing
                    CheckTypeImport()
                    LoadData()
            End Select
        Catch ex As Exception
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when a thread was started: it first asks the task to cancel, then aborts it.
    ''' </summary>
    Sub CanceThread()
        If Not CallBack.ThreadToRun Is Nothing Then
            CallBack.CancelTask()
            CallBack.Abort()
        End If
    End Sub

    Private Sub xINIC120010_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        CanceThread()
    End Sub

    Private Sub xINIC120010_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub ComboBoxEditYear_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditYear.SelectedIndexChanged
        CallBack.RunMethod(New Threading.Thread(Sub()
                                                    GenerateDays(ComboBoxEditYear.EditValue.ToString().Replace("'", ""), ComboBoxEditMonth.EditValue.ToString().Replace("'", ""))
                                                End Sub))
    End Sub

    Private Sub ComboBoxEditMonth_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditMonth.SelectedIndexChanged
        CallBack.RunMethod(New Threading.Thread(Sub()
                                                    GenerateDays(ComboBoxEditYear.EditValue.ToString().Replace("'", ""), ComboBoxEditMonth.EditValue.ToString().Replace("'", ""))
                                                End Sub))
    End Sub

    Private Sub ComboBoxEditVersionCFDI_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditVersionCFDI.SelectedIndexChanged
        CallBack.RunMethod(New Threading.Thread(Sub()
                                                    GenerateDays(ComboBoxEditYear.EditValue.ToString().Replace("'", ""), ComboBoxEditMonth.EditValue.ToString().Replace("'", ""), ComboBoxEditVersionCFDI.Text.Replace("'", ""))
                                                End Sub))

    End Sub

#End Region

End Class
End Namespace
