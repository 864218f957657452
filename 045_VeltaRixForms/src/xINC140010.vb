Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports GarreVel.BusinessLayer
Imports LORVAVEX.MINETRA.WinForms

Public Class xINC140010
    Private CallBack As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    Private Splash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Private SplashI As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Private ImportCatalogueBAL As CLS_ImportCatalogoNomina_BAL
    Private CountRows As Integer = 0
    Private TypeFileExcel As String = String.Empty

    Private ErrorFile As Boolean

    Public Property ByRFC As Boolean = True

    Private m_DataAcum As DataTable

    Public Property DataAcum As DataTable
        Get
            Return m_DataAcum
        End Get
        Set(value As DataTable)
            m_DataAcum = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Evento ButtonPressed del control ButtonEditFile
    ''' </summary>
    ''' <param name="sender">Objeto tipo ButtonEdit</param>
    ''' <param name="e">Argumentos del evento</param>
    ''' <remarks>Muestra un cuadro de diálogo de exploración de archivos, acotando la selección a archivos tipo "excel"(.xls, .xlsx). 
    ''' La ruta del archivo seleccionado se coloca en el control</remarks>
    Private Sub ButtonEditFile_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditFile.ButtonClick
        Try
            Dim control As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)
            Dim openFileDialog As New OpenFileDialog()
            openFileDialog.Filter = "Excel|*.xls;*.xlsx"
            If openFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                control.Text = openFileDialog.FileName
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditFile_ButtonClick:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Evento Load de la forma
    ''' </summary>
    ''' <param name="sender">Objeto tipo xINC140010</param>
    ''' <param name="e">Argumentos del evento</param>
    Private Sub xINC140010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            CallBack = New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Progress, DevExpress.Utils.HorzAlignment.Default)
            SplashI = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Gif, DevExpress.Utils.HorzAlignment.Default)
            ImportCatalogueBAL = New CLS_ImportCatalogoNomina_BAL
            ' Import stays unavailable until a Prepare finishes.
            BarButtonItemImport.Enabled = False
            If String.IsNullOrWhiteSpace(ButtonEditFile.Text) Then
                ' Without a chosen file, a default path under the current directory is proposed.
                ButtonEditFile.Text = String.Format("{0}\Exportar\Hist_Acumulados.xls", Environment.CurrentDirectory)
            End If
            CheckEditForzar.Enabled = False
            FormNameBarStaticItem.Caption = Me.Name

            ' When a table with rows was supplied, the file selector is locked. That table is
            ' passed to Prepare along with the path.
            If m_DataAcum IsNot Nothing Then
                If m_DataAcum.Rows.Count > 0 Then
                    ButtonEditFile.Enabled = False
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format(":{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Evento ItemClick del objeto BarButtonItemPreparar
    ''' </summary>
    ''' <param name="sender">Objeto tipo ButtonItem</param>
    ''' <param name="e">Argumentos del evento</param>
    ''' <remarks>Lee y valida el archivo en segundo plano mediante el método Prepare de CLS_ImportCatalogoNomina_BAL
    ''' </remarks>
    Private Sub BarButtonItemPreparar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemPreparar.ItemClick
        Try
            ' Disabled to stop a second Prepare while one is running. Only the ERROR and FINISHED
            ' steps enable it again.
            BarButtonItemPreparar.Enabled = False
            Dim FilePath = ButtonEditFile.Text
            Dim ImportCatalogueBAL As New CLS_ImportCatalogoNomina_BAL
            ' Copied before the thread starts, so later changes to ByRFC or DataAcum do not affect
            ' a running Prepare.
            Dim ByRFCValue As Boolean = _ByRFC
            Dim DataAcumValue As DataTable = m_DataAcum
            CallBack.RunMethod(New Threading.Thread(Sub() ImportCatalogueBAL.Prepare(CallBack, FilePath, ByRFCValue, DataAcumValue)))
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Evento GralCallBack de objeto CallBack
    ''' </summary>
    ''' <param name="sender">Objeto tipo CallBack</param>
    ''' <param name="e">Argumentos del evento</param>
    ''' <remarks>Coloca la lista de posibles conceptos con error en el grid</remarks>
    Private Sub CallBack_GralCallBack(sender As Object, e As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.Hide()
                    SplashI.Hide()
                    BarButtonItemPreparar.Enabled = True
                Case "ERRORIMPORT"
                    ' The staged rows are kept after a failed import, so it may be run again.
                    BarButtonItemImport.Enabled = True
                Case "OPENSPLASIMA"
                    SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "CLOSESPLASIMA"
                    SplashI.Hide()

                Case "OPENSPLASPROSS"
                    Splash.SetProgressValue(0)
                    Splash.Show("Procesando", "Cargando...")
                Case "COUNTTOTAL"
                    ' COUNTTOTAL must come before the PROCESS steps. Otherwise the progress uses
                    ' the previous run's total.
                    CountRows = e.Response.IntValue

                    Splash.SetProgressValue(0)
                    Splash.Show("Procesando", "Cargando...")
                Case "PROCESS"
                    Dim ValAux As Double
                    Splash.SetDescription(String.Format("Procesando {0}/{1}", e.Response.IntValue, CountRows))
                    ' Gives a percentage of CountRows. For example, row 250 of 1000 gives 25.
                    ' Math.Max keeps the divisor at least 1 when COUNTTOTAL was zero or never
                    ' arrived.
                    ValAux = (100 * e.Response.IntValue) / Math.Max(1, CountRows)

                    Splash.SetProgressValue(ValAux)
                Case "CLOSESPLASPROSS"
                    Splash.Hide()
                Case "FINISHED"

                    Splash.Hide()
                    ' Counters go back to 0 so a result without errors does not keep the previous
                    ' run's numbers.
                    TextEditRegistros.Text = 0
                    TextEditTrabajadores.Text = 0
                    BarButtonItemPreparar.Enabled = True

                    ' Resetting Checked raises CheckedChanged when it was checked, which sets
                    ' ErrorFile and disables Import again. A forced import must be re-confirmed
                    ' after each Prepare.
                    CheckEditForzar.Checked = False
                    CheckEditForzar.Enabled = False

                    ' Import is enabled here only when the result table has no rows. With rows,
                    ' Import can only be enabled through CheckEditForzar.
                    If e.Response.TableValue IsNot Nothing Then
                        If e.Response.TableValue.Rows.Count > 0 Then
                            Splash.Hide()
                            SplashI.Show("Validado Acumulados", "...")
                            ErrorFile = True
                            GridControlGrlError.DataSource = e.Response.TableValue

                            TextEditRegistros.Text = e.Response.TableValue.Rows.Count

                            Dim view As New DataView(e.Response.TableValue)

                            ' Counts distinct employees among the error rows. For example, errors
                            ' for employees 10, 10 and 12 give 3 records and 2 workers.
                            Dim distinctValues As DataTable = view.ToTable(True, "NumEmpleado")


                            TextEditTrabajadores.Text = distinctValues.Rows.Count

                            GridControlGrlError.RefreshDataSource()
                        Else
                            BarButtonItemImport.Enabled = True
                        End If

                    Else
                        GridControlGrlError.DataSource = Nothing
                    End If
                    Splash.Hide()
                    SplashI.Hide()

                    ' The force option becomes available after every completed Prepare, with or
                    ' without errors.
                    CheckEditForzar.Enabled = True
                    BarButtonItemPreparar.Enabled = True

                    Dim msg As String = "Importación terminada"
                    ' A detail message from the background task replaces the default text.
                    If Not String.IsNullOrWhiteSpace(e.Response.MssgDet) Then msg = e.Response.MssgDet
                    MessageBox.Show(msg, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End Select
        Catch exerr As Exception
            ' The exception is rethrown to the code that raised GralCallBack, with this method's
            ' name prefixed to the message.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", exerr.Message))
        End Try
    End Sub

    Public Sub CanceThread()
        ' Cancelling only acts once a background thread has been started.
        If CallBack.ThreadToRun IsNot Nothing Then
            CallBack.CancelTask()
            CallBack.Abort()
        End If
    End Sub

    ''' <summary>
    ''' Evento ItemClick del objeto BarButtonItemImport
    ''' </summary>
    ''' <param name="sender">Objeto tipo ButtonItem</param>
    ''' <param name="e">Argumentos del evento</param>
    ''' <remarks>Según el tipo de importación seleccionado, 
    ''' se invoca al método ExectStoredMigration de CLS_ImportCatalogoNomina_BAL en segundo plano
    ''' </remarks>
    Private Sub BarButtonItemImport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemImport.ItemClick
        Try
            BarButtonItemImport.Enabled = False
            Dim Migration As CLS_ImportCatalogoNomina_BAL
            Migration = New CLS_ImportCatalogoNomina_BAL

            Migration.CallBack = CallBack
            ' Only index 0 ("Carga Inicial") converts to False, so existing accumulated totals are
            ' cleared only for an initial load. An index of -1 (nothing selected) converts to True
            ' and clears nothing.
            If Convert.ToBoolean(RadioGroup1.SelectedIndex) = False Then
                Migration.LimpiarAcumuladosNomina()
            End If
            ' For "Sustituir Meses", SustituirAcum runs on the UI thread before the background
            ' migration. If it returns False, the migration is never started.
            If RadioGroup1.SelectedIndex = 2 Then
                If Migration.SustituirAcum() = False Then
                    MessageBox.Show("Error en acumulados Trab")
                    BarButtonItemImport.Enabled = True
                    Exit Sub
                End If
            End If
            ' Option values are copied into locals so the background thread uses the values read
            ' at click time on the UI thread.
            Dim ByRFCValue As Boolean = _ByRFC
            Dim Cancelar As Boolean = False
            ' Index 3 ("Cancelar") is passed to ExectStoredMigration as a flag rather than handled
            ' here.
            If RadioGroup1.SelectedIndex = 3 Then
                Cancelar = True
            End If
            CallBack.RunMethod(New Threading.Thread(Sub() Migration.ExectStoredMigration(ByRFCValue, Cancelar)))
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemImport_ItemClick:{0}", ex.Message))
            BarButtonItemImport.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Evento ItemClick del objeto BarButtonItemExportar
    ''' </summary>
    ''' <param name="sender">Objeto tipo ButtonItem</param>
    ''' <param name="e">Argumentos del evento</param>
    ''' <remarks>Exporta y abre el archivo excel con los registros del GridControl</remarks>
    Private Sub BarButtonItemExport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExport.ItemClick
        Common.Classes.CLS_Excel.ExportAndOpenExcelFile(GridControlGrlError)
    End Sub


    ''' <summary>
    ''' Evento CheckedChanged del objeto CheckEditForzar
    ''' </summary>
    ''' <param name="sender">Objeto tipo CheckEdit</param>
    ''' <param name="e">Argumentos del evento</param>
    ''' <remarks>Habilita la importación aun con errores cuando la opción está marcada</remarks>
    Private Sub CheckEditForzar_CheckedChanged(sender As Object, e As EventArgs) Handles CheckEditForzar.CheckedChanged
        Try
            ' Unchecking disables Import even if the last validation found no errors.
            If CheckEditForzar.Checked Then
                ErrorFile = False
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
End Class
