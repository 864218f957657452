' Loads a TXT payroll file in two stages: Prepare checks the file on a background thread, and
' Import then migrates the prepared data into the accumulated totals. Both stages start their work
' through the same CLS_BackgroundCallBack. Its GralCallBack event sends back step codes, and one
' handler uses them to drive two loading splashes, a progress count, the error grid and the
' enabled state of the buttons. Import becomes available only after Prepare reports no error rows,
' or when the user checks the force box. Import then either replaces the totals for a chosen year
' and month, or runs a full migration in the mode picked in RadioGroup1.
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports DevExpress.XtraEditors.Controls
Imports GarreVel.BusinessLayer
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Namespace Forms
Public Class xINC140012
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "Properties"
#Region "Global Instance"
    ''' <summary>
    ''' Shared by Prepare and Import, so every background step of either one reaches
    ''' CallBack_GralCallBack.
    ''' </summary>
    Private CallBack As CLS_BackgroundCallBack
    ''' <summary>
    ''' Splash shows a counted progress bar for row processing, while SplashI is an indeterminate
    ''' splash for steps with no known length.
    ''' </summary>
    Private Splash As CTRL_LoadingSplash
    Private SplashI As CTRL_LoadingSplash
    Private ImportCatalogueBAL As CLS_ImportCatalogoNomina_BAL
#End Region

#Region "Local Instance"

    ''' <summary>
    ''' Set by the COUNTTOTAL step and used by PROCESS as the denominator of the percentage.
    ''' </summary>
    Private CountRows As Integer = 0
    Private TypeFileExcel As String = String.Empty
    ''' <summary>
    ''' Set to True when FINISHED returns error rows, and switched by the force check box.
    ''' </summary>
    Private ErrorFile As Boolean

    ''' <summary>
    ''' Defaults to matching by RFC, and is passed to both PrepareNew and ExectStoredMigration.
    ''' </summary>
    Private _ByRFC As Boolean = True
    Public Property ByRFC As Boolean
        Get
            Return _ByRFC
        End Get
        Set(value As Boolean)
            _ByRFC = value
        End Set
    End Property

#End Region

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Passed as is to PrepareNew, and when it already holds rows, the file picker is disabled at
    ''' load.
    ''' </summary>
    Dim m_DataAcum As DataTable
    Public Property DataAcum() As DataTable
        Get
            Return m_DataAcum
        End Get
        Set(value As DataTable)
            m_DataAcum = value
        End Set
    End Property
#End Region

#Region "Control Events"
    Private Sub ButtonEditFile_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditFile.ButtonClick
        Try
            Dim CtrlIdx As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)
            Using DialogToFile As New OpenFileDialog()
                ' Only .txt files can be picked, matching what Prepare expects.
                DialogToFile.Filter = ("TXT files|*.txt")
                If DialogToFile.ShowDialog = Windows.Forms.DialogResult.OK Then
                    CtrlIdx.Text = DialogToFile.FileName
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditFile_ButtonClick:{0}", ex.Message))
        End Try
    End Sub
    Private Sub xINC140012_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            CallBack = New CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack

            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.DoughnutProgressBar, Nothing)
            SplashI = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.IndeterminateTextProgressBarAndGif)
            ImportCatalogueBAL = New CLS_ImportCatalogoNomina_BAL
            ' Import and force stay disabled until a Prepare run reaches FINISHED or TXTERROR.
            BarButtonItemImport.Enabled = False
            CheckEditForzar.Enabled = False
            FormNameBarStaticItem.Caption = Me.Name

            If Not m_DataAcum Is Nothing Then
                If m_DataAcum.Rows.Count > 0 Then
                    Me.ButtonEditFile.Enabled = False
                End If
            End If

            ' Fills the year list from the NumeroAnio column, and the month list below from
            ' NombreMes. Import maps the month by its list position, so the order of GetMonths
            ' rows matters.
            Dim YearTable As DataTable = ImportCatalogueBAL.GetYears
            Me.YearComboBoxEdit.Properties.Items.Clear()
            For Each rowYear As DataRow In YearTable.Rows
                Me.YearComboBoxEdit.Properties.Items.Add(rowYear("NumeroAnio").ToString)
            Next

            Dim MonthTable As DataTable = ImportCatalogueBAL.GetMonths
            Me.MonthComboBoxEdit.Properties.Items.Clear()
            For Each rowMonth As DataRow In MonthTable.Rows
                Me.MonthComboBoxEdit.Properties.Items.Add(rowMonth("NombreMes").ToString)
            Next

        Catch ex As Exception
            ' The message text starts with a bare colon before the exception text.
            MessageBox.Show(String.Format(":{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Methods"
    Private Sub BarButtonItemPreparar_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemPreparar.ItemClick
        Try
            ' Prepare is re-enabled only by the ERROR, FINISHED or TXTERROR callbacks, or right
            ' away when no file is chosen.
            BarButtonItemPreparar.Enabled = False
            Dim FileTextName As String = Me.ButtonEditFile.Text
            Dim ImportCatalogue As New CLS_ImportCatalogoNomina_BAL
            ' Copies the flag and table reference into locals so the worker lambda captures their
            ' values at click time.
            Dim ByRFC_Local As Boolean = Me._ByRFC
            Dim DataTableAcum_local = Me.m_DataAcum

            If Not String.IsNullOrEmpty(FileTextName) Then
                CallBack.RunMethod(New System.Threading.Thread(Sub() ImportCatalogue.PrepareNew(CallBack, FileTextName, ByRFC_Local, DataTableAcum_local)))
                ' Checks the DataError table of this same instance and, if it has rows, opens it
                ' in a separate xINC490010 form.
                If ImportCatalogue.DataError.Rows.Count > 0 Then
                    Dim ErrorForm As New xINC490010()
                    ErrorForm.DataAcum = ImportCatalogue.DataError
                    ErrorForm.Show()
                End If
            Else
                MessageBox.Show("No se tiene Selecciona un Archivo .TXT")
                BarButtonItemPreparar.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Sub CallBack_GralCallBack(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)
        Try
            ' StepCustom is a plain string code, and any code not listed here is ignored.
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.Hide()
                    SplashI.Hide()
                    BarButtonItemPreparar.Enabled = True
                Case "OPENSPLASIMA"
                    SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "CLOSESPLASIMA"
                    SplashI.Hide()
                Case "OPENSPLASPROSS"
                    ' An error text sent with this step is shown before the progress splash opens
                    ' at zero.
                    If Not String.IsNullOrWhiteSpace(e.Response.MssgError) Then MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.SetProgressValue(0)
                    Splash.Show("Procesando", "Cargando...")
                Case "COUNTTOTAL"
                    CountRows = e.Response.IntValue
                    Splash.SetProgressValue(0)
                    Splash.Show("Procesando", "Cargando...")
                Case "PROCESS"
                    Splash.SetDescription(String.Format("Procesando {0}/{1}", e.Response.IntValue, CountRows))
                    ' Example: IntValue 50 with CountRows 200 gives 25. Math.Max keeps the divisor
                    ' at least 1 when no COUNTTOTAL arrived or it sent zero.
                    Dim Porcent = CType((100 * e.Response.IntValue) / Math.Max(1, CountRows), Double)
                    Splash.SetProgressValue(Porcent)
                Case "CLOSESPLASPROSS"
                    Splash.Hide()
                Case "FINISHED"
                    Splash.Hide()
                    ' Resets the record and worker counters before they are recomputed from the
                    ' result table.
                    TextEditRegistros.Text = 0
                    TextEditTrabajadores.Text = 0

                    BarButtonItemPreparar.Enabled = True

                    ' Unchecking force can raise CheckedChanged, which disables Import. This
                    ' happens before the line below that may enable Import again when there are no
                    ' errors.
                    Me.CheckEditForzar.Checked = False

                    Me.CheckEditForzar.Enabled = False
                    If Not e.Response.TableValue Is Nothing Then
                        If e.Response.TableValue.Rows.Count > 0 Then
                            Splash.Hide()
                            SplashI.Show("Validado Acumulados", "...")
                            ErrorFile = True
                            GridControlGrlError.DataSource = e.Response.TableValue
                            TextEditRegistros.Text = e.Response.TableValue.Rows.Count

                            Dim DVErrors As New DataView(e.Response.TableValue)
                            ' Keeps distinct NumEmpleado values only. For example, 5 error rows
                            ' for 2 employees show 5 records and 2 workers.
                            Dim DTRegistros As DataTable = DVErrors.ToTable(True, "NumEmpleado")
                            TextEditTrabajadores.Text = DTRegistros.Rows.Count
                            GridControlGrlError.RefreshDataSource()
                        Else
                            ' Import is enabled here only when the result table exists and is
                            ' empty. A Nothing table just clears the grid.
                            BarButtonItemImport.Enabled = True
                        End If
                    Else
                        GridControlGrlError.DataSource = Nothing
                    End If
                    Splash.Hide()
                    SplashI.Hide()
                    CheckEditForzar.Enabled = True
                    BarButtonItemPreparar.Enabled = True
                    Dim MessageImport As String = "Importación terminada"
                    ' A detail message from the response replaces the default completion text.
                    If Not String.IsNullOrWhiteSpace(e.Response.MssgDet) Then
                        MessageImport = e.Response.MssgDet
                    End If
                    MessageBox.Show(MessageImport, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Unlike FINISHED, TXT line errors open in a separate xINC490010 form and are not
                ' bound to the grid.
                Case "TXTERROR"
                    Splash.Hide()
                    BarButtonItemPreparar.Enabled = True
                    Me.CheckEditForzar.Checked = False
                    Me.CheckEditForzar.Enabled = False
                    If Not e.Response.TableValue Is Nothing Then
                        If e.Response.TableValue.Rows.Count > 0 Then
                            Splash.Hide()
                            Dim MessageImport As String = "Error en TXT. Revisar las siguientes lineas:"
                            If Not String.IsNullOrWhiteSpace(e.Response.MssgDet) Then
                                MessageImport = e.Response.MssgDet
                            End If
                            MessageBox.Show(MessageImport, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Dim ErrorForm As New xINC490010()
                            ErrorForm.DataAcum = e.Response.TableValue
                            ErrorForm.Show()
                        Else
                            BarButtonItemImport.Enabled = True
                        End If
                    Else
                        GridControlGrlError.DataSource = Nothing
                    End If
                    SplashI.Hide()
                    CheckEditForzar.Enabled = True
                    BarButtonItemPreparar.Enabled = True
            End Select
        Catch ex As Exception
            ' Rethrows with the handler name prefixed, instead of showing a message box.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Acts only when a thread has been assigned. It signals the task to cancel and then aborts it.
    ''' </summary>
    Public Overloads Sub CanceThread()
        If Not CallBack.ThreadToRun Is Nothing Then
            CallBack.CancelTask()
            CallBack.Abort()
        End If
    End Sub
    Private Sub BarButtonItemImport_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemImport.ItemClick
        Try

            Dim ImportCatalogue As New CLS_ImportCatalogoNomina_BAL
            ImportCatalogue.CallBack = CallBack
            ' Both year and month must have text to take the monthly path. Otherwise the
            ' RadioGroup1 mode decides the migration.
            If Not String.IsNullOrEmpty(YearComboBoxEdit.Text.ToString) And Not String.IsNullOrEmpty(MonthComboBoxEdit.Text.ToString) Then
                Dim Bimestre As String = String.Empty
                ' Pairs months by list position into bimesters, for example index 4 or 5 gives
                ' Bimestre_3. Any index outside 0 to 11 leaves it empty.
                Select Case MonthComboBoxEdit.SelectedIndex
                    Case 0, 1
                        Bimestre = "Bimestre_1"
                    Case 2, 3
                        Bimestre = "Bimestre_2"
                    Case 4, 5
                        Bimestre = "Bimestre_3"
                    Case 6, 7
                        Bimestre = "Bimestre_4"
                    Case 8, 9
                        Bimestre = "Bimestre_5"
                    Case 10, 11
                        Bimestre = "Bimestre_6"
                End Select

                ' Keys are stored procedure style parameter names, and the same table is passed to
                ' both the substitution and the monthly migration.
                Dim ParamMigration As New Hashtable
                ParamMigration.Add("@MES_SOURCE", MonthComboBoxEdit.Text.ToString)
                ParamMigration.Add("@BIMESTRE", Bimestre)
                ParamMigration.Add("@ANIO_SOURCE", YearComboBoxEdit.Text.ToString)

                ' The monthly replacement must succeed before the migration thread starts. On
                ' failure the method returns and nothing runs in the background.
                Dim Exito As Boolean = ImportCatalogue.SustituirAcumByMonth(ParamMigration)

                If Exito = False Then
                    MessageBox.Show("Error en acumulados Trab_byMonth")
                    Return
                End If


                CallBack.RunMethod(New System.Threading.Thread(Sub() ImportCatalogue.ExectStoredMigrationbyMonth(ParamMigration)))
            Else
                ' Index 0 converts to False, so only the first option clears the accumulated
                ' payroll first.
                If Convert.ToBoolean(RadioGroup1.SelectedIndex) = False Then
                    ImportCatalogue.LimpiarAcumuladosNomina()
                End If

                ' The third option replaces the accumulated worker totals and stops if that fails.
                ' The second option neither clears nor replaces.
                If RadioGroup1.SelectedIndex = 2 Then
                    Dim Exito As Boolean = ImportCatalogue.SustituirAcum()
                    If Exito = False Then
                        MessageBox.Show("Error en acumulados Trab")
                        Return
                    End If
                End If

                Dim ByRfcLocal As Boolean = Me._ByRFC
                Dim Cancelar As Boolean = False
                ' The fourth option runs the same migration with the cancel flag set to True.
                If RadioGroup1.SelectedIndex = 3 Then
                    Cancelar = True
                End If

                CallBack.RunMethod(New System.Threading.Thread(Sub() ImportCatalogue.ExectStoredMigration(ByRfcLocal, Cancelar)))
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemImport_ItemClick:{0}", ex.Message))
        End Try
    End Sub
    Private Sub BarButtonItemExport_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExport.ItemClick
        ' Exports whatever the error grid currently shows, which after FINISHED is the error table
        ' returned by Prepare.
        CLS_Excel.ExportAndOpenExcelFile(GridControlGrlError)
    End Sub

    Private Sub CheckEditForzar_CheckedChanged(sender As Object, e As EventArgs) Handles CheckEditForzar.CheckedChanged
        Try
            If CheckEditForzar.Checked Then
                ErrorFile = False 'forza la carga ignorado los errores.
                BarButtonItemImport.Enabled = True
            Else
                ErrorFile = True
                BarButtonItemImport.Enabled = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RadioGroup1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioGroup1.SelectedIndexChanged
    End Sub
#End Region

End Class
End Namespace
