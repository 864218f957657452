' Runs a two-stage receipt import form: Prepare loads source data, either from an XML folder or by
' year and month depending on the configured Origin, and Import runs the migration and writes
' Bitacora rows. Each business-layer call is started on a thread through the shared CallBack
' object. Results come back only through CallBack_GralCallBack, whose StepCustom value drives the
' splash screens, the grid contents and which toolbar buttons are enabled. LoadData is the common
' refresh step: it picks the summary or detail grid view from RadioGroup1 and requests data, which
' arrives as a LOADDATA response.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports DevExpress.XtraBars
Imports LORVAVEX.PROCNASA.BackgroundTask

Public Class xINC120010
    'Std.core
    Private gMaestraBAL As GarreVel.BusinessLayer.CLS_gMaestra_BAL
    Private CallBack As CLS_BackgroundCallBack
    Private Splash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Private SplashI As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Dim ConfigNorberiaInfo As GarreVel.EntityObjects.CLS_NorberiaConfig_INFO
    Dim ConfigNorberiaBLL As GarreVel.BusinessLayer.CLS_NorberiaConfig_BAL
    ''' <summary>
    ''' Total set by an Init response; each Process response divides its current count by this to
    ''' compute the percent shown on Splash.
    ''' </summary>
    Private CountRows As Integer = 0
    Private IdBitacora As Integer = 0
    Private Bitacora As GarreVel.EntityObjects.CLS_BitacoraImportacion_INFO
    Private BitacoraBLL As GarreVel.BusinessLayer.CLS_BitacoraImportacion_BAL
    Private ImportBLL As GarreVel.BusinessLayer.CLS_ImportNomiva_BAL
    ''' <summary>
    ''' True once the grid was exported to Excel after the latest LOADDATA; Import exports first
    ''' while it is still False, and every LOADDATA response sets it back to False.
    ''' </summary>
    Private HasImport As Boolean
    Private CheckMonth As Boolean = True
    ''' <summary>
    ''' Employee and receipt counts from the latest LOADDATA response; Import copies them into
    ''' Bitacora only when both are above zero.
    ''' </summary>
    Private CountTrabajadores As Integer
    Private CountComprobantes As Integer
    Private _Process As Boolean = False
    ''' <summary>
    ''' Load reads this to decide whether the configured ProcessYear and processMonth replace the
    ''' current date, and Import reads it to set Proceso, so it has to be set before the form loads.
    ''' </summary>
    Public Property Process As Boolean
        Get
            Return _Process
        End Get
        Set(value As Boolean)

            _Process = value
        End Set
    End Property
    Private Sub xINIC120010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            'Std.Core
            FormNameBarStaticItem.Caption = Me.Name
            Bitacora = New GarreVel.EntityObjects.CLS_BitacoraImportacion_INFO
            BitacoraBLL = New GarreVel.BusinessLayer.CLS_BitacoraImportacion_BAL
            ' CallBack must exist with its handler attached before gMaestraBAL and ImportBLL are
            ' given it, because every background response reaches the form only through
            ' CallBack_GralCallBack.
            CallBack = New BackgroundTask.CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            ' Splash carries the progress bar driven by Init and Process responses; SplashI is
            ' shown and hidden around the other loading steps.
            Splash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, 1, DevExpress.Utils.HorzAlignment.Default)
            SplashI = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, 0, DevExpress.Utils.HorzAlignment.Default)

            ConfigNorberiaBLL = New GarreVel.BusinessLayer.CLS_NorberiaConfig_BAL
            ConfigNorberiaInfo = ConfigNorberiaBLL.GetConfig
            gMaestraBAL = New GarreVel.BusinessLayer.CLS_gMaestra_BAL With {.CallBack = CallBack}
            ImportBLL = New GarreVel.BusinessLayer.CLS_ImportNomiva_BAL With {.CallBack = CallBack}
            ' For XML origin the year and month pickers are hidden, the input folder is editable,
            ' and the read-only output box shows OutputPath only when MoveFile is set.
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
            ' ListYear has to fill the year combo before its value is assigned below; LoadData can
            ' run here because CallBack was created above.
            ListYear()
            LoadData()
            CheckTypeImport()
            BarButtonItemCancel.Enabled = False
            BarButtonItemImport.Enabled = False
            BarButtonItemPrepare.Enabled = True
            FormNameBarStaticItem.Caption = Me.Name
            If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                ' With Process False the current year and month are always used; with Process True
                ' and ProcessYear empty, the current year is still used; only Process True with a
                ' non-empty value takes the configured one.
                ComboBoxEditYear.EditValue = If(String.IsNullOrEmpty(ConfigNorberiaInfo.ProcessYear) OrElse Not _Process, Date.Now.Year, ConfigNorberiaInfo.ProcessYear)
                ComboBoxEditMonth.EditValue = If(String.IsNullOrEmpty(ConfigNorberiaInfo.processMonth) OrElse Not _Process, Date.Now.Month, ConfigNorberiaInfo.processMonth)
            End If
            CheckEditValidaUUID.Checked = True
            ' "Resumen" or an empty TypeSummary selects index 0, the summary view in LoadData; any
            ' other text selects index 1, the detail view.
            RadioGroup1.SelectedIndex = If(Not String.IsNullOrEmpty(ConfigNorberiaInfo.TypeSummary), If(ConfigNorberiaInfo.TypeSummary = "Resumen", 0, 1), 0)
            ' These columns are hidden again in LoadData each time the grid view is switched.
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
            ' Text that is not a number makes Convert.ToInt32 throw; the Catch below shows that
            ' message instead.
            If Convert.ToInt32(TextEditRecibos.Text) > 0 Then
                ImportExcelSummary()
                ' Marks the export as done so Import does not export the same data again before
                ' the next LOADDATA.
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
            Dim txtBox As DevExpress.XtraEditors.ButtonEdit
            txtBox = CType(sender, DevExpress.XtraEditors.ButtonEdit)
            Dim folderSelect As New FolderBrowserDialog
            If folderSelect.ShowDialog() = DialogResult.OK Then
                txtBox.Text = folderSelect.SelectedPath
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditIn_ButtonClick:{0}", ex.Message))
        End Try
    End Sub

    Private Sub BarButtonItemCancel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemCancel.ItemClick
        ' The LoadData that follows gets an empty result, and its LOADDATA response re-enables
        ' Prepare and disables Cancel and Import.
        ImportBLL.TruncateBooks()
        LoadData()
        BarButtonItemImport.Enabled = False
        BarButtonItemPrepare.Enabled = True
    End Sub

    Private Sub BarButtonItemPrepare_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemPrepare.ItemClick
        Try
            Dim year As Integer
            Dim month As Integer
            ' Disabled before the thread starts so a second click cannot start another load;
            ' ERROR, ERRORIMPORT, FINISHED, or a LOADDATA with no rows turns it back on.
            BarButtonItemPrepare.Enabled = False

            year = 0
            month = 0


            If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                ' Year and month come from the combo text, so non-numeric text throws here before
                ' any thread is started.
                year = Convert.ToInt32(ComboBoxEditYear.Text)
                month = Convert.ToInt32(ComboBoxEditMonth.Text)
                CallBack.RunMethod(New Threading.Thread(Sub()
                                                            gMaestraBAL.InitGetReceipt(year, month.ToString, False)
                                                        End Sub))
            Else
                ' The chosen folder is saved into the configuration before ImportXMl runs, so the
                ' next Load shows it in ButtonEditIn.
                ConfigNorberiaInfo.InputPath = ButtonEditIn.Text
                ConfigNorberiaBLL.Save(ConfigNorberiaInfo)
                CallBack.RunMethod(New Threading.Thread(Sub()
                                                            ImportBLL.ImportXMl()
                                                        End Sub))
            End If


        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemPrepare_ItemClick:{0}", ex.Message))
        End Try


    End Sub

    Private Sub BarButtonItemImport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemImport.ItemClick
        Import()
    End Sub

    Public Sub CheckTypeImport()
        If BitacoraBLL.GetBitacoraCI Then
            ' First throws when no item is described "Carga Inicial"; when GetBitacoraCI is True
            ' that item is disabled and index 1 is selected.
            RadioGroup2.Properties.Items.Where(Function(x) x.Description = "Carga Inicial").First.Enabled = False
            RadioGroup2.SelectedIndex = 1
        End If
        ' Convert.ToBoolean turns index 0 into False and any other index, including -1, into True,
        ' so LayoutControlItem11 is hidden only when index 0 is selected.
        LayoutControlItem11.Visibility = If(Convert.ToBoolean(RadioGroup2.SelectedIndex), DevExpress.XtraLayout.Utils.LayoutVisibility.Always, DevExpress.XtraLayout.Utils.LayoutVisibility.Never)
    End Sub

    Public Sub LimpiarTablasXMl()
        Try
            ImportBLL.LimpiarTablasXML()
        Catch ex As Exception
            MessageBox.Show(String.Format("LimpiaTablas:{0}", ex.Message))
        End Try
    End Sub

    Public Sub LoadData()
        Try
            ' Makes LoadData a no-op until Load has created CallBack, so a SelectedIndexChanged
            ' raised earlier starts no thread.
            If CallBack IsNot Nothing Then

                ' Index 0 gives False and the summary view; index 1 gives True and the detail
                ' view; the same flag is passed to GetSummaryDetails.
                Dim byType As Boolean = Convert.ToBoolean(RadioGroup1.SelectedIndex)
                If byType Then
                    GridControlReport.MainView = GridViewDetails
                    If ConfigNorberiaInfo.TypeImport.Equals("CATALOGOSAT") Then
                        GridViewDetails.Columns(GridViewDetails.Columns.ColumnByFieldName("Clave").AbsoluteIndex).Visible = False
                        GridViewDetails.Columns(GridViewDetails.Columns.ColumnByFieldName("Concepto").AbsoluteIndex).Visible = False
                    End If

                    byType = True
                Else
                    GridControlReport.MainView = GridViewSummary
                    If ConfigNorberiaInfo.TypeImport.Equals("CATALOGOSAT") Then
                        GridViewSummary.Columns(GridViewSummary.Columns.ColumnByFieldName("Clave").AbsoluteIndex).Visible = False
                        GridViewSummary.Columns(GridViewSummary.Columns.ColumnByFieldName("Concepto").AbsoluteIndex).Visible = False
                    End If
                    byType = False
                End If
                CallBack.RunMethod(New Threading.Thread(Sub()
                                                            ImportBLL.GetSummaryDetails(byType)
                                                        End Sub))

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
    ''' Fills Bitacora, runs any cleanup or validation, starts the migration thread, then saves one
    ''' Bitacora row per row from GetmonthsComprobante.
    ''' </summary>
    Private Sub Import()
        Try
            Bitacora.Fecha = Date.Now
            Bitacora.Origen = ConfigNorberiaInfo.Origin
            Bitacora.UsuarioLogin = [GLOBAL].gUsuario.Login
            Bitacora.Proceso = If(Not _Process, "Manual", "Automatico")
            If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                Bitacora.Idproyecto = ConfigNorberiaInfo.IdProject
            End If
            Bitacora.TipoImportacion = "CO"
            ' RadioGroup2 index 0 clears the XML tables and marks the run "CI"; any other index
            ' keeps "CO" and calls ValidaReciboUNICO only when the checkbox is checked.
            If Not Convert.ToBoolean(RadioGroup2.SelectedIndex) Then
                LimpiarTablasXMl()
                Bitacora.TipoImportacion = "CI"
            ElseIf CheckEditValidaUUID.Checked Then
                ImportBLL.ValidaReciboUNICO()
            End If
            ' The grid is exported before the migration whenever the user has not exported it
            ' since the latest load.
            If Not HasImport Then
                ImportExcelSummary()
            End If
            ' Only the migration itself runs on the background thread; the Bitacora steps below
            ' run right after it starts, on this thread.
            CallBack.RunMethod(New Threading.Thread(Sub()
                                                        ImportBLL.ExectStoredMigration()
                                                    End Sub))
            ' All three buttons stay disabled until the FINISHED or ERRORIMPORT response
            ' re-enables Prepare.
            BarButtonItemCancel.Enabled = False
            BarButtonItemImport.Enabled = False
            BarButtonItemPrepare.Enabled = False

            Bitacora.Estatus = "OK"
            ' With 120 employees and 0 receipts neither total is set, so Bitacora keeps any totals
            ' it already held.
            If Me.CountComprobantes > 0 AndAlso Me.CountTrabajadores > 0 Then
                Bitacora.TotalTrabajadores = CountTrabajadores
                Bitacora.TotalComprobantes = CountComprobantes
            End If

            Dim actualTableComprobante As DataTable = BitacoraBLL.GetmonthsComprobante()
            Dim actualTrabajadores As String = String.Empty
            Dim YearCF As Integer = 0

            If actualTableComprobante.Rows.Count > 0 Then
                For Each monthCf As DataRow In actualTableComprobante.Rows
                    ' Only the first returned row keeps the TipoImportacion chosen above; for rows
                    ' (Anio 2, Mes 1) then (Anio 2, Mes 2), the first is saved with "CI" on an
                    ' index-0 run and the second with "CO".
                    If YearCF = 0 Then
                        YearCF = monthCf("Anio")
                    Else
                        Bitacora.TipoImportacion = "CO"
                    End If
                    Bitacora.Anio = monthCf("Anio")
                    Bitacora.Meses = monthCf("Mes")
                    ' Progreso is set to 100 only for XML origin; for other origins it keeps its
                    ' earlier value.
                    If ConfigNorberiaInfo.Origin.Equals("XML") Then
                        Bitacora.Progreso = 100
                    End If
                    BitacoraBLL.Save(Bitacora)
                Next

            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Import:{0}", ex.Message))
            ' Besides the message box, the error text is appended to a log file in a "logs" folder
            ' under the current working directory.
            LORVAVEX.PROCNASA.BusinessLayer.CLS_EventLog.AppendToLogFile($"Error Función Import: {ex.Message}", IO.Path.Combine(Environment.CurrentDirectory, "logs"))
        End Try
    End Sub

    Public Sub ListYear()
        Try

            Dim listDate(5) As Integer
            Dim date_ As Date = Now
            For i As Integer = 0 To 5 Step 1
                ' Adds six entries, from the current year down to the current year minus 5;
                ' calling this a second time would add six more.
                Me.ComboBoxEditYear.Properties.Items.Add(Now.Year - i)

            Next

        Catch ex As Exception
            MessageBox.Show(String.Format("ListYear:{0}", ex.Message))
        End Try
    End Sub
    Private Sub CallBack_GralCallBack(sender As Object, e As BackgroundTask.CLS_BackgroundResponse)
        Try
            ' StepCustom names the stage reported by the background task; a value that matches no
            ' Case is ignored.
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.SetProgressValue(0)
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Splash.Hide()
                    SplashI.Hide()
                    BarButtonItemPrepare.Enabled = True
                ' Same reset as ERROR, plus a Bitacora save with Estatus "ERROR" and a fresh
                ' CheckTypeImport so RadioGroup2 reflects the saved state.
                Case "ERRORIMPORT"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.SetProgressValue(0)
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Splash.Hide()
                    SplashI.Hide()
                    BarButtonItemPrepare.Enabled = True
                    Bitacora.Estatus = "ERROR"
                    BitacoraBLL.Save(Bitacora)
                    CheckTypeImport()
                Case "Init" 'Inicializa la barra de progreso
                    bEnableEvents = False
                    Splash.SetProgressValue(0)
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    ' IntValue of an Init response is the total item count that later Process
                    ' responses are measured against.
                    CountRows = e.Response.IntValue
                Case "Process"
                    Splash.SetDescription(String.Format("Procesando {0}/{1}", e.Response.IntValue, CountRows))
                    ' With IntValue 25 and CountRows 200 the result is 12.5, which Convert.ToInt32
                    ' rounds to 12; Math.Max keeps the divisor at 1 when CountRows is 0.
                    Dim _TmpValue As Double = (100 * e.Response.IntValue) / (Math.Max(1, CountRows))
                    Splash.SetProgressValue(Convert.ToInt32(_TmpValue))
                Case "ProcessM"
                    SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "CHECKDATA"
                    SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "LOADDATA"
                    SplashI.Hide()
                    GridControlReport.DataSource = e.Response.TableValue
                    ' A non-empty DictionaryList must hold at least two entries: index 0 is the
                    ' employee count and index 1 is the receipt count.
                    If e.Response.DictionaryList.Count > 0 Then
                        TextEditNumEmployee.Text = e.Response.DictionaryList(0).Value
                        TextEditRecibos.Text = e.Response.DictionaryList(1).Value
                        CountTrabajadores = e.Response.DictionaryList(0).Value
                        CountComprobantes = e.Response.DictionaryList(1).Value
                    End If
                    ' Rows present means data is loaded, so Cancel and Import are offered and
                    ' Prepare is blocked; no rows reverses all three.
                    If e.Response.TableValue.Rows.Count > 0 Then
                        BarButtonItemCancel.Enabled = True
                        BarButtonItemPrepare.Enabled = False
                        BarButtonItemImport.Enabled = True
                    Else
                        BarButtonItemPrepare.Enabled = True
                        BarButtonItemCancel.Enabled = False
                        BarButtonItemImport.Enabled = False
                    End If
                    ' Every fresh load means the new data has not yet been exported.
                    HasImport = False
                Case "LoadXMLBASE"
                    SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)

                Case "LoadXMLBASEHIDE"
                    SplashI.Hide()
                ' LoadData here requests the prepared data; its LOADDATA response sets the button
                ' states again after Import is enabled below.
                Case "FIN" 'Cuando el Prepare termina, se hace visible el botón Importar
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
                    ' Bitacora.Id is set back to 0 after a finished import; CheckTypeImport and
                    ' LoadData then refresh RadioGroup2 and the grid.
                    Bitacora.Id = 0
                    CheckTypeImport()
                    LoadData()

            End Select
        Catch ex As Exception
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub
    Public Sub CanceThread()
        ' Cancels and aborts only when CallBack holds a thread; with no running task, closing the
        ' form does nothing here.
        If CallBack.ThreadToRun IsNot Nothing Then
            CallBack.CancelTask()
            CallBack.Abort()
        End If
    End Sub
    Private Sub xINIC120010_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        CanceThread()
    End Sub
    Private Sub xINIC120010_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

    End Sub
End Class
