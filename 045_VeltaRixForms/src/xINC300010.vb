' Runs a background import: a Start click, and then each timer tick, works out the next year and
' month to import from the last matching log row, saves a log row, loads the data through the
' business-layer classes and writes the final status back. The worker thread runs InitData, which
' calls VerifyBitacora first. Progress and status reach the form as CLS_BackgroundResponseInfo
' steps raised through CallBack and handled in CallBack_GralCallBack, which updates the buttons
' and the grid. BitacoraINFO, IdBitacora and EstatusBitacora are shared by the worker, that
' handler and CanceThread. Load must succeed first, since it creates CallBack and the business
' objects the other methods use.
Imports System.IO
Imports System.Threading
Imports DevExpress.XtraBars
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Public Class xINC300010

#Region "Properties"

    Private gMaestraBAL As CLS_gMaestra_BAL

    Private CallBack As CLS_BackgroundCallBack

    ''' <summary>
    ''' Total row count announced by the "Init" step. UpdateRows divides by it with a floor of 1, so
    ''' a missing count cannot divide by zero.
    ''' </summary>
    Private CountRows As Integer = 0
    ''' <summary>
    ''' Set by the Start button and cleared by CanceThread. While it is True, each TimerProcess tick
    ''' tries to start another run.
    ''' </summary>
    Private Processing = False
    ''' <summary>
    ''' ValidateMesActual and MesActual act as a one-shot pair. The first run whose configured year
    ''' and month are the current ones sets both. InitData later clears MesActual, while a later run
    ''' with the same configuration is cancelled.
    ''' </summary>
    Private ValidateMesActual = False
    Private MesActual = False
    ''' <summary>
    ''' Once set, VerifyBitacora stops resetting Anio and Meses from the configuration and advances
    ''' the period from the log row instead.
    ''' </summary>
    Private ValidateFecha = False

    ''' <summary>
    ''' Input folder remembered between XML runs. InitData cancels a run when the configured folder
    ''' still equals it.
    ''' </summary>
    Private PathTemp As String = String.Empty

    ''' <summary>
    ''' Window size captured at load and restored by ShowForm when the form comes back from the
    ''' tray.
    ''' </summary>
    Private MeSiza As Size

    Private ConfigNorberiaINFO As CLS_NorberiaConfig_INFO
    Private ConfigNorberiaBAL As CLS_NorberiaConfig_BAL

    ''' <summary>
    ''' Value returned by the Save in InitData for this run's log row, or -1 before that save.
    ''' UpdateRows, CanceThread and the LOADDATA step write through this Id.
    ''' </summary>
    Private IdBitacora As Integer = -1
    ''' <summary>
    ''' Final status written by InitData. CanceThread records a cancellation only when this is not
    ''' OK.
    ''' </summary>
    Private EstatusBitacora As String = String.Empty

    ''' <summary>
    ''' Designer interval captured at load. The tick handler restores it after VerifyBitacora has
    ''' stretched the interval to midnight.
    ''' </summary>
    Private TimerIntervalNormal As Integer = 0

    Private BitacoraINFO As CLS_BitacoraImportacion_INFO
    Private BitacoraBAL As CLS_BitacoraImportacion_BAL

    Private ImportNominaBAL As CLS_ImportNomiva_BAL

#End Region

#Region "Process Incon"

    ''' <summary>
    ''' Undoes HideForm: the form returns to the taskbar at its saved size and the tray icon is
    ''' hidden, which also stops the Activated handler from calling this again.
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
    ''' Called when the form is minimized. The balloon appears only on the first hide, while the
    ''' tray icon is still invisible, and stays up for 2000 ms.
    ''' </summary>
    Public Sub HideForm()
        Me.ShowInTaskbar = False
        Me.Hide()
        If NotifyIconImport.Visible = False Then

            Me.Hide()
            NotifyIconImport.BalloonTipTitle = Me.Text
            NotifyIconImport.BalloonTipText = "La aplicación seguirá ejecutandose en segundo plano."
            NotifyIconImport.Visible = True
            NotifyIconImport.ShowBalloonTip(2000)
        End If
    End Sub

    ''' <summary>
    ''' Finds the grid row of the log entry being processed. It takes the first log row whose origin
    ''' and project match the configuration, then searches the focused view's eleventh column,
    ''' starting at the focused row, for that row's NUM_DOC text. It returns 0 when the log table is
    ''' empty or the column is missing. Every call queries the log again.
    ''' </summary>
    Private Function FocusedRowHandle() As Integer
        Try
            Dim FocusSelect As Integer = 0

            Dim BitacoraDT As DataTable
            BitacoraDT = BitacoraBAL.GetMonthsBitacora(ConfigNorberiaINFO.Origin, ConfigNorberiaINFO.IdProject)

            If Not BitacoraDT Is Nothing AndAlso BitacoraDT.Rows.Count > 0 Then

                Dim BitacoraRows As DataRow
                BitacoraRows = BitacoraDT.Select($"OrigenDato = '{ConfigNorberiaINFO.Origin}' AND  IdProyecto = { ConfigNorberiaINFO.IdProject }").FirstOrDefault()

                With CType(GridControlImportAutomatic.FocusedView, DevExpress.XtraGrid.Views.Base.ColumnView)
                    Dim Colm = .Columns(10)
                    If Colm IsNot Nothing Then
                        ' With no matching log row, the search text falls back to FocusSelect's
                        ' current value, 0.
                        FocusSelect = .LocateByDisplayText(GridViewImportAutomatic.FocusedRowHandle, Colm, If(BitacoraRows Is Nothing, FocusSelect, BitacoraRows("NUM_DOC").ToString()))
                    End If

                End With

                Return FocusSelect
            Else
                Return FocusSelect
            End If
        Catch ex As Exception
            Throw New Exception($"FocusedSelect:{ex.Message}")
        End Try

    End Function

    ''' <summary>
    ''' Any TypeSummary other than exactly "Resumen" passes True to GetSummaryDetails, and "Resumen"
    ''' passes False. The callback is attached first so the summary reports through the same events.
    ''' </summary>
    Private Sub TotalImport(ByVal ImportBLL As CLS_ImportNomiva_BAL, ByVal TypeSummary As String)
        Dim Process = False
        If Not TypeSummary.Equals("Resumen") Then
            Process = True
        End If

        ImportBLL.CallBack = CallBack
        ImportBLL.GetSummaryDetails(Process)
    End Sub
    ''' <summary>
    ''' Decides which year and month the next run imports and fills BitacoraINFO for InitData to
    ''' save. It first raises DisableControl with True, which enables Stop and disables Start.
    ''' </summary>
    Public Sub VerifyBitacora()
        Try
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "DisableControl", .BoolValue = True})
            If Not CallBack.CancellationPending Then

                ' The configuration is read again on every run, so changes made while the monitor
                ' is open apply from the next tick.
                ConfigNorberiaINFO = ConfigNorberiaBAL.GetConfig()

                If Not ConfigNorberiaINFO.Origin.Equals("XML") Then
                    ' For non-XML origins, a configured period equal to the current month is
                    ' allowed once. Any later run with that configuration is cancelled.
                    If ConfigNorberiaINFO.ProcessYear = Now.Year AndAlso ConfigNorberiaINFO.processMonth = Now.Month Then
                        If Not ValidateMesActual Then
                            MesActual = True
                            ValidateMesActual = True
                        Else
                            CanceThread()
                        End If
                    End If
                End If

                BitacoraINFO = New CLS_BitacoraImportacion_INFO


                Dim BitacoraDT As DataTable
                BitacoraDT = BitacoraBAL.GetMonthsBitacora(ConfigNorberiaINFO.Origin, ConfigNorberiaINFO.IdProject)

                If Not BitacoraDT Is Nothing AndAlso BitacoraDT.Rows.Count > 0 Then

                    Dim BitacoraRows As DataRow
                    BitacoraRows = BitacoraDT.Select($"OrigenDato = '{ConfigNorberiaINFO.Origin}' AND  IdProyecto = { ConfigNorberiaINFO.IdProject }").FirstOrDefault()

                    ' When an XML origin has no log row yet, a new entry starts without a year or
                    ' month. Otherwise the matching row is copied, with nulls replaced by 0 or
                    ' empty strings.
                    If BitacoraRows Is Nothing AndAlso ConfigNorberiaINFO.Origin.Equals("XML") Then

                        BitacoraINFO.Id = 0
                        BitacoraINFO.UsuarioLogin = gUsuario.Login
                        BitacoraINFO.Origen = ConfigNorberiaINFO.Origin
                        BitacoraINFO.Fecha = Date.Now()
                        BitacoraINFO.Proceso = "Automatico"

                    Else

                        BitacoraINFO.Id = IIf(IsDBNull(BitacoraRows("NUM_DOC")), 0, BitacoraRows("NUM_DOC"))
                        BitacoraINFO.Idproyecto = IIf(IsDBNull(BitacoraRows("IdProyecto")), 0, BitacoraRows("IdProyecto"))
                        BitacoraINFO.Anio = IIf(IsDBNull(BitacoraRows("anio")), 0, BitacoraRows("anio"))
                        BitacoraINFO.Meses = IIf(IsDBNull(BitacoraRows("Meses")), "", BitacoraRows("Meses"))
                        BitacoraINFO.Estatus = IIf(IsDBNull(BitacoraRows("Estatus")), "", BitacoraRows("Estatus"))
                        BitacoraINFO.Origen = IIf(IsDBNull(BitacoraRows("OrigenDato")), "", BitacoraRows("OrigenDato"))
                        BitacoraINFO.DiaImportMesActual = IIf(IsDBNull(BitacoraRows("DiasImportacion")), 0, BitacoraRows("DiasImportacion"))
                        BitacoraINFO.UsuarioLogin = gUsuario.Login
                        BitacoraINFO.Proceso = "Automatico"
                        BitacoraINFO.Fecha = Now

                        ' Both the configured year and the logged year differ from the current
                        ' year, so the period advances from the log rather than from the
                        ' configuration.
                        If ConfigNorberiaINFO.ProcessYear <> Now.Year AndAlso BitacoraINFO.Anio <> Now.Year Then

                            ValidateFecha = True

                        End If
                        ' A period logged as OK or En proceso moves on to the next month with Id
                        ' 0. Any other status keeps the row's Id and period for a retry.
                        If BitacoraINFO.Estatus.Equals("OK") OrElse BitacoraINFO.Estatus.Equals("En proceso") Then

                            Dim OldMes As Integer = 0

                            If Not BitacoraINFO.Origen.Equals("XML") Then

                                ' If ValidateFecha is not yet set and the configured year is
                                ' earlier than the logged year, the run restarts from the
                                ' configured year and month, defaulting to the current year and
                                ' month 1. Otherwise the logged month advances, e.g. Meses 6
                                ' becomes 7 with OldMes 6.
                                If Not ValidateFecha AndAlso ConfigNorberiaINFO.ProcessYear < BitacoraINFO.Anio Then
                                    BitacoraINFO.Anio = If(String.IsNullOrEmpty(ConfigNorberiaINFO.ProcessYear), Now.Year, ConfigNorberiaINFO.ProcessYear)
                                    BitacoraINFO.Meses = If(String.IsNullOrEmpty(ConfigNorberiaINFO.processMonth) OrElse ConfigNorberiaINFO.processMonth = 0, 1, ConfigNorberiaINFO.processMonth)
                                    ValidateFecha = True
                                Else
                                    OldMes = BitacoraINFO.Meses
                                    BitacoraINFO.Meses = Convert.ToInt32(BitacoraINFO.Meses) + 1
                                End If


                                Dim TimeInterval As TimeSpan
                                ' Now minus the next midnight is negative. Its total
                                ' milliseconds, taken as an absolute value, is the time left in
                                ' the day. At 21:30 the span is -2:30, so the interval is
                                ' 9,000,000 ms.
                                TimeInterval = Now.Subtract(Now.Date().AddDays(1))
                                ' The advanced period came from the current month, and that month
                                ' was already imported today. The timer is set to fire at midnight
                                ' and this run is cancelled.
                                If (BitacoraINFO.Anio = Now.Year AndAlso OldMes = Now.Month) AndAlso BitacoraINFO.DiaImportMesActual > 0 AndAlso BitacoraINFO.DiaImportMesActual = Now.Day Then

                                    TimerProcess.Interval = CInt(Math.Ceiling(Math.Abs(TimeInterval.TotalMilliseconds)))
                                    CanceThread()

                                End If

                                ' Month 12 advances to 13, which rolls over to month 1 of the next
                                ' Anio.
                                If BitacoraINFO.Meses > 12 Then

                                    BitacoraINFO.Meses = 1
                                    BitacoraINFO.Anio = Convert.ToInt32(BitacoraINFO.Anio) + 1

                                End If

                            End If

                            ' Id 0 is passed to InitData's Save, whose return value becomes this
                            ' run's Id and IdBitacora.
                            BitacoraINFO.Id = 0

                        Else

                            ' Any other status, such as ERROR or a cancellation, keeps the row's
                            ' Id, year and month, so the same period is processed again under the
                            ' same log row.
                            BitacoraINFO.Estatus = "1._Procesando XML"

                        End If

                    End If

                Else
                    ' With no log history at all, a new entry is built. Non-XML origins take the
                    ' year and month from the configuration, with the same defaults as above, and
                    ' clear ValidateFecha.
                    BitacoraINFO.Id = 0
                    BitacoraINFO.UsuarioLogin = gUsuario.Login
                    BitacoraINFO.Origen = ConfigNorberiaINFO.Origin
                    BitacoraINFO.Fecha = Date.Now()
                    BitacoraINFO.Proceso = "Automatico"


                    If Not ConfigNorberiaINFO.Origin.Equals("XML") Then

                        BitacoraINFO.Idproyecto = ConfigNorberiaINFO.IdProject
                        BitacoraINFO.Anio = If(String.IsNullOrEmpty(ConfigNorberiaINFO.ProcessYear), Now.Year, ConfigNorberiaINFO.ProcessYear)
                        BitacoraINFO.Meses = If(String.IsNullOrEmpty(ConfigNorberiaINFO.processMonth) OrElse ConfigNorberiaINFO.processMonth = 0, 1, ConfigNorberiaINFO.processMonth)
                        ValidateFecha = False

                    End If
                End If
            Else
                CallBack.Abort()
            End If

        Catch ex As Exception
            Throw New Exception($"VerifyBitacora:{ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Body of the worker thread started by ProcessInit. Each stage after VerifyBitacora checks
    ''' CancellationPending, so CanceThread stops the run between stages. Any exception is reported
    ''' as an ERROR step, with a fixed closing message when a cancellation is already pending.
    ''' </summary>
    Sub InitData()
        Try

            EstatusBitacora = String.Empty
            IdBitacora = -1

            VerifyBitacora()

            If Not CallBack.CancellationPending Then

                Dim ImportBLL = New CLS_ImportNomiva_BAL()
                ImportBLL.CallBack = CallBack

                Dim ImportConfig = New CLS_NorberiaConfig_BAL().GetConfig()

                EstatusBitacora = String.Empty
                IdBitacora = -1

                ' DiaImportMesActual holds the day on which the current month was last imported.
                ' It is set to today when the period being imported is the current month, and the
                ' MesActual flag set by VerifyBitacora is consumed here.
                If Not ImportConfig.Origin.Equals("XML") AndAlso Not MesActual AndAlso Now.Year <= BitacoraINFO.Anio AndAlso Now.Month = BitacoraINFO.Meses Then

                    BitacoraINFO.DiaImportMesActual = Now.Day

                Else
                    If BitacoraINFO.Anio = Now.Year AndAlso BitacoraINFO.Meses = Now.Month Then
                        BitacoraINFO.DiaImportMesActual = Now.Day
                    End If
                    MesActual = False
                End If


                ' For XML, an input folder with no subfolders and no files cancels the run. When
                ' it has subfolders, the first run remembers the folder and a run that finds the
                ' same folder cancels. A changed folder clears the memory so the following run
                ' remembers it afresh.
                If ImportConfig.Origin.Equals("XML") Then

                    If Directory.GetDirectories(ImportConfig.InputPath).Count() = 0 Then
                        If Directory.GetFiles(ImportConfig.InputPath).Length = 0 Then
                            CanceThread()
                        End If
                    ElseIf String.IsNullOrEmpty(PathTemp) Then
                        PathTemp = ImportConfig.InputPath
                    ElseIf PathTemp = ImportConfig.InputPath Then
                        CanceThread()
                    Else
                        PathTemp = String.Empty
                    End If
                End If

                ' When GetBitacoraCI returns True the run is typed CO; otherwise it is CI and the
                ' XML tables are cleared first.
                If BitacoraBAL.GetBitacoraCI() Then
                    BitacoraINFO.TipoImportacion = "CO"
                Else
                    BitacoraINFO.TipoImportacion = "CI"
                    ImportBLL.LimpiarTablasXML()
                End If


                ' Both branches save the log row and push the whole log to the grid before loading
                ' data. Non-XML origins fetch receipts for the chosen Anio and Meses, and XML
                ' origins import files.
                If Not ImportConfig.Origin.Equals("XML") Then
                    BitacoraINFO.Id = BitacoraBAL.Save(BitacoraINFO)
                    IdBitacora = BitacoraINFO.Id
                    Dim BitacoraDT As DataTable
                    BitacoraDT = DirectCast(BitacoraBAL.GetBitacoraAll(), DataTable)

                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "LOADBITACORA", .TableValue = BitacoraDT})
                    Dim gMaestra = New CLS_gMaestra_BAL()

                    gMaestra.CallBack = CallBack

                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Consultando Recibos."})
                    gMaestra.InitGetReceipt(BitacoraINFO.Anio, BitacoraINFO.Meses, False)
                Else
                    BitacoraINFO.Id = BitacoraBAL.Save(BitacoraINFO)
                    IdBitacora = BitacoraINFO.Id
                    Dim BitacoraDT As DataTable
                    BitacoraDT = DirectCast(BitacoraBAL.GetBitacoraAll(), DataTable)

                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "LOADBITACORA", .TableValue = BitacoraDT})
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Consultando Recibos."})
                    ImportBLL.ImportXMl()
                End If

                TotalImport(ImportBLL, ImportConfig.TypeSummary)

            Else
                CallBack.Abort()
            End If

            If Not CallBack.CancellationPending Then
                ' Only CO runs show the validation message, but both types run the validation
                ' itself.
                If Not BitacoraINFO.TipoImportacion = "CI" Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Validando Recibos Unico."})
                End If
                ImportNominaBAL.ValidaReciboUNICO()
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Finalizacion validación"})
            Else
                CallBack.Abort()
            End If

            If Not CallBack.CancellationPending Then
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Realizando la importación"})

                ' The stored procedure's Res value decides the status, and "1" counts as success.
                ' A successful import of the current month before its last day stays En proceso so
                ' later runs return to it. DateSerial with day 0 of the next month gives that last
                ' day, e.g. month 4 gives 30.
                If CStr(SqlHelper.GetTableFromStoredProcedure("usp_RPT_IMPORTNOMINAMAX", Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 9999).Rows(0)("Res")).Equals("1") Then
                    If BitacoraINFO.Anio = Now.Year AndAlso BitacoraINFO.Meses = Now.Month AndAlso BitacoraINFO.DiaImportMesActual <> DateSerial(Now.Year, Now.Month + 1, 0).Day Then
                        BitacoraINFO.Estatus = "En proceso"
                    Else
                        BitacoraINFO.Estatus = "OK"
                    End If

                Else
                    BitacoraINFO.Estatus = "ERROR"
                End If

                ' Set before the Save, so a later CanceThread sees OK and does not overwrite the
                ' row with a cancellation.
                EstatusBitacora = BitacoraINFO.Estatus

                BitacoraBAL.Save(BitacoraINFO)

                ImportNominaBAL.TruncateBooks()

                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = BitacoraINFO.Estatus})

            Else
                CallBack.Abort()
            End If

        Catch ex As Exception
            If CallBack.CancellationPending Then
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = "Proceso Finalizando"})
            Else
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message})
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Starts InitData on a new background thread unless a previous run is still alive, so timer
    ''' ticks during a long import do nothing. The name, background flag and priority are set on the
    ''' thread after RunMethod receives it.
    ''' </summary>
    Private Sub ProcessInit()
        If IsNothing(CallBack.ThreadToRun) OrElse Not (CallBack.ThreadToRun.IsAlive) Then

            CallBack.RunMethod(New Thread(Sub()
                                              InitData()
                                          End Sub))

            CallBack.ThreadToRun.Name = "ImportProcess"
            CallBack.ThreadToRun.IsBackground = True
            CallBack.ThreadToRun.Priority = ThreadPriority.Normal

        End If
    End Sub

    ''' <summary>
    ''' Stops the current run and is called both from the Stop button and from the worker itself.
    ''' DisableControl with False re-enables Start, and clearing Processing stops ticks from
    ''' starting new runs. Unless the run already ended OK, the log row is saved as cancelled. The
    ''' grid refresh goes through BeginInvoke when called off the UI thread.
    ''' </summary>
    Public Sub CanceThread()
        If CallBack.ThreadToRun IsNot Nothing Then

            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "DisableControl", .BoolValue = False})
            Processing = False
            CallBack.CancelTask()


            If (IdBitacora = -1 AndAlso String.IsNullOrEmpty(EstatusBitacora)) OrElse Not EstatusBitacora.Equals("OK") Then

                BitacoraINFO.Id = IdBitacora
                BitacoraINFO.Estatus = "Proceso cancelado por el usuario"
                BitacoraBAL.Save(BitacoraINFO)
                If GridControlImportAutomatic.InvokeRequired Then
                    GridControlImportAutomatic.BeginInvoke(New Action(Sub() GridControlImportAutomatic.DataSource = BitacoraBAL.GetBitacoraAll()))
                Else
                    GridControlImportAutomatic.DataSource = BitacoraBAL.GetBitacoraAll()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns a processed count into a percentage of CountRows, e.g. 50 of 250 gives 20. It writes
    ''' the value to the located grid row and saves it to the log row. XML runs fall back to grid
    ''' row 0 when no row is found. Errors are swallowed, so a progress failure does not stop the
    ''' import.
    ''' </summary>
    Public Sub UpdateRows(Percentage As Double)
        Try
            Dim rowDetail As DataRow = GridViewImportAutomatic.GetDataRow(FocusedRowHandle())

            If rowDetail Is Nothing AndAlso BitacoraINFO.Origen.Equals("XML") Then

                rowDetail = GridViewImportAutomatic.GetDataRow(0)

            End If

            Dim ProgressValue As Double = (100 * Percentage) / Math.Max(1, CountRows)

            rowDetail.BeginEdit()
            rowDetail("Progreso") = Convert.ToInt32(Math.Round(ProgressValue))
            rowDetail.EndEdit()
            BitacoraINFO.Id = IdBitacora
            BitacoraINFO.Progreso = Math.Round(ProgressValue)
            BitacoraBAL.Save(BitacoraINFO)

            GridViewImportAutomatic.RefreshData()

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Single handler for every step raised through CallBack, keyed on StepCustom. Init sets the
    ''' row total used by Process. LOADDATA reads worker and receipt totals from the first two
    ''' DictionaryList entries. UPDATEROW writes its message into the Estatus cell of the current
    ''' log row.
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)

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
                    Dim Estatus As String = e.Response.MssgGral
                    GridViewImportAutomatic.FocusedRowHandle = FocusedRowHandle()
                    GridViewImportAutomatic.SetRowCellValue(FocusedRowHandle(), GridViewImportAutomatic.Columns.ColumnByFieldName("Estatus"), Estatus)
                    GridViewImportAutomatic.RefreshData()

                Case "LOADDATA"
                    If e.Response.DictionaryList.Count > 0 Then

                        BitacoraINFO.Id = IdBitacora
                        BitacoraINFO.TotalTrabajadores = e.Response.DictionaryList(0).Value
                        BitacoraINFO.TotalComprobantes = e.Response.DictionaryList(1).Value
                        BitacoraBAL.Save(BitacoraINFO)
                        FocusedRowHandle()

                        GridViewImportAutomatic.SetRowCellValue(FocusedRowHandle(), GridViewImportAutomatic.Columns.ColumnByFieldName("TotalTrabajadores"), e.Response.DictionaryList(0).Value)
                        GridViewImportAutomatic.SetRowCellValue(FocusedRowHandle(), GridViewImportAutomatic.Columns.ColumnByFieldName("TotalComprobantes"), e.Response.DictionaryList(1).Value)
                        GridViewImportAutomatic.RefreshData()

                    End If


                Case "Init"
                    CountRows = e.Response.IntValue
                Case "Process"
                    UpdateRows(e.Response.IntValue)
            End Select

        Catch ex As Exception
            Throw New Exception($"CallBack_GralCallBack:{ex.Message}")
        End Try
    End Sub
#End Region

#Region "Form Events"

    ''' <summary>
    ''' Runs only while bEnableEvents is set. It creates the business objects and CallBack before
    ''' any run can start. It closes the form when the configuration is missing or not set to
    ''' automatic processing.
    ''' </summary>
    Private Sub xINC300010_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If bEnableEvents Then

            bEnableEvents = False
            ' Keeps the designer interval so the tick handler can restore it after a wait until
            ' midnight.
            TimerIntervalNormal = TimerProcess.Interval
            Dim IsValidation As Boolean = False
            Me.Cursor = Cursors.WaitCursor
            Me.SetProgramMessage("Obteniendo informacion inicial...")
            FormNameBarStaticItem.Caption = Me.Name

            Try

                gMaestraBAL = New CLS_gMaestra_BAL()
                ConfigNorberiaBAL = New CLS_NorberiaConfig_BAL
                BitacoraBAL = New CLS_BitacoraImportacion_BAL
                ImportNominaBAL = New CLS_ImportNomiva_BAL

                BitacoraINFO = New CLS_BitacoraImportacion_INFO()

                ConfigNorberiaINFO = ConfigNorberiaBAL.GetConfig()

                If ConfigNorberiaINFO Is Nothing Then
                    IsValidation = True
                    Throw New Exception("Favor de agregar la configuración")
                End If

                If Not ConfigNorberiaINFO.ProcessAutomatic Then
                    IsValidation = True
                    Throw New Exception("Favor de configurar el proceso en automático")
                End If

                CallBack = New CLS_BackgroundCallBack
                AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack

                GridControlImportAutomatic.DataSource = BitacoraBAL.GetBitacoraAll()

                MeSiza = Me.Size

            Catch ex As Exception
                If IsValidation Then
                    MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show($"xINC300010_Load:{ex.Message}")
                End If
            Finally
                Me.SetProgramMessage("")
                bEnableEvents = True

                Me.Cursor = Cursors.Default
                If IsValidation Then
                    Me.Close()
                End If
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Processing stays True until CanceThread runs, so from now on each timer tick starts a run
    ''' whenever none is alive.
    ''' </summary>
    Private Sub BarButtonItemStart_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemStart.ItemClick
        Try
            Processing = True
            ProcessInit()
        Catch ex As Exception
            MessageBox.Show($"BarButtonItemStart_ItemClick:{ex.Message}")
        End Try
    End Sub

    Private Sub BarButtonItemStop_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemStop.ItemClick
        Try
            CanceThread()
        Catch ex As Exception
            MessageBox.Show($"BarButtonItemStop_ItemClick:{ex.Message}")
        End Try
    End Sub

    Private Sub xINC300010_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        Try
            If NotifyIconImport.Visible Then
                ShowForm()
            End If
        Catch ex As Exception
            MessageBox.Show($"xINC300010_Activated:{ex.Message}")
        End Try
    End Sub

    Private Sub NotifyIconImport_DoubleClick(sender As Object, e As EventArgs) Handles NotifyIconImport.DoubleClick
        Try
            ShowForm()
        Catch ex As Exception
            MessageBox.Show($"NotifyIconImport_DoubleClick:{ex.Message}")
        End Try
    End Sub

    Private Sub xINC300010_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        Try
            If Me.WindowState = FormWindowState.Minimized Then
                HideForm()
            End If
        Catch ex As Exception
            MessageBox.Show($"xINC300010_Resize:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' First restores the normal interval after a one-off wait until midnight, then starts a run if
    ''' processing is on. ProcessInit does nothing while a run is still alive.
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

#End Region

End Class
