' Shows visor data for a company and year chosen by the user, with a concept filter, annual or
' monthly grid layouts, Excel export and a detail dialog. Loading the form fills the company list,
' and its selection handler then fills the year list. The query button fetches the table into
' DataTa, rebuilds the concept filter and binds a sorted view. Filter, the grid-click check and
' the detail dialog all work from DataTa, Empresa and DataConceptos, which are held in fields, so
' a query must run before these have rows to act on.
Imports GarreVel
Imports GarreVel.BusinessLayer
Imports GarreVel.DataLayer
Public Class xINC200010
    Private ProfileUserBAL As CLS_ProfileUser_BAL
    Private EmpresaBall As CLS_DatosEmpresasBAL
    Private VisorNominaBLL As CLS_VISORSATNOMINA_BAL
    Private ConceptosVisorBLL As CLS_ConceptosVisor_BAL
    ''' <summary>
    ''' Full table from the last query. Filter selects from it and rebinds views of it, so it is
    ''' never filtered in place.
    ''' </summary>
    Private DataTa As DataTable
    ''' <summary>
    ''' Catalog loaded once at form load. A grid row whose Clave is found here enables the detail
    ''' button.
    ''' </summary>
    Private DataConceptos As DataTable
    ''' <summary>
    ''' Set on each company change and again in GetData, so the detail dialog takes its RFC from
    ''' whichever of these ran last.
    ''' </summary>
    Private Empresa As EntityObjects.CLS_DatosEmpresasInfo
    Private Sub LoadEmpresas()
        Try
            ' Companies come from the logged-in user's login. Each entry is "key - name", and
            ' later handlers split the key back out from before the dash.
            Dim RS As DataTable = ProfileUserBAL.GetBusiness((LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login))
            If RS.Rows.Count > 0 Then
                For Each row As DataRow In RS.Rows
                    Me.ComboBoxEditEmpresa.Properties.Items.Add(String.Format("{0} - {1}", row("cve153"), row("txt204")))
                Next
                ' Selecting the first entry raises the company SelectedIndexChanged handler, which
                ' fills the year list. With no rows, both lists stay empty.
                Me.ComboBoxEditEmpresa.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Public Sub GetData()
        Try
            Dim ValueYear As String = String.Empty
            Dim ValueYearImportFormated As String = String.Empty
            Dim ValueEmpresa As String = String.Empty
            Dim ValueYear_ As String = Me.ComboBoxEditAnio.Text
            ' Only the text before the first dash is kept, so "E01 - Name" gives "E01".
            Dim ValueEmpresa_ As String = Me.ComboBoxEditEmpresa.Text.Split("-")(0).Trim
            Dim clsVisor As New CLS_VISORSATNOMINA_BAL
            Empresa = EmpresaBall.GetEntity(ValueEmpresa_)
            ' CInt fails on the placeholder year text added for a company with no import years,
            ' and that failure lands in the Catch below.
            Me.DataTa = VisorNominaBLL.GetData(Empresa.RFC, CInt(ValueYear_))
            LoadTitle(Me.DataTa)
            Dim m_Dataview As New DataView(Me.DataTa)
            m_Dataview.Sort = "CLAVE ASC"
            Me.GridControl1.DataSource = m_Dataview
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Public Function LoadTitle(Data As DataTable)

        Try

            ComboBoxEdit3.Properties.Items.Clear()
            ComboBoxEdit3.Properties.Items.Add("Todos")
            For Each Row As DataRow In Data.Rows
                If DBNull.Value.Equals(Row("Dependencia")) Then
                    ComboBoxEdit3.Properties.Items.Add(Row("Concepto"))
                End If
            Next

            ' Setting the index can raise SelectedIndexChanged and run Filter, which binds a sorted
            ' view of DataTa. GetData binds the sorted view after this call, so LoadTitle must stay
            ' before that binding.
            ComboBoxEdit3.SelectedIndex = 0
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Public Sub Filter()
        Try
            If Me.ComboBoxEdit3.SelectedIndex <> 0 Then
                Dim RowsSel As DataRow() = Me.DataTa.Select(String.Format("{0}='{1}'", "Concepto", Me.ComboBoxEdit3.Text.Replace("'", "''")))
                ' Only the first row with the selected Concepto supplies the Clave when several
                ' share it.
                Dim rowsSearch As DataRow() = Me.DataTa.Select(String.Format("{0}='{1}'", "Dependencia", RowsSel(0)("Clave").ToString))
                If rowsSearch.Length > 0 Then
                    Me.GridControl1.DataSource = rowsSearch.CopyToDataTable
                Else
                    Me.GridControl1.DataSource = RowsSel.CopyToDataTable
                End If
            Else
                Me.GridControl1.DataSource = New DataView(Me.DataTa, "", "CLAVE ASC", DataViewRowState.CurrentRows)
                Me.GridViewAnual.BestFitColumns()
                Me.GridViewMensual.BestFitColumns()

            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The data-access objects are created before LoadEmpresas, since the company handler it
    ''' triggers uses EmpresaBall. The detail button starts disabled until a grid click finds a
    ''' catalog match.
    ''' </summary>
    Private Sub xINC200010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.BarButtonItemDetalle.Enabled = False
            ProfileUserBAL = New CLS_ProfileUser_BAL
            EmpresaBall = New CLS_DatosEmpresasBAL
            VisorNominaBLL = New CLS_VISORSATNOMINA_BAL
            ConceptosVisorBLL = New CLS_ConceptosVisor_BAL
            LoadEmpresas()
            DataConceptos = ConceptosVisorBLL.GetConceptos()
            Me.FormNameBarStaticItem.Caption = Me.Name
        Catch ex As Exception
            MessageBox.Show(ex.Message(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BarButtonItemConsultar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemConsultar.ItemClick
        GetData()
    End Sub

    Private Sub ComboBoxEdit3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEdit3.SelectedIndexChanged
        Filter()
    End Sub

    Private Sub RadioGroup1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioGroup1.SelectedIndexChanged
        ' Index 0 shows the annual layout and any other index shows the monthly one. Both layouts
        ' belong to the same grid and data source.
        If Me.RadioGroup1.SelectedIndex = 0 Then
            Me.GridControl1.MainView = Me.GridViewAnual
            Me.GridViewAnual.BestFitColumns()
        Else
            Me.GridControl1.MainView = Me.GridViewMensual
            Me.GridViewMensual.BestFitColumns()
        End If
    End Sub

    Private Sub BarButtonItemExport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExport.ItemClick
        Me.GridViewAnual.BestFitColumns()
        Me.GridViewMensual.BestFitColumns()
        LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(Me.GridControl1)
        Me.GridViewAnual.BestFitColumns()
        Me.GridViewMensual.BestFitColumns()
    End Sub

    Private Sub BarButtonItemDetalle_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemDetalle.ItemClick
        Try
            Dim RowVisor As DataRow = Nothing
            ' Only the view currently shown in the grid is read, so a row left selected in the
            ' hidden view is ignored.
            If GridControl1.MainView Is GridViewMensual AndAlso GridViewMensual.SelectedRowsCount = 1 Then RowVisor = GridViewMensual.GetDataRow(GridViewMensual.FocusedRowHandle)
            ' If the shown view has no single selected row, RowVisor stays Nothing, and reading
            ' Clave throws, which the Catch reports.
            If GridControl1.MainView Is GridViewAnual AndAlso GridViewAnual.SelectedRowsCount = 1 Then RowVisor = GridViewAnual.GetDataRow(GridViewAnual.FocusedRowHandle)
            Dim _BLL As New CLS_VisorSatNomina_DAL
            ' Opens the detail form modally with the company RFC, the year text and the row's
            ' Clave, then disposes it once it is closed.
            Dim xINC240010 As xINC240010 = New xINC240010()
            xINC240010.RFC = Empresa.RFC
            xINC240010.Proceso = Me.ComboBoxEditAnio.Text
            xINC240010.Clave = CStr(RowVisor("Clave"))
            xINC240010.ShowDialog()
            xINC240010.Dispose()
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the year list for the new company. When no import years exist, a placeholder text is
    ''' added, so index 0 is always valid. The grid keeps the previous query's rows until Consultar
    ''' runs again.
    ''' </summary>
    Private Sub ComboBoxEditEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditEmpresa.SelectedIndexChanged
        Try
            Dim ValueEmpresa As String = String.Empty
            Dim ValueEmpresa_ As String = Me.ComboBoxEditEmpresa.Text.Split("-")(0).Trim
            Empresa = EmpresaBall.GetEntity(ValueEmpresa_)
            Dim RSyear As DataTable = New CLS_ReciboNomina_BAL().GetYearImport(Empresa.RFC)
            Me.ComboBoxEditAnio.Properties.Items.Clear()
            If RSyear.Rows.Count > 0 Then
                For Each Row As DataRow In RSyear.Rows
                    Me.ComboBoxEditAnio.Properties.Items.Add(Row("Anio"))
                Next
            Else
                Me.ComboBoxEditAnio.Properties.Items.Add("No existe año de importación")
            End If
            Me.ComboBoxEditAnio.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show(String.Format("ComboBoxEditBusiness_SelectedValueChanged:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Re-evaluates the detail button on every click: it is disabled first and enabled only when
    ''' the row's Clave exists in DataConceptos. Both views are checked and the annual one last, so
    ''' it wins when both have one selected row. Any error, such as no selected row, is swallowed
    ''' and leaves the button disabled.
    ''' </summary>
    Private Sub GridControl1_MouseClick(sender As Object, e As MouseEventArgs) Handles GridControl1.MouseClick
        Try
            Me.BarButtonItemDetalle.Enabled = False
            Dim RowVisor As DataRow = Nothing
            If GridViewMensual.SelectedRowsCount = 1 Then RowVisor = GridViewMensual.GetDataRow(GridViewMensual.FocusedRowHandle)
            If GridViewAnual.SelectedRowsCount = 1 Then RowVisor = GridViewAnual.GetDataRow(GridViewAnual.FocusedRowHandle)
            Dim RowSel As DataRow() = DataConceptos.Select(String.Format("Clave = '{0}'", RowVisor("Clave")))
            If RowSel.Length > 0 Then Me.BarButtonItemDetalle.Enabled = True

        Catch ex As Exception

        End Try
    End Sub
End Class
