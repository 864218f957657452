' Lists employee subsidy records for a chosen business and year, and lets the user export them to
' Excel or view one record's XML. On load the form creates its business-layer objects, the
' background callback and the splash, fills the business combo from the user's profile and sets
' the year to the current one. Consultar resolves the business's RFC on the UI thread and then
' hands a worker thread to the callback object. The worker reports its progress through
' GralCallBack, whose steps drive the splash, bind the grid and toggle bEnableEvents. The export
' and XML buttons exit while bEnableEvents is False, clear it while they run and restore it in
' Finally.
Imports System.Threading
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Namespace Forms
Public Class xINC270010
    ''' <summary>
    ''' Check-box row selector over GridViewSubsidio; the XML viewer reads its selected count and
    ''' first selected row.
    ''' </summary>
    Dim TempGridCheckMarksSelection As LORVAVEX.MINETRA.WinForms.Common.GridCheckBoxRowSelector

    Private ProfileUserBAL As CLS_ProfileUser_BAL
    Private EmpresaBall As CLS_DatosEmpresasBAL
    Private SubsidioEmpleadoBall As CLS_EmpleadosSubsidio_BAL
    Private CallBack As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    Private Splash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Private DataTa As DataTable
    ''' <summary>
    ''' Dispatches on the StepCustom text sent by the background task; any step other than the four
    ''' listed is ignored.
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "INIT"
                    ' Turning events off during loading makes the export and XML buttons return at
                    ' once until FINISHED turns them back on.
                    bEnableEvents = False
                    Me.GridControlSubsidio.DataSource = Nothing
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "LOADDATA"
                    Splash.Hide()
                    ' The grid is bound only here, to the table carried in the response; INIT
                    ' cleared it first so stale rows never show during a reload.
                    Me.GridControlSubsidio.DataSource = CType(e.Response.TableValue, Object)
                Case "FINISHED"
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    bEnableEvents = True
                    Splash.Hide()
                Case "ERROR"
                    Call MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.Hide()
            End Select
        Catch ex As Exception
            ' Wraps and rethrows the error, keeping only the original message prefixed with the
            ' handler name.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub
    Private Sub LoadBusiness()
        Dim dtable As DataTable

        Try
            ' Each business row becomes a combo entry formatted "cve153 - txt204", which GetData
            ' later splits to recover the key.
            dtable = ProfileUserBAL.GetBusiness(LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login)
            If dtable.Rows.Count > 0 Then
                For Each dtRow As DataRow In dtable.Rows
                    ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", dtRow.Item("cve153"), dtRow.Item("txt204")))
                Next
                ' The first business is preselected only when at least one row came back;
                ' otherwise the combo stays empty.
                ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub GetData()
        Try
            Dim thread As Threading.Thread
            Dim EmpresaInfo As CLS_DatosEmpresasInfo
            Dim CVE153 As String = String.Empty
            Dim RFC As String = String.Empty
            Dim RazonSocial As String = String.Empty
            Dim Year As Integer

            ' The combo text is converted implicitly to Integer, so non-numeric text throws and is
            ' shown by the Catch below.
            Year = ComboBoxEditYear.Text
            ' For an entry such as "A01 - Sample", splitting on "-" and trimming part 0 gives
            ' "A01"; a key that itself contains "-" would be cut short.
            CVE153 = ComboBoxEditBusiness.Text.Split("-")(0).Trim
            ' The company lookup runs on the UI thread, so the worker only receives its RFC
            ' through the lambda.
            EmpresaInfo = EmpresaBall.GetEntity(CVE153)

            ' Each query gets a new BAL instance for the worker thread to use.
            SubsidioEmpleadoBall = New CLS_EmpleadosSubsidio_BAL
            thread = New Threading.Thread(Sub()
                                              SubsidioEmpleadoBall.GetImportSubsidio(CallBack, EmpresaInfo.RFC, Year)
                                          End Sub)
            ' The thread is built but not started here; RunMethod receives it, and results come
            ' back through the GralCallBack event.
            CallBack.RunMethod(thread)
        Catch ex As Exception
            Call MessageBox.Show(String.Format("GetData:{0}", ex.Message))
        End Try
    End Sub
    Private Sub xINC270010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            FormNameBarStaticItem.Caption = Me.Name

            ProfileUserBAL = New CLS_ProfileUser_BAL
            EmpresaBall = New CLS_DatosEmpresasBAL
            SubsidioEmpleadoBall = New CLS_EmpleadosSubsidio_BAL

            CallBack = New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
            ' Wiring the handler before any query ensures that every step the worker reports
            ' reaches CallBack_GralCallBack.
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, 0)
            TempGridCheckMarksSelection = New LORVAVEX.MINETRA.WinForms.Common.GridCheckBoxRowSelector(GridViewSubsidio)

            LoadBusiness()
            ' Assigns the current year as text, which GetData converts back to Integer.
            ComboBoxEditYear.Text = Now.Year
        Catch ex As Exception
            Call MessageBox.Show(String.Format("xINC270010_Load:{0}", ex.Message))
        End Try
    End Sub
    Private Sub BarButtonItemConsultar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemConsultar.ItemClick
        GetData()
    End Sub
    Private Sub BarButtonItemExportarExcel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExportarExcel.ItemClick
        If Not bEnableEvents Then Exit Sub
        Try
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            ' Exports only when the view has rows; otherwise the user is told there is nothing to
            ' export.
            If GridViewSubsidio.RowCount > 0 Then
                LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(Me.GridControlSubsidio)
            Else
                MessageBox.Show("No hay registro para exportar", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemExportarExcel_ItemClick: {0}", ex.Message), "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub
    Private Sub BarButtonItemVerxml_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemVerxml.ItemClick
        If Not bEnableEvents Then Exit Sub
        Try
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            ' Requires exactly one checked row and rejects the select-all state before showing a
            ' single receipt.
            If TempGridCheckMarksSelection IsNot Nothing AndAlso TempGridCheckMarksSelection.SelectedCount = 1 AndAlso Not TempGridCheckMarksSelection.IsSelectedAll Then

                ' Using disposes the viewer form once its modal dialog closes.
                Using xINV100010 As New xINV100010
                    Dim oData As New DataTable
                    oData.Columns.Add("UUID")
                    oData.Columns.Add("XML")

                    Dim newRow As DataRow

                    newRow = oData.NewRow
                    Dim recibonomina As New CLS_ReciboNomina_BAL

                    newRow("UUID") = TempGridCheckMarksSelection.GetSelectedRow(0).Row("UUID")
                    ' The XML text is fetched by the selected row's UUID, with 1 passed as the
                    ' second argument.
                    newRow("XML") = recibonomina.GetXMLRecibo(CStr(TempGridCheckMarksSelection.GetSelectedRow(0).Row("UUID")), 1)

                    oData.Rows.Add(newRow)
                    If oData.Rows.Count > 0 Then
                        xINV100010.Data = oData
                        xINV100010.ShowDialog()
                    End If
                    oData.Dispose()
                End Using

            Else
                MessageBox.Show("Solo debe seleccionar un Xml para poder visualizarlo.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemVerxml_ItemClick: {0}", ex.Message), "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub

End Class
End Namespace
