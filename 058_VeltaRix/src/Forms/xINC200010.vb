' A ribbon form that lets the user pick a company and a year, loads the payroll viewer table for
' that company's RFC and year into a grid, and narrows it by a concept chosen in a third combo. On
' load it creates the business-layer objects, fills the company combo (whose change handler fills
' the year combo) and caches the concept table once. Consultar runs GetData, which stores the
' table in DataTa, rebuilds the concept combo and binds a view sorted by CLAVE. The Empresa field
' is set by the company combo and by GetData, and the detail button reads its RFC. A grid click
' enables the detail button only when the selected row's Clave appears in the cached concepts.
Imports LORVAVEX.PROCNASA
Imports DevExpress.XtraBars

Namespace Forms
Public Class xINC200010
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    Private ProfileUserBAL As GarreVel.BusinessLayer.CLS_ProfileUser_BAL
    Private EmpresaBall As GarreVel.BusinessLayer.CLS_DatosEmpresasBAL
    Private VisorNominaBLL As GarreVel.BusinessLayer.CLS_VISORSATNOMINA_BAL
    Private ConceptosVisorBLL As GarreVel.BusinessLayer.CLS_ConceptosVisor_BAL
    ''' <summary>
    ''' Last table loaded by GetData; Filter selects from it and rebuilds views over it.
    ''' </summary>
    Private DataTa As DataTable
    ''' <summary>
    ''' Loaded once in the Load handler; only the grid click handler reads it.
    ''' </summary>
    Private DataConceptos As DataTable
    Private Empresa As GarreVel.EntityObjects.CLS_DatosEmpresasInfo

    ''' <summary>
    ''' Each item reads "cve153 - txt204"; the handlers recover the key as the text before the first
    ''' hyphen, so "A01 - Name" gives "A01".
    ''' </summary>
    Private Sub LoadEmpresas()
        Dim Answer As DataTable
        Try
            Answer = ProfileUserBAL.GetBusiness(gUsuario.Login)
            If Answer.Rows.Count > 0 Then
                For Each dataRow In Answer.Rows
                    ComboBoxEditEmpresa.Properties.Items.Add(String.Format("{0} - {1}", dataRow("cve153"), dataRow("txt204")))
                Next
                ' Setting the index raises the company change handler, which fills the year combo.
                ComboBoxEditEmpresa.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' If the year combo holds the no-years placeholder, CInt throws and the message box reports
    ''' it.
    ''' </summary>
    Public Sub GetData()
        Dim Importar As String
        Dim Empresa_Sel As String
        Dim Ejercicio_Sel As String
        Try
            Importar = String.Empty
            Empresa_Sel = String.Empty
            Ejercicio_Sel = String.Empty
            Ejercicio_Sel = ComboBoxEditAnio.Text
            Empresa_Sel = ComboBoxEditEmpresa.Text.Split("-")(0).Trim()
            Dim VisorSatNominaDAL = New GarreVel.BusinessLayer.CLS_VISORSATNOMINA_BAL
            Empresa = EmpresaBall.GetEntity(Empresa_Sel)
            DataTa = VisorNominaBLL.GetData(Empresa.RFC, CInt(Ejercicio_Sel))
            ' DataTa is assigned first because setting the concept combo index in LoadTitle can
            ' raise Filter, which reads DataTa.
            LoadTitle(DataTa)
            Dim DataView As DataView = New DataView(DataTa)
            DataView.Sort = "CLAVE ASC"
            GridControl1.DataSource = DataView
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Public Function LoadTitle(ByVal Data As DataTable)
        Try
            ComboBoxEdit3.Properties.Items.Clear()
            ComboBoxEdit3.Properties.Items.Add("Todos")
            For Each dataRow In Data.Rows
                If DBNull.Value.Equals(dataRow("Dependencia")) Then
                    ComboBoxEdit3.Properties.Items.Add(dataRow("Concepto"))
                End If

            Next
            ComboBoxEdit3.SelectedIndex = 0
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Sub Filter()
        Dim DataR() As DataRow
        Dim Result() As DataRow
        Try
            ' For a chosen concept, the first row with that Concepto gives a Clave, and the rows
            ' whose Dependencia equals that Clave are shown. For example, with concept "X" keyed
            ' "10", every row with Dependencia '10' appears; if there are none, the "X" rows
            ' themselves are shown.
            If ComboBoxEdit3.SelectedIndex <> 0 Then
                ' Single quotes are doubled so the value stays one literal in the Select
                ' expression.
                DataR = DataTa.Select(String.Format("{0}='{1}'", "Concepto", ComboBoxEdit3.Text.Replace("'", "''")))
                Result = DataTa.Select(String.Format("{0}='{1}'", "Dependencia", DataR(0)("Clave").ToString.Replace("'", "''")))
                If Result.Length > 0 Then
                    GridControl1.DataSource = Result.CopyToDataTable()
                Else
                    GridControl1.DataSource = DataR.CopyToDataTable()
                End If
            Else
                GridControl1.DataSource = New DataView(DataTa, "", "CLAVE ASC", DataViewRowState.CurrentRows)
                GridViewAnual.BestFitColumns()
                GridViewMensual.BestFitColumns()
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The business objects must exist before LoadEmpresas, because its index change runs the
    ''' company handler, which uses EmpresaBall.
    ''' </summary>
    Private Sub xINC200010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Stays disabled until a grid click finds a matching concept.
            BarButtonItemDetalle.Enabled = False
            ProfileUserBAL = New GarreVel.BusinessLayer.CLS_ProfileUser_BAL
            EmpresaBall = New GarreVel.BusinessLayer.CLS_DatosEmpresasBAL
            VisorNominaBLL = New GarreVel.BusinessLayer.CLS_VISORSATNOMINA_BAL
            ConceptosVisorBLL = New GarreVel.BusinessLayer.CLS_ConceptosVisor_BAL
            LoadEmpresas()
            DataConceptos = ConceptosVisorBLL.GetConceptos()
            FormNameBarStaticItem.Caption = Me.Name
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BarButtonItemConsultar_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemConsultar.ItemClick
        GetData()
    End Sub

    Private Sub ComboBoxEdit3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEdit3.SelectedIndexChanged
        Filter()
    End Sub

    Private Sub RadioGroup1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioGroup1.SelectedIndexChanged
        ' Index 0 shows the annual view and any other index shows the monthly one; both share
        ' GridControl1's data source.
        If RadioGroup1.SelectedIndex = 0 Then
            GridControl1.MainView = GridViewAnual
            GridViewAnual.BestFitColumns()
        Else
            GridControl1.MainView = GridViewMensual
            GridViewMensual.BestFitColumns()
        End If
    End Sub

    Private Sub BarButtonItemExport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemExport.ItemClick
        GridViewAnual.BestFitColumns()
        GridViewMensual.BestFitColumns()
        ' Exports whatever view GridControl1 is currently showing.
        LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(GridControl1)
        GridViewAnual.BestFitColumns()
        GridViewMensual.BestFitColumns()
    End Sub

    Private Sub BarButtonItemDetalle_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemDetalle.ItemClick
        Dim frmxINC240010 As xINC240010
        Dim row As DataRow
        Dim VisorSatNominaBLL As GarreVel.DataLayer.CLS_VisorSatNomina_DAL

        Try
            row = Nothing
            ' Only the view currently shown in the grid is read, so a row left selected in the
            ' hidden view is ignored.
            If GridControl1.MainView Is GridViewMensual AndAlso GridViewMensual.SelectedRowsCount = 1 Then
                row = GridViewMensual.GetDataRow(GridViewMensual.FocusedRowHandle)
            End If
            If GridControl1.MainView Is GridViewAnual AndAlso GridViewAnual.SelectedRowsCount = 1 Then
                row = GridViewAnual.GetDataRow(GridViewAnual.FocusedRowHandle)
            End If
            VisorSatNominaBLL = New GarreVel.DataLayer.CLS_VisorSatNomina_DAL
            ' If no single row is selected in the visible view, row is Nothing and this line
            ' throws; the handler then reports the error in a message box. Empresa is the company
            ' from the last selection or query.
            frmxINC240010 = New xINC240010 With {.RFC = Empresa.RFC, .Proceso = ComboBoxEditAnio.Text, .Clave = CStr(row("Clave"))}
            frmxINC240010.ShowDialog()
            frmxINC240010.Dispose()
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ComboBoxEditEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditEmpresa.SelectedIndexChanged
        Dim Empresa_Sel As String
        Dim Year_Import As DataTable
        Try
            Empresa_Sel = String.Empty
            Empresa_Sel = ComboBoxEditEmpresa.Text.Split("-")(0).Trim()
            Dim ReciboNominaBLL = New GarreVel.BusinessLayer.CLS_ReciboNomina_BAL
            Empresa = EmpresaBall.GetEntity(Empresa_Sel)
            ' The years come from the receipt layer by RFC, not from the viewer data.
            Year_Import = ReciboNominaBLL.GetYearImport(Empresa.RFC)
            ComboBoxEditAnio.Properties.Items.Clear()
            If Year_Import.Rows.Count > 0 Then
                For Each dataRow In Year_Import.Rows
                    ComboBoxEditAnio.Properties.Items.Add(dataRow("Anio"))
                Next
            Else
                ' A placeholder keeps index 0 valid when no years exist.
                ComboBoxEditAnio.Properties.Items.Add("No existe año de importación")
            End If
            ComboBoxEditAnio.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show(String.Format("ComboBoxEditBusiness_SelectedValueChanged:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Both views are checked whatever is shown, and the annual view wins when each has one
    ''' selected row.
    ''' </summary>
    Private Sub GridControl1_MouseClick(sender As Object, e As MouseEventArgs) Handles GridControl1.MouseClick
        Dim row As DataRow
        Try
            BarButtonItemDetalle.Enabled = False
            row = Nothing
            If GridViewMensual.SelectedRowsCount = 1 Then
                row = GridViewMensual.GetDataRow(GridViewMensual.FocusedRowHandle)
            End If
            If GridViewAnual.SelectedRowsCount = 1 Then
                row = GridViewAnual.GetDataRow(GridViewAnual.FocusedRowHandle)
            End If
            ' An exception here, for example when no row is selected, is swallowed, so the detail
            ' button stays disabled.
            If (DataConceptos.Select(String.Format("Clave = '{0}'", row("Clave").ToString().Replace("'", "''"))).Length > 0) Then
                BarButtonItemDetalle.Enabled = True
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
