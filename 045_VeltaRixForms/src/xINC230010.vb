''' <summary>
''' A form that lists the companies available to the logged-in user, fills a year list for the
''' chosen company and, on Verify, runs RegimenDeduPercBAL.GetValidaXML for that company's RFC and
''' year on a background thread. Progress comes back through the CallBack's GralCallBack event,
''' whose step names drive the loading splash and the grid's data source. The Load handler creates
''' the business objects, the CallBack, the splash and the row selector, so every other handler
''' depends on Load having run first. Exactly one checked grid row can be opened in an XML viewer
''' dialog, and the grid can be exported to Excel.
''' </summary>
Public Class xINC230010
    Dim ReciboBAL As GarreVel.BusinessLayer.CLS_ReciboNomina_BAL
    Dim ProfileUserBAL As GarreVel.BusinessLayer.CLS_ProfileUser_BAL
    Dim EmpresaBall As GarreVel.BusinessLayer.CLS_DatosEmpresasBAL
    Dim VisorNominaBLL As GarreVel.BusinessLayer.CLS_VISORSATNOMINA_BAL
    ''' <summary>
    ''' Shared between GetData, which hands it to the worker, and CallBack_GralCallBack, which
    ''' receives its responses.
    ''' </summary>
    Dim CallBack As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    Dim Splash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Dim DataTa As DataTable
    ''' <summary>
    ''' Bound to GridView1 in Load and read by the viewer button to count and fetch the checked
    ''' rows.
    ''' </summary>
    Private TempGridCheckMarksSelection As LORVAVEX.MINETRA.WinForms.Common.GridCheckBoxRowSelector

    Private Sub LoadEmpresas()
        Try
            Dim dtEmpresa As DataTable = ProfileUserBAL.GetBusiness(LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login)
            If dtEmpresa.Rows.Count > 0 Then
                For Each Row As DataRow In dtEmpresa.Rows
                    ' Each item reads "key - name", for example "12 - X". GetData and the
                    ' company-change handler take the text before the first "-" as the key, giving
                    ' "12".
                    ComboBoxEditBusiness.Properties.Items.Add(
                        String.Format("{0} - {1}",
                        Row.Item("cve153"),
                        Row.Item("txt204")))
                Next
                ' Selecting the first entry lets the SelectedValueChanged handler fill the year
                ' list for it.
                ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(
                $"{ex.Message}",
                "Información",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error
                )
        End Try
    End Sub
    Private Sub GetData()
        Try
            ' If the year box holds the "No existe año de importación" placeholder, this
            ' conversion throws, and the catch shows the message with a "GetData:" prefix.
            Dim intYear As Integer = CType(ComboBoxEditYear.Text, Integer)
            Dim RFC As String = String.Empty
            Dim NoEmpresa As String = String.Empty
            Dim Empresa As String = String.Empty
            Dim IdPesra As String = ComboBoxEditBusiness.Text.Split("-")(0).Trim
            Dim EmpresaInfo As GarreVel.EntityObjects.CLS_DatosEmpresasInfo = EmpresaBall.GetEntity(IdPesra)
            Dim RegimenDeduPercBAL As New GarreVel.BusinessLayer.CLS_RegimenDeduPerc_BAL

            ' RunMethod starts the thread and GetData returns at once. The grid is filled later by
            ' CallBack_GralCallBack, not here.
            CallBack.RunMethod(New System.Threading.Thread(Sub() RegimenDeduPercBAL.GetValidaXML(CallBack, EmpresaInfo.RFC, intYear)))

        Catch ex As Exception
            MessageBox.Show(
                $"GetData:{ex.Message}",
                "Información",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub xINC220010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ProfileUserBAL = New GarreVel.BusinessLayer.CLS_ProfileUser_BAL
            EmpresaBall = New GarreVel.BusinessLayer.CLS_DatosEmpresasBAL
            VisorNominaBLL = New GarreVel.BusinessLayer.CLS_VISORSATNOMINA_BAL
            ReciboBAL = New GarreVel.BusinessLayer.CLS_ReciboNomina_BAL
            CallBack = New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
            ' Attached before any verify click can start work, so no response from the worker is
            ' missed.
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Type_G, DevExpress.Utils.HorzAlignment.Default)
            TempGridCheckMarksSelection = New LORVAVEX.MINETRA.WinForms.Common.GridCheckBoxRowSelector(GridView1)
            LoadEmpresas()
            FormNameBarStaticItem.Caption = Name
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BarButtonItemVerificar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemVerificar.ItemClick
        Try
            GetData()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CallBack_GralCallBack(sender As Object, e As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponse)
        Try
            ' Only these four step names are acted on, and any other step is ignored. ERROR and
            ' LOADDATA hide the splash, and FINISHED hides it again and turns events back on.
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show($"{e.Response.MssgError}")
                    Splash.Hide()
                Case "INIT"
                    ' Events stay off from INIT until FINISHED, and the grid is cleared so old
                    ' results are not shown while new ones load.
                    bEnableEvents = False
                    GridControl1.DataSource = Nothing
                    Splash.Show("Procesando", "Consultado Datos...")
                Case "LOADDATA"
                    Splash.Hide()
                    GridControl1.DataSource = e.Response.TableValue
                Case "FINISHED"
                    bEnableEvents = True
                    Splash.Hide()
            End Select
        Catch ex As Exception
            ' Rethrown with the method name as a prefix. The original exception is not attached as
            ' the inner exception.
            Throw New Exception($"CallBack_GralCallBack:{ex.Message}")
        End Try
    End Sub

    Private Sub BarButtonItemExportar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExportar.ItemClick
        LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(GridControl1)
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        ' Three cases: no checked row shows a prompt, exactly one opens the viewer, and more than
        ' one shows the "only one" message.
        If TempGridCheckMarksSelection IsNot Nothing AndAlso TempGridCheckMarksSelection.SelectedCount = 0 Then
            MessageBox.Show(
            "Debe seleccionar un Xml para poder visualizarlo.",
            "Información",
            MessageBoxButtons.OK,
            MessageBoxIcon.Information)
        ElseIf TempGridCheckMarksSelection IsNot Nothing AndAlso TempGridCheckMarksSelection.SelectedCount = 1 Then
            Using frm As New Forms.xINV100010()
                Dim DataT As New DataTable
                DataT.Columns.Add("UUID")
                DataT.Columns.Add("XML")

                Dim NewRow As DataRow = DataT.NewRow
                ' With exactly one row checked, index 0 is that row, and its UUID is also the key
                ' for fetching the XML on the next line.
                NewRow.Item("UUID") = TempGridCheckMarksSelection.GetSelectedRow(0).Row("UUID")
                NewRow.Item("XML") = ReciboBAL.GetXMLRecibo(CStr(TempGridCheckMarksSelection.GetSelectedRow(0).Row("UUID")), 1)
                DataT.Rows.Add(NewRow)

                If DataT.Rows.Count > 0 Then
                    frm.Data = DataT
                    frm.ShowDialog()
                End If
                DataT.Dispose()
            End Using
        Else
            MessageBox.Show(
            "Solo debe seleccionar un Xml para poder visualizarlo.",
            "Información",
            MessageBoxButtons.OK,
            MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedValueChanged
        Try
            Dim EmpresaInfo As New GarreVel.EntityObjects.CLS_DatosEmpresasInfo
            Dim Empresa, RFC As String
            Empresa = String.Empty
            RFC = String.Empty

            ' Parsed the same way as in GetData, so both handlers resolve the same company entity
            ' from the combo text.
            Dim IdPesra As String = ComboBoxEditBusiness.Text.Split("-")(0).Trim
            EmpresaInfo = EmpresaBall.GetEntity(IdPesra)

            Dim ReciboImportBAL As New GarreVel.BusinessLayer.CLS_ReciboNomina_BAL
            Dim dt As DataTable = ReciboImportBAL.GetYearImport(EmpresaInfo.RFC)
            ComboBoxEditYear.Properties.Items.Clear()
            If dt.Rows.Count > 0 Then
                For Each Row As DataRow In dt.Rows
                    ComboBoxEditYear.Properties.Items.Add(Row.Item("Anio"))
                Next
            Else
                ' With no import years, a text placeholder is added so that index 0 below still
                ' exists.
                ComboBoxEditYear.Properties.Items.Add("No existe año de importación")
            End If
            ' Always selects the first year, or the placeholder when the company has no import
            ' years.
            ComboBoxEditYear.SelectedIndex = 0

        Catch ex As Exception
            MessageBox.Show(
                $"ComboBoxEditBusiness_SelectedValueChanged:{ex.Message}",
                "Información",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error)
        End Try

    End Sub
End Class
