' Runs an automatic import monitor: a window that, on a button press or on each timer tick, starts
' a background run. Each run reads the import configuration, works out which year and month (or
' XML input folder) to import next, records a log entry, fetches the data and validates receipts.
' The worker reports back only through CallBack events, which CallBack_GralCallBack turns into
' button states, grid reloads, status text, totals and a progress percentage. BitacoraINFO,
' IdBitacora, CountRows and the Processing, MesActual, ValidateMesActual, ValidateFecha and
' PathTemp flags are shared between UI handlers and the worker thread and persist across runs.
' Load must run first, since it creates CallBack and the business objects every other method uses.
Imports GarreVel.EntityObjects
Imports GarreVel.BusinessLayer
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports System.Threading
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports DevExpress.XtraBars
Imports System.IO

Namespace Forms
Public Class xINC300010
    Dim gMaestraBAL As CLS_gMaestra_BAL
    Dim CallBack As CLS_BackgroundCallBack
    ''' <summary>
    ''' Total row count announced by the "Init" event; UpdateRows does nothing while it is 0, so no
    ''' percentage is computed before the total is known.
    ''' </summary>
    Dim CountRows As Integer = 0
    ''' <summary>
    ''' Set by Start and by the restart button, cleared by CanceThread; while True, every timer tick
    ''' tries to start another run.
    ''' </summary>
    Dim Processing = False
    ''' <summary>
    ''' ValidateMesActual and MesActual let a configuration pointing at the current month run once:
    ''' the first check sets both, and a later check cancels the run. InitData clears MesActual
    ''' after its import-day bookkeeping.
    ''' </summary>
    Dim ValidateMesActual = False
    Dim MesActual = False
    ''' <summary>
    ''' Set once the configured year has been applied or found outside the current year, so later
    ''' runs keep advancing the logged month instead of resetting to the configured year.
    ''' </summary>
    Dim ValidateFecha = False
    ''' <summary>
    ''' XML input folder seen on an earlier run; a later run finding the same folder cancels (see
    ''' InitData).
    ''' </summary>
    Dim PathTemp As String = String.Empty
    ''' <summary>
    ''' Window size captured at load, restored by ShowForm.
    ''' </summary>
    Dim MeSiza As Size
    Dim ConfigNorberiaINFO As CLS_NorberiaConfig_INFO
    Dim ConfigNorberiaBAL As CLS_NorberiaConfig_BAL
    ''' <summary>
    ''' Id returned when InitData saves this run's log entry; -1 until then. Progress, totals and
    ''' cancellation all save against this id.
    ''' </summary>
    Private IdBitacora As Integer = -1
    Private EstatusBitacora As String = String.Empty
    ''' <summary>
    ''' Design-time timer interval captured at load, so a tick can restore it after VerifyBitacora
    ''' stretches the interval to midnight.
    ''' </summary>
    Private TimerIntervalNormal As Integer = 0
    Private BitacoraINFO As CLS_BitacoraImportacion_INFO
    Private BitacoraBAL As CLS_BitacoraImportacion_BAL
    Private ImportNominaBAL As CLS_ImportNomiva_BAL

    Public Property RowsPerPage As Integer

    ''' <summary>
    ''' Restores the window from the tray with the size saved at load. Hiding the tray icon also
    ''' stops Activated from calling this again.
    ''' </summary>
    Public Sub ShowForm()
        Me.ShowInTaskbar = True
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.Size = MeSiza
        Me.Activate()
        Me.Focus()
        NotifyIconImport.Visible = False
    End Sub
    ''' <summary>
    ''' Moves the window to the tray. The balloon tip appears only when the icon is not already
    ''' visible, so repeated minimizes do not repeat it.
    ''' </summary>
    Public Sub HideForm()
        Me.ShowInTaskbar = False
        Me.Hide()
        If Not NotifyIconImport.Visible Then
            Me.Hide()
            NotifyIconImport.BalloonTipTitle = Me.Text
            NotifyIconImport.BalloonTipText = "La aplicación seguirá ejecutandose en segundo plano."
            NotifyIconImport.Visible = True
            NotifyIconImport.ShowBalloonTip(2000)
        End If
    End Sub

    ''' <summary>
    ''' Finds the grid row for the current log entry. It takes the log row matching the configured
    ''' origin and project, then searches column 10 for that row's NUM_DOC text, starting from the
    ''' focused row. It returns 0 when the log table is empty or column 10 is missing. UI callbacks
    ''' use the result as the row to update.
    ''' </summary>
    Private Function FocusedRowHandle() As Integer
        Try
            Dim RowHandle = 0
            Dim ConfigBittD As DataTable = BitacoraBAL.GetMonthsBitacora(ConfigNorberiaINFO.Origin, ConfigNorberiaINFO.IdProject)
            If ConfigBittD IsNot Nothing AndAlso ConfigBittD.Rows.Count > 0 Then
                Dim DataBitacora = ConfigBittD.Select($"OrigenDato = '{ConfigNorberiaINFO.Origin}' AND  IdProyecto = {ConfigNorberiaINFO.IdProject}").FirstOrDefault()
                Dim View = CType(GridControlImportAutomatic.FocusedView, DevExpress.XtraGrid.Views.Base.ColumnView)
                Dim column = View.Columns(10)
                If column IsNot Nothing Then
                    ' With no matching log row, the search text is 0 instead of a NUM_DOC.
                    RowHandle = View.LocateByDisplayText(GridViewImportAutomatic.FocusedRowHandle, column, If(DataBitacora Is Nothing, RowHandle, DataBitacora("NUM_DOC").ToString()))
                End If
                Return RowHandle
            End If

            Return RowHandle
        Catch ex As Exception
            Throw New Exception($"FocusedSelect:{ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Detailed CI figures are requested for every TypeSummary other than "Resumen". Sharing
    ''' CallBack lets the import object report through the same events as the rest of the run.
    ''' </summary>
    Private Sub TotalImport(ByVal ImportBLL As CLS_ImportNomiva_BAL, ByVal TypeSummary As String)
        Dim DetalleCI = False
        If Not TypeSummary.Equals("Resumen") Then
            DetalleCI = True
        End If
        ImportBLL.CallBack = CallBack
        ImportBLL.GetSummaryDetails(DetalleCI)
    End Sub

    ''' <summary>
    ''' Fills BitacoraINFO from the configuration and the last log row to decide what this run will
    ''' import. For non-XML sources, an entry with status OK or En proceso moves on to the next
    ''' month. An entry with any other status keeps its values and is marked as processing XML.
    ''' CanceThread is called when the month was already imported today, when the month passes 12,
    ''' or on a repeat run of the current configured month.
    ''' </summary>
    Public Sub VerifyBitacora()

        Try
            ' Enables Stop and disables Start before any work begins.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "DisableControl", .BoolValue = True})
            If Not CallBack.CancellationPending Then
                ' The configuration is reread on every run, so edits made while the monitor is
                ' open take effect.
                ConfigNorberiaINFO = ConfigNorberiaBAL.GetConfig()

                If Not ConfigNorberiaINFO.Origin.Equals("XML") Then
                    ' Only the first run for the current configured month passes; the next one
                    ' cancels.
                    If ConfigNorberiaINFO.ProcessYear = Now.Year AndAlso ConfigNorberiaINFO.processMonth = Now.Month Then
                        If Not ValidateMesActual Then
                            MesActual = True
                            ValidateMesActual = True
                        Else
                            CanceThread()
                        End If
                    End If
                End If

                ' A fresh object each run keeps fields from the previous run out of this one.
                BitacoraINFO = New CLS_BitacoraImportacion_INFO()
                Dim ConfigBittD As DataTable = BitacoraBAL.GetMonthsBitacora(ConfigNorberiaINFO.Origin, ConfigNorberiaINFO.IdProject)

                If ConfigBittD IsNot Nothing AndAlso ConfigBittD.Rows.Count > 0 Then
                    Dim DataBitacora = ConfigBittD.Select($"OrigenDato = '{ConfigNorberiaINFO.Origin}' AND  IdProyecto = {ConfigNorberiaINFO.IdProject}").FirstOrDefault()

                    If DataBitacora Is Nothing AndAlso ConfigNorberiaINFO.Origin.Equals("XML") Then

                        BitacoraINFO.Id = 0
                        BitacoraINFO.UsuarioLogin = gUsuario.Login
                        BitacoraINFO.Origen = ConfigNorberiaINFO.Origin
                        BitacoraINFO.Fecha = DateTime.Now
                        BitacoraINFO.Proceso = "Automatico"
                    Else
                        ' DBNull columns become 0 or an empty string, so the comparisons below
                        ' work on missing values.
                        BitacoraINFO.Id = IIf(IsDBNull(DataBitacora("NUM_DOC")), 0, DataBitacora("NUM_DOC"))
                        BitacoraINFO.Idproyecto = IIf(IsDBNull(DataBitacora("IdProyecto")), 0, DataBitacora("IdProyecto"))
                        BitacoraINFO.Anio = IIf(IsDBNull(DataBitacora("anio")), 0, DataBitacora("anio"))
                        BitacoraINFO.Meses = IIf(IsDBNull(DataBitacora("Meses")), "", DataBitacora("Meses"))
                        BitacoraINFO.Estatus = IIf(IsDBNull(DataBitacora("Estatus")), "", DataBitacora("Estatus"))
                        BitacoraINFO.Origen = IIf(IsDBNull(DataBitacora("OrigenDato")), "", DataBitacora("OrigenDato"))
                        BitacoraINFO.DiaImportMesActual = IIf(IsDBNull(DataBitacora("DiasImportacion")), 0, DataBitacora("DiasImportacion"))
                        BitacoraINFO.UsuarioLogin = gUsuario.Login
                        BitacoraINFO.Proceso = "Automatico"
                        BitacoraINFO.Fecha = Now
                        ' When the configured year and the logged year both differ from the
                        ' current year, the date counts as checked, which skips the reset to the
                        ' configured year below.
                        If ConfigNorberiaINFO.ProcessYear <> Now.Year AndAlso BitacoraINFO.Anio <> Now.Year Then
                            ValidateFecha = True
                        End If
                        If BitacoraINFO.Estatus.Equals("OK") OrElse BitacoraINFO.Estatus.Equals("En proceso") Then
                            Dim Meses = 0
                            If Not BitacoraINFO.Origen.Equals("XML") Then
                                ' If the configured year is older than the logged one and no reset
                                ' happened yet, restart from the configured year and month; month
                                ' 1 is used when the month is unset or 0.
                                If Not ValidateFecha AndAlso ConfigNorberiaINFO.ProcessYear < BitacoraINFO.Anio Then
                                    BitacoraINFO.Anio = If(Not String.IsNullOrEmpty(ConfigNorberiaINFO.ProcessYear), ConfigNorberiaINFO.ProcessYear, Now.Year)
                                    BitacoraINFO.Meses = If(String.IsNullOrEmpty(ConfigNorberiaINFO.processMonth) OrElse ConfigNorberiaINFO.processMonth = 0, 1, ConfigNorberiaINFO.processMonth)
                                    ValidateFecha = True
                                Else
                                    ' Otherwise advance one month. A logged Meses of 5 keeps Meses
                                    ' = 5 for the check below and sets the entry to 6.
                                    Meses = CInt(BitacoraINFO.Meses)
                                    BitacoraINFO.Meses = Convert.ToInt32(BitacoraINFO.Meses) + 1
                                End If
                                ' Subtracting tomorrow's midnight gives a negative span, so its
                                ' total milliseconds, taken as an absolute value, are the time
                                ' left in the day. At 21:30 the span is -2:30 and the timer
                                ' interval becomes 9,000,000 ms.
                                Dim diff = Now.Subtract(Now.Date.AddDays(1))
                                ' The month just logged is the current month and it was already
                                ' imported today, so the run waits until midnight.
                                If BitacoraINFO.Anio = Now.Year AndAlso Meses = Now.Month AndAlso BitacoraINFO.DiaImportMesActual > 0 AndAlso BitacoraINFO.DiaImportMesActual = Now.Day Then
                                    ' The next tick sets the interval back to the one the form
                                    ' loaded with.
                                    TimerProcess.Interval = CInt(Math.Ceiling(Math.Abs(diff.TotalMilliseconds)))
                                    ' CanceThread only requests cancellation, so the rest of this
                                    ' method still runs; InitData checks CancellationPending after
                                    ' this returns.
                                    CanceThread()
                                End If
                                ' Advancing past December ends the run; a logged 12 becomes 13
                                ' here.
                                If BitacoraINFO.Meses > 12 Then
                                    CanceThread()
                                End If
                            End If
                            ' Id is reset to 0 before InitData saves, and InitData then keeps
                            ' whatever id Save returns.
                            BitacoraINFO.Id = 0
                        Else
                            ' Any other status keeps the log row's id and values.
                            BitacoraINFO.Estatus = "1._Procesando XML"
                        End If
                    End If
                Else
                    ' No log rows yet, so a new entry starts. Non-XML sources begin at the
                    ' configured year (or the current year) and the configured month (or 1).
                    BitacoraINFO.Id = 0
                    BitacoraINFO.UsuarioLogin = gUsuario.Login
                    BitacoraINFO.Origen = ConfigNorberiaINFO.Origin
                    BitacoraINFO.Fecha = DateTime.Now
                    BitacoraINFO.Proceso = "Automatico"
                    If Not ConfigNorberiaINFO.Origin.Equals("XML") Then
                        BitacoraINFO.Idproyecto = ConfigNorberiaINFO.IdProject
                        BitacoraINFO.Anio = If(Not String.IsNullOrEmpty(ConfigNorberiaINFO.ProcessYear), ConfigNorberiaINFO.ProcessYear, Now.Year)
                        BitacoraINFO.Meses = If(String.IsNullOrEmpty(ConfigNorberiaINFO.processMonth) OrElse ConfigNorberiaINFO.processMonth = 0, 1, ConfigNorberiaINFO.processMonth)
                        ValidateFecha = False
                    End If
                End If
            Else
                ' Cancelled before any work, so the callback is aborted.
                CallBack.Abort()
            End If
        Catch ex As Exception
            Throw New Exception($"VerifyBitacora:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Body of the background run, executed on the thread ProcessInit starts. After VerifyBitacora
    ''' it records the import day, checks the XML input folder, picks the CO or CI import type, and
    ''' saves and reports the log entry. It then fetches data from XML files or through receipts on
    ''' another thread, requests the summary and validates unique receipts. Errors go to a log file
    ''' and come back as an ERROR event instead of propagating.
    ''' </summary>
    Public Sub InitData()
        Try
            ' Reset before VerifyBitacora, so a cancellation inside it saves against id -1.
            EstatusBitacora = String.Empty
            IdBitacora = -1
            VerifyBitacora()
            If Not CallBack.CancellationPending Then
                Dim ImportBLL As New CLS_ImportNomiva_BAL()
                ImportBLL.CallBack = CallBack
                Dim ConfigNorberiaBAL = New CLS_NorberiaConfig_BAL()
                ' These locals shadow the form fields; this run reads a new configuration instance
                ' here.
                Dim ConfigNorberiaINFO = ConfigNorberiaBAL.GetConfig()

                EstatusBitacora = String.Empty
                IdBitacora = -1

                ' Stamps today as the import day for the month being imported. For non-XML sources
                ' with MesActual clear, a logged year not earlier than now and a logged month
                ' equal to the current month are enough. Otherwise year and month must both match
                ' today, and MesActual is cleared.
                If Not ConfigNorberiaINFO.Origin.Equals("XML") AndAlso Not MesActual AndAlso Now.Year <= BitacoraINFO.Anio AndAlso Now.Month = BitacoraINFO.Meses Then
                    BitacoraINFO.DiaImportMesActual = Now.Day
                Else
                    If BitacoraINFO.Anio = Now.Year Then
                        If BitacoraINFO.Meses = Now.Month Then
                            BitacoraINFO.DiaImportMesActual = Now.Day
                        End If
                    End If
                    MesActual = False
                End If
                If ConfigNorberiaINFO.Origin.Equals("XML") Then
                    ' An XML folder with no subfolders and no files has nothing to import, so the
                    ' run cancels and stops here.
                    If Directory.GetDirectories(ConfigNorberiaINFO.InputPath).Count() = 0 Then
                        If Directory.GetFiles(ConfigNorberiaINFO.InputPath).Length = 0 Then
                            CanceThread()
                            Exit Sub
                        End If
                    ElseIf String.IsNullOrEmpty(PathTemp) Then
                        PathTemp = ConfigNorberiaINFO.InputPath
                    ElseIf PathTemp = ConfigNorberiaINFO.InputPath Then
                        CanceThread()
                    Else
                        PathTemp = String.Empty
                    End If
                End If
                ' An existing CI log makes this run a CO import; otherwise it is CI and the XML
                ' tables are emptied first.
                If BitacoraBAL.GetBitacoraCI() Then
                    BitacoraINFO.TipoImportacion = "CO"
                Else
                    BitacoraINFO.TipoImportacion = "CI"
                    ImportBLL.LimpiarTablasXML()
                End If
                If ConfigNorberiaINFO.Origin.Equals("XML") Then
                    ' Save returns the id that progress, totals and cancellation later save
                    ' against.
                    BitacoraINFO.Id = BitacoraBAL.Save(BitacoraINFO)
                    IdBitacora = BitacoraINFO.Id
                    ' Reloads the grid so the new entry is visible before progress updates look
                    ' for it.
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "LOADBITACORA",
                                                                         .TableValue = BitacoraBAL.GetBitacoraALL()})
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Consultando Recibos."})
                    ImportBLL.ImportXMl()
                Else
                    BitacoraINFO.Id = BitacoraBAL.Save(BitacoraINFO)
                    IdBitacora = BitacoraINFO.Id
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "LOADBITACORA",
                                                                         .TableValue = BitacoraBAL.GetBitacoraALL()})

                    Dim gMaestraBAL As New CLS_gMaestra_BAL
                    gMaestraBAL.CallBack = CallBack
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Consultando Recibos."})
                    ' Receipts are fetched on another thread started through CallBack. It uses the
                    ' year and month chosen by VerifyBitacora, with RowsPerPage as the page size.
                    CallBack.RunMethod(New Thread(Sub() gMaestraBAL.InitGetReceipt(BitacoraINFO.Anio, BitacoraINFO.Meses, "0", Nothing, RowsPerPage)))
                End If
                TotalImport(ImportBLL, ConfigNorberiaINFO.TypeSummary)
            Else
                CallBack.Abort()
            End If
            If Not CallBack.CancellationPending Then
                If Not BitacoraINFO.TipoImportacion = "CI" Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Validando Recibos Unico."})
                End If
                ' Uses the form-level import object created at load, not ImportBLL.
                ImportNominaBAL.ValidaReciboUNICO()
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Finalizacion validación"})
            Else
                CallBack.Abort()
            End If
            If CallBack.CancellationPending Then
                CallBack.Abort()
            End If
        Catch ex As Exception
            ' Writes the message and stack trace to a log file under the working directory.
            CLS_EventLog.AppendToLogFile($"INIT DATA error{ ex.Message} , detalle :{ex.StackTrace}", Path.Combine(Environment.CurrentDirectory, "logs\f"))
            ' A failure during cancellation is reported with a generic message instead of the
            ' exception text.
            If CallBack.CancellationPending Then
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = "Proceso Finalizando"})
            Else
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message})
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Starts InitData on a new background thread only when no run exists or the last one has
    ''' ended, so timer ticks during a long run do not overlap it.
    ''' </summary>
    Private Sub ProcessInit()
        If (IsNothing(CallBack.ThreadToRun) OrElse Not CallBack.ThreadToRun.IsAlive) Then
            CallBack.RunMethod(New Thread(Sub() InitData()))
            CallBack.ThreadToRun.Name = "ImportProcess"
            CallBack.ThreadToRun.IsBackground = True
            CallBack.ThreadToRun.Priority = Threading.ThreadPriority.Normal
        End If
    End Sub

    ''' <summary>
    ''' Stops the current run. It re-enables Start, clears Processing so the timer stops
    ''' relaunching, requests cancellation and marks the log entry as cancelled by the user. It is
    ''' called both from the UI thread and from the worker.
    ''' </summary>
    Public Sub CanceThread()
        If CallBack.ThreadToRun IsNot Nothing Then
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "DisableControl", .BoolValue = False})
            Processing = False
            CallBack.CancelTask()

            ' AndAlso binds tighter than OrElse, so the entry is saved whenever EstatusBitacora is
            ' not "OK", including when it is empty.
            If IdBitacora = -1 AndAlso String.IsNullOrEmpty(EstatusBitacora) OrElse Not EstatusBitacora.Equals("OK") Then
                ' Saved against this run's id, which is still -1 when cancellation comes before
                ' InitData saved the entry.
                BitacoraINFO.Id = IdBitacora
                BitacoraINFO.Estatus = "Proceso cancelado por el usuario"
                BitacoraBAL.Save(BitacoraINFO)
                ' When called from the worker thread, the grid is refreshed through BeginInvoke.
                If GridControlImportAutomatic.InvokeRequired Then
                    GridControlImportAutomatic.BeginInvoke(New Action(Sub() GridControlImportAutomatic.DataSource = BitacoraBAL.GetBitacoraALL()))
                Else
                    GridControlImportAutomatic.DataSource = BitacoraBAL.GetBitacoraALL()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns a processed-row count into a percentage of CountRows. It writes the percentage into
    ''' the grid row of the current log entry and saves it on the log.
    ''' </summary>
    Public Sub UpdateRows(ByVal CurrentCountRow As Double)
        Try
            If CountRows > 0 Then
                ' Math.Round rounds halves to even: 30 of 80 rows is 37.5 and shows as 38, while
                ' 25 of 200 is 12.5 and shows as 12. The unrounded value is what gets saved.
                Dim Percent = CurrentCountRow / CountRows * 100
                Dim value = Convert.ToInt32(Math.Round(Percent))
                Dim row = GridViewImportAutomatic.GetDataRow(FocusedRowHandle())

                ' For XML imports where no row was located, the first grid row is updated instead.
                If row Is Nothing AndAlso BitacoraINFO.Origen.Equals("XML") Then
                    row = GridViewImportAutomatic.GetDataRow(0)
                End If

                If row IsNot Nothing Then
                    row.BeginEdit()
                    row("Progreso") = value
                    row.EndEdit()
                End If
                BitacoraINFO.Id = IdBitacora
                BitacoraINFO.Progreso = Percent
                BitacoraBAL.Save(BitacoraINFO)
                GridViewImportAutomatic.RefreshData()
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Handles every event the worker fires, keyed by StepCustom. DisableControl with False also
    ''' aborts the callback. UPDATEROW focuses the current log row and writes the message into its
    ''' Estatus cell.
    ''' </summary>
    Private Sub CallBack_GralCallBack(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "DisableControl"
                    If e.Response.BoolValue Then
                        BarButtonItemStop.Enabled = True
                        BarButtonItemStart.Enabled = False
                    Else
                        BarButtonItemStop.Enabled = False
                        BarButtonItemStart.Enabled = True
                        CallBack.Abort()
                    End If
                Case "ERROR"
                    MessageBox.Show($"{e.Response.MssgError}")
                    BarButtonItemStop.Enabled = False
                    BarButtonItemStart.Enabled = True
                Case "LOADBITACORA"
                    GridControlImportAutomatic.DataSource = e.Response.TableValue
                    GridControlImportAutomatic.RefreshDataSource()
                Case "UPDATEROW"
                    Dim Mssg = e.Response.MssgGral
                    GridViewImportAutomatic.FocusedRowHandle = FocusedRowHandle()
                    GridViewImportAutomatic.SetRowCellValue(FocusedRowHandle(), GridViewImportAutomatic.Columns.ColumnByFieldName("Estatus"), Mssg)
                    GridViewImportAutomatic.RefreshData()
                Case "LOADDATA"
                    ' Entry 0 holds total workers and entry 1 total receipts; both are saved on
                    ' the log and shown in the current row.
                    If e.Response.DictionaryList.Count > 0 Then
                        BitacoraINFO.Id = IdBitacora
                        BitacoraINFO.TotalTrabajadores = CInt(e.Response.DictionaryList(0).Value)
                        BitacoraINFO.TotalComprobantes = CInt(e.Response.DictionaryList(1).Value)
                        BitacoraBAL.Save(BitacoraINFO)
                        FocusedRowHandle()
                        GridViewImportAutomatic.SetRowCellValue(FocusedRowHandle(), GridViewImportAutomatic.Columns.ColumnByFieldName("TotalTrabajadores"), e.Response.DictionaryList(0).Value)
                        GridViewImportAutomatic.SetRowCellValue(FocusedRowHandle(), GridViewImportAutomatic.Columns.ColumnByFieldName("TotalComprobantes"), e.Response.DictionaryList(1).Value)
                        GridViewImportAutomatic.RefreshData()
                    End If
                ' Init announces the total row count, and ProcessOnRow then reports the rows done
                ' so far.
                Case "Init"
                    CountRows = e.Response.IntValue
                Case "ProcessOnRow"
                    UpdateRows(e.Response.IntValue)
            End Select

        Catch ex As Exception
            Throw New Exception($"CallBack_GralCallBack:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Creates the business objects, configuration and CallBack. A missing configuration, or one
    ''' not set to automatic, shows a message and closes the form in Finally.
    ''' </summary>
    Private Sub xINC300010_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' bEnableEvents is cleared during load and restored in Finally, so load events raised
        ' meanwhile are ignored.
        If Not bEnableEvents Then
            Exit Sub
        End If
        bEnableEvents = False
        TimerIntervalNormal = TimerProcess.Interval
        Dim CierraFrm = False
        Cursor = Cursors.WaitCursor

        SetProgramMessage("Obteniendo informacion inicial...")
        FormNameBarStaticItem.Caption = Me.Name

        Try
            gMaestraBAL = New CLS_gMaestra_BAL()
            ConfigNorberiaBAL = New CLS_NorberiaConfig_BAL()
            BitacoraBAL = New CLS_BitacoraImportacion_BAL()
            ImportNominaBAL = New CLS_ImportNomiva_BAL()
            BitacoraINFO = New CLS_BitacoraImportacion_INFO()
            ConfigNorberiaINFO = ConfigNorberiaBAL.GetConfig()
            If ConfigNorberiaINFO Is Nothing Then
                CierraFrm = True
                Throw New Exception("Favor de agregar la configuración")
            End If

            If Not ConfigNorberiaINFO.ProcessAutomatic Then
                CierraFrm = True
                Throw New Exception("Favor de configurar el proceso en automático")
            End If
            CallBack = New CLS_BackgroundCallBack()
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            GridControlImportAutomatic.DataSource = BitacoraBAL.GetBitacoraALL()
            ' Size saved for ShowForm to restore when the window returns from the tray.
            MeSiza = Size
        Catch ex As Exception
            If CierraFrm Then
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show($"xINC300010_Load:{ex.Message}")
            End If
        Finally
            SetProgramMessage("")
            bEnableEvents = True
            Cursor = Cursors.Default
            If CierraFrm Then
                Me.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Start turns on Processing, so later timer ticks keep launching runs as each one ends.
    ''' </summary>
    Private Sub BarButtonItemStart_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemStart.ItemClick
        Try
            Processing = True
            ProcessInit()
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemStart_ItemClick:{0}", ex.Message))
        End Try
    End Sub
    Private Sub BarButtonItemStop_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemStop.ItemClick
        Try
            CanceThread()
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemStop_ItemClick:{0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Activating the window while it sits in the tray restores it.
    ''' </summary>
    Private Sub xINC300010_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Try
            If NotifyIconImport.Visible Then
                ShowForm()
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("xINC300010_Activated:{0}", ex.Message))
        End Try
    End Sub
    Private Sub NotifyIconImport_DoubleClick(sender As Object, e As EventArgs) Handles NotifyIconImport.DoubleClick
        Try
            ShowForm()
        Catch ex As Exception
            MessageBox.Show(String.Format("NotifyIconImport_DoubleClick:{0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Minimizing hides the window to the tray.
    ''' </summary>
    Private Sub xINC300010_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Try
            If Me.WindowState = FormWindowState.Minimized Then
                HideForm()
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("xINC300010_Resize:{0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Restores the normal interval after the wait-until-midnight interval set by VerifyBitacora.
    ''' It then starts a run if Processing is on and no run is active.
    ''' </summary>
    Private Sub TimerProcess_Tick(sender As Object, e As EventArgs) Handles TimerProcess.Tick
        If TimerIntervalNormal > 0 AndAlso TimerProcess.Interval <> TimerIntervalNormal Then
            TimerProcess.Interval = TimerIntervalNormal
        End If
        If Processing Then
            ProcessInit()
        End If
    End Sub
    Private Sub NotifyIconImport_MouseMove(sender As Object, e As MouseEventArgs) Handles NotifyIconImport.MouseMove
        NotifyIconImport.Text = "Monitor Importación-@LORVAVEX"
    End Sub
    ''' <summary>
    ''' After confirmation, clears the monitor data. With either answer it then turns on Processing
    ''' and starts a run.
    ''' </summary>
    Private Sub ReinicioMonitorBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles ReinicioMonitorBarButtonItem.ItemClick
        Try
            If MessageBox.Show("Este proceso eliminara todo la información de VeltaRix. ¿Desea continuar?", "Información", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                Dim ImportBLL As New CLS_ImportNomiva_BAL()
                ImportBLL.LimpiarMonitorr()
                MessageBox.Show("Se Borro registro Correctamente", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Processing = True
            ProcessInit()
        Catch ex As Exception
            MessageBox.Show(String.Format("ReiniciarMonitor:{0}", ex.Message))
        End Try
    End Sub
End Class
End Namespace
