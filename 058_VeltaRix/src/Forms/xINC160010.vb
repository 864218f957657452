' Shows a worker's accumulated figures, looked up by business, year and source, in a grid that can
' be exported to Excel. On load the form creates its business-layer objects, fills the business
' list for the logged-in user, then that business's workers and process years. Choosing a worker
' through the lookup dialog, or pressing Enter or Tab in the number box, fills the worker's
' details through LoadTrab and then the grid through LoadAcum. The worker table TrabTd is shared
' state: LoadAcum needs a non-empty TrabTd from an earlier LoadTrab, and takes the company key
' from it. Changing the business, source or period radio group refreshes the dependent data.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA

Imports GarreVel.BusinessLayer


Namespace Forms
Public Class xINC160010
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm


    ''' <summary>
    ''' Read only in LoadType, so a caller must set Type before the form loads for it to take
    ''' effect; the default "I" preselects the first source item.
    ''' </summary>
    Private m_Type As String = "I"

    Public Property Type As String
        Get
            Return m_Type
        End Get
        Set(value As String)
            m_Type = value
        End Set
    End Property

    ''' <summary>
    ''' These four objects are created at the start of the Load handler. The combo change handlers
    ''' that fire during loading use them, so they must exist before any list is filled.
    ''' </summary>
    Dim ProfileUserBAL As GarreVel.BusinessLayer.CLS_ProfileUser_BAL
    Dim AcumuladosMesBAL As GarreVel.BusinessLayer.CLS_AcumuladosMensualBAL

    Dim AcumAnualBAL As GarreVel.BusinessLayer.CLS_AcumuladosAnualBAL
    Dim AcumBimBAL As GarreVel.BusinessLayer.CLS_AcomuladosBimestralBAL

    ''' <summary>
    ''' Business Active
    ''' </summary>
    ''' <remarks></remarks>
    Private m_BusinessActive As String = String.Empty

    ''' <summary>
    ''' Trabajadores DataTable
    ''' </summary>
    ''' <remarks></remarks>
    Private dtTRABAJADORES As DataTable = Nothing

    ''' <summary>
    ''' Load Businnes
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadBusiness()
        Dim dtBusiness As DataTable

        Try
            dtBusiness = ProfileUserBAL.GetBusiness(gUsuario.Login)
            If dtBusiness.Rows.Count > 0 Then
                For Each drBusiness As DataRow In dtBusiness.Rows
                    ' Each item reads "cve153 - txt204". ChangeBusiness later takes back the part
                    ' before the first hyphen as the business key.
                    ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", drBusiness.Item("cve153"), drBusiness.Item("txt204")))
                Next
                ' Setting the index raises ComboBoxEditBusiness_SelectedIndexChanged, which clears
                ' the inputs and loads the workers and years for the first business. If the query
                ' returns no rows, nothing is selected.
                ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("LoadBusiness:{0}", ex.Message), "Información", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Load Type Inofrmation
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadType()
        Try
            ' Only "I" preselects the first source item ("NORBERIA"). Any other value leaves the
            ' source combo empty. The change event this raises reaches LoadAcum, which returns at
            ' once because TrabTd is still Nothing.
            If m_Type.Equals("I") Then
                ComboBoxEditType.SelectedIndex = 0
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Change Business
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ChangeBusiness()
        Dim m_Business As String = String.Empty
        ' For an item "12 - North", the key is "12". A key that itself contains a hyphen would be
        ' cut at that hyphen.
        m_Business = ComboBoxEditBusiness.Text.Split("-"c)(0).Trim()

        m_BusinessActive = m_Business
        ' The worker table is refreshed for every business change and is the source for the lookup
        ' dialog in WorkersHelp.
        dtTRABAJADORES = ProfileUserBAL.GetTrabjadoresByBusinesAndUser(gUsuario.Login, m_BusinessActive)
    End Sub

    ''' <summary>
    ''' LoadYear
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadYear()
        Dim dt As DataTable
        Try
            ' The years come from the data layer in the order it returns them, and the first one
            ' is selected.
            dt = AcumuladosMesBAL.GetAniosProcesos(m_BusinessActive.Trim())
            ' The list and selection are cleared before the new business's years are added.
            ComboBoxEditYear.Properties.Items.Clear()
            ComboBoxEditYear.EditValue = Nothing
            If dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    ComboBoxEditYear.Properties.Items.Add(dr.Item("anio"))
                Next
                ComboBoxEditYear.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Workers Help
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub WorkersHelp()
        Dim dr As DataRow
        Try
            ' The dialog lists dtTRABAJADORES by Nombre and cve107. When it returns no row, the
            ' number box keeps its current text.
            dr = ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "Nombre_C", "Nombre", "cve107", "Clave", "", "", "", "")
            If IsNothing(dr) = False Then
                TextEdit1NumEmpleado.Text = Trim(CStr(dr("cve107")))
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Sub xINC160010_Load(sender As Object, e As EventArgs) Handles Me.Load
        FormNameBarStaticItem.Caption = Me.Name

        Try
            ProfileUserBAL = New CLS_ProfileUser_BAL
            AcumuladosMesBAL = New CLS_AcumuladosMensualBAL
            AcumAnualBAL = New CLS_AcumuladosAnualBAL
            AcumBimBAL = New CLS_AcomuladosBimestralBAL

            ' LoadBusiness already triggers the business change handler. The explicit
            ' ChangeBusiness and LoadYear calls repeat that work and also cover the case where the
            ' list is empty.
            LoadBusiness()
            ChangeBusiness()
            LoadType()
            LoadYear()
        Catch ex As Exception
            MessageBox.Show(String.Format("Load:{0}", ex.Message), "Informción", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Carga Trabajaores
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TextEdit1NumEmpleado_DoubleClick(sender As Object, e As EventArgs) Handles TextEdit1NumEmpleado.DoubleClick
        ' After the lookup, the worker and grid are reloaded whenever the box holds text, even if
        ' the dialog was closed without a choice.
        WorkersHelp()
        If String.IsNullOrWhiteSpace(TextEdit1NumEmpleado.Text) = False Then
            LoadTrab()
            LoadAcum()
        End If

    End Sub

    Public Sub ClearInput()
        TextEdit1NumEmpleado.Text = String.Empty
        TextEditCompani.Text = String.Empty
        TextEditDateInit.Text = String.Empty
        TextEditDateReset.Text = String.Empty
        TextEditSucursal.Text = String.Empty
        TextEditJob.Text = String.Empty
        TextEditName.Text = String.Empty
        TextEditDepartament.Text = String.Empty
        ' Clearing the data source empties the grid but leaves its current view in place.
        GridControlAcumData.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Datos del Trabajaodr
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadTrab()
        Dim TrabBal As GarreVel.BusinessLayer.CLS_ABCTrabajadoresBAL
        Try
            TrabBal = New CLS_ABCTrabajadoresBAL
            ' TrabTd is replaced on every call, so an unknown number leaves an empty table rather
            ' than Nothing. That empty table makes LoadAcum return early.
            TrabTd = TrabBal.GetTrabDataBasic(TextEdit1NumEmpleado.Text.ToString.Trim)
            If TrabTd.Rows.Count > 0 Then
                TextEditName.Text = String.Format("{0} {1} {2}", TrabTd.Rows(0).Item("txt93"), TrabTd.Rows(0).Item("txt91"), TrabTd.Rows(0).Item("txt92"))
                ' Empty or whitespace dates give an empty box. Any other value is converted to a
                ' date and shown as yyyy-MM-dd.
                TextEditDateInit.Text = If(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("fha569").ToString), String.Empty, Convert.ToDateTime(TrabTd.Rows(0).Item("fha569")).ToString("yyyy-MM-dd"))
                TextEditDateReset.Text = If(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("fha90").ToString), String.Empty, Convert.ToDateTime(TrabTd.Rows(0).Item("fha90")).ToString("yyyy-MM-dd"))

                ' Each of these four boxes shows "key - text" with blanks for missing parts. For
                ' example, an empty cve340 with txt204 "Alfa" shows " - Alfa", and both empty
                ' shows " - ".
                TextEditCompani.Text = String.Format("{0} - {1}", IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("cve340").ToString), String.Empty, TrabTd.Rows(0).Item("cve340").ToString), IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("txt204").ToString), String.Empty, TrabTd.Rows(0).Item("txt204").ToString))
                TextEditSucursal.Text = String.Format("{0} - {1}", IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("cve111").ToString), String.Empty, TrabTd.Rows(0).Item("cve111").ToString), IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("txt576").ToString), String.Empty, TrabTd.Rows(0).Item("txt576").ToString))
                TextEditDepartament.Text = String.Format("{0} - {1}", IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("cve109").ToString), String.Empty, TrabTd.Rows(0).Item("cve109").ToString), IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("txt2").ToString), String.Empty, TrabTd.Rows(0).Item("txt2").ToString))
                TextEditJob.Text = String.Format("{0} - {1}", IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("cve110").ToString), String.Empty, TrabTd.Rows(0).Item("cve110").ToString), IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("txt6").ToString), String.Empty, TrabTd.Rows(0).Item("txt6").ToString))
            Else
                ' The number box is cleared too, so a wrong number is wiped along with the details
                ' and the grid.
                ClearInput()
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub TextEdit1NumEmpleado_TabIndexChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub TextEdit1NumEmpleado_Leave(sender As Object, e As EventArgs)
        LoadTrab()
    End Sub

    Private Sub TextEdit1NumEmpleado_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        LoadTrab()
    End Sub

    ''' <summary>
    ''' Load Acum
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadAcum()

        Try
            ' A worker must have been loaded successfully by LoadTrab before any figures are
            ' fetched.
            If TrabTd Is Nothing OrElse TrabTd.Rows.Count = 0 Then
                Exit Sub
            End If

            ' Indexes 0, 1 and 2 choose the annual, bimonthly or monthly view and the matching
            ' business object. Any other index leaves the grid unchanged.
            Select Case RadioGroupType.SelectedIndex
                Case 0 ' Anual
                    GridControlAcumData.MainView = GridViewAnual
                    ' The company key comes from the loaded worker's cve340, not from the business
                    ' combo. CInt needs a numeric year in ComboBoxEditYear; an empty year raises
                    ' an exception that is thrown on to the caller.
                    GridControlAcumData.DataSource = AcumAnualBAL.GetAcum(TextEdit1NumEmpleado.Text, CStr(TrabTd.Rows(0).Item("cve340")), CInt(ComboBoxEditYear.Text), ComboBoxEditType.Text)

                Case 1 ' Bimestral
                    GridControlAcumData.MainView = GridViewBimestral
                    GridControlAcumData.DataSource = AcumBimBAL.GetAcum(TextEdit1NumEmpleado.Text, CStr(TrabTd.Rows(0).Item("cve340")), CInt(ComboBoxEditYear.Text), ComboBoxEditType.Text)

                Case 2 ' Mensual
                    GridControlAcumData.MainView = GridViewMesual
                    GridControlAcumData.DataSource = AcumuladosMesBAL.GetAcum(TextEdit1NumEmpleado.Text, CStr(TrabTd.Rows(0).Item("cve340")), CInt(ComboBoxEditYear.Text), ComboBoxEditType.Text)

            End Select
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Change Tipo Consulta
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RadioGroupType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioGroupType.SelectedIndexChanged
        ' The worker is reloaded first so that TrabTd matches the number box before the new period
        ' is queried.
        If String.IsNullOrWhiteSpace(TextEdit1NumEmpleado.Text) = False Then
            LoadTrab()
            LoadAcum()
        End If
    End Sub

    ''' <summary>
    ''' Type Information
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ComboBoxEditType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditType.SelectedIndexChanged
        ' The worker is reloaded from the number box when present. LoadAcum's TrabTd guard
        ' covers a missing employee.
        If String.IsNullOrWhiteSpace(ComboBoxEditYear.Text) = False AndAlso String.IsNullOrWhiteSpace(ComboBoxEditBusiness.Text) = False Then
            If String.IsNullOrWhiteSpace(TextEdit1NumEmpleado.Text) = False Then
                LoadTrab()
            End If
            LoadAcum()
        End If
    End Sub

    Private Sub BarButtonItemExcel_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExcel.ItemClick
        ' Exports whatever the grid is currently showing, in its active view.
        CLS_Excel.ExportAndOpenExcelFile(GridControlAcumData)
    End Sub

    Private Sub BarButtonItemLimpiar_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemLimpiar.ItemClick
        ClearInput()
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedIndexChanged
        ' Inputs are cleared first so that the details and figures of the previous business's
        ' worker are not left on screen.
        ClearInput()
        ChangeBusiness()
        LoadYear()
    End Sub

    ''' <summary>
    ''' Holds the result of the last LoadTrab and is read by LoadAcum for its guard and its company
    ''' key.
    ''' </summary>
    Private TrabTd As DataTable = Nothing

    Private Sub TextEdit1NumEmpleado_Enter(sender As Object, e As EventArgs) Handles TextEdit1NumEmpleado.Enter

    End Sub

    Private Sub TextEdit1NumEmpleado_KeyDown_1(sender As Object, e As KeyEventArgs) Handles TextEdit1NumEmpleado.KeyDown
        ' KeyData includes modifier keys, so only a plain Enter or Tab matches; Shift+Tab does not
        ' trigger a load.
        If e.KeyData = Keys.Enter OrElse e.KeyData = Keys.Tab Then
            LoadTrab()
            ' LoadTrab has already run, so an empty number box may have cleared the form; figures
            ' are fetched only when a year, a business and a number are all present.
            If String.IsNullOrWhiteSpace(ComboBoxEditYear.Text) = False AndAlso
                String.IsNullOrWhiteSpace(ComboBoxEditBusiness.Text) = False Then
                If String.IsNullOrWhiteSpace(TextEdit1NumEmpleado.Text) = False Then
                    LoadAcum()
                End If
            End If
        End If
    End Sub


End Class
End Namespace
