' A form where the user picks a company and a year, then starts a background load of detail
' records for that company's RFC and year. The Load handler creates the shared callback, splash
' and business objects before filling the company list. Choosing a company refills the year list,
' and the toolbar button hands the load to the callback on a new thread. Progress comes back
' through CallBack_GralCallBack as step codes that show or hide the splash.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports GarreVel
Imports LORVAVEX.MINETRA.WinForms
Imports GarreVel.BusinessLayer

Public Class xINC190010

#Region "Objetos Generales"
    Dim ProfileUserBAL As CLS_ProfileUser_BAL
    Dim EmpresaBall As CLS_DatosEmpresasBAL
    Dim ConceptosVSBAL As CLS_VISORSATNOMINA_BAL
    Private CallBack As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    Private Splash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Dim Empresa As GarreVel.EntityObjects.CLS_DatosEmpresasInfo
#End Region

#Region "Metodos"

    Private Sub LoadEmpresas()
        Dim TblEmpresas As DataTable

        Try
            ' Companies come from the logged-in user's profile. Each item is shown as "cve153 -
            ' txt204", and later handlers rebuild the key from that text.
            TblEmpresas = ProfileUserBAL.GetBusiness(LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login)
            If TblEmpresas.Rows.Count > 0 Then
                For Each rowEmp As DataRow In TblEmpresas.Rows
                    ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", rowEmp("cve153"), rowEmp("txt204")))
                Next
                ' Setting index 0 raises SelectedIndexChanged, which replaces the year list and
                ' its selection. This happens only when at least one company exists.
                ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message),
                            "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

    Private Sub xINC190010_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            ' The callback must exist before any button click, since its handler drives the splash
            ' and the button passes it to each new loader.
            CallBack = New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack()
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Tipo1, DevExpress.Utils.HorzAlignment.Default)
            ProfileUserBAL = New CLS_ProfileUser_BAL
            EmpresaBall = New CLS_DatosEmpresasBAL
            ConceptosVSBAL = New CLS_VISORSATNOMINA_BAL
            ' This default only lasts until LoadEmpresas selects a company, because that selection
            ' reloads the year list.
            ComboBoxEditYear.EditValue = Now.Year - 1
            LoadEmpresas()
            FormNameBarStaticItem.Caption = Me.Name

        Catch ex As Exception
            MessageBox.Show(ex.Message,
                            "Error",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Try
            Dim RFC As String = String.Empty
            Dim EMP As String = String.Empty
            Dim Concepto As String = String.Empty
            Dim Year As String = ComboBoxEditYear.Text

            ' Takes the text before the first hyphen, so "12 - NAME" gives "12". This only
            ' recovers the key if the key itself has no hyphen.
            EMP = ComboBoxEditBusiness.Text.Split("-"c)(0).Trim
            ' A fresh loader per click shares the form's callback, so its progress reaches
            ' CallBack_GralCallBack.
            Dim P = New CLS_VISORSATNOMINA_BAL()
            P.CallBack = CallBack
            Dim EntEmp As EntityObjects.CLS_DatosEmpresasInfo = EmpresaBall.GetEntity(EMP)
            ' When the year list only holds the placeholder text, CInt throws and the Catch shows
            ' the message instead of starting a load.
            Dim YearNum As Integer = CInt(Year)
            ' The lambda captures the RFC and year now, so later combo changes do not affect a
            ' running load.
            CallBack.RunMethod(New System.Threading.Thread(Sub()
                                                               P.LoadDetalleVisorNomina(EntEmp.RFC, YearNum)
                                                           End Sub))
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub CallBack_GralCallBack(sender As Object, e As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponse)
        Try
            ' Step codes other than ERROR, INIT and FIN are ignored. ERROR and FIN both close the
            ' splash that INIT opened.
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError),
                                    "Error",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Error)
                    Splash.Hide()
                Case "INIT"
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "FIN"
                    MessageBox.Show("Información terminada",
                                    "Información",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information)
                    Splash.Hide()
            End Select
        Catch ex As Exception
            ' Rethrows with the handler name prefixed, so the failure surfaces to whoever raised
            ' the callback.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedIndexChanged
        Dim tblYear As DataTable
        Dim ReciboBal As GarreVel.BusinessLayer.CLS_ReciboNomina_BAL
        Try
            Dim RFC As String = String.Empty
            Dim EMP As String = String.Empty

            EMP = ComboBoxEditBusiness.Text.Split("-"c)(0).Trim
            Empresa = EmpresaBall.GetEntity(EMP)
            ReciboBal = New GarreVel.BusinessLayer.CLS_ReciboNomina_BAL()
            ' Years are the "Anio" values returned for the selected company's RFC.
            tblYear = ReciboBal.GetYearImport(Empresa.RFC)
            ComboBoxEditYear.Properties.Items.Clear()
            If tblYear.Rows.Count > 0 Then
                For Each rowYear As DataRow In tblYear.Rows
                    ComboBoxEditYear.Properties.Items.Add(rowYear("Anio"))
                Next
            Else
                ' A placeholder keeps the list non-empty so that index 0 below is valid.
                ComboBoxEditYear.Properties.Items.Add("No existe año de importación")
            End If
            ComboBoxEditYear.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show(String.Format("ComboBoxEditBusiness_SelectedValueChanged:{0}", ex.Message),
                            "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
        End Try
    End Sub
End Class
