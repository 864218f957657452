' Windows form that lets the user pick a company and a year, then starts a background load of
' payroll detail for that company's RFC. On load it creates the business-layer objects and the
' background callback, then fills the company list from the user's profile. Choosing a company
' rebuilds the year list from the years imported for its RFC. The button runs the load on a new
' thread through the shared callback, and progress steps come back to CallBack_GralCallBack, which
' drives the loading splash.
Imports System.Data.SqlClient
Imports System.Threading
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.Exports

Namespace Forms
Public Class xINC190010

    Private ProfileUserBAL As CLS_ProfileUser_BAL
    Private EmpresaBall As CLS_DatosEmpresasBAL
    Private ConceptosVSBAL As CLS_VISORSATNOMINA_BAL
    Private CallBack As CLS_BackgroundCallBack
    Private Splash As CTRL_LoadingSplash
    Private Empresa As CLS_DatosEmpresasInfo
    ''' <summary>
    ''' Each entry reads "code - name", for example "12 - X". The handlers recover "12" by splitting
    ''' on "-" and trimming. Selecting index 0 raises SelectedIndexChanged, which fills the year
    ''' list.
    ''' </summary>
    Private Sub LoadEmpresas()
        Try
            Dim dt As DataTable = Me.ProfileUserBAL.GetBusiness(gUsuario.Login)
            Dim r As DataRow
            If dt.Rows.Count > 0 Then
                For Each r In dt.Rows
                    ComboBoxEditBusiness.Properties.Items.Add($"{r("cve153")} - {r("txt204")}")


                Next

                ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show($"{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub xINC190010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.CallBack = New CLS_BackgroundCallBack
            AddHandler Me.CallBack.GralCallBack, AddressOf Me.CallBack_GralCallBack
            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Default, DevExpress.Utils.HorzAlignment.Default)
            Me.ProfileUserBAL = New CLS_ProfileUser_BAL
            Me.EmpresaBall = New CLS_DatosEmpresasBAL
            Me.ConceptosVSBAL = New CLS_VISORSATNOMINA_BAL
            ' This default year only remains if the user has no company. Otherwise, the rebuilt
            ' year list replaces it.
            ComboBoxEditYear.EditValue = Now.Year - 1
            LoadEmpresas()
            Me.FormNameBarStaticItem.Caption = Me.Name
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Try


            Dim RFC As String = String.Empty
            Dim Business As String = String.Empty
            Dim Desc As String = String.Empty
            Dim Year As String = ComboBoxEditYear.Text
            ' The company key is the text before the first hyphen, so a key that contains "-"
            ' would be cut short.
            Dim NumEmp As String = ComboBoxEditBusiness.Text.Split("-")(0).Trim

            Dim ConceptosVSBAL As CLS_VISORSATNOMINA_BAL = New CLS_VISORSATNOMINA_BAL
            ' Sharing the form's callback routes this instance's progress events to
            ' CallBack_GralCallBack.
            ConceptosVSBAL.CallBack = Me.CallBack
            Dim Empresa As CLS_DatosEmpresasInfo = Me.EmpresaBall.GetEntity(NumEmp)
            ' When no import year exists, the selected text is the placeholder message, so CInt
            ' throws and the catch shows the error.
            Dim YearNum As Integer = CInt(Year)
            ' The RFC and year are captured into the lambda before the thread starts.
            CallBack.RunMethod(New Thread(Sub() ConceptosVSBAL.LoadDetalleVisorNomina(Empresa.RFC, YearNum)))
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' INIT shows the splash with the response messages. ERROR and FIN show a message box, then
    ''' hide the splash. Other step names do nothing, and any exception is rethrown with the method
    ''' name prefixed.
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Dim Response As CLS_BackgroundResponse = e
        Try
            Select Case Response.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show($"{Response.Response.MssgError}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Splash.Hide()
                Case "INIT"
                    Splash.Show(Response.Response.MssgGral, Response.Response.MssgDet)
                Case "FIN"
                    MessageBox.Show("Información terminada", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Splash.Hide()
            End Select
        Catch ex As Exception
            Throw New Exception($"CallBack_GralCallBack:{ex.Message}")
        End Try
    End Sub
    Private Sub ComboBoxEditBusiness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedIndexChanged
        Try
            Dim RFC As String = String.Empty
            Dim NumEmp As String = ComboBoxEditBusiness.Text.Split("-")(0).Trim
            Empresa = Me.EmpresaBall.GetEntity(NumEmp)
            Dim dtAnio As DataTable = New CLS_ReciboNomina_BAL().GetYearImport(Empresa.RFC)
            ComboBoxEditYear.Properties.Items.Clear()
            ' The placeholder entry keeps the list non-empty, so selecting index 0 cannot fail on
            ' an empty list.
            If dtAnio.Rows.Count > 0 Then
                For Each dr As DataRow In dtAnio.Rows
                    ComboBoxEditYear.Properties.Items.Add(dr("Anio"))
                Next
            Else
                ComboBoxEditYear.Properties.Items.Add("No existe año de importación")
            End If

            ComboBoxEditYear.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show($"ComboBoxEditBusiness_SelectedValueChanged:{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
End Class
End Namespace
