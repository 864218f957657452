' Lets the user pick a company and a year, loads that company's workers for the year into a
' checked list on a background thread, then requests accumulated data for the checked workers and
' months and shows it in a grid. Load resolves a connection string from the XML configuration,
' builds the data objects, fills the company combo and then the year combo. Background work
' reports back through CallBack's GralCallBack event as named steps, and CallBack_GralCallBack
' turns them into splash, list and grid updates. ConnectionString, m_BusinessActive, CallBack and
' Splash are shared by the UI handlers and the background methods.
Imports LORVAVEX.MINETRA.WinForms.Common
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.MINETRA.WinForms.Common.GridCheckBoxRowSelector
Imports LORVAVEX.MINETRA.WinForms.Common.RibbonAppearanceManager
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports System.Threading
Imports DevExpress.XtraBars
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.Controls
Imports System.Data.SqlClient
Imports DevExpress.ClipboardSource.SpreadsheetML
Imports DevExpress.Data.Filtering

Namespace Forms
Public Class xINC260010
    Private ConfigBALL As CLS_NorberiaConfig_BAL
    Private AcumMensualBAL As CLS_AcumuladosMensualBAL
    Private EmpresaBall As CLS_DatosEmpresasBAL
    Private VisorNominaBLL As CLS_VISORSATNOMINA_BAL
    Private CallBack As CLS_BackgroundCallBack
    Private Splash As CTRL_LoadingSplash
    Private DataTa As DataTable
    Private TempGridCheckMarksSelection As GridCheckBoxRowSelector
    Private dtTRABAJADORES As System.Data.DataTable
    Private m_BusinessActive As String = String.Empty
    ''' <summary>
    ''' Holds what the next click of SimpleButtonDesNum does: True unchecks every worker, False
    ''' checks them all. It starts True because LOADTRAB adds each worker already checked.
    ''' </summary>
    Dim TotalNum As Boolean = True
    ''' <summary>
    ''' Same toggle for the month list and SimpleButtonDesmarcr; starting True makes the first click
    ''' uncheck.
    ''' </summary>
    Dim TotalMes As Boolean = True
    ''' <summary>
    ''' Set once in Load from the configured project and handed to LoadTrab, which builds its own
    ''' data object from it.
    ''' </summary>
    Dim ConnectionString As String = String.Empty

    Private Sub LoadTrab(CallBack As CLS_BackgroundCallBack, m_BusinessActive As String, Anio As Integer, ConnectionString As String)
        Try
            ' The splash shown by this step is hidden by the LOADTRAB step. If the query throws,
            ' an empty LOADTRAB clears the list and an ERROR step shows the message.
            CallBack.FireEvent(
                New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGER",
                                                     .MssgGral = "Actualizando trabajadores",
                                                     .MssgDet = "Este proceso puede demorar unos minutos"
                                                     }
            )

            AcumMensualBAL = New CLS_AcumuladosMensualBAL(ConnectionString)
            Dim dtTRABAJADORES = AcumMensualBAL.GetNumTrab(m_BusinessActive, Anio)
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADTRAB", .TableValue = dtTRABAJADORES})
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADTRAB", .TableValue = New DataTable()})
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgDet = ex.Message})
        End Try
    End Sub
    Private dtAnios As DataTable
    Private _Anios As Integer
    Private Function GetClaveEmpresa() As String
        Dim Clave = String.Empty

        ' Takes the text before the first hyphen, trimmed, matching the "key - name" items
        ' LoadEmpresas writes: "0012 - Name" gives "0012". Empty combo text gives an empty string.
        Clave = ComboBoxEditBusiness.Text.Split("-"c)(0).Trim


        Return Clave
    End Function
    Private Sub ChangeBusiness()

        ' Clears old results so a grid from the previous company or year is not left showing.
        GridControl1.DataSource = Nothing

        If Not String.IsNullOrWhiteSpace(ComboBoxEditYear.Text) Then
            m_BusinessActive = GetClaveEmpresa()
            Dim Anio As Integer = CInt(ComboBoxEditYear.Text)

            ' The key and year are read into locals on the UI thread before the thread starts, so
            ' LoadTrab does not touch controls.
            CallBack.RunMethod(New Thread(Sub() LoadTrab(CallBack, m_BusinessActive, Anio, ConnectionString)))
        End If
    End Sub
    Private Sub GetYearsOfProyect()
        Try
            ' Reloads the year list for the currently selected company key.
            dtAnios = AcumMensualBAL.GetYearImport(GetClaveEmpresa())
            ComboBoxEditYear.Properties.Items.Clear()

            If dtAnios.Rows.Count > 0 Then
                For Each dtRow As DataRow In dtAnios.Rows
                    ComboBoxEditYear.Properties.Items.Add(dtRow("Anio"))
                Next
            End If

            ComboBoxEditYear.SelectedIndex = 0
        Catch ex As Exception
            ' Rethrows with the method name prefixed so the caller's message shows where it
            ' failed.
            Throw New Exception("GetYearsOfProyect : " + ex.Message)
        End Try

    End Sub
    Private Sub LoadEmpresas()
        Try

            Dim dtEmpresas As DataTable = EmpresaBall.GetKeyBusiness()
            If dtEmpresas.Rows.Count > 0 Then
                For Each dtRow As DataRow In dtEmpresas.Rows
                    ' Items are written as "key - name", the format GetClaveEmpresa splits on the
                    ' hyphen.
                    ComboBoxEditBusiness.Properties.Items.Add($"{dtRow("cve153").ToString().Trim()} - {dtRow("txt204")}")
                Next

                ' Selecting the first company raises SelectedIndexChanged, which loads its years
                ' and workers.
                ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show($"{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        End Try


    End Sub
    ''' <summary>
    ''' Collects the checked months and workers as comma-separated strings, looks up the company's
    ''' RFC, and hands them to GetAcum on a background thread; results come back through
    ''' CallBack_GralCallBack.
    ''' </summary>
    Private Sub GetData()

        Try
            Dim Year As Integer
            Dim ClaveEmpresa As String = String.Empty
            Dim BusinessActive As String = String.Empty
            Year = CInt(ComboBoxEditYear.Text)
            Dim ent = EmpresaBall.GetEntity(GetClaveEmpresa)

            Dim EspiritBAL = New MigrateEspirit_BAL()

            Dim Meses As String = String.Empty
            Dim Trabaj As String = String.Empty
            Dim checkedItems = CheckedListBoxControlMeses.CheckedItems
            For Each elemento As DevExpress.XtraEditors.Controls.CheckedListBoxItem In checkedItems
                ' A comma is added only before the second and later items: months 1, 2 and 3
                ' checked give "1,2,3". With nothing checked the string stays empty.
                Meses += IIf(Meses.Length > 0, ",", "")
                Meses += elemento.Value
            Next
            Dim checkedItemsTra = CheckedListBoxControlTrab.CheckedItems
            For Each elemento As DevExpress.XtraEditors.Controls.CheckedListBoxItem In checkedItemsTra
                Trabaj += IIf(Trabaj.Length > 0, ",", "")
                Trabaj += elemento.Value
            Next

            CallBack.RunMethod(New Thread(Sub() EspiritBAL.GetAcum(CallBack, ent.RFC, Year, Trabaj, Meses)))
        Catch ex As Exception
            MessageBox.Show(ex.Message(), "Información", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try


    End Sub

    Private Sub xINC220010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            ConfigBALL = New CLS_NorberiaConfig_BAL

            Dim oVeltaRixConfig As CLS_NorberiaConfig_INFO = ConfigBALL.GetConfig
            If oVeltaRixConfig Is Nothing Then
                Throw New Exception("Favor de agregar configuración XML")
            End If

            ' A project id of "0" is treated as no project configured, and the form closes after
            ' the message.
            If oVeltaRixConfig.IdProyectoEspirit.Equals("0") Then
                Throw New Exception("Favor de agregar proyecto Espirit en configuración XML")
            End If

            Dim gMaestraBal As New CLS_gMaestra_BAL()
            ' The project id from the configuration selects which database the connection string
            ' points to.
            ConnectionString = gMaestraBal.VerifySelectProject(CInt(oVeltaRixConfig.IdProyectoEspirit))

            AcumMensualBAL = New CLS_AcumuladosMensualBAL(ConnectionString)

            EmpresaBall = New CLS_DatosEmpresasBAL(ConnectionString)
            VisorNominaBLL = New CLS_VISORSATNOMINA_BAL()
            CallBack = New CLS_BackgroundCallBack()

            ' Must be attached before LoadEmpresas, whose first selection already starts a
            ' background load that reports through this event.
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack

            ' Created before LoadEmpresas for the same reason: the MESSAGER and LOADTRAB steps
            ' show and hide it.
            Splash = New CTRL_LoadingSplash(Me)
            LoadEmpresas()
            GetYearsOfProyect()
            FormNameBarStaticItem.Caption = Me.Name
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            ' Any failure while setting up leaves the form without its data objects, so it is
            ' closed instead of shown.
            Me.Close()
            Return
        End Try
    End Sub

    Private Sub WorkersHelp()
        Try
            ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "Nombre_C", "Nombre", "cve107", "Clave", "", "", "", "")
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Sub BarButtonItemVerificar_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemVerificar.ItemClick
        Try
            GetData()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return
        End Try
    End Sub

    Private Sub BarButtonItemExportar_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExportar.ItemClick
        CLS_Excel.ExportAndOpenExcelFile(GridControl1)
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Try
            Dim EspiritBAL = New MigrateEspirit_BAL()
            ' The grid's data is passed to the xINC140010 dialog. The Using block disposes the
            ' dialog once ShowDialog returns.
            Dim dtAcums As DataTable = GridControl1.DataSource
            Using DataAcum As New xINC140010() With {.DataAcum = dtAcums}
                DataAcum.ShowDialog()
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message())
        End Try

    End Sub

    Private Sub ButtonEditNumTra_DoubleClick(sender As Object, e As EventArgs)
        WorkersHelp()
    End Sub
    Private Sub SimpleButtonDesNum_Click(sender As Object, e As EventArgs) Handles SimpleButtonDesNum.Click
        If TotalNum Then
            CheckedListBoxControlTrab.UnCheckAll()

            SimpleButtonDesNum.Text = "Marcar Todos"
        Else
            CheckedListBoxControlTrab.CheckAll()

            SimpleButtonDesNum.Text = "Desmarcar Todos"
        End If

        ' Flipped after the action so the button text and the next click match the current state.
        TotalNum = Not TotalNum
    End Sub

    Private Sub SimpleButtonDesmarcr_Click(sender As Object, e As EventArgs) Handles SimpleButtonDesmarcr.Click
        If TotalMes Then
            CheckedListBoxControlMeses.UnCheckAll()

            SimpleButtonDesmarcr.Text = "Marcar Todos"
        Else
            CheckedListBoxControlMeses.CheckAll()

            SimpleButtonDesmarcr.Text = "Desmarcar Todos"
        End If

        TotalMes = Not TotalMes
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedIndexChanged
        ' Setting SelectedIndex in GetYearsOfProyect can raise SelectedValueChanged, which calls
        ' ChangeBusiness. The ChangeBusiness call after it uses the year that is now selected.
        GetYearsOfProyect()
        ChangeBusiness()
    End Sub

    ''' <summary>
    ''' A new year reloads the worker list for the current company.
    ''' </summary>
    Private Sub ComboBoxEditYear_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEditYear.SelectedValueChanged
        ChangeBusiness()
    End Sub

    ''' <summary>
    ''' Runs when a background task fires an event. MESSAGER and INIT show the splash. LOADTRAB,
    ''' LOADDATA, FINISHED and ERROR hide it.
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show($"{e.Response.MssgDet}")
                    Splash.Hide()
                Case "MESSAGER"
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "LOADTRAB"
                    ' Cleared first so a reload replaces the list instead of appending to it.
                    CheckedListBoxControlTrab.Items.Clear()
                    For Each dtRow As DataRow In e.Response.TableValue.Rows
                        ' The worker key serves as both value and text. Each item is added checked
                        ' and enabled, so all workers are selected by default.
                        CheckedListBoxControlTrab.Items.Add(dtRow("CLAVE_TRABAJADOR"), CStr(dtRow("CLAVE_TRABAJADOR")), CheckState.Checked, True)
                    Next
                    ' The count of loaded workers, e.g. 45 rows gives "45". An empty table from a
                    ' failed load gives "0".
                    TextEditNumEmple.Text = CStr(e.Response.TableValue.Rows.Count)
                    Splash.Hide()
                Case "INIT"
                    ' bEnableEvents stays False from INIT until FINISHED sets it back to True.
                    bEnableEvents = False
                    GridControl1.DataSource = Nothing
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)

                Case "LOADDATA"
                    Splash.Hide()
                    GridControl1.DataSource = e.Response.TableValue

                    ' Column widths are fitted after binding so they match the newly loaded data.
                    GridViewAcum.BestFitColumns()

                Case "FINISHED"
                    bEnableEvents = True
                    Splash.Hide()
            End Select
        Catch ex As Exception
            ' Rethrown with the handler name prefixed to the message.
            Throw New Exception($"CallBack_GralCallBack:{ex.Message}")
        End Try
    End Sub


End Class
End Namespace
