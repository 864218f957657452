' A Windows Forms ribbon screen that lists the current user's companies and their import years,
' then loads a tax report for the chosen company and year off the UI thread. The business combo's
' selection change fills the year combo, and the Verificar button hands a worker thread to
' CallBack. CallBack raises GralCallBack with step names, and those steps drive the loading splash
' and the grid. The grid's DataTable is then used by the Excel export and by the dialog opened
' from BarButtonItem1.
Imports VeltaRix.CustomControls
Imports GarreVel
Imports LORVAVEX
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports System.Threading
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.WinForms.Common
Imports DevExpress.XtraEditors.Controls

Namespace Forms
Public Class xINC290010
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    Private ProfileUserBAL As BusinessLayer.CLS_ProfileUser_BAL
    Private ConfigBALL As BusinessLayer.CLS_NorberiaConfig_BAL
    Private AcumMensualBAL As BusinessLayer.CLS_AcumuladosMensualBAL
    Private EmpresaBall As BusinessLayer.CLS_DatosEmpresasBAL
    Private VisorNominaBLL As BusinessLayer.CLS_VISORSATNOMINA_BAL

    ''' <summary>
    ''' Runs the report worker and reports progress back through GralCallBack, which is wired once
    ''' in the Load handler.
    ''' </summary>
    Private CallBack As PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    Private Splash As PROCNASA.Controls.CTRL_LoadingSplash

    Private DataTa As DataTable
    Private TempGridCheckMarksSelection As GridCheckBoxRowSelector
    Private dtTRABAJADORES As DataTable
    Private m_BusinessActive As String = String.Empty

    Private TotalNum As Boolean = True
    Private TotalMes As Boolean = True


    ''' <summary>
    ''' Fills the business combo with "key - name" items; the key part is what later handlers parse
    ''' back out.
    ''' </summary>
    Private Sub LoadEmpresas()
        Dim dtEmpre As DataTable

        Try
            dtEmpre = ProfileUserBAL.GetBusiness(gUsuario.Login)

            If dtEmpre.Rows.Count > 0 Then
                For Each item As DataRow In dtEmpre.Rows
                    ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", item("cve153").ToString.Trim, item("txt204")))
                Next
                ' Setting the index raises SelectedIndexChanged, so the year combo is filled
                ' before Load continues.
                ComboBoxEditBusiness.SelectedIndex = 0
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub GetData()
        Try
            Dim mensaje As String = String.Empty
            Dim sEstatus As String = String.Empty
            Dim nMes As String = String.Empty

            ' Throws InvalidCastException when the year text is not numeric, such as the
            ' placeholder added when a company has no import years; the Catch below shows it.
            Dim nAnio As Integer = CType(ComboBoxEditYear.Text, Integer)

            ' Takes the text before the first hyphen as the company key, so "ABC - Name" gives
            ' "ABC".
            Dim strCompany As String = ComboBoxEditBusiness.Text.Split("-")(0).Trim()
            Dim pEmpresa = EmpresaBall.GetEntity(strCompany)

            Dim pReciboNBAL As New GarreVel.BusinessLayer.CLS_ReporteNominaBAL

            Dim bCalga As Boolean = CheckEditWithTRab.Checked

            ' The year and the checkbox value are captured here on the UI thread, so the lambda
            ' reads no controls while it runs.
            Dim WorkerTask As New Thread(Sub() pReciboNBAL.GetImpuestos(CallBack, pEmpresa.RFC, nAnio, bCalga))
            CallBack.RunMethod(WorkerTask)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' EmpresaBall must exist before LoadEmpresas, because selecting the first business runs a
    ''' handler that calls EmpresaBall.GetEntity.
    ''' </summary>
    Private Sub xINC220010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            ProfileUserBAL = New BusinessLayer.CLS_ProfileUser_BAL()
            EmpresaBall = New BusinessLayer.CLS_DatosEmpresasBAL

            CallBack = New PROCNASA.BackgroundTask.CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New PROCNASA.Controls.CTRL_LoadingSplash(Me, CType(0, PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType), DevExpress.Utils.HorzAlignment.Default)

            LoadEmpresas()

            ' Applied after LoadEmpresas, so it replaces the year the business handler selected.
            ComboBoxEditYear.Text = CStr(Now.Year)
            FormNameBarStaticItem.Caption = Me.Name

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BarButtonItemVerificar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemVerificar.ItemClick
        Try
            GetData()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub CallBack_GralCallBack(sender As Object, e As PROCNASA.BackgroundTask.CLS_BackgroundResponse)
        Try
            ' INIT clears the grid and shows the splash, MESSAGER updates the splash text,
            ' LOADDATA binds the result, and FINISHED re-enables events; any other step value is
            ' ignored.
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.Hide()
                Case "MESSAGER"
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "INIT"
                    bEnableEvents = False
                    GridControl1.DataSource = Nothing
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "LOADDATA"
                    Splash.Hide()
                    ' BoolValue picks the view: True binds through GridViewAcum and False through
                    ' GridViewGroup. The view is set before the DataSource, and the same view is
                    ' then best-fitted.
                    If e.Response.BoolValue Then

                        GridControl1.MainView = GridViewAcum
                    Else
                        GridControl1.MainView = GridViewGroup
                    End If
                    GridControl1.DataSource = e.Response.TableValue
                    If e.Response.BoolValue Then
                        GridViewAcum.BestFitColumns()
                    Else
                        GridViewGroup.BestFitColumns()
                    End If

                Case "FINISHED"
                    bEnableEvents = True
                    Splash.Hide()
            End Select
        Catch ex As Exception
            ' Rethrows with the handler name prefixed, so the failing step shows up in the
            ' caller's error text.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub

    Private Sub BarButtonItemExportar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExportar.ItemClick
        ' Exports whatever the grid currently shows, with the active view's layout.
        CLS_Excel.ExportAndOpenExcelFile(GridControl1)

    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick

        Try
            Dim bEspirit As New BusinessLayer.MigrateEspirit_BAL
            ' DataSource is Nothing until a LOADDATA step has bound a table, so the dialog may
            ' receive Nothing.
            Dim dtAcum As DataTable = CType(GridControl1.DataSource, DataTable)
            ' Using disposes the dialog once ShowDialog returns.
            Using frm As New xINC140010
                With frm
                    .DataAcum = dtAcum
                    .ShowDialog()
                End With
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedIndexChanged
        Try
            Dim strYear As String = String.Empty

            ' Uses the same key parsing as GetData, so both handlers resolve the same company for
            ' a given combo item.
            Dim strCompany As String = ComboBoxEditBusiness.Text.Split("-")(0).Trim()
            Dim pEmpresa = EmpresaBall.GetEntity(strCompany)


            Dim PDatosEmpresasBAL As New BusinessLayer.CLS_ReciboNomina_BAL
            Dim dtYer As DataTable = PDatosEmpresasBAL.GetYearImport(pEmpresa.RFC)

            ' Clearing first keeps years from an earlier company out of the list.
            ComboBoxEditYear.Properties.Items.Clear()
            If dtYer.Rows.Count > 0 Then
                For Each items As DataRow In dtYer.Rows
                    ComboBoxEditYear.Properties.Items.Add(items("Anio"))
                Next

            Else
                ' The placeholder keeps the list non-empty so the SelectedIndex of 0 below stays
                ' valid.
                ComboBoxEditYear.Properties.Items.Add("No existe año de importación")
            End If
            ComboBoxEditYear.SelectedIndex = 0

        Catch ex As Exception
            MessageBox.Show(String.Format("ComboBoxEditBusiness_SelectedValueChanged:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
