' A payroll import screen: the user picks a business and an import year, a payroll catalog for
' that business's RFC and year is loaded on a background thread, and the grid can be exported to
' Excel. Load creates the business objects, wires the background callback and splash, then fills
' the business list. Selecting a business refills the year list, and the verify button starts the
' load. Progress returns through CallBack_GralCallBack, which clears and fills the grid. The
' shared bEnableEvents flag is cleared during a load and while exporting, so the export handlers
' exit early while it is false.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls

Namespace Forms


Public Class xINC250010
    Private ProfileUserBAL As CLS_ProfileUser_BAL
    Private EmpresaBall As CLS_DatosEmpresasBAL
    Private ReporteNominaBall As CLS_ReporteNominaBAL

    Private CallBack As CLS_BackgroundCallBack
    Private Splash As CTRL_LoadingSplash

    Private DataTa As DataTable
    ''' <summary>
    ''' Dispatches background progress by StepCustom: INIT clears the grid and shows the splash,
    ''' LOADDATA binds the result, and FINISHED restores the flag. ERROR only shows the message and
    ''' hides the splash, so the flag stays false and exports do nothing until a later run reaches
    ''' FINISHED. Any exception is rethrown with this method's name as a prefix.
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show($"{e.Response.MssgError}")
                    Splash.Hide()
                Case "INIT"
                    'desactivamos los eventos de manipulación del grid
                    bEnableEvents = False

                    ' Unbinding first means rows from the previous business or year are not shown
                    ' while the new load runs.
                    GridControlNomina.DataSource = Nothing

                    'mostramos el splash
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)

                Case "LOADDATA"
                    Splash.Hide()
                    ' The response object is bound directly as the grid's data source.
                    GridControlNomina.DataSource = e.Response.Obj
                Case "FINISHED"
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    'activamos los eventos de manipulación del grid
                    bEnableEvents = True
                    Splash.Hide()
            End Select
        Catch ex As Exception
            Throw New Exception($"CallBack_GralCallBack:{ex.Message}")
        End Try
    End Sub

    Private Sub LoadBusiness()
        Dim dt As DataTable

        Try
            dt = ProfileUserBAL.GetBusiness(gUsuario.Login)
            ' SelectedIndex is set only when rows exist. Moving the selection from none to the
            ' first item raises SelectedValueChanged, which fills the year list.
            If dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    ' Items use the form "key - name" because other handlers recover the key by
                    ' splitting at the first hyphen, e.g. "0005 - Norte" gives "0005".
                    ComboBoxEditBusiness.Properties.Items.Add($"{dr("cve153")} - {dr("txt204")}")
                Next
                ComboBoxEditBusiness.SelectedIndex = 0
            End If

        Catch ex As Exception
            MessageBox.Show($"{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub GetData()
        Try


            Dim filter, yearFilter As String

            filter = String.Empty
            yearFilter = String.Empty
            Dim businessFilter As String = String.Empty

            Dim business As String


            ' If the year list holds only the placeholder text, CInt throws and the catch shows
            ' the message instead of starting a load.
            Dim year As Integer = CInt(ComboBoxEditProcessYear.Text())
            ' Only the text before the first hyphen is kept, so a key that itself contains a
            ' hyphen would be cut short.
            business = ComboBoxEditBusiness.Text.Split("-")(0).Trim
            Dim EntityEmpresa = EmpresaBall.GetEntity(business)

            Dim reciboNomina As New CLS_ReporteNominaBAL
            ' The catalog query runs on its own thread through RunMethod. Its results reach the
            ' form only through the GralCallBack handler, not through a return value.
            CallBack.RunMethod(New Threading.Thread(Sub() reciboNomina.GetImportCatalog(CallBack, EntityEmpresa.RFC, year)))

        Catch ex As Exception
            MessageBox.Show($"GetData:{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub xINC250010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            FormNameBarStaticItem.Caption = Name
            'instanciamos el objeto que tiene las funciones visuales y logicas
            ProfileUserBAL = New CLS_ProfileUser_BAL
            EmpresaBall = New CLS_DatosEmpresasBAL
            ReporteNominaBall = New CLS_ReporteNominaBAL


            CallBack = New CLS_BackgroundCallBack
            ' The handler must be attached before any load starts, or the background steps would
            ' never update the grid or splash.
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Sedna, HorzAlignment.Default)

            ' Called last so EmpresaBall already exists when setting the first business raises the
            ' year-loading handler.
            LoadBusiness()

        Catch ex As Exception
            MessageBox.Show($"xINC250010_Load:{ex.Message}")
        End Try
    End Sub

    Private Sub BarButtonItem2_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemVerify.ItemClick
        GetData()
    End Sub

    Private Sub BarButtonItemExportExcel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExportExcel.ItemClick
        Try

            ' Setting the flag during the export blocks a second export click until the Finally
            ' restores it.
            If Not bEnableEvents Then Exit Sub
            bEnableEvents = False
            Cursor = Cursors.WaitCursor

            If GridViewNomina.RowCount > 0 Then
                LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(GridControlNomina)
            Else
                MessageBox.Show("No hay registro para exportar", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            MessageBox.Show($"BarButtonItemExportExcel_ItemClick: {ex.Message}", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub BarButtonItemExportExcelDetail_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExportExcelDetail.ItemClick
        Try

            If Not bEnableEvents Then Exit Sub
            bEnableEvents = False
            Cursor = Cursors.WaitCursor

            If GridViewNomina.RowCount > 0 Then
                ' Passing the master and detail views lets the export include the detail rows as
                ' well as the main grid.
                LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(GridControlNomina, GridViewNomina, GridViewDetalleNomina)
            Else
                MessageBox.Show("No hay registro para exportar", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            MessageBox.Show($"BarButtonItemExportExcelDetail_ItemClick: {ex.Message}", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedValueChanged

        Try

            Dim entity As New CLS_DatosEmpresasInfo
            Dim filter As String = String.Empty
            Dim business As String = ComboBoxEditBusiness.Text.Split("-")(0).Trim
            entity = EmpresaBall.GetEntity(business)
            Dim dt = (New CLS_ReciboNomina_BAL).GetYearImport(entity.RFC)
            ' Cleared first so years from the previously selected business do not stay in the
            ' list.
            ComboBoxEditProcessYear.Properties.Items.Clear()

            If dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    ComboBoxEditProcessYear.Properties.Items.Add(dr("Anio"))
                Next
            Else
                ' A placeholder keeps index 0 valid when the business has no import years.
                ComboBoxEditProcessYear.Properties.Items.Add("No existe año de importación")
            End If

            ComboBoxEditProcessYear.SelectedIndex = 0

        Catch ex As Exception
            MessageBox.Show($"ComboBoxEditBusiness_SelectedValueChanged:{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
End Class
End Namespace
