' Lets the user pick a company and one of its import years, then fetches three payroll figures for
' that company's RFC and year and shows them. Load creates the business objects, the callback and
' the splash, then fills the company list. Choosing a company refills the year list. The verify
' button resolves the company's RFC and passes LoadData, wrapped in a new Thread, to the
' callback's RunMethod. LoadData reports back through "INIT" and "LOADDATA" events, which
' CallBack_GralCallBack turns into splash changes and text box values. Every handler uses fields
' assigned in Load, so Load must run before any of them.
Imports LORVAVEX
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.WinForms
Imports System.Data
Imports System.Data.SqlTypes
Imports DevExpress.XtraBars

Namespace Forms
Public Class xINC210010
    Inherits eBookGeneralRibbonForm
    Dim ProfileUserBAL As GarreVel.BusinessLayer.CLS_ProfileUser_BAL 'Acceso a Datos de Usuario
    Dim EmpresaBall As GarreVel.BusinessLayer.CLS_DatosEmpresasBAL
    ''' <summary>
    ''' Set on each company selection. The verify handler declares its own local string of the same
    ''' name, which hides this field there.
    ''' </summary>
    Dim Empresa As GarreVel.EntityObjects.CLS_DatosEmpresasInfo
    Dim VisorNominaBLL As GarreVel.BusinessLayer.CLS_VISORSATNOMINA_BAL
    Dim DataTa As DataTable
    Dim CallBack As PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    Dim Splash As PROCNASA.Controls.CTRL_LoadingSplash

    Private Sub LoadEmpresas()
        Try
            Dim DtEmpresas As DataTable
            ' Only companies returned for the current user's login are listed.
            DtEmpresas = ProfileUserBAL.GetBusiness([GLOBAL].gUsuario.Login)
            If (DtEmpresas.Rows.Count > 0) Then
                For Each itm As DataRow In DtEmpresas.Rows
                    ' The other handlers depend on the "code - name" format: they split the text
                    ' on "-" and pass the trimmed first piece to GetEntity. For example, "A01 -
                    ' Foo" gives "A01".
                    Me.ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", itm.Item("cve153"), itm.Item("txt204")))
                Next
                ' Selecting the first company raises SelectedIndexChanged, which fills the year
                ' list for it. With no rows, nothing is selected and the year list stays unfilled.
                Me.ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    Private Sub LoadData(RFC As String, Periodo As Integer)
        Try
            ' Fired before any query, so the splash appears and bEnableEvents is cleared while the
            ' three lookups run.
            CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {
                               .StepCustom = "INIT",
                               .MssgGral = "Verificando",
                               .MssgDet = "Consultando Datos"})
            ' All three queries use the same RFC and year and run one after another.
            Dim NumTrabT As Integer = VisorNominaBLL.GetNumTrab(RFC, Periodo)
            Dim TotalNomina As Decimal = VisorNominaBLL.GetTotalNomina(RFC, Periodo)
            Dim ISRT As Decimal = VisorNominaBLL.GetISR(RFC, Periodo)
            ' The keys must match the strings tested in CallBack_GralCallBack. A key with no match
            ' there is silently ignored.
            Dim ParamList As New List(Of DictionaryEntry)
            ParamList.Add(New DictionaryEntry("ISR", ISRT))
            ParamList.Add(New DictionaryEntry("NOMINA", TotalNomina))
            ParamList.Add(New DictionaryEntry("NUMTRAB", NumTrabT))
            CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {
                                .StepCustom = "LOADDATA",
                                .DictionaryList = ParamList
                               })

        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub xINC210010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ProfileUserBAL = New GarreVel.BusinessLayer.CLS_ProfileUser_BAL
            EmpresaBall = New GarreVel.BusinessLayer.CLS_DatosEmpresasBAL
            VisorNominaBLL = New GarreVel.BusinessLayer.CLS_VISORSATNOMINA_BAL
            CallBack = New PROCNASA.BackgroundTask.CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New PROCNASA.Controls.CTRL_LoadingSplash(Me, False, DevExpress.Utils.HorzAlignment.Default)
            ' Must follow the object creation above, because filling and selecting a company uses
            ' ProfileUserBAL and EmpresaBall.
            Call LoadEmpresas()
            ' The year items come from the company selection, so the current year may not be one
            ' of them. The button handler only needs the text to parse as an integer.
            Me.ComboBoxEditYear.Text = Now.Year

            Me.FormNameBarStaticItem.Caption = Me.Name
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub BarButtonItemVerificar_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemVerificar.ItemClick
        Dim fecha As String = String.Empty
        Dim fechaini As String = String.Empty
        Dim fechafin As String = String.Empty
        Dim Periodo As Integer
        ' Non-numeric text, including the placeholder added when a company has no import years,
        ' ends the action here.
        If Not Integer.TryParse(Me.ComboBoxEditYear.Text, Periodo) Then Return
        Dim Empresa As String = Me.ComboBoxEditBusiness.Text.Split("-")(0).Trim
        Dim dtEmpresa As GarreVel.EntityObjects.CLS_DatosEmpresasInfo = EmpresaBall.GetEntity(Empresa)
        ' The lambda captures dtEmpresa and Periodo, so the RFC is read when LoadData runs.
        CallBack.RunMethod(New Threading.Thread(Sub() Me.LoadData(dtEmpresa.RFC, Periodo)))
    End Sub

    Private Sub CallBack_GralCallBack(sender As Object, e As BackgroundTask.CLS_BackgroundResponse)
        Try
            ' LoadData raises only "INIT" and "LOADDATA". The "ERROR" and "FINISHED" branches
            ' serve any other event raised on this callback.
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Me.Splash.Hide()
                Case "INIT"
                    bEnableEvents = False
                    Me.Splash.Show("Procesando", "Consultado Datos...")
                Case "LOADDATA"
                    Me.Splash.Hide()
                    ' One value is written per matching key. "NOMINA" fills both total boxes.
                    For Each item As DictionaryEntry In e.Response.DictionaryList
                        If item.Key = "NUMTRAB" Then
                            Me.TextEditNumTrab.Text = item.Value
                        End If
                        If item.Key = "NOMINA" Then
                            Me.TextEditTotal1.Text = item.Value
                            Me.TextEditTotal.Text = item.Value
                        End If
                        If item.Key = "ISR" Then
                            Me.TextEditIRS.Text = item.Value
                        End If
                    Next
                Case "FINISHED"
                    bEnableEvents = True
                    Me.Splash.Hide()

            End Select
        Catch ex As Exception
            ' Only the message is kept, prefixed with this method's name. The original exception's
            ' type and stack trace are lost.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedIndexChanged
        Dim emp_Code As String = String.Empty
        Dim emp_Value As String
        Dim AnioImportacion As DataTable
        Try
            emp_Value = ComboBoxEditBusiness.Text.Split("-")(0).Trim
            Empresa = EmpresaBall.GetEntity(emp_Value)
            ' The years come from the receipt business layer, keyed by the selected company's RFC
            ' and read from the "Anio" column.
            AnioImportacion = New GarreVel.BusinessLayer.CLS_ReciboNomina_BAL().GetYearImport(Empresa.RFC)
            Me.ComboBoxEditYear.Properties.Items.Clear()
            If AnioImportacion.Rows.Count > 0 Then
                For Each itmx As DataRow In AnioImportacion.Rows
                    Me.ComboBoxEditYear.Properties.Items.Add(itmx.Item("Anio"))
                Next
            Else
                Me.ComboBoxEditYear.Properties.Items.Add("No existe año de importación")
            End If
            ' Index 0 is always valid here, because either the years or the placeholder were just
            ' added.
            Me.ComboBoxEditYear.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show(String.Format("ComboBoxEditBusiness_SelectedValueChanged:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
End Namespace
