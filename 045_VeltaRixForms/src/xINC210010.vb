' Shows worker count, total payroll and ISR withheld for one company and year, chosen from the
' companies linked to the logged-in user. Load creates the business-layer objects, the callback
' and the splash, then fills the company list. Choosing a company refills the year list. The
' Verificar button resolves the company's RFC and passes a thread wrapping LoadData to
' CallBack.RunMethod. LoadData reports through CallBack.FireEvent with step names that
' CallBack_GralCallBack matches to drive the splash and fill the text boxes.
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Public Class xINC210010

    Private ProfileUserBAL As CLS_ProfileUser_BAL
    Private EmpresaBall As CLS_DatosEmpresasBAL
    Private Empresa As CLS_DatosEmpresasInfo
    Private VisorNominaBLL As CLS_VISORSATNOMINA_BAL
    Private DataTa As DataTable

    Private CallBack As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    Private Splash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash


    Private Sub LoadEmpresas()

        Try
            Dim DtEmpresas As DataTable
            ' Each row becomes "cve153 - txt204", so later handlers recover the company key by
            ' taking the text before the first hyphen; for example "A12 - Norte" yields "A12".
            DtEmpresas = ProfileUserBAL.GetBusiness(LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login)

            If DtEmpresas.Rows.Count > 0 Then

                For Each Renglon As DataRow In DtEmpresas.Rows
                    ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", Renglon("cve153"), Renglon("txt204")))
                Next

                ' Moving to the first entry raises SelectedIndexChanged, which loads that
                ' company's years. With no rows the list stays empty and no years are loaded.
                ComboBoxEditBusiness.SelectedIndex = 0

            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Fires INIT before querying and LOADDATA after all three queries succeed. If any query
    ''' throws, only the message box appears and LOADDATA is never fired.
    ''' </summary>
    Private Sub LoadData(RFC As String, Periodo As Integer)

        Try

            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "INIT", .MssgGral = "Verificando", .MssgDet = "Consultando Datos"})

            'Num de trabajadores
            Dim NumTrab As Integer = VisorNominaBLL.GetNumTrab(RFC, Periodo)
            Dim TotalNomina As Decimal = VisorNominaBLL.GetTotalNomina(RFC, Periodo)

            Dim RetISR As Decimal = VisorNominaBLL.GetISR(RFC, Periodo)

            ' Values stay boxed by type: Decimal for ISR and NOMINA, Integer for NUMTRAB. The
            ' callback handler matches them by these exact key strings.
            Dim datos As New List(Of DictionaryEntry)()

            datos.Add(New DictionaryEntry("ISR", RetISR))

            datos.Add(New DictionaryEntry("NOMINA", TotalNomina))

            datos.Add(New DictionaryEntry("NUMTRAB", NumTrab))

            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "LOADDATA", .DictionaryList = datos})

        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


    Private Sub xINC210010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try

            ProfileUserBAL = New CLS_ProfileUser_BAL
            EmpresaBall = New CLS_DatosEmpresasBAL
            VisorNominaBLL = New CLS_VISORSATNOMINA_BAL

            CallBack = New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack

            ' The splash is bound to this form and shown or hidden only from the callback handler.
            Splash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Normal, DevExpress.Utils.HorzAlignment.Default)

            ' Must follow creation of ProfileUserBAL and EmpresaBall, because filling the list
            ' triggers the selection handler that calls EmpresaBall.
            LoadEmpresas()

            ' Runs after the year list is filled, so the displayed year becomes the current year
            ' even when that year is not in the list.
            ComboBoxEditYear.Text = CStr(Now.Year)

            FormNameBarStaticItem.Caption = Me.Name

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub BarButtonItemVerificar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemVerificar.ItemClick
        Dim Detail As String = String.Empty
        Dim message As String = String.Empty
        Dim Estructura As String = String.Empty
        Dim year As Integer

        ' Non-numeric text, including the placeholder added when a company has no import years,
        ' ends the action here.
        If Not Integer.TryParse(ComboBoxEditYear.Text, year) Then Return
        ' Same key extraction as the selection handler, done again here into a local instead of
        ' reading the Empresa field.
        Dim Empresariales As String = ComboBoxEditBusiness.Text.Split("-"c)(0).Trim

        Dim Empresa As CLS_DatosEmpresasInfo = EmpresaBall.GetEntity(Empresariales)

        ' The lambda captures this click's RFC and parsed year, so later changes to the combo
        ' boxes do not affect the running query.
        CallBack.RunMethod(New System.Threading.Thread(Sub() LoadData(Empresa.RFC, year)))

    End Sub

    Private Sub CallBack_GralCallBack(sender As Object, e As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.Hide()
                Case "INIT"
                    ' INIT clears bEnableEvents and FINISHED sets it back to True.
                    bEnableEvents = False

                    Splash.Show("Procesando", "Consultado Datos...")

                Case "LOADDATA"

                    Splash.Hide()

                    For Each element As DictionaryEntry In e.Response.DictionaryList

                        If element.Key = "NUMTRAB" Then
                            TextEditNumTrab.Text = CStr(element.Value)
                        End If

                        If element.Key = "NOMINA" Then
                            ' The payroll total is written to two boxes.
                            TextEditTotal1.Text = CStr(element.Value)
                            TextEditTotal.Text = CStr(element.Value)
                        End If

                        If element.Key = "ISR" Then
                            TextEditIRS.Text = CStr(element.Value)
                        End If

                    Next

                Case "FINISHED"

                    bEnableEvents = True

                    Splash.Hide()

            End Select
        Catch ex As Exception
            ' Only the message text is carried into the new exception, prefixed with the handler
            ' name; the original exception is not attached as an inner exception.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedIndexChanged

        Try
            Dim Detail As String = String.Empty
            Dim Empresariales As String = ComboBoxEditBusiness.Text.Split("-"c)(0).Trim

            Empresa = EmpresaBall.GetEntity(Empresariales)

            Dim reciboNominaBLL As New CLS_ReciboNomina_BAL

            ' Each row's Anio column becomes one entry in the year list.
            Dim DtYears As DataTable = reciboNominaBLL.GetYearImport(Empresa.RFC)

            ComboBoxEditYear.Properties.Items.Clear()

            If DtYears.Rows.Count > 0 Then
                For Each Renglon As DataRow In DtYears.Rows
                    ComboBoxEditYear.Properties.Items.Add(Renglon("Anio"))
                Next
            Else
                ComboBoxEditYear.Properties.Items.Add("No existe año de importación")
            End If
            ' Either branch adds at least one item, so index 0 always exists here.
            ComboBoxEditYear.SelectedIndex = 0

        Catch ex As Exception
            MessageBox.Show(String.Format("ComboBoxEditBusiness_SelectedValueChanged:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

End Class
