' Searches payroll receipts by year, month, filter option and company, then lets the user view one
' receipt's XML, export the checked receipts' XML to a folder, or check their status through the
' WsSat service. Each long task starts on a new thread through CallBack.RunMethod and reports back
' by firing CLS_BackgroundResponseInfo events. CallBack_GralCallBack dispatches those events on
' StepCustom to drive the shared Splash, fill the grid or update rows. The Load handler must run
' first, because it creates CallBack, the BAL objects and the checkbox selector that every other
' handler uses.
Imports LORVAVEX.MINETRA.Core.Collections
Imports DevExpress.XtraBars
Imports LORVAVEX.MINETRA.WinForms.Common
Imports System.Threading
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports GarreVel.EntityObjects.WSSAT
Imports GarreVel.BusinessLayer.WSSAT
Imports System.Net
Imports System.IO
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports System.Xml
Imports DevExpress.Spreadsheet.Formats
Imports DevExpress.XtraExport
Imports DevExpress.XtraPrinting
Imports DevExpress.Export
Imports ClosedXML.Excel

Namespace Forms
Public Class xINC170010

    ''' <summary>
    ''' Selects the data origin; it is passed to every BAL call. With 1 (the default) the company
    ''' list is loaded and searches filter by company; with 0 the company filter is sent empty. It
    ''' must be set before the form loads to change which path Load takes.
    ''' </summary>
    Public Property Origen As Integer
        Get
            Return m_Origen
        End Get
        Set(value As Integer)
            m_Origen = value
        End Set
    End Property

    Dim ReciboBAL As CLS_ReciboNomina_BAL
    ''' <summary>
    ''' Checkbox selection over GridViewData, used by the view and export actions; the SAT check
    ''' uses the grid's own row selection instead.
    ''' </summary>
    Dim TempGridCheckMarksSelection As GridCheckBoxRowSelector
    Private IsCancelledVisible As Boolean = False
    Dim CallBack As CLS_BackgroundCallBack
    Dim Splash As CTRL_LoadingSplash
    Dim EmpresasBAL As CLS_DatosEmpresasBAL
    Dim EmpresaSelec As CLS_DatosEmpresasInfo
    Dim ProfileUser As CLS_ProfileUser_BAL
    ''' <summary>
    ''' Total item count sent by the TOTAL step; it is the denominator for PROCESS progress
    ''' percentages.
    ''' </summary>
    Dim CountRows As Integer = 0
    Dim ReciboNomina As CLS_ReciboNomina_BAL
    Private m_Origen As Integer = 1
    Private Empresa As String = String.Empty

    Private Sub xINC170010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            CallBack = New CLS_BackgroundCallBack

            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack

            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.indeterminate, HorzAlignment.Default)

            ReciboNomina = New CLS_ReciboNomina_BAL
            EmpresasBAL = New CLS_DatosEmpresasBAL
            ProfileUser = New CLS_ProfileUser_BAL

            ReciboBAL = New CLS_ReciboNomina_BAL

            ' The selector must exist before any toolbar handler runs, since they read
            ' SelectedCount from it without further setup.
            TempGridCheckMarksSelection = New GridCheckBoxRowSelector(GridViewData)
            FormNameBarStaticItem.Caption = Me.Name

            ComboBoxEditYear.Text = Date.Now.Year
            ComboBoxEditMonth.SelectedIndex = Date.Now.Month - 1

            If m_Origen = 1 Then
                ' LoadEmpresas sets the company combo to index 0, which raises
                ' ComboBoxEditBusiness_SelectedIndexChanged and replaces the year list filled just
                ' above.
                LoadEmpresas()

            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("xINC170010_Load:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub SimpleButtonBuscar_Click(sender As Object, e As EventArgs) Handles SimpleButtonBuscar.Click
        Try

            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.indeterminate, HorzAlignment.Default)
            ' The local copy shadows the field so the background thread sees the value at click
            ' time, even if the toggle is pressed while the search runs.
            Dim IsCancelledVisible = Me.IsCancelledVisible
            Dim SelectedFilter As Integer = RadioGroup1.SelectedIndex
            ' If the year combo holds the "No existe año de importación" placeholder, this
            ' conversion throws and the Catch shows the message, so no search starts.
            Dim cYear As Integer = ComboBoxEditYear.Text
            Dim cMonth As Integer = ComboBoxEditMonth.SelectedIndex + 1

            Dim s As String = ComboBoxEditBusiness.Text
            ' Company items are built as "code - name" in LoadEmpresas, so the first part of the
            ' split is the code.
            Dim items As String() = s.Split(New Char() {"-"c})
            Empresa = items(0).Trim
            Dim cOrigen As Integer = m_Origen

            If m_Origen = 0 Then
                Empresa = String.Empty
            End If

            CallBack.RunMethod(New System.Threading.Thread(Sub() ReciboBAL.GetRecibosFecha(CallBack, cYear, cMonth, SelectedFilter, Empresa, IsCancelledVisible, cOrigen)))

        Catch ex As Exception
            MessageBox.Show(String.Format("SimpleButtonBuscar_Click:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BarButtonItemXML_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemXML.ItemClick

        ' Exactly one checked row is required, because the viewer receives a single UUID/XML pair.
        If Not TempGridCheckMarksSelection Is Nothing AndAlso TempGridCheckMarksSelection.SelectedCount = 1 Then
            Using frmR As New xINV100010
                Dim dtr As New DataTable
                dtr.Columns.Add("UUID")
                dtr.Columns.Add("XML")
                Dim drr As DataRow = dtr.NewRow

                drr("UUID") = TempGridCheckMarksSelection.GetSelectedRow(0).Row("UUID")
                ' The XML is fetched by UUID on the UI thread, so the form waits for this call
                ' before the dialog opens.
                drr("XML") = ReciboBAL.GetXMLRecibo(TempGridCheckMarksSelection.GetSelectedRow(0).Row("UUID"), m_Origen)
                dtr.Rows.Add(drr)

                If dtr.Rows.Count > 0 Then
                    frmR.Data = dtr
                    frmR.ShowDialog()
                End If
                dtr.Dispose()


            End Using
        Else
            MessageBox.Show("Solo debe seleccionar un Xml para poder visualizarlo.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub BarButtonItemDownload_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemDownload.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            ' Export uses a determinate splash because the PROCESS steps set a percentage.
            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.determinate, HorzAlignment.Default)

            Try
                ' Exit Sub inside the Try still runs the Finally block, so the selection is
                ' cleared and bEnableEvents is restored on every early return.
                If (TempGridCheckMarksSelection.SelectedCount = 0) Then
                    MessageBox.Show("No se ha seleccionado ninguna Factura para Exportar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If TempGridCheckMarksSelection.SelectedCount > 0 Then
                    If MessageBox.Show("¿Desea exportar los XML seleccionados?.", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                        Dim FolderBrowserDialog As New FolderBrowserDialog

                        ' The dialog result is ignored; cancelling leaves SelectedPath empty,
                        ' which the next check catches.
                        FolderBrowserDialog.ShowDialog()

                        If (String.IsNullOrEmpty(FolderBrowserDialog.SelectedPath)) Then
                            MessageBox.Show("No seleccionó ningún directorio para guardar la información, favor de verificar")
                            Exit Sub
                        End If

                        Splash.Show("Exportando XML(s)", "")

                        Dim RecibosSelect As New DataTable
                        RecibosSelect.Columns.Add(New DataColumn("UUID", Type.GetType("System.String")))

                        Dim Uuids As String = String.Empty

                        Dim dtRecibos As DataView
                        For i As Integer = 0 To TempGridCheckMarksSelection.SelectedCount - 1

                            RecibosSelect.Rows.Add(TempGridCheckMarksSelection.GetSelectedRow(i).Row("UUID"))
                        Next
                        dtRecibos = New DataView(RecibosSelect)

                        ' ToTable with distinct = True removes repeated UUIDs, so a receipt
                        ' checked twice is written once.
                        RecibosSelect = dtRecibos.ToTable(True, "UUID")

                        Dim Path As String = FolderBrowserDialog.SelectedPath


                        ' The thread starts and this handler returns at once, so the Finally below
                        ' clears the grid selection while the export runs; the background work
                        ' only reads the UUIDs already copied into RecibosSelect.
                        CallBack.RunMethod(New System.Threading.Thread(Sub() Descargar(Uuids, m_Origen, Path, RecibosSelect)))

                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            Finally
                TempGridCheckMarksSelection.ClearSelection()
                Me.SetProgramMessage("")
                bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Runs on the background thread. TOTAL is fired first so CountRows is set before any PROCESS
    ''' percentage is computed.
    ''' </summary>
    Public Sub Descargar(Uuids As String, m_Origen As String, Path As String, RecibosSelect As DataTable)


        Try

            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                       .StepCustom = "TOTAL",
                       .IntValue = RecibosSelect.Rows.Count
                    })

            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                   .StepCustom = "PROCESS",
                   .MssgDet = "Consultado recibos"
                })
            Dim Uuids2 As String = String.Empty

            Dim Top As Integer = 0
            Dim Contador As Integer = 0

            For Each row As DataRow In RecibosSelect.Rows
                ' Builds a quoted comma list such as 'A','B' for the batch query.
                Uuids2 += IIf(Uuids2.Length = 0, "", ",")
                Uuids2 += String.Format("'{0}'", row("UUID"))
                ' Top is checked after the UUID is appended, so a batch is sent once the counter
                ' reaches 2000.
                If Top = 2000 Then
                    DescargarXML(Uuids2, m_Origen, Path, Contador, RecibosSelect.Rows.Count)
                    ' Repet counts the batches already sent, so DescargarXML offsets progress by
                    ' 2000 for each of them.
                    Contador += 1
                    Top = 0
                    Uuids2 = String.Empty
                End If
                Top += 1
            Next

            ' Sends the UUIDs gathered since the last batch.
            DescargarXML(Uuids2, m_Origen, Path, Contador, RecibosSelect.Rows.Count)


            ' CLOSE hides the splash and tells the user the XML files were exported.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                .StepCustom = "CLOSE"
            })
        Catch ex As Exception
            ' DescargarXML catches its own errors, so this path only handles failures in
            ' Descargar's own steps; a failed batch reports ERROR and the loop still moves on to
            ' the next batch.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                    .StepCustom = "ERROR",
                    .MssgError = ex.Message
                })

        End Try
    End Sub

    ''' <summary>
    ''' Queries the XML for one batch of quoted UUIDs and writes each one as UUID.xml in Path.
    ''' Progress values are offset by the batches already done. Example: 3000 receipts, second batch
    ''' (Repet 1), first row gives 2000 + 1 = 2001, and the handler shows 100 * 2001 / 3000 ≈ 66.7,
    ''' rounded to 67%.
    ''' </summary>
    Public Sub DescargarXML(Uuids As String, m_Origen As String, Path As String, Repet As Integer, top As Integer)


        Try

            Dim Max As Integer = (2000 * Repet)

            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
              .StepCustom = "PROCESS",
              .MssgDet = "Consultado recibos",
                .IntValue = Max
            })
            Dim dt As DataTable = ReciboBAL.GetXMLRecibos(Uuids, m_Origen)
            ' One XmlDocument is reused; each LoadXml replaces its content before the save.
            Dim xmlDoc As XmlDocument = New XmlDocument()

            For i As Integer = 0 To dt.Rows.Count - 1

                Dim UUID As String = dt.Rows(i)("UUID")

                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                     .StepCustom = "PROCESS",
                     .MssgDet = UUID,
                     .IntValue = Max + (i + 1)
                })

                Dim sFileName As String = String.Format("{0}.xml", UUID)
                ' Malformed XML in XmlSat throws here, so the remaining rows of this batch are
                ' skipped and ERROR is reported.
                xmlDoc.LoadXml(dt.Rows(i)("XmlSat"))
                ' Saving to an existing UUID.xml overwrites that file.
                xmlDoc.Save(IO.Path.Combine(Path, sFileName))
            Next

        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                    .StepCustom = "ERROR",
                    .MssgError = ex.Message
                })

        End Try
    End Sub

    Private Sub GridViewData_RowStyle(sender As Object, e As RowStyleEventArgs) Handles GridViewData.RowStyle
        ' Negative handles are not data rows, for example group rows, so they are skipped.
        If e.RowHandle >= 0 Then
            ' Rows with Cancelado = 1 get a salmon to seashell gradient. The PROCESWSUPDATE step
            ' can set this flag after a SAT check.
            If Convert.ToInt32(GridViewData.GetRowCellValue(e.RowHandle, GridViewData.Columns("Cancelado"))) = 1 Then
                e.Appearance.BackColor = Color.Salmon
                e.Appearance.BackColor2 = Color.SeaShell
            End If
        End If
    End Sub

    Private Sub BarButtonItemCancel_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemCancel.ItemClick

        ' In the shown code the flag is only read when a search starts, so the new setting takes
        ' effect on the next search; the refresh only redraws the current data.
        If IsCancelledVisible Then
            BarButtonItemCancel.Caption = "Mostrar Cancelados"
            IsCancelledVisible = False
        Else
            BarButtonItemCancel.Caption = "Ocultar Cancelados"
            IsCancelledVisible = True
        End If
        TempGridCheckMarksSelection.ClearSelection()
        GridControlData.RefreshDataSource()

    End Sub

    Private Sub LoadEmpresas()
        Try
            ' Companies are looked up for the logged-in user and shown as "code - name"; with no
            ' rows the combo stays empty.
            Dim dtr As DataTable = ProfileUser.GetBusiness(LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login)
            If dtr.Rows.Count > 0 Then
                For Each row As DataRow In dtr.Rows
                    ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", row("cve153"), row("txt204")))
                Next
                ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Dispatches background events by StepCustom. Unknown steps are ignored, and an exception here
    ''' is rethrown with the handler name as a prefix.
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            Select Case (e.Response.StepCustom)
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    ' ERROR resets the progress bar to 0 before hiding the splash, so the next
                    ' operation starts from zero.
                    Splash.SetProgressValue(0)
                    Splash.Show("Procesando", "Cargando...")
                    Splash.Hide()
                Case "Load"
                    Splash.Show("Consultado Recibos.", "Este proceso puede demorar varios minutos ...")
                Case "MESAGGE"
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "CLOSE"
                    Splash.Hide()
                    MessageBox.Show("XML Exportados")
                Case "TOTAL"
                    Me.CountRows = e.Response.IntValue
                Case "PROCESS"
                    Splash.SetDescription(e.Response.MssgDet)

                    ' Math.Max keeps the divisor at least 1; with CountRows still 0 the double
                    ' division would give Infinity and Convert.ToInt32 would throw. Example:
                    ' IntValue 50, CountRows 200 gives 25.
                    Dim total As Double = 100 * e.Response.IntValue / (Math.Max(1, CountRows))
                    Splash.SetProgressValue(Convert.ToInt32(Math.Round(total)))
                Case "FINISHED"
                    Splash.Hide()
                    ' FINISHED binds the search result table straight to the grid.
                    GridControlData.DataSource = e.Response.TableValue
                Case "INITWS"
                    Splash.Show("Consultado Recibos.", "Este proceso puede demorar varios minutos ...")
                Case "PROCESWS"
                    Splash.SetDescription(e.Response.MssgDet)
                    ' PROCESWS passes a value that is used directly as the progress value, not
                    ' scaled by CountRows.
                    Splash.SetProgressValue(e.Response.IntValue)

                Case "PROCESWSUPDATE"

                    ' IntValue is the grid row handle that the SAT check carried in
                    ' WsSatEstatus.Row.
                    GridViewData.SetRowCellValue(e.Response.IntValue, "Estatus", e.Response.MssgDet)
                    ' Any status other than VIGENTE marks the row as cancelled, which RowStyle
                    ' then colours.
                    GridViewData.SetRowCellValue(e.Response.IntValue, "Cancelado", IIf(e.Response.MssgDet.Equals("VIGENTE"), 0, 1))

                Case "PROCESWSFIN"
                    Splash.Hide()
                    MessageBox.Show("Proceso terminado")
                    ' Clears the checkboxes when the SAT pass finishes, so the next action starts
                    ' with no rows selected.
                    TempGridCheckMarksSelection.ClearSelection()

            End Select
        Catch ex As Exception
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedIndexChanged
        Try
            Dim cEmpresa As String = String.Empty
            Dim s As String = ComboBoxEditBusiness.Text
            Dim items As String() = s.Split(New Char() {"-"c})
            Dim RFC = items(0).Trim


            ' Sets EmpresaSelec, which the SAT check later reads for the issuer RFC.
            EmpresaSelec = EmpresasBAL.GetEntity(RFC)
            ' The list of import years depends on both the company and the RadioGroup1 filter.
            Dim dt As DataTable = ReciboNomina.GetYearImport(EmpresaSelec.RFC, RadioGroup1.SelectedIndex)
            ComboBoxEditYear.Properties.Items.Clear()
            If dt.Rows.Count > 0 Then
                For Each row As DataRow In dt.Rows
                    ComboBoxEditYear.Properties.Items.Add(row("Anio"))
                Next
            Else
                ' With no years found a placeholder is added, so index 0 is always valid below.
                ComboBoxEditYear.Properties.Items.Add("No existe año de importación")

            End If

            ComboBoxEditYear.SelectedIndex = 0
        Catch ex As Exception
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub
    Private Sub BarButtonItemValidarSAT_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemValidarSAT.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.determinate, HorzAlignment.Default)
            Try
                If (TempGridCheckMarksSelection.SelectedCount = 0) Then
                    MessageBox.Show("No se ha seleccionado ninguna Recibo.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                Dim dtStructSeleccionadas As New List(Of WsSatEstatus)
                Dim rowData As DataRow
                ' Uses the grid's own selected row handles, not the checkbox selector whose count
                ' is checked above.
                For Each rowIndex As Integer In GridViewData.GetSelectedRows
                    If rowIndex >= 0 Then
                        rowData = GridViewData.GetDataRow(rowIndex)
                        ' EmpresaSelec must have been set by the company or filter handler before
                        ' this runs. Row keeps the grid handle so results can be written back to
                        ' the same row.
                        dtStructSeleccionadas.Add(New WsSatEstatus With {
                                                 .RFCEmisor = EmpresaSelec.RFC,
                                                 .RFCReceptor = rowData("ReceptorRFC").ToString,
                                                 .Total = rowData("Total").ToString,
                                                 .UUID = rowData("UUID").ToString,
                                                 .Row = rowIndex})
                    End If
                Next
                Dim w As New WsSat With {
                    .Callback = CallBack
                }
                ' Progress and results come back through the shared CallBack, which is why it is
                ' assigned to the WsSat instance.
                CallBack.RunMethod(New Thread(Sub() w.Recibos(dtStructSeleccionadas)))

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            Finally
                bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If


    End Sub

    Function EstatusAnteSAT(RFCEmisor As String, RFCReceptor As String, Total As Double, UUID As String) As String
        Dim Estatus As String = ""
        Try

            ' ServicePointManager.SecurityProtocol applies to the whole process, so this affects
            ' every later HTTP connection.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        Return Estatus

    End Function

    ''' <summary>
    ''' Changing the filter reloads the import years for the current company, as the company change
    ''' handler does.
    ''' </summary>
    Private Sub RadioGroup1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioGroup1.SelectedIndexChanged
        Try
            Dim cEmpresa As String = String.Empty
            Dim s As String = ComboBoxEditBusiness.Text
            Dim items As String() = s.Split(New Char() {"-"c})
            Dim RFC = items(0).Trim
            EmpresaSelec = EmpresasBAL.GetEntity(RFC)
            ' A new BAL instance is created here, while the company handler uses the shared
            ' ReciboNomina field.
            Dim ReciboNomina As New CLS_ReciboNomina_BAL
            Dim dt As DataTable = ReciboNomina.GetYearImport(EmpresaSelec.RFC, RadioGroup1.SelectedIndex)
            ComboBoxEditYear.Properties.Items.Clear()
            If dt.Rows.Count > 0 Then
                For Each row As DataRow In dt.Rows
                    ComboBoxEditYear.Properties.Items.Add(row("Anio"))
                Next
            Else
                ComboBoxEditYear.Properties.Items.Add("No existe año de importación")

            End If

            ' Selecting index 0 picks the newest listed year or the placeholder, and searching
            ' with the placeholder selected fails at the year conversion.
            ComboBoxEditYear.SelectedIndex = 0
        Catch ex As Exception
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub
End Class
End Namespace
