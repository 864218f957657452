' Drives a two-stage payroll receipt import: a Prepare action stages data in the background,
' either from XML files in a folder or from a chosen year and month, and an Import action runs a
' migration and records the run in a Bitacora log. Every long task is started through the shared
' CLS_BackgroundCallBack, and the BAL objects report back through its GralCallBack event.
' CallBack_GralCallBack turns each reported step into splash, grid and button changes. The
' Prepare, Import and Cancel buttons are enabled and disabled so that only the next valid step is
' available. HasImport, CountRows and the two counts are set by these callbacks and read later by
' Import.
Imports GarreVel
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.GLOBAL

Public Class xINC120010back
    Private gMaestraBAL As CLS_gMaestra_BAL
    Private CallBack As CLS_BackgroundCallBack
    Private Splash As CTRL_LoadingSplash
    Private SplashI As CTRL_LoadingSplash
    Private ConfigNorberiaInfo As CLS_NorberiaConfig_INFO
    Private ConfigNorberiaBLL As CLS_NorberiaConfig_BAL
    ''' <summary>
    ''' Total number of items announced by the "Init" step, used as the denominator for the
    ''' "Process" progress bar.
    ''' </summary>
    Private CountRows As Integer = 0
    Private IdBitacora As Integer = 0
    Private Bitacora As CLS_BitacoraImportacion_INFO
    Private BitacoraBLL As CLS_BitacoraImportacion_BAL
    Private ImportBLL As CLS_ImportNomiva_BAL
    ''' <summary>
    ''' True once the grid has been exported to Excel since the last data load, so Import does not
    ''' export a second time; "LOADDATA" resets it.
    ''' </summary>
    Private HasImport As Boolean
    Private CheckMonth As Boolean = True
    ''' <summary>
    ''' Worker and receipt totals taken from the last "LOADDATA" response and copied into the log
    ''' row only when both are above zero.
    ''' </summary>
    Private CountTrabajadores As Integer
    Private CountComprobantes As Integer

    ''' <summary>
    ''' Must be set before the form loads to matter: Load reads it to pick year and month defaults,
    ''' and Import reads it to label the run Manual or Automatico.
    ''' </summary>
    Private _Process As Boolean = False
    Public Property Process() As Boolean
        Get
            Return _Process
        End Get
        Set(ByVal value As Boolean)
            _Process = value
        End Set
    End Property


    Private Sub xINIC120010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            FormNameBarStaticItem.Caption = Me.Name
            Bitacora = New CLS_BitacoraImportacion_INFO
            BitacoraBLL = New CLS_BitacoraImportacion_BAL()
            CallBack = New CLS_BackgroundCallBack
            ' The handler is attached before the CallBack is given to either BAL, so no reported
            ' step can arrive unhandled.
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack

            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.ProgressBarFloating, DevExpress.Utils.HorzAlignment.Default)
            SplashI = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.FloatingPictureBox, DevExpress.Utils.HorzAlignment.Default)

            ConfigNorberiaBLL = New CLS_NorberiaConfig_BAL
            ConfigNorberiaInfo = ConfigNorberiaBLL.GetConfig()

            gMaestraBAL = New CLS_gMaestra_BAL
            gMaestraBAL.CallBack = CallBack

            ImportBLL = New CLS_ImportNomiva_BAL
            ImportBLL.CallBack = CallBack

            ' With an "XML" origin the year and month pickers are hidden and the folder editors
            ' are shown; any other origin does the reverse.
            If ConfigNorberiaInfo.Origin.Equals("XML") Then
                LayoutControlItemYear.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
                LayoutControlGroupMeses.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never

                ButtonEditIn.Enabled = True
                ButtonEditOu.Enabled = False

                ButtonEditIn.Text = ConfigNorberiaInfo.InputPath
                ButtonEditOu.Text = String.Empty

                If ConfigNorberiaInfo.MoveFile Then
                    ButtonEditOu.Text = ConfigNorberiaInfo.OutputPath
                End If

            Else
                LayoutControlItem1.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
                LayoutControlItem3.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never

                ComboBoxEditMonth.Enabled = True
                ComboBoxEditYear.Enabled = True

            End If

            ListYear()
            ' LoadData runs only once CallBack exists, so calls that happen before this point do
            ' nothing.
            LoadData()
            CheckTypeImport()

            BarButtonItemCancel.Enabled = False
            BarButtonItemImport.Enabled = False
            BarButtonItemPrepare.Enabled = True
            FormNameBarStaticItem.Caption = Me.Name

            If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                ' The configured year is used only when Process is True and ProcessYear is
                ' non-empty; otherwise the current year is used. For example, a manual run always
                ' starts on the current year and month.
                ComboBoxEditYear.EditValue = If(String.IsNullOrEmpty(CStr(ConfigNorberiaInfo.ProcessYear)) OrElse Not _Process, DateTime.Now.Year, ConfigNorberiaInfo.ProcessYear)
                ComboBoxEditMonth.EditValue = If(String.IsNullOrEmpty(CStr(ConfigNorberiaInfo.processMonth)) OrElse Not _Process, DateTime.Now.Month, ConfigNorberiaInfo.processMonth)
            End If

            CheckEditValidaUUID.Checked = True

            ' An empty TypeSummary or "Resumen" selects index 0, the summary view, and any other
            ' value selects index 1, the detail view. Changing the index can raise
            ' SelectedIndexChanged and so reload the grid.
            RadioGroup1.SelectedIndex = If(String.IsNullOrEmpty(ConfigNorberiaInfo.TypeSummary), 0, If(ConfigNorberiaInfo.TypeSummary = "Resumen", 0, 1))

            ' For the "CATALOGOSAT" import type the Clave and Concepto columns are hidden in both
            ' grid views; LoadData repeats this each time it switches views.
            If ConfigNorberiaInfo.TypeImport.Equals("CATALOGOSAT") Then
                GridViewDetails.Columns(GridViewDetails.Columns.ColumnByFieldName("Clave").AbsoluteIndex).Visible = False
                GridViewDetails.Columns(GridViewDetails.Columns.ColumnByFieldName("Concepto").AbsoluteIndex).Visible = False

                GridViewSummary.Columns(GridViewSummary.Columns.ColumnByFieldName("Clave").AbsoluteIndex).Visible = False
                GridViewSummary.Columns(GridViewSummary.Columns.ColumnByFieldName("Concepto").AbsoluteIndex).Visible = False
            End If
        Catch fe As Exception
            Throw New Exception(String.Format("xINIC120010_Load:{0}", fe.Message))
        End Try
    End Sub

    Private Sub RadioGroup1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioGroup1.SelectedIndexChanged
        Try
            LoadData()
        Catch ex As Exception
            MessageBox.Show(String.Format("RadioButtonDetail_CheckedChanged:{0}", ex.Message))
        End Try
    End Sub

    Private Sub BarButtonItemExport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExport.ItemClick
        Try
            ' The receipt count comes from the text box filled by "LOADDATA"; text that is not
            ' numeric throws and is caught below.
            If Convert.ToInt32(TextEditRecibos.Text) > 0 Then
                ImportExcelSummary()
                ' Marks the grid as already exported so Import skips its own export step.
                HasImport = True
            Else
                MessageBox.Show("No hay datos", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemExport_ItemClick:{0}", ex.Message))
        End Try

    End Sub

    Private Sub ButtonEditIn_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditIn.ButtonClick
        Try
            ' The sender is cast instead of naming ButtonEditIn directly, so this handler works
            ' for whichever ButtonEdit raised it.
            Dim TextEdit As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)
            Dim openPathFolder As New FolderBrowserDialog()
            If openPathFolder.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                TextEdit.Text = openPathFolder.SelectedPath
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditIn_ButtonClick:{0}", ex.Message))
        End Try
    End Sub

    Private Sub BarButtonItemCancel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemCancel.ItemClick
        ' Clears the staged data and reloads the now-empty grid, returning the form to the state
        ' before Prepare. This handler has no exception handling of its own.
        ImportBLL.TruncateBooks()
        LoadData()
        BarButtonItemImport.Enabled = False
        BarButtonItemPrepare.Enabled = True

    End Sub

    Private Sub BarButtonItemPrepare_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemPrepare.ItemClick
        Try
            ' Prepare is disabled at once and is enabled again only by an "ERROR", "ERRORIMPORT",
            ' "FINISHED" or empty "LOADDATA" step.
            BarButtonItemPrepare.Enabled = False
            Dim iYear As Integer = 0
            Dim iMonth As Integer = 0

            If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                ' Year and month are parsed from the combo text before the thread starts, so the
                ' lambda captures fixed numbers instead of reading controls from the worker
                ' thread.
                iYear = Convert.ToInt32(ComboBoxEditYear.Text)
                iMonth = Convert.ToInt32(ComboBoxEditMonth.Text)

                CallBack.RunMethod(New System.Threading.Thread(Sub() gMaestraBAL.InitGetReceiptBACK(iYear, iMonth.ToString(), False)))
            Else
                ' The chosen folder is saved into the configuration before ImportXMl starts, so
                ' the import reads the path just chosen.
                ConfigNorberiaInfo.InputPath = ButtonEditIn.Text
                ConfigNorberiaBLL.Save(ConfigNorberiaInfo)
                CallBack.RunMethod(New System.Threading.Thread(Sub() ImportBLL.ImportXMl()))
            End If


        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemPrepare_ItemClick:{0}", ex.Message))
        End Try
    End Sub

    Private Sub BarButtonItemImport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemImport.ItemClick
        Import()
    End Sub

    ''' <summary>
    ''' Once GetBitacoraCI returns True, the "Carga Inicial" option is disabled and index 1 is
    ''' forced, so an initial load cannot be chosen again.
    ''' </summary>
    Public Sub CheckTypeImport()
        If BitacoraBLL.GetBitacoraCI() Then
            RadioGroup2.Properties.Items.First(Function(x) x.Description = "Carga Inicial").Enabled = False
            RadioGroup2.SelectedIndex = 1
        End If

        ' Index 0 converts to False and hides LayoutControlItem11; any other index shows it.
        If Convert.ToBoolean(RadioGroup2.SelectedIndex) Then
            LayoutControlItem11.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always

        Else
            LayoutControlItem11.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never

        End If

    End Sub

    Public Sub LimpiarTablasXMl()
        Try

            ImportBLL.LimpiarTablasXML()

        Catch ex As Exception
            MessageBox.Show(String.Format("LimpiaTablas:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Selects the grid view for RadioGroup1 (0 is summary, 1 is detail) and asks the BAL for the
    ''' data on a background thread. The table itself arrives later through the "LOADDATA" step.
    ''' </summary>
    Public Sub LoadData()
        Try
            If CallBack IsNot Nothing Then
                Dim detail As Boolean = Convert.ToBoolean(RadioGroup1.SelectedIndex)
                If detail Then
                    GridControlReport.MainView = GridViewDetails
                    If ConfigNorberiaInfo.TypeImport.Equals("CATALOGOSAT") Then
                        GridViewDetails.Columns(GridViewDetails.Columns.ColumnByFieldName("Clave").AbsoluteIndex).Visible = False
                        GridViewDetails.Columns(GridViewDetails.Columns.ColumnByFieldName("Concepto").AbsoluteIndex).Visible = False
                    End If
                    detail = True
                Else
                    GridControlReport.MainView = GridViewSummary
                    If ConfigNorberiaInfo.TypeImport.Equals("CATALOGOSAT") Then
                        GridViewSummary.Columns(GridViewSummary.Columns.ColumnByFieldName("Clave").AbsoluteIndex).Visible = False
                        GridViewSummary.Columns(GridViewSummary.Columns.ColumnByFieldName("Concepto").AbsoluteIndex).Visible = False
                    End If
                    detail = False
                End If

                ' The lambda captures the local detail flag, so the background call does not read
                ' RadioGroup1 from another thread.
                CallBack.RunMethod(New System.Threading.Thread(Sub() ImportBLL.GetSummaryDetails(detail)))
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("LoadData:{0}", ex.Message))
        End Try
    End Sub

    Public Sub ImportExcelSummary()
        Try

            CLS_Excel.ExportAndOpenExcelFile(GridControlReport)

        Catch ex As Exception
            MessageBox.Show(String.Format("ImportExcelSummary:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Fills the reused Bitacora object, clears or validates the tables according to the import
    ''' type, exports the grid if needed and starts the migration. It then writes the log rows; the
    ''' "FINISHED" callback later resets the form. Fields set here stay on the object across every
    ''' Save in the loop below.
    ''' </summary>
    Private Sub Import()

        Try
            Bitacora.Fecha = DateTime.Now
            Bitacora.Origen = ConfigNorberiaInfo.Origin
            Bitacora.UsuarioLogin = gUsuario.Login
            ' A False Process value gives "Manual", and True gives "Automatico".
            Bitacora.Proceso = If(Not _Process, "Manual", "Automatico")

            If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                Bitacora.Idproyecto = ConfigNorberiaInfo.IdProject
            End If

            ' "CO" is the default; it changes to "CI" below only when the initial-load option
            ' (index 0) is selected.
            Bitacora.TipoImportacion = "CO"

            'Si es Carga Inicial, opc elegido 0, entonces eliminar la infromación de las tablas
            If Not Convert.ToBoolean(RadioGroup2.SelectedIndex) Then
                LimpiarTablasXMl()
                Bitacora.TipoImportacion = "CI"
            Else
                ' 1 es complemento entoces se valida que no se esten duplicando los UUID de recibos de pago.
                If CheckEditValidaUUID.Checked Then
                    ' Runs only in the complement case and only when the UUID check box is ticked;
                    ' Load ticks it by default.
                    ImportBLL.ValidaReciboUNICO()
                End If


            End If

            'Exportar
            If Not HasImport Then
                ' Skipped when the user already exported through the Export button after the last
                ' data load.
                ImportExcelSummary()
            End If


            'Migrar

            CallBack.RunMethod(New System.Threading.Thread(Sub() ImportBLL.ExectStoredMigration()))

            BarButtonItemCancel.Enabled = False
            BarButtonItemImport.Enabled = False
            ' All three actions stay disabled until the "FINISHED" step enables Prepare again.
            BarButtonItemPrepare.Enabled = False

            Bitacora.Estatus = "OK"

            'Total Trabajadores
            If CountComprobantes > 0 AndAlso CountTrabajadores > 0 Then
                Bitacora.TotalTrabajadores = CountTrabajadores
                Bitacora.TotalComprobantes = CountComprobantes
            End If


            ' One log row is saved per year/month row returned, each with its own year. Every
            ' row after the first is forced to "CO". If no rows come back, nothing is saved.
            Dim dtmonths As DataTable = BitacoraBLL.GetmonthsComprobante()
            Dim sTipImp As String = String.Empty
            Dim iAño As Int32 = 0

            If dtmonths.Rows.Count > 0 Then
                For Each dr As DataRow In dtmonths.Rows
                    ' iAño is still 0 only on the first row, which keeps the "CI" or "CO" chosen
                    ' above. For example, with rows for December and January of the next year in
                    ' an initial load, the first row is saved as "CI" and the second as "CO" with
                    ' the later year.
                    If iAño = 0 Then
                        iAño = CInt(dr("Anio"))
                    Else
                        Bitacora.TipoImportacion = "CO"
                    End If

                    Bitacora.Anio = CInt(dr("Anio"))
                    Bitacora.Meses = CStr(dr("Mes"))

                    If ConfigNorberiaInfo.Origin.Equals("XML") Then
                        ' Only "XML" runs set Progreso to 100; other origins leave whatever value
                        ' the object already holds.
                        Bitacora.Progreso = 100
                    End If

                    'Guardar bitácora
                    BitacoraBLL.Save(Bitacora)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Import:{0}", ex.Message))
        End Try

    End Sub

    Public Sub ListYear()
        Try

            ' The loop adds the current year and the five years before it, six entries in all,
            ' newest first.
            Dim auxInt(5) As Integer
            For AuxCounter As Integer = 0 To 5
                Call ComboBoxEditYear.Properties.Items.Add(Now.Year - AuxCounter)
            Next

        Catch ex As Exception
            MessageBox.Show(String.Format("ListYear:{0}", ex.Message))
        End Try
    End Sub

    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            ' Dispatches on the step name sent by the BAL. Step names that are not listed are
            ' ignored.
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.SetProgressValue(0)
                    ' The splash is reset, shown and then hidden, so it always ends hidden with
                    ' its progress at zero.
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Splash.Hide()
                    SplashI.Hide()
                    BarButtonItemPrepare.Enabled = True

                Case "ERRORIMPORT"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.SetProgressValue(0)
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Splash.Hide()
                    SplashI.Hide()
                    BarButtonItemPrepare.Enabled = True

                    Bitacora.Estatus = "ERROR"
                    ' Unlike "ERROR", a failed import also saves the log row with status "ERROR"
                    ' and re-checks which import types are still allowed.
                    BitacoraBLL.Save(Bitacora)

                    CheckTypeImport()

                Case "Init"
                    ' bEnableEvents stays False from "Init" until "FIN" or "FINISHED".
                    bEnableEvents = False
                    Splash.SetProgressValue(0)
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    CountRows = e.Response.IntValue

                Case "Process"
                    Splash.SetDescription(String.Format("Procesando {0}/{1}", e.Response.IntValue, CountRows))
                    ' Math.Max keeps a zero CountRows from dividing by zero. For example, item 30
                    ' of 120 gives (100*30)/120 = 25 percent.
                    Dim DeltaX As Double = (100 * e.Response.IntValue) / CDbl(Math.Max(1, CountRows))
                    Splash.SetProgressValue(CInt(DeltaX))

                Case "ProcessM"
                    SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)

                Case "CHECKDATA"
                    SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)

                Case "LOADDATA"
                    SplashI.Hide()
                    GridControlReport.DataSource = e.Response.TableValue
                    ' Entry 0 holds the worker count and entry 1 holds the receipt count; both are
                    ' shown and kept for Import.
                    If e.Response.DictionaryList.Count > 0 Then
                        TextEditNumEmployee.Text = CStr(e.Response.DictionaryList.Item(0).Value)
                        TextEditRecibos.Text = CStr(e.Response.DictionaryList.Item(1).Value)
                        CountTrabajadores = CInt(e.Response.DictionaryList.Item(0).Value)
                        CountComprobantes = CInt(e.Response.DictionaryList.Item(1).Value)
                    End If

                    ' When rows are staged, only Cancel and Import are available; with an empty
                    ' table, only Prepare is available.
                    If e.Response.TableValue.Rows.Count > 0 Then
                        BarButtonItemCancel.Enabled = True
                        BarButtonItemPrepare.Enabled = False
                        BarButtonItemImport.Enabled = True
                    Else
                        BarButtonItemPrepare.Enabled = True
                        BarButtonItemCancel.Enabled = False
                        BarButtonItemImport.Enabled = False

                    End If
                    HasImport = False

                Case "LoadXMLBASE"
                    SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)

                Case "LoadXMLBASEHIDE"
                    SplashI.Hide()

                ' "FIN" ends the Prepare stage: it reloads the staged data and enables Import.
                Case "FIN"
                    bEnableEvents = True
                    Splash.SetProgressValue(0)
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Splash.Hide()
                    MessageBox.Show("Carga terminada.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    LoadData()
                    BarButtonItemImport.Enabled = True


                Case "FINISHED"
                    bEnableEvents = True
                    SplashI.Hide()
                    MessageBox.Show("Importación terminada.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    BarButtonItemPrepare.Enabled = True
                    ' "FINISHED" ends the migration. Id is reset to 0 on the reused log object
                    ' before the import type and grid are refreshed, so a later import can use the
                    ' "CI" option only if GetBitacoraCI now allows it.
                    Bitacora.Id = 0
                    CheckTypeImport()
                    LoadData()

            End Select
        Catch fe As Exception
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", fe.Message))
        End Try
    End Sub

    Public Sub CanceThread()
        ' Cancels only when a background thread has been assigned; CancelTask is called before
        ' Abort.
        If CallBack.ThreadToRun IsNot Nothing Then
            CallBack.CancelTask()
            CallBack.Abort()
        End If

    End Sub

    Private Sub xINIC120010_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Closing the form stops any background task still running.
        CanceThread()
    End Sub

    Private Sub xINIC120010_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

    End Sub

End Class
