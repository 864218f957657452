' Drives a two-stage payroll receipt import form: a prepare step loads source data, and an import
' step runs the migration and writes log records. Load reads the saved configuration and gives one
' CLS_BackgroundCallBack instance to both business objects. All background work (preparing,
' loading the summary grid, migrating) starts through CallBack.RunMethod, and its progress and
' results come back only through CallBack_GralCallBack. That handler switches the toolbar buttons
' between stages and shows the splash controls. The Bitacora object is filled by Import, later
' marked ERROR by the callback on failure, and its Id is reset when an import finishes.
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports DevExpress.Data

Namespace Forms
Public Class xINC120010back
    ''' <summary>
    ''' Receives the shared CallBack in Load so that InitGetReceiptBACK reports back through
    ''' CallBack_GralCallBack.
    ''' </summary>
    Dim gMaestraBAL As CLS_gMaestra_BAL
    Dim CallBack As CLS_BackgroundCallBack
    Dim Splash As CTRL_LoadingSplash
    Dim SplashI As CTRL_LoadingSplash
    Dim ConfigNorberiaInfo As CLS_NorberiaConfig_INFO
    Dim ConfigNorberiaBLL As CLS_NorberiaConfig_BAL
    ''' <summary>
    ''' Total step count taken from the "Init" callback and used as the denominator for "Process"
    ''' percentages.
    ''' </summary>
    Dim CountRows As Integer = 0
    Dim IdBitacora As Integer = 0
    Dim Bitacora As CLS_BitacoraImportacion_INFO
    Dim BitacoraBLL As CLS_BitacoraImportacion_BAL
    Dim ImportBLL As CLS_ImportNomiva_BAL
    ''' <summary>
    ''' True once the grid has been exported to Excel for the current data. Import skips a second
    ''' export while it is set, and each "LOADDATA" callback clears it.
    ''' </summary>
    Private HasImport As Boolean
    Dim CheckMonth As Boolean = True
    ''' <summary>
    ''' Employee and receipt totals taken from the "LOADDATA" callback. Import copies them into the
    ''' log record only when both are greater than zero.
    ''' </summary>
    Dim CountTrabajadores As Integer
    Dim CountComprobantes As Integer

    ''' <summary>
    ''' Selects automatic mode. When set, the saved year and month are used, and the log is marked
    ''' "Automatico" instead of "Manual".
    ''' </summary>
    Dim _Process As Boolean = False

    Public Property Process() As Boolean
        Get
            Return _Process
        End Get
        Set
            _Process = Value
        End Set
    End Property

    ''' <summary>
    ''' CallBack must exist and be handed to both business objects before LoadData runs, because
    ''' LoadData does nothing while CallBack is Nothing.
    ''' </summary>
    Private Sub xINIC120010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            FormNameBarStaticItem.Caption = Me.Name
            Bitacora = New CLS_BitacoraImportacion_INFO()
            BitacoraBLL = New CLS_BitacoraImportacion_BAL()

            CallBack = New CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack

            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Progress, DevExpress.Utils.HorzAlignment.Default)
            SplashI = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Splash, DevExpress.Utils.HorzAlignment.Default)

            ConfigNorberiaBLL = New CLS_NorberiaConfig_BAL
            ConfigNorberiaInfo = ConfigNorberiaBLL.GetConfig()

            gMaestraBAL = New CLS_gMaestra_BAL
            gMaestraBAL.CallBack = CallBack

            ImportBLL = New CLS_ImportNomiva_BAL
            ImportBLL.CallBack = CallBack

            ' With an "XML" origin, folder paths are shown and year and month are hidden. Any
            ' other origin does the reverse. The output path stays empty unless MoveFile is set.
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

            ' ListYear must fill the year list before EditValue is assigned below.
            ListYear()
            LoadData()
            CheckTypeImport()

            BarButtonItemCancel.Enabled = False
            BarButtonItemImport.Enabled = False
            BarButtonItemPrepare.Enabled = True
            FormNameBarStaticItem.Caption = Me.Name

            If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                ' The saved year is used only when Process is True and ProcessYear is non-empty.
                ' Otherwise the current year is used. For example, with Process False and a saved
                ' value present, the current year is still chosen. The month is chosen the same
                ' way.
                ComboBoxEditYear.EditValue = If(String.IsNullOrEmpty(ConfigNorberiaInfo.ProcessYear) OrElse Not _Process, Date.Now.Year, ConfigNorberiaInfo.ProcessYear)
                ComboBoxEditMonth.EditValue = If(String.IsNullOrEmpty(ConfigNorberiaInfo.processMonth) OrElse Not _Process, Date.Now.Month, ConfigNorberiaInfo.processMonth)
            End If

            CheckEditValidaUUID.Checked = True

            ' "Resumen" maps to index 0, any other non-empty text to 1, and empty or Nothing to 0.
            ' A change here can raise SelectedIndexChanged and reload the grid.
            RadioGroup1.SelectedIndex = If(Not String.IsNullOrEmpty(ConfigNorberiaInfo.TypeSummary), If(ConfigNorberiaInfo.TypeSummary = "Resumen", 0, 1), 0)

            ' Hides the code and concept columns in both views, because either view may become the
            ' grid's MainView later.
            If ConfigNorberiaInfo.TypeImport.Equals("CATALOGOSAT") Then
                GridViewDetails.Columns(GridViewDetails.Columns.ColumnByFieldName("Clave").AbsoluteIndex).Visible = False
                GridViewDetails.Columns(GridViewDetails.Columns.ColumnByFieldName("Concepto").AbsoluteIndex).Visible = False
                GridViewSummary.Columns(GridViewSummary.Columns.ColumnByFieldName("Clave").AbsoluteIndex).Visible = False
                GridViewSummary.Columns(GridViewSummary.Columns.ColumnByFieldName("Concepto").AbsoluteIndex).Visible = False
            End If

        Catch ex As Exception
            ' Only the message text is carried into the new exception, with the method name added
            ' in front.
            Throw New Exception(String.Format("xINIC120010_Load:{0}", ex.Message))
        End Try
    End Sub
    Private Sub RadioGroup1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioGroup1.SelectedIndexChanged
        Try
            Call LoadData()
        Catch ex As Exception
            Call MessageBox.Show(String.Format("RadioButtonDetail_CheckedChanged:{0}", ex.Message))
        End Try
    End Sub

    Private Sub BarButtonItemExport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExport.ItemClick
        Try
            ' The receipt count shown here comes from the "LOADDATA" callback. Text that is not
            ' numeric throws and is reported by the catch below.
            If Convert.ToInt32(TextEditRecibos.Text) > 0 Then
                ImportExcelSummary()
                ' Marks the data as exported so that Import does not open a second Excel file.
                HasImport = True
            Else
                MessageBox.Show("No hay datos", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            Call MessageBox.Show(String.Format("BarButtonItemExport_ItemClick:{0}", ex.Message))
        End Try
    End Sub

    Private Sub ButtonEditIn_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditIn.ButtonClick
        Try
            Dim EdtBtn As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)

            Dim FolderBrowser As New FolderBrowserDialog()

            If FolderBrowser.ShowDialog() = DialogResult.OK Then
                EdtBtn.Text = FolderBrowser.SelectedPath
            End If
        Catch ex As Exception
            Call MessageBox.Show(String.Format("ButtonEditIn_ButtonClick:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Empties the prepared data and reloads the grid. The later "LOADDATA" callback sets the
    ''' buttons again from the reloaded row count. Exceptions here are not caught.
    ''' </summary>
    Private Sub BarButtonItemCancel_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemCancel.ItemClick
        ImportBLL.TruncateBooks()
        Call LoadData()
        BarButtonItemImport.Enabled = False
        BarButtonItemPrepare.Enabled = True
    End Sub

    Private Sub BarButtonItemPrepare_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemPrepare.ItemClick
        Try

            ' Disabled first to block repeated clicks. It is enabled again by an "ERROR" callback,
            ' an "ERRORIMPORT" callback, or a "LOADDATA" callback that returns no rows.
            BarButtonItemPrepare.Enabled = False
            Dim Year As Integer = 0
            Dim Month As Integer = 0

            If Not ConfigNorberiaInfo.Origin.Equals("XML") Then


                ' Year and month are read on the UI thread before the worker thread starts. The
                ' lambda captures these local copies, not the combo boxes.
                Year = Convert.ToInt32(Me.ComboBoxEditYear.Text)
                Month = Convert.ToInt32(Me.ComboBoxEditMonth.Text)

                CallBack.RunMethod(New System.Threading.Thread(Sub()
                                                                   gMaestraBAL.InitGetReceiptBACK(Year, Month.ToString(), False)
                                                               End Sub))

            Else
                ' For XML origin, preparing only saves the chosen input folder to the
                ' configuration. No background work starts.
                ConfigNorberiaInfo.InputPath = ButtonEditIn.Text
                ConfigNorberiaBLL.Save(ConfigNorberiaInfo)
            End If

        Catch ex As Exception
            Call MessageBox.Show(String.Format("BarButtonItemPrepare_ItemClick:{0}", ex.Message))
        End Try
    End Sub

    Private Sub BarButtonItemImport_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemImport.ItemClick
        Call Import()
    End Sub
    ''' <summary>
    ''' If GetBitacoraCI returns True, the "Carga Inicial" option is disabled and index 1 is forced.
    ''' First throws if no item has that description. Any non-zero index shows LayoutControlItem11.
    ''' </summary>
    Sub CheckTypeImport()
        If BitacoraBLL.GetBitacoraCI() Then
            RadioGroup2.Properties.Items.Where(Function(x) x.Description = "Carga Inicial").First.Enabled = False
            RadioGroup2.SelectedIndex = 1
        End If

        If (Convert.ToBoolean(RadioGroup2.SelectedIndex)) Then
            LayoutControlItem11.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
        Else
            LayoutControlItem11.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        End If
    End Sub

    Sub LimpiarTablasXMl()
        Try
            Call ImportBLL.LimpiarTablasXML()
        Catch ex As Exception
            Call MessageBox.Show(String.Format("LimpiaTablas:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Index 0 shows GridViewSummary and requests False. Index 1 shows GridViewDetails and requests
    ''' True. The rows arrive later through the "LOADDATA" callback, which binds them to the grid.
    ''' </summary>
    Sub LoadData()
        Try
            If Not CallBack Is Nothing Then
                Dim IsSummary As Boolean = Convert.ToBoolean(Me.RadioGroup1.SelectedIndex)
                If IsSummary Then
                    Me.GridControlReport.MainView = GridViewDetails
                    If ConfigNorberiaInfo.TypeImport.Equals("CATALOGOSAT") Then
                        GridViewDetails.Columns(GridViewDetails.Columns.ColumnByFieldName("Clave").AbsoluteIndex).Visible = False
                        GridViewDetails.Columns(GridViewDetails.Columns.ColumnByFieldName("Concepto").AbsoluteIndex).Visible = False
                    End If

                    IsSummary = True
                Else
                    Me.GridControlReport.MainView = GridViewSummary
                    If ConfigNorberiaInfo.TypeImport.Equals("CATALOGOSAT") Then
                        GridViewSummary.Columns(GridViewSummary.Columns.ColumnByFieldName("Clave").AbsoluteIndex).Visible = False
                        GridViewSummary.Columns(GridViewSummary.Columns.ColumnByFieldName("Concepto").AbsoluteIndex).Visible = False
                    End If
                    IsSummary = False
                End If

                CallBack.RunMethod(New System.Threading.Thread(Sub()
                                                                   ImportBLL.GetSummaryDetails(IsSummary)
                                                               End Sub))
            End If
        Catch ex As Exception
            Call MessageBox.Show(String.Format("LoadData:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Exports whichever grid view is currently the MainView, so the file matches what RadioGroup1
    ''' shows.
    ''' </summary>
    Sub ImportExcelSummary()
        Try
            Call CLS_Excel.ExportAndOpenExcelFile(Me.GridControlReport)
        Catch ex As Exception
            Call MessageBox.Show(String.Format("ImportExcelSummary:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Fills the shared Bitacora before the migration thread starts. The "ERRORIMPORT" callback
    ''' later saves this same object with status ERROR.
    ''' </summary>
    Private Sub Import()
        Try
            Bitacora.Fecha = Date.Now
            Bitacora.Origen = ConfigNorberiaInfo.Origin
            Bitacora.UsuarioLogin = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login
            Bitacora.Proceso = If(Not _Process, "Manual", "Automatico")

            If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                Bitacora.Idproyecto = ConfigNorberiaInfo.IdProject
            End If

            ' Index 0 of RadioGroup2 clears the XML tables and logs "CI". A non-zero index logs
            ' "CO" and runs the unique-receipt check only when CheckEditValidaUUID is ticked.
            Bitacora.TipoImportacion = "CO"
            If (Not Convert.ToBoolean(RadioGroup2.SelectedIndex)) Then
                Call LimpiarTablasXMl()
                Bitacora.TipoImportacion = "CI"
            ElseIf (Convert.ToBoolean(RadioGroup2.SelectedIndex) AndAlso CheckEditValidaUUID.Checked) Then
                ImportBLL.ValidaReciboUNICO()
            End If

            ' Guarantees one Excel export per load of data, even if the user skipped the Export
            ' button.
            If Not HasImport Then
                Call ImportExcelSummary()
            End If

            CallBack.RunMethod(New System.Threading.Thread(Sub()
                                                               ImportBLL.ExectStoredMigration()
                                                           End Sub))

            ' All three buttons stay disabled until the "FINISHED" or error callbacks enable
            ' Prepare again.
            BarButtonItemCancel.Enabled = False
            BarButtonItemImport.Enabled = False
            BarButtonItemPrepare.Enabled = False

            Bitacora.Estatus = "OK"
            If Me.CountComprobantes > 0 AndAlso Me.CountTrabajadores > 0 Then
                Bitacora.TotalTrabajadores = Me.CountTrabajadores
                Bitacora.TotalComprobantes = Me.CountComprobantes
            End If


            ' One log record is saved per returned row, so a run covering three months writes
            ' three records that share the same fields apart from year, month and possibly type.
            Dim tblMonth As DataTable = BitacoraBLL.GetmonthsComprobante()

            Dim msjM As String = String.Empty
            Dim AnioComprobante As Integer = 0
            If tblMonth.Rows.Count > 0 Then
                For Each row As DataRow In tblMonth.Rows
                    ' AnioComprobante = 0 marks the first row. Only that row may keep "CI". Later
                    ' rows are logged as "CO". Each row is saved with its own year.
                    If (AnioComprobante = 0) Then
                        AnioComprobante = row("Anio")
                    Else
                        Bitacora.TipoImportacion = "CO"
                    End If
                    Bitacora.Anio = row("Anio")
                    Bitacora.Meses = row("Mes")
                    ' Progress is set to 100 only for XML origin. Other origins keep whatever
                    ' value the object already holds.
                    If ConfigNorberiaInfo.Origin.Equals("XML") Then
                        Bitacora.Progreso = 100
                    End If
                    BitacoraBLL.Save(Bitacora)
                Next
            End If
        Catch ex As Exception
            Call MessageBox.Show(String.Format("Import:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Adds the current year and the five years before it, six items in all. A form that is loaded
    ''' once gets each year once.
    ''' </summary>
    Sub ListYear()
        Try
            Dim Year(5) As Integer
            For i As Integer = 0 To 5
                ComboBoxEditYear.Properties.Items.Add(Now().Year - i)
            Next
        Catch ex As Exception
            Call MessageBox.Show(String.Format("ListYear:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on StepCustom. Splash shows the progress bar for preparing, and SplashI shows the
    ''' plain waiting screen for loading and migration.
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    ' The error cases reset the progress bar, show it briefly with the final
                    ' messages, then hide both splash controls so that neither stays on screen.
                    Me.Splash.SetProgressValue(0)
                    Me.Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Me.Splash.Hide()
                    Me.SplashI.Hide()
                    BarButtonItemPrepare.Enabled = True
                Case "ERRORIMPORT"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Me.Splash.SetProgressValue(0)
                    Me.Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Me.Splash.Hide()
                    Me.SplashI.Hide()
                    BarButtonItemPrepare.Enabled = True

                    ' Saves the record that Import filled in, now with status ERROR.
                    ' CheckTypeImport then updates the import-type choice from the stored log.
                    Bitacora.Estatus = "ERROR"
                    BitacoraBLL.Save(Me.Bitacora)

                    CheckTypeImport()

                Case "Init"
                    ' Events stay off from "Init" until "FIN" or "FINISHED" turns them back on.
                    Me.bEnableEvents = False
                    Me.Splash.SetProgressValue(0)
                    Me.Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    CountRows = e.Response.IntValue
                Case "Process"
                    Me.Splash.SetDescription(String.Format("Procesando {0}/{1}", e.Response.IntValue, CountRows))
                    ' Math.Max avoids division by zero when "Init" reported zero. Example: 25 of
                    ' 200 gives 12.5, and Math.Round rounds to even, so the bar shows 12.
                    Dim percent As Double = 100 * e.Response.IntValue / Math.Max(1, CountRows)
                    Me.Splash.SetProgressValue(Convert.ToInt32((Math.Round(percent))))

                Case "ProcessM"
                    Me.SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "CHECKDATA"
                    Me.SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "LOADDATA"
                    Me.SplashI.Hide()
                    GridControlReport.DataSource = e.Response.TableValue

                    ' Entry 0 holds the employee count and entry 1 the receipt count. A non-empty
                    ' list must therefore have at least two entries. The values are converted
                    ' implicitly when stored in the Integer fields.
                    If e.Response.DictionaryList.Count > 0 Then
                        TextEditNumEmployee.Text = e.Response.DictionaryList(0).Value
                        TextEditRecibos.Text = e.Response.DictionaryList(1).Value

                        CountTrabajadores = e.Response.DictionaryList(0).Value
                        CountComprobantes = e.Response.DictionaryList(1).Value
                    End If

                    ' Rows present means the data is prepared: Cancel and Import are enabled and
                    ' Prepare is locked. No rows returns the form to the prepare stage.
                    If e.Response.TableValue.Rows.Count > 0 Then
                        BarButtonItemCancel.Enabled = True
                        BarButtonItemPrepare.Enabled = False
                        BarButtonItemImport.Enabled = True
                    Else
                        BarButtonItemPrepare.Enabled = True
                        BarButtonItemCancel.Enabled = False
                        BarButtonItemImport.Enabled = False
                    End If

                    ' New data has not been exported yet, so the next Import will export it.
                    HasImport = False

                Case "LoadXMLBASE"
                    Me.SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "LoadXMLBASEHIDE"
                    Me.SplashI.Hide()

                ' End of the prepare step. The grid is reloaded, and Import is enabled again.
                Case "FIN"
                    Me.bEnableEvents = True
                    Me.Splash.SetProgressValue(0)
                    Me.Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Me.Splash.Hide()
                    MessageBox.Show("Carga terminada.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Call LoadData()

                    BarButtonItemImport.Enabled = True

                ' End of the migration. Resetting Bitacora.Id before the next run lets the record
                ' be saved as a new entry. CheckTypeImport may now disable "Carga Inicial".
                Case "FINISHED"
                    Me.bEnableEvents = True

                    Me.SplashI.Hide()
                    MessageBox.Show("Importación terminada.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    BarButtonItemPrepare.Enabled = True
                    Bitacora.Id = 0
                    CheckTypeImport()
                    Call LoadData()
            End Select

        Catch ex As Exception
            ' A failure while handling a step is raised again, keeping only the message with the
            ' handler name added in front.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when a worker thread has been assigned. The task is asked to cancel first and then
    ''' aborted.
    ''' </summary>
    Sub CanceThread()
        If Not (CallBack.ThreadToRun Is Nothing) Then
            CallBack.CancelTask()
            CallBack.Abort()
        End If
    End Sub

    Private Sub xINIC120010_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Call CanceThread()
    End Sub

    Private Sub xINIC120010_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub
End Class
End Namespace
