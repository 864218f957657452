' Runs a recurring payroll-receipt import on a background thread and shows each run as a row of an
' import-log grid. The Start button sets Processing and calls ProcessInit, which starts a thread
' running InitData; each TimerProcess tick starts it again while Processing is still true.
' InitData first calls VerifyBitacora to pick the year and month to import from the stored
' configuration and the latest log row. It then saves a log entry, imports, validates and saves a
' final status. Progress travels as CallBack events tagged with a step name that
' CallBack_GralCallBack switches on, and BitacoraINFO, IdBitacora and EstatusBitacora are shared
' by the worker, that handler and CanceThread.
Imports CHK_NETWinForms.MINETRA.WinForms
Imports System.Runtime.CompilerServices
Imports DevExpress.XtraBars
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA
Imports GarreVel.EntityObjects
Imports GarreVel.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Namespace Forms
Public Class xINC300011
    Private gMaestraBAL As CLS_gMaestra_BAL
    Private CallBack As CLS_BackgroundCallBack
    ''' <summary>
    ''' Total item count received with the "Init" step; UpdateRows divides by it to get a
    ''' percentage.
    ''' </summary>
    Dim CountRows As Integer = 0
    ''' <summary>
    ''' Set by Start and cleared by CanceThread; the timer relaunches the import only while this is
    ''' true.
    ''' </summary>
    Dim Processing = False
    ''' <summary>
    ''' Latch for the current-month case: the first run whose configuration targets this year and
    ''' month sets MesActual and this flag, and a later run with the same configuration cancels.
    ''' </summary>
    Dim ValidateMesActual = False
    ''' <summary>
    ''' When true, InitData treats the run as not the current month; InitData resets it to False
    ''' whenever EsMesActual is false.
    ''' </summary>
    Dim MesActual = False
    ''' <summary>
    ''' Set once the configured year has been applied, or when neither the configuration year nor
    ''' the log year is the current year, so VerifyBitacora does not reset the period again.
    ''' </summary>
    Dim ValidateFecha = False
    ''' <summary>
    ''' Input folder seen by the previous XML run that found subfolders; a second run on the same
    ''' folder cancels, and the run after that clears it.
    ''' </summary>
    Dim PathTemp As String = String.Empty

    ''' <summary>
    ''' Window size captured at load and restored by ShowForm after the form comes back from the
    ''' tray.
    ''' </summary>
    Private MeSiza As Drawing.Size

    Private ConfigNorberiaINFO As CLS_NorberiaConfig_INFO
    Private ConfigNorberiaBAL As CLS_NorberiaConfig_BAL
    ''' <summary>
    ''' -1 means this run has not saved a log entry yet; CanceThread and UpdateRows write to the
    ''' entry with this Id.
    ''' </summary>
    Private IdBitacora As Integer = -1
    ''' <summary>
    ''' Final status of the current run, empty until InitData finishes; CanceThread does not
    ''' overwrite an entry that ended "OK".
    ''' </summary>
    Private EstatusBitacora As String = String.Empty
    ''' <summary>
    ''' Designer interval saved at load, so a tick can restore it after VerifyBitacora stretches the
    ''' interval until midnight.
    ''' </summary>
    Private TimerIntervalNormal As Integer = 0
    Private BitacoraINFO As CLS_BitacoraImportacion_INFO
    Private BitacoraBAL As CLS_BitacoraImportacion_BAL
    Private ImportNominaBAL As CLS_ImportNomiva_BAL


#Region "Monitor"
    ''' <summary>
    ''' Brings the form back from the tray; the size is reapplied because minimizing is what hid it.
    ''' </summary>
    Public Sub ShowForm()
        Me.ShowInTaskbar = True
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.Size = MeSiza
        Me.Activate()
        Me.Focus()
        Me.NotifyIconImport.Visible = False
    End Sub

    ''' <summary>
    ''' Sends the form to the tray; the balloon appears only when the icon was not visible yet, so
    ''' repeated Resize events while minimized do not show it again.
    ''' </summary>
    Public Sub HideForm()
        Me.ShowInTaskbar = False
        Me.Hide()
        If Not Me.NotifyIconImport.Visible Then
            Me.Hide()
            Me.NotifyIconImport.BalloonTipTitle = Me.Text
            Me.NotifyIconImport.BalloonTipText = "La aplicación seguirá ejecutandose en segundo plano."
            Me.NotifyIconImport.Visible = True
            Me.NotifyIconImport.ShowBalloonTip(2000)
        End If
    End Sub

#End Region

#Region "Proceso BAL"

    ''' <summary>
    ''' Finds the grid row of the log entry for the configured origin and project. It takes the
    ''' matching row from the log months table and searches the column at index 10 of the focused
    ''' view for its NUM_DOC text, starting at the focused row. It returns 0 when the table is empty
    ''' or the column is missing. When no log row matches, it searches for the text of 0.
    ''' </summary>
    Private Function FocusedRowHandle() As Integer
        Try
            Dim Res As Integer = 0
            Dim dtMesesB As DataTable = BitacoraBAL.GetMonthsBitacora(ConfigNorberiaINFO.Origin, ConfigNorberiaINFO.IdProject)
            If dtMesesB IsNot Nothing AndAlso dtMesesB.Rows.Count > 0 Then

                Dim dtRow = dtMesesB.Select(String.Format("OrigenDato = '{0}' AND  IdProyecto = {1}", ConfigNorberiaINFO.Origin, ConfigNorberiaINFO.IdProject)).FirstOrDefault()
                Dim View = CType(GridControlImportAutomatic.FocusedView, DevExpress.XtraGrid.Views.Base.ColumnView)
                Dim column = View.Columns(10)
                If column IsNot Nothing Then
                    Res = View.LocateByDisplayText(GridViewImportAutomatic.FocusedRowHandle, column, If(dtRow Is Nothing, Res, dtRow("NUM_DOC").ToString()))
                End If
                Return Res
            Else
                Return Res
            End If


        Catch ex As Exception
            ' Errors are rethrown with the method tag so the caller's message shows where they
            ' came from.
            Throw New Exception(String.Format("FocusedSelect:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' "Resumen" asks the import layer for summary totals and any other value asks for detail.
    ''' Results return through the CallBack assigned here.
    ''' </summary>
    Private Sub TotalImport(ImportBLL As CLS_ImportNomiva_BAL, TypeSummary As String)
        Dim typeDetail = False
        If Not TypeSummary.Equals("Resumen") Then
            typeDetail = True
        End If
        ImportBLL.CallBack = Me.CallBack
        ImportBLL.GetSummaryDetails(typeDetail)

    End Sub

    ''' <summary>
    ''' Decides the period for the next import and fills BitacoraINFO. For XML or a missing log row
    ''' it starts a new entry. An "OK" or "En proceso" row moves on one month, for example Meses 12
    ''' of 2023 becomes 13, which wraps to January 2024. Any other status keeps the row's Id and
    ''' marks it as processing XML.
    ''' </summary>
    Public Sub VerifyBitacora()
        Try
            ' Enables Stop and disables Start in the handler before any work begins.
            Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "DisableControl", .BoolValue = True})

            If Not CallBack.CancellationPending Then

                ConfigNorberiaINFO = ConfigNorberiaBAL.GetConfig()
                If Not ConfigNorberiaINFO.Origin.Equals("XML") Then
                    ' For a non-XML origin, a configuration that points at the current month is
                    ' allowed once; the next run with the same configuration is cancelled through
                    ' the ValidateMesActual latch.
                    If ConfigNorberiaINFO.ProcessYear = Now.Year AndAlso ConfigNorberiaINFO.processMonth = Now.Month Then
                        If Not ValidateMesActual Then
                            MesActual = True
                            ValidateMesActual = True
                        Else
                            CanceThread()
                        End If
                    End If
                End If
                BitacoraINFO = New CLS_BitacoraImportacion_INFO()
                Dim dtMesesB As DataTable = BitacoraBAL.GetMonthsBitacora(ConfigNorberiaINFO.Origin, ConfigNorberiaINFO.IdProject)
                If dtMesesB IsNot Nothing AndAlso dtMesesB.Rows.Count > 0 Then
                    Dim dtRow = dtMesesB.Select(String.Format("OrigenDato = '{0}' AND  IdProyecto = {1}", ConfigNorberiaINFO.Origin, ConfigNorberiaINFO.IdProject)).FirstOrDefault()
                    ' An XML origin with no log row for its project starts a fresh entry with only
                    ' user, origin, date and process type.
                    If dtRow Is Nothing AndAlso ConfigNorberiaINFO.Origin.Equals("XML") Then
                        BitacoraINFO.Id = 0
                        BitacoraINFO.UsuarioLogin = [GLOBAL].gUsuario.Login
                        BitacoraINFO.Origen = ConfigNorberiaINFO.Origin
                        BitacoraINFO.Fecha = Date.Now
                        BitacoraINFO.Proceso = "Automatico"
                    Else
                        ' Copies the log row into BitacoraINFO, replacing DBNull with 0 or an
                        ' empty string.
                        BitacoraINFO.Id = CInt(IIf(IsDBNull(dtRow("NUM_DOC")), 0, dtRow("NUM_DOC")))
                        BitacoraINFO.Idproyecto = CInt(IIf(IsDBNull(dtRow("IdProyecto")), 0, dtRow("IdProyecto")))
                        BitacoraINFO.Anio = CInt(IIf(IsDBNull(dtRow("anio")), 0, dtRow("anio")))
                        BitacoraINFO.Meses = IIf(IsDBNull(dtRow("Meses")), String.Empty, dtRow("Meses"))
                        BitacoraINFO.Estatus = IIf(IsDBNull(dtRow("Estatus")), String.Empty, dtRow("Estatus"))
                        BitacoraINFO.Origen = IIf(IsDBNull(dtRow("OrigenDato")), String.Empty, dtRow("OrigenDato"))
                        BitacoraINFO.DiaImportMesActual = CInt(IIf(IsDBNull(dtRow("DiasImportacion")), 0, dtRow("DiasImportacion")))
                        BitacoraINFO.UsuarioLogin = [GLOBAL].gUsuario.Login
                        BitacoraINFO.Proceso = "Automatico"
                        BitacoraINFO.Fecha = Now

                        If Not ConfigNorberiaINFO.ProcessYear = Now.Year AndAlso Not BitacoraINFO.Anio = Now.Year Then
                            ValidateFecha = True
                        End If


                        ' Only finished or in-progress entries advance to a new period; any other
                        ' status is processed again under its existing Id.
                        If BitacoraINFO.Estatus.Equals("OK") OrElse BitacoraINFO.Estatus.Equals("En proceso") Then
                            Dim PrevMonth As Integer = 0
                            If Not BitacoraINFO.Origen.Equals("XML") Then
                                ' A configured year earlier than the logged year sends the import
                                ' back to the configured year and month, with month 0 read as 1.
                                ' Otherwise the logged month plus one is used, e.g. 5 becomes 6
                                ' and PrevMonth keeps 5.
                                If Not ValidateFecha AndAlso ConfigNorberiaINFO.ProcessYear < BitacoraINFO.Anio Then
                                    BitacoraINFO.Anio = If(Not String.IsNullOrEmpty(ConfigNorberiaINFO.ProcessYear), ConfigNorberiaINFO.ProcessYear, Now.Year)
                                    BitacoraINFO.Meses = If(String.IsNullOrEmpty(ConfigNorberiaINFO.processMonth) OrElse ConfigNorberiaINFO.processMonth = 0, 1, ConfigNorberiaINFO.processMonth)
                                    ValidateFecha = True
                                Else
                                    PrevMonth = BitacoraINFO.Meses
                                    BitacoraINFO.Meses = Convert.ToInt32(BitacoraINFO.Meses) + 1
                                End If

                                ' The span from tomorrow's midnight back to now is negative, and
                                ' its total milliseconds, taken as an absolute value, are the time
                                ' left today. At 21:30 it is -2:30, so the next tick waits
                                ' 2.5 hours, 9,000,000 ms.
                                Dim tsHorasRes = Now.Subtract(Now.Date.AddDays(1))
                                ' When the month just handled is the current one and today's
                                ' import was already logged, the timer waits until midnight and
                                ' the run cancels. Example: logged June with day 14, and today is
                                ' June 14.
                                If BitacoraINFO.Anio = Now.Year AndAlso
                                    PrevMonth = Now.Month AndAlso
                                    BitacoraINFO.DiaImportMesActual > 0 AndAlso
                                    BitacoraINFO.DiaImportMesActual = Now.Day Then
                                    TimerProcess.Interval = CInt(Math.Ceiling(Math.Abs(tsHorasRes.TotalMilliseconds)))
                                    CanceThread()
                                End If

                                ' Month 13 rolls over to January of the following year.
                                If BitacoraINFO.Meses > 12 Then
                                    BitacoraINFO.Meses = 1
                                    BitacoraINFO.Anio = Convert.ToInt32(BitacoraINFO.Anio) + 1
                                End If
                            End If

                            ' Id 0 marks a new entry; InitData stores the Id that Save returns.
                            BitacoraINFO.Id = 0
                        Else
                            BitacoraINFO.Estatus = "1._Procesando XML"
                        End If

                    End If
                Else
                    ' No log rows at all: a new entry is built from the configuration, using its
                    ' year and month (month 0 read as 1) for non-XML origins.
                    BitacoraINFO.Id = 0
                    BitacoraINFO.UsuarioLogin = [GLOBAL].gUsuario.Login
                    BitacoraINFO.Origen = ConfigNorberiaINFO.Origin
                    BitacoraINFO.Fecha = Date.Now
                    BitacoraINFO.Proceso = "Automatico"
                    If Not ConfigNorberiaINFO.Origin.Equals("XML") Then
                        BitacoraINFO.Idproyecto = ConfigNorberiaINFO.IdProject
                        BitacoraINFO.Anio = If(Not String.IsNullOrEmpty(ConfigNorberiaINFO.ProcessYear), ConfigNorberiaINFO.ProcessYear, Now.Year)
                        BitacoraINFO.Meses = If(String.IsNullOrEmpty(ConfigNorberiaINFO.processMonth) OrElse ConfigNorberiaINFO.processMonth = 0, 1, ConfigNorberiaINFO.processMonth)
                        ValidateFecha = False
                    End If

                End If
            Else
                ' Cancellation requested before any work: the task is aborted and nothing is
                ' prepared.
                CallBack.Abort()
                Return
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("VerifyBitacora:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Worker body of one import run. It verifies the period, saves the log entry and fetches
    ''' receipts (or imports XML), then computes totals, validates receipts, runs the import stored
    ''' procedure and saves the final status. Cancellation is checked between stages. Any exception
    ''' is reported through the "ERROR" step instead of escaping the thread.
    ''' </summary>
    Public Sub InitData()

        Try

            ' Reset so that CanceThread sees this run as unsaved and unfinished until the later
            ' saves fill these in.
            EstatusBitacora = String.Empty
            IdBitacora = -1
            VerifyBitacora()

            If Not CallBack.CancellationPending Then
                Dim ImportNomiva = New CLS_ImportNomiva_BAL
                ImportNomiva.CallBack = Me.CallBack
                Dim ConfigNorberia = New CLS_NorberiaConfig_BAL().GetConfig()

                Dim EsMesActual As Boolean
                ' EsMesActual is true only for a non-XML run not already flagged MesActual whose
                ' target month is the current month and whose year is not earlier than now.
                If Not ConfigNorberia.Origin.Equals("XML") AndAlso Not MesActual Then
                    If Now.Year <= BitacoraINFO.Anio Then
                        EsMesActual = If(Now.Month = BitacoraINFO.Meses, True, False)
                    Else
                        EsMesActual = False
                    End If
                Else
                    EsMesActual = False
                End If

                ' Today is recorded as the import day when the target is the current month;
                ' VerifyBitacora later compares it with the date to skip repeated runs on the same
                ' day.
                If EsMesActual Then
                    BitacoraINFO.DiaImportMesActual = Now.Day
                Else
                    If BitacoraINFO.Anio = Now.Year Then
                        If BitacoraINFO.Meses = Now.Month Then
                            BitacoraINFO.DiaImportMesActual = Now.Day
                        End If
                    End If
                    MesActual = False
                End If

                ' For XML, an input folder with no subfolders and no files cancels and ends the
                ' run. With subfolders, the second consecutive run on the same folder cancels.
                If ConfigNorberia.Origin.Equals("XML") Then

                    Dim RutaOrigen = System.IO.Directory.GetDirectories(ConfigNorberia.InputPath)
                    If RutaOrigen.Count = 0 Then
                        If System.IO.Directory.GetFiles(ConfigNorberia.InputPath).Length = 0 Then
                            CanceThread()
                            Exit Sub
                        End If
                    Else
                        If String.IsNullOrEmpty(PathTemp) Then
                            PathTemp = ConfigNorberia.InputPath
                        Else
                            If PathTemp = ConfigNorberia.InputPath Then
                                CanceThread()
                            Else
                                PathTemp = String.Empty
                            End If
                        End If
                    End If

                End If

                ' GetBitacoraCI decides the import type; a "CI" import clears the XML tables
                ' first.
                If BitacoraBAL.GetBitacoraCI() Then
                    BitacoraINFO.TipoImportacion = "CO"
                Else
                    BitacoraINFO.TipoImportacion = "CI"
                    ImportNomiva.LimpiarTablasXML()
                End If

                If Not ConfigNorberia.Origin.Equals("XML") Then

                    ' The entry is saved before importing so progress and cancellation can update
                    ' it by IdBitacora, and the grid is reloaded through the "LOADBITACORA" step.
                    BitacoraINFO.Id = BitacoraBAL.Save(BitacoraINFO)
                    IdBitacora = BitacoraINFO.Id
                    Dim dtBitacora As DataTable = BitacoraBAL.GetBitacoraALL()
                    Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "LOADBITACORA", .TableValue = dtBitacora})

                    Dim gMaestraBAL = New CLS_gMaestra_BAL()
                    gMaestraBAL.CallBack = CallBack
                    ''RECIBOS
                    Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Consultando Recibos."})

                    ' Non-XML origins fetch receipts for the chosen year and month; the XML branch
                    ' imports files instead.
                    gMaestraBAL.InitGetReceipt2(BitacoraINFO.Anio, BitacoraINFO.Meses, False)
                Else
                    BitacoraINFO.Id = BitacoraBAL.Save(BitacoraINFO)
                    IdBitacora = BitacoraINFO.Id
                    Dim dtBitacora As DataTable = BitacoraBAL.GetBitacoraALL()
                    Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "LOADBITACORA", .TableValue = dtBitacora})
                    Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Consultando Recibos."})

                    ImportNomiva.ImportXMl()
                End If

                TotalImport(ImportNomiva, ConfigNorberia.TypeSummary)
            Else
                CallBack.Abort()
            End If

            If Not CallBack.CancellationPending Then

                ' The unique-receipt message is shown only for imports other than "CI", but the
                ' validation itself always runs.
                If Not BitacoraINFO.TipoImportacion = "CI" Then
                    Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Validando Recibos Unico."})
                End If

                ImportNominaBAL.ValidaReciboUNICO()
                Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Finalizacion validación"})
            Else
                CallBack.Abort()
            End If


            If Not CallBack.CancellationPending Then
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Realizando la importación"})
                ' A "1" in the Res column of the procedure's first row means the import succeeded;
                ' any other value gives "ERROR".
                If CStr(LORVAVEX.PROCNASA.DataAccess.SqlHelper.GetTableFromStoredProcedure("usp_RPT_IMPORTNOMINAMAX", Nothing, [GLOBAL].CONFIG.SystemConnectionString, 9999).Rows(0)("Res")).Equals("1") Then
                    ' The current month stays "En proceso" until the import day reaches the
                    ' month's last day. DateSerial with day 0 of the next month gives that day:
                    ' June gives June 30, and December rolls to Dec 31.
                    If BitacoraINFO.Anio = Now.Year AndAlso BitacoraINFO.Meses = Now.Month AndAlso Not BitacoraINFO.DiaImportMesActual = DateSerial(Now.Year, Now.Month + 1, 0).Day Then
                        BitacoraINFO.Estatus = "En proceso"
                    Else
                        BitacoraINFO.Estatus = "OK"
                    End If
                Else
                    BitacoraINFO.Estatus = "ERROR"
                End If
                ' Recording the status stops CanceThread from overwriting a run that ended "OK".
                EstatusBitacora = BitacoraINFO.Estatus

                BitacoraBAL.Save(BitacoraINFO)
                ImportNominaBAL.TruncateBooks()
                Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = BitacoraINFO.Estatus})
            Else
                CallBack.Abort()
                Return
            End If

        Catch ex As Exception
            ' After a cancellation, the exception text is replaced with a generic closing message.
            If CallBack.CancellationPending Then
                Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = "Proceso Finalizando"})
            Else
                Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message})
            End If
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' A new worker thread starts only when none exists or the last one has ended, so timer ticks
    ''' during a run do not overlap it. The thread is a background thread, so it does not keep the
    ''' process alive when the application exits.
    ''' </summary>
    Private Sub ProcessInit()
        If IsNothing(CallBack.ThreadToRun) OrElse Not CallBack.ThreadToRun.IsAlive Then
            CallBack.RunMethod(New System.Threading.Thread(New System.Threading.ThreadStart(Sub()
                                                                                                InitData()
                                                                                                Return
                                                                                            End Sub)))
            CallBack.ThreadToRun.Name = "ImportProcess"
            CallBack.ThreadToRun.IsBackground = True
            CallBack.ThreadToRun.Priority = Threading.ThreadPriority.Normal
        End If
    End Sub

    ''' <summary>
    ''' Stops the current run from the Stop button or from the worker itself. It does nothing if no
    ''' thread was ever started. The DisableControl step restores the buttons and aborts in the
    ''' handler, and clearing Processing keeps the timer from relaunching.
    ''' </summary>
    Public Sub CanceThread()
        If CallBack.ThreadToRun IsNot Nothing Then
            Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "DisableControl", .BoolValue = False})
            Processing = False

            CallBack.CancelTask()

            ' The entry is marked cancelled unless this run already finished with status "OK".
            If (IdBitacora = -1 AndAlso String.IsNullOrEmpty(EstatusBitacora)) OrElse Not EstatusBitacora.Equals("OK") Then
                BitacoraINFO.Id = IdBitacora
                BitacoraINFO.Estatus = "Proceso cancelado por el usuario"
                BitacoraBAL.Save(BitacoraINFO)
                ' A call from the worker thread must reach the grid through BeginInvoke.
                If GridControlImportAutomatic.InvokeRequired Then
                    GridControlImportAutomatic.BeginInvoke(New Action(Sub() GridControlImportAutomatic.DataSource = BitacoraBAL.GetBitacoraALL()))
                Else
                    GridControlImportAutomatic.DataSource = BitacoraBAL.GetBitacoraALL()
                End If
            End If

        End If


    End Sub

    ''' <summary>
    ''' Converts a processed count into a percentage of CountRows, e.g. 45 of 180 gives 25. It
    ''' writes this to the grid row and the log entry. Math.Max keeps the divisor at least 1 if
    ''' "Init" never arrived. XML runs fall back to the first row, and any failure is discarded.
    ''' </summary>
    Public Sub UpdateRows(Percentage As Double)
        Try
            Dim RowDoc = GridViewImportAutomatic.GetDataRow(FocusedRowHandle())
            If RowDoc Is Nothing AndAlso BitacoraINFO.Origen.Equals("XML") Then
                RowDoc = GridViewImportAutomatic.GetDataRow(0)
            End If
            Dim Processing = (100 * Percentage) / Math.Max(1, CountRows)
            RowDoc.BeginEdit()
            RowDoc("Progreso") = Convert.ToInt32(Math.Round(Processing))
            RowDoc.EndEdit()
            BitacoraINFO.Id = IdBitacora
            BitacoraINFO.Progreso = Processing
            BitacoraBAL.Save(BitacoraINFO)
            GridViewImportAutomatic.RefreshData()
        Catch ex As Exception

        End Try

    End Sub


#Region "Callback"
    ''' <summary>
    ''' Applies worker steps to the form. DisableControl toggles the buttons, "ERROR" shows the
    ''' message, and "LOADBITACORA" rebinds the grid. "UPDATEROW" writes a status into the Estatus
    ''' cell, "LOADDATA" stores worker and receipt totals, and "Init"/"Process" feed the progress
    ''' calculation.
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "DisableControl"
                    If e.Response.BoolValue Then
                        Me.BarButtonItemStop.Enabled = True
                        Me.BarButtonItemStart.Enabled = False
                    Else
                        Me.BarButtonItemStop.Enabled = False
                        Me.BarButtonItemStart.Enabled = True
                        ' Turning the buttons back on also aborts the task, so a cancel through
                        ' this step ends the worker.
                        CallBack.Abort()
                    End If
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Me.BarButtonItemStop.Enabled = False
                    Me.BarButtonItemStart.Enabled = True
                Case "LOADBITACORA"
                    GridControlImportAutomatic.DataSource = e.Response.TableValue
                    GridControlImportAutomatic.RefreshDataSource()
                Case "UPDATEROW"

                    Dim Estatus = e.Response.MssgGral
                    GridViewImportAutomatic.FocusedRowHandle = FocusedRowHandle()
                    GridViewImportAutomatic.SetRowCellValue(FocusedRowHandle(), GridViewImportAutomatic.Columns.ColumnByFieldName("Estatus"), Estatus)
                    GridViewImportAutomatic.RefreshData()
                Case "LOADDATA"
                    ' Entry 0 holds the worker total and entry 1 the receipt total; both are saved
                    ' to the log before the grid is updated.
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
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub
#End Region

#Region "Eventos XtraForm"
    ''' <summary>
    ''' Builds the data layers and reads the configuration. A missing configuration or one not set
    ''' to run automatically is shown as information, and the form closes in Finally. CallBack is
    ''' created and its handler attached here, so Start cannot work if loading failed before that
    ''' point. Execution is guarded by bEnableEvents.
    ''' </summary>
    Private Sub xINC300011_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If bEnableEvents Then
            bEnableEvents = False
            TimerIntervalNormal = TimerProcess.Interval
            Dim Exeption = False
            Cursor = Cursors.WaitCursor
            SetProgramMessage("Obteniendo informacion inicial...")

            FormNameBarStaticItem.Caption = Name

            Try
                gMaestraBAL = New CLS_gMaestra_BAL()
                ConfigNorberiaBAL = New CLS_NorberiaConfig_BAL()
                BitacoraBAL = New CLS_BitacoraImportacion_BAL()
                ImportNominaBAL = New CLS_ImportNomiva_BAL
                BitacoraINFO = New CLS_BitacoraImportacion_INFO()
                ConfigNorberiaINFO = ConfigNorberiaBAL.GetConfig()
                If ConfigNorberiaINFO Is Nothing Then
                    Exeption = True
                    Throw New Exception("Favor de agregar la configuración")
                Else
                    If Not ConfigNorberiaINFO.ProcessAutomatic Then
                        Exeption = True
                        Throw New Exception("Favor de configurar el proceso en automático")
                    End If
                End If

                CallBack = New CLS_BackgroundCallBack

                AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack

                GridControlImportAutomatic.DataSource = BitacoraBAL.GetBitacoraALL()
                ' The loaded size is kept for ShowForm to restore.
                MeSiza = Me.Size

            Catch ex As Exception
                If Exeption Then

                    MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(String.Format("xINC300011_Load:{0}", ex.Message))
                End If


            Finally
                SetProgramMessage("")
                bEnableEvents = True
                Cursor = Cursors.Default
                If Exeption Then
                    Me.Close()
                End If

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Turns on timer relaunching and starts a run immediately.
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
    ''' Activating the form while it sits in the tray restores it.
    ''' </summary>
    Private Sub xINC300011_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        Try
            If Me.NotifyIconImport.Visible Then
                ShowForm()
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("xINC300011_Activated:{0}", ex.Message))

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
    ''' Minimizing sends the form to the tray instead of the taskbar.
    ''' </summary>
    Private Sub xINC300011_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        Try
            If Me.WindowState = FormWindowState.Minimized Then
                HideForm()
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("xINC300011_Resize:{0}", ex.Message))

        End Try

    End Sub

    ''' <summary>
    ''' A tick after the midnight wait restores the normal interval, then relaunches the import if
    ''' Start is still in effect.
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
        ' The tray tooltip text is set each time the pointer moves over the icon.
        NotifyIconImport.Text = "Monitor Importación-@LORVAVEX"
    End Sub

#End Region


End Class
End Namespace
