' Lets the user pick an Excel file (or use a table handed in through DataAcum), prepare and
' validate its rows on a background thread, and then run an import step. Both stages are started
' through the shared CLS_BackgroundCallBack, and all progress, errors and results come back
' through CallBack_GralCallBack as StepCustom strings that drive the two splashes and the buttons.
' The Load handler must run first, because it creates the callback, the splashes and the business
' object that the other handlers use. Importing is enabled only after a preparation finishes with
' no validation rows, or when the user ticks CheckEditForzar.
Imports System.Threading
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls

Namespace Forms
Public Class xINC140010
    Private CallBack As CLS_BackgroundCallBack
    Private Splash As CTRL_LoadingSplash
    Private SplashI As CTRL_LoadingSplash
    Private ImportCatalogueBAL As GarreVel.BusinessLayer.CLS_ImportCatalogoNomina_BAL
    ''' <summary>
    ''' Total row count from the "COUNTTOTAL" step, used as the denominator for progress
    ''' percentages.
    ''' </summary>
    Private CountRows As Integer = 0
    Private TypeFileExcel As String = String.Empty
    ''' <summary>
    ''' Set to True when validation returns error rows, and flipped by CheckEditForzar.
    ''' </summary>
    Private ErrorFile As Boolean
    ''' <summary>
    ''' Defaults to True and is passed to both Prepare and ExectStoredMigration.
    ''' </summary>
    Private _ByRFC As Boolean = True
    ''' <summary>
    ''' When this holds rows, the file picker is disabled on Load and the table is passed to
    ''' Prepare.
    ''' </summary>
    Private m_DataAcum As DataTable

    Public Property ByRFC() As Boolean
        Get
            Return _ByRFC
        End Get
        Set(value As Boolean)
            _ByRFC = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form loads for the file picker to be disabled.
    ''' </summary>
    Public Property DataAcum() As DataTable
        Get
            Return m_DataAcum
        End Get
        Set(value As DataTable)
            m_DataAcum = value
        End Set
    End Property

    Private Sub ButtonEditFile_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditFile.ButtonClick
        Try
            Dim ButtonEditCarga As DevExpress.XtraEditors.ButtonEdit = DirectCast(sender, DevExpress.XtraEditors.ButtonEdit)
            Dim Buscador As New OpenFileDialog
            Buscador.Filter = "Excel|*.xls;*.xlsx"
            If Buscador.ShowDialog = Windows.Forms.DialogResult.OK Then
                ButtonEditCarga.Text = Buscador.FileName
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditFile_ButtonClick:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Creates the callback and splashes before any background work can start, and keeps import
    ''' disabled until a preparation result allows it.
    ''' </summary>
    Private Sub xINC140010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            CallBack = New CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.ProgressBar, DevExpress.Utils.HorzAlignment.Default)
            SplashI = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.InfiniteProgress, DevExpress.Utils.HorzAlignment.Default)
            ImportCatalogueBAL = New GarreVel.BusinessLayer.CLS_ImportCatalogoNomina_BAL
            BarButtonItemImport.Enabled = False
            If (String.IsNullOrWhiteSpace(ButtonEditFile.Text)) Then
                ' With no path given, defaults to Exportar\Hist_Acumulados.xls under the current
                ' working directory.
                ButtonEditFile.Text = String.Format("{0}\Exportar\Hist_Acumulados.xls", Environment.CurrentDirectory)
            End If
            CheckEditForzar.Enabled = False
            FormNameBarStaticItem.Caption = Name
            If (m_DataAcum IsNot Nothing) Then
                If (m_DataAcum.Rows.Count > 0) Then
                    ButtonEditFile.Enabled = False
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format(":{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The button stays disabled until an "ERROR" or "FINISHED" step re-enables it, so only one
    ''' preparation is started at a time from this form.
    ''' </summary>
    Private Sub BarButtonItemPreparar_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemPreparar.ItemClick
        Try
            Me.BarButtonItemPreparar.Enabled = False
            Dim dir As String = Me.ButtonEditFile.Text
            Dim oBal As New GarreVel.BusinessLayer.CLS_ImportCatalogoNomina_BAL
            ' The thread's arguments are fixed at click time, so reassigning ByRFC or DataAcum
            ' later does not change what the running thread receives.
            Dim PrepByRFC As Boolean = _ByRFC
            Dim PrepDataAcum As DataTable = m_DataAcum
            Me.CallBack.RunMethod(New Threading.Thread(Sub() oBal.Prepare(Me.CallBack, dir, PrepByRFC, PrepDataAcum)))
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            ' Dispatches on the step name sent by the background work, and steps not listed here
            ' are ignored.
            Select Case e.Response.StepCustom
                Case "PROCESS"
                    Me.Splash.SetDescription(String.Format("Procesando {0}/{1}", e.Response.IntValue, CountRows))
                    ' Math.Max avoids division by zero before "COUNTTOTAL" arrives; for example,
                    ' 50 of 200 rows gives 25, and 50 with CountRows still 0 gives 5000.
                    Dim Percent As Double = (100 * e.Response.IntValue) / Math.Max(1, CountRows)
                    Me.Splash.SetProgressValue(Convert.ToInt32(Math.Round(Percent)))
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Me.Splash.Hide()
                    Me.SplashI.Hide()
                    Me.BarButtonItemPreparar.Enabled = True
                Case "ERRORIMPORT"
                    ' The staged rows are kept after a failed import, so it may be run again.
                    Me.BarButtonItemImport.Enabled = True
                Case "OPENSPLASIMA"
                    Me.SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "CLOSESPLASIMA"
                    Me.SplashI.Hide()
                Case "OPENSPLASPROSS"
                    ' Shows MssgError in a message box before resetting and showing the progress
                    ' splash.
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Me.Splash.SetProgressValue(0)
                    Me.Splash.Show("Procesando", "Cargando...")
                Case "COUNTTOTAL"
                    Me.CountRows = e.Response.IntValue
                    Me.Splash.SetProgressValue(0)
                    Me.Splash.Show("Procesando", "Cargando...")
                Case "CLOSESPLASPROSS"
                    Me.Splash.Hide()
                Case "FINISHED"
                    Me.Splash.Hide()
                    Me.TextEditRegistros.Text = 0
                    Me.TextEditTrabajadores.Text = 0
                    Me.BarButtonItemPreparar.Enabled = True
                    ' Clearing the check fires CheckEditForzar_CheckedChanged, which disables
                    ' import; the branches below then decide whether to enable it again.
                    Me.CheckEditForzar.Checked = False
                    Me.CheckEditForzar.Enabled = False
                    ' A non-empty table holds validation errors, an empty one means the data is
                    ' valid, and Nothing clears the grid and leaves import disabled.
                    If (e.Response.TableValue IsNot Nothing) Then
                        If (e.Response.TableValue.Rows.Count > 0) Then
                            Me.Splash.Hide()
                            SplashI.Show("Validado Acumulados", "...")
                            ErrorFile = True
                            Me.GridControlGrlError.DataSource = e.Response.TableValue
                            Me.TextEditRegistros.Text = e.Response.TableValue.Rows.Count
                            Dim dv As DataView = New DataView(e.Response.TableValue)
                            ' Counts distinct NumEmpleado values; for example, 5 error rows for 2
                            ' employees show 5 records and 2 workers.
                            Dim TrabEmpleado = dv.ToTable(True, "NumEmpleado")
                            Me.TextEditTrabajadores.Text = TrabEmpleado.Rows.Count
                            Me.GridControlGrlError.RefreshDataSource()
                        Else
                            Me.BarButtonItemImport.Enabled = True
                        End If
                    Else
                        Me.GridControlGrlError.DataSource = Nothing
                    End If
                    Me.Splash.Hide()
                    Me.SplashI.Hide()
                    ' Forcing is offered after every finished preparation, so the user can import
                    ' despite listed errors.
                    Me.CheckEditForzar.Enabled = True
                    Me.BarButtonItemPreparar.Enabled = True
                    Dim error_msg As String = "Importación terminada"
                    If (Not String.IsNullOrWhiteSpace(e.Response.MssgDet)) Then
                        error_msg = e.Response.MssgDet
                    End If
                    MessageBox.Show(error_msg, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select
        Catch ex As Exception
            ' Re-throws with the handler name prefixed, so the caller sees the message but loses
            ' the original exception type.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Only acts if a thread was started, calling CancelTask before Abort.
    ''' </summary>
    Public Sub CanceThread()
        If Me.CallBack.ThreadToRun IsNot Nothing Then
            Me.CallBack.CancelTask()
            Me.CallBack.Abort()
        End If
    End Sub

    Private Sub BarButtonItemImport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemImport.ItemClick
        Try
            Me.BarButtonItemImport.Enabled = False
            Dim oBalImport As New GarreVel.BusinessLayer.CLS_ImportCatalogoNomina_BAL
            oBalImport.CallBack = Me.CallBack
            ' SelectedIndex 0 converts to False, so only the first option clears the existing data
            ' first; -1 (no selection) or any other index skips clearing.
            If (Not Convert.ToBoolean(Me.RadioGroup1.SelectedIndex)) Then
                oBalImport.LimpiarAcumuladosNomina()
            End If
            ' Option 2 replaces the data through SustituirAcum, and a False result stops here with
            ' the button re-enabled.
            If (Me.RadioGroup1.SelectedIndex = 2) Then
                If (Not oBalImport.SustituirAcum()) Then
                    MessageBox.Show("Error en acumulados Trab")
                    Me.BarButtonItemImport.Enabled = True
                    Exit Sub
                End If
            End If

            Dim ByRFC As Boolean = _ByRFC
            Dim cancel As Boolean = False
            ' Option 3 runs the migration with the cancel flag set; option 1 neither clears nor
            ' replaces beforehand.
            If (Me.RadioGroup1.SelectedIndex = 3) Then
                cancel = True
            End If
            ' The import button stays disabled unless the callback reports "ERRORIMPORT" or the
            ' form is re-prepared or forced.
            Me.CallBack.RunMethod(New Threading.Thread(Sub() oBalImport.ExectStoredMigration(ByRFC, cancel)))
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemImport_ItemClick:{0}", ex.Message))
            Me.BarButtonItemImport.Enabled = True
        End Try
    End Sub

    Private Sub BarButtonItemExport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemExport.ItemClick
        ' Exports whatever the error grid currently shows, which may be empty.
        CLS_Excel.ExportAndOpenExcelFile(Me.GridControlGrlError)
    End Sub

    Private Sub CheckEditForzar_CheckedChanged(sender As Object, e As EventArgs) Handles CheckEditForzar.CheckedChanged
        Try
            ' Checking enables import regardless of validation errors, and unchecking disables it,
            ' even after a clean validation.
            If (Me.CheckEditForzar.Checked) Then
                ErrorFile = False
                Me.BarButtonItemImport.Enabled = True
            Else
                ErrorFile = True
                Me.BarButtonItemImport.Enabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RadioGroup1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioGroup1.SelectedIndexChanged
    End Sub
End Class
End Namespace
