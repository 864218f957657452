' Shows monthly payroll totals for a chosen company and year, loads them on a background thread
' into a grid, exports the grid to Excel and opens a detail dialog for one selected month. Load
' creates the business objects, attaches the callback handler and fills the company list. Picking
' a company fills the year list. Verificar starts the query, whose progress comes back as INIT,
' LOADDATA, FINISHED or ERROR steps. Each query stores its company and year in fields, and the
' detail button reads those fields.
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports GarreVel.BusinessLayer
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA

Namespace Forms
Public Class xINC220010
#Region "Variables"
    Private ProfileUserBAL As CLS_ProfileUser_BAL
    Private EmpresaBall As CLS_DatosEmpresasBAL
    Private VisorNominaBLL As CLS_VISORSATNOMINA_BAL
    Private CallBack As BackgroundTask.CLS_BackgroundCallBack
    Private Splash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Private DataTa As DataTable
    ''' <summary>
    ''' Only GetData assigns this field; the company handler declares a local of the same name, so
    ''' changing the company leaves it unchanged until the next query.
    ''' </summary>
    Private Empresa As CLS_DatosEmpresasInfo
    ''' <summary>
    ''' Year text of the last query, passed to the detail form as Proceso.
    ''' </summary>
    Private YearQuery As String
#End Region

#Region "Methods"

    Private Sub LoadEmpresas()
        Try
            Dim dataT As DataTable = ProfileUserBAL.GetBusiness([GLOBAL].gUsuario.Login)
            If dataT.Rows.Count > 0 Then
                For Each row As DataRow In dataT.Rows
                    ' Items read "key - name"; other handlers take the text before the first
                    ' hyphen as the key, e.g. "A12 - Alfa" gives "A12".
                    ComboBoxEditBusiness.Properties.Items.Add($"{row("cve153")} - {row("txt204")}")
                Next

                ' Setting the index raises SelectedIndexChanged, which fills the year list; with
                ' no companies both lists stay empty.
                ComboBoxEditBusiness.SelectedIndex = 0
            End If

        Catch ex As Exception
            MessageBox.Show($"{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub GetData()
        Try
            Dim StartDate As String = String.Empty
            Dim EndDate As String = String.Empty
            Dim YearText As String = String.Empty
            Dim year As Integer

            ' Implicit conversion of the combo text; the placeholder entry for a company without
            ' years cannot convert, so the exception goes to the message box and no query starts.
            year = ComboBoxEditYear.Text

            Dim KeyBusiness = ComboBoxEditBusiness.Text.Split("-")(0).Trim()
            Empresa = EmpresaBall.GetEntity(KeyBusiness)
            YearQuery = ComboBoxEditYear.Text

            Dim VisorNominaBLL = New CLS_VISORSATNOMINA_BAL

            ' The query runs on a new thread and returns nothing here; its results arrive through
            ' the CallBack's GralCallBack event.
            CallBack.RunMethod(New Threading.Thread(Sub() VisorNominaBLL.GetTotalNominaMesual(CallBack, Empresa.RFC, year)))

        Catch ex As Exception
            MessageBox.Show($"{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Events"
    Private Sub xINC220010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ProfileUserBAL = New CLS_ProfileUser_BAL
            EmpresaBall = New CLS_DatosEmpresasBAL
            VisorNominaBLL = New CLS_VISORSATNOMINA_BAL

            CallBack = New BackgroundTask.CLS_BackgroundCallBack
            ' Attached once at load, before any query can run, so every step of every query
            ' reaches CallBack_GralCallBack.
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.LorvavexLoading, HorzAlignment.Default)

            LoadEmpresas()
            FormNameBarStaticItem.Caption = Name
        Catch ex As Exception
            MessageBox.Show($"{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BarButtonItemVerificar_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemVerificar.ItemClick
        Try
            GetData()

        Catch ex As Exception
            MessageBox.Show($"{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub CallBack_GralCallBack(sender As Object, e As BackgroundTask.CLS_BackgroundResponse)
        Try
            ' INIT clears the grid and shows the splash, LOADDATA binds the result object,
            ' FINISHED re-enables events; ERROR shows the message and hides the splash.
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show($"{e.Response.MssgError}")
                    Splash.Hide()
                    Exit Sub
                Case "INIT"
                    bEnableEvents = False
                    GridControl1.DataSource = Nothing
                    Splash.Show("Procesando", "Consultado Datos...")
                Case "LOADDATA"
                    Splash.Hide()
                    GridControl1.DataSource = e.Response.Obj
                Case "FINISHED"
                    bEnableEvents = True
                    Splash.Hide()
                Case Else

            End Select

        Catch ex As Exception
            ' Rethrown with the method name as prefix, so the caller sees where it failed.
            Throw New Exception($"CallBack_GralCallBack:{ex.Message}")
        End Try
    End Sub

    Private Sub BarButtonItemExportar_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemExportar.ItemClick
        Common.Classes.CLS_Excel.ExportAndOpenExcelFile(GridControl1)
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Try
            ' The dialog opens only when exactly one row is selected; any other count does
            ' nothing.
            If (GridView1.SelectedRowsCount = 1) Then
                Dim selectedRows() As Integer = GridView1.GetSelectedRows()
                Dim VisorNominaDal As New CLS_VisorSatNomina_DAL

                ' The row's Mes value becomes Clave, while RFC and Proceso come from the last
                ' query rather than from the current combo choices.
                Dim row As DataRow = GridView1.GetDataRow(selectedRows(0))


                ' Empresa is the company last looked up by a query.
                Dim frm As New xINC240010 With {.RFC = Empresa.RFC, .Proceso = YearQuery, .Clave = row("Mes")}
                frm.ShowDialog()

            End If
        Catch ex As Exception
            MessageBox.Show($"{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedValueChanged

    End Sub
    Private Sub ComboBoxEditBusiness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedIndexChanged
        Try
            Dim Id153 = String.Empty

            Dim KeyBusiness = ComboBoxEditBusiness.Text.Split("-")(0).Trim()
            Dim Empresa = EmpresaBall.GetEntity(KeyBusiness)


            Dim cfdidal = New CLS_ReciboNomina_BAL()
            ' Years that have imported payroll data for this company's RFC.
            Dim DataTa As DataTable = cfdidal.GetYearImport(Empresa.RFC)


            ComboBoxEditYear.Properties.Items.Clear()
            If DataTa.Rows.Count > 0 Then
                For Each row As DataRow In DataTa.Rows
                    ComboBoxEditYear.Properties.Items.Add(row("Anio"))
                Next
            Else
                ' The placeholder keeps index 0 valid, so the next line never selects an empty
                ' list.
                ComboBoxEditYear.Properties.Items.Add("No existe año de importación")
            End If

            ComboBoxEditYear.SelectedIndex = 0

        Catch ex As Exception
            MessageBox.Show($"ComboBoxEditBusiness_SelectedValueChanged:{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region
End Class
End Namespace
