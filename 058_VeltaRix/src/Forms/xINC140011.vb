' Lets a user pick a text file, validate it on a background thread, review any rows the validation
' returns, and then run a migration, also in the background. Both the prepare and import buttons
' hand work to one shared CLS_BackgroundCallBack, whose GralCallBack event drives the splash
' screens and button states through string step codes such as COUNTTOTAL, PROCESS, ERROR and
' FINISHED. Import is enabled only after a FINISHED step brings back an empty table, or when the
' force check box is ticked after a run. ByRFC and DataAcum are read when a run starts, and
' DataAcum is also read on Load, so callers should set them before showing the form.
Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports GarreVel.BusinessLayer
Imports GarreVel.CommonClasses
Imports GarreVel.VeltaRixWcf
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports DevExpress.XtraBars
Imports LORVAVEX.PROCNASA.Controls

Namespace Forms
Public Class xINC140011
    ''' <summary>
    ''' Created once in Load and shared by both background runs; its GralCallBack event is the only
    ''' path by which progress and results reach the form.
    ''' </summary>
    Private CallBack As CLS_BackgroundCallBack
    ''' <summary>
    ''' Splash shows percentage progress for long runs, while SplashI is a plain busy indicator
    ''' opened and closed by the worker's step codes.
    ''' </summary>
    Private Splash As CTRL_LoadingSplash
    Private SplashI As CTRL_LoadingSplash
    Private ImportCatalogueBAL As CLS_ImportCatalogoNomina_BAL
    ''' <summary>
    ''' Total reported by COUNTTOTAL and used as the denominator for PROCESS percentages; it stays 0
    ''' until a run reports it.
    ''' </summary>
    Dim CountRows As Integer = 0
    Dim TypeFileExcel As String = String.Empty
    Private ErrorFile As Boolean
    ''' <summary>
    ''' Defaults to True and is passed unchanged to both PrepareNew and ExectStoredMigration.
    ''' </summary>
    Private _ByRFC As Boolean = True
    Private m_DataAcum As DataTable

    Public Property ByRFC As Boolean
        Get
            Return _ByRFC
        End Get
        Set(value As Boolean)
            _ByRFC = value
        End Set
    End Property

    Public Property DataAcum As DataTable
        Get
            Return m_DataAcum
        End Get
        Set(value As DataTable)
            m_DataAcum = value
        End Set
    End Property
    ''' <summary>
    ''' Only fills the editor's text; nothing is validated until Preparar is clicked.
    ''' </summary>
    Private Sub ButtonEditFile_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles ButtonEditFile.ButtonClick
        Try
            Dim ButtonEdit = DirectCast(sender, ButtonEdit)
            Dim openFileDialog = New OpenFileDialog()
            openFileDialog.Filter = "TXT files|*.txt"
            If openFileDialog.ShowDialog() = DialogResult.OK Then
                ButtonEdit.Text = openFileDialog.FileName
            End If
        Catch ex As Exception
            MessageBox.Show($"ButtonEditFile_ButtonClick:{ex.Message}")
        End Try
    End Sub
    ''' <summary>
    ''' Import and force stay disabled until a prepare run reports FINISHED.
    ''' </summary>
    Private Sub xINC140011_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            CallBack = New CLS_BackgroundCallBack()
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.ProgressLoading, DevExpress.Utils.HorzAlignment.Default)
            SplashI = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.SimpleLoading, DevExpress.Utils.HorzAlignment.Default)
            ImportCatalogueBAL = New CLS_ImportCatalogoNomina_BAL()
            BarButtonItemImport.Enabled = False
            CheckEditForzar.Enabled = False
            FormNameBarStaticItem.Caption = Name
            ' When the caller supplied accumulated rows, the file path can no longer be changed
            ' from the editor.
            If m_DataAcum IsNot Nothing AndAlso m_DataAcum.Rows.Count > 0 Then
                ButtonEditFile.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show($":{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Preparar is disabled at once so a second click cannot start a parallel run; it is re-enabled
    ''' on ERROR, on FINISHED, or when no path is given.
    ''' </summary>
    Private Sub BarButtonItemPreparar_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemPreparar.ItemClick
        Try
            BarButtonItemPreparar.Enabled = False
            Dim MyPath As String = ButtonEditFile.Text
            Dim vClass As New CLS_ImportCatalogoNomina_BAL
            ' Field values are copied into locals so the worker thread uses the values as they
            ' were at click time.
            Dim mLayout As Boolean = _ByRFC
            Dim vDataAcum As DataTable = m_DataAcum

            If Not String.IsNullOrEmpty(MyPath) Then
                CallBack.RunMethod(New Thread(Sub() vClass.PrepareNew(CallBack, MyPath, mLayout, vDataAcum)))
            Else
                MessageBox.Show("No se tiene Selecciona un Archivo .TXT")
                BarButtonItemPreparar.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each case is keyed on the StepCustom text the worker sends, so a step code not listed here
    ''' is silently ignored.
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show($"{e.Response.MssgError}")
                    Splash.Hide()
                    SplashI.Hide()
                    BarButtonItemPreparar.Enabled = True
                Case "OPENSPLASIMA"
                    SplashI.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "CLOSESPLASIMA"
                    SplashI.Hide()

                Case "OPENSPLASPROSS"
                    Splash.SetProgressValue(0)
                    Splash.Show("Procesando", "Cargando...")

                ' Resets progress before counting starts, so a new run never shows the previous
                ' run's bar.
                Case "COUNTTOTAL"
                    CountRows = e.Response.IntValue
                    Splash.SetProgressValue(0)
                    Splash.Show("Procesando", "Cargando...")

                Case "PROCESS"
                    Splash.SetDescription($"Procesando {e.Response.IntValue}/{CountRows}")
                    ' Math.Max keeps a zero total from dividing by zero; for example 45 of 180
                    ' rows gives 4500/180 = 25 percent.
                    Dim percent As Double = CDbl(100 * e.Response.IntValue) / CDbl(Math.Max(1, CountRows))
                    Splash.SetProgressValue(Convert.ToInt32(Math.Round(percent)))

                Case "CLOSESPLASPROSS"
                    Splash.Hide()
                Case "FINISHED"
                    Splash.Hide()
                    TextEditRegistros.Text = 0
                    TextEditTrabajadores.Text = 0
                    BarButtonItemPreparar.Enabled = True
                    ' Unticking force raises CheckedChanged, which disables Import, so the enable
                    ' on the empty-result branch must come after this line.
                    CheckEditForzar.Checked = False
                    CheckEditForzar.Enabled = False
                    If e.Response.TableValue IsNot Nothing Then
                        If e.Response.TableValue.Rows.Count > 0 Then
                            Splash.Hide()
                            SplashI.Show("Validado Acumulados", "...")

                            ErrorFile = True
                            GridControlGrlError.DataSource = e.Response.TableValue
                            TextEditRegistros.Text = e.Response.TableValue.Rows.Count
                            Dim view As New DataView(e.Response.TableValue)
                            ' Distinct NumEmpleado values count workers: 5 returned rows for 2
                            ' employees show 5 records and 2 workers.
                            Dim distinctValuesTable As DataTable = view.ToTable(True, "NumEmpleado")

                            TextEditTrabajadores.Text = distinctValuesTable.Rows.Count
                            GridControlGrlError.RefreshDataSource()
                        Else
                            BarButtonItemImport.Enabled = True
                        End If
                    Else
                        ' A Nothing table clears the grid but leaves Import disabled.
                        GridControlGrlError.DataSource = Nothing
                    End If
                    Splash.Hide()
                    SplashI.Hide()
                    ' Force becomes available after every finished run, letting the user import
                    ' despite listed rows.
                    CheckEditForzar.Enabled = True
                    BarButtonItemPreparar.Enabled = True
                    Dim MssgFinal As String = "Importación terminada"
                    ' A detail message from the worker replaces the default completion text.
                    If Not String.IsNullOrWhiteSpace(e.Response.MssgDet) Then
                        MssgFinal = e.Response.MssgDet
                    End If
                    MessageBox.Show(MssgFinal, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select
        Catch ex As Exception
            ' The original message is wrapped with the handler name and rethrown to the event's
            ' raiser.
            Throw New Exception($"CallBack_GralCallBack:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when no thread has been assigned; otherwise it asks the task to cancel before
    ''' aborting it.
    ''' </summary>
    Public Sub CanceThread()
        If CallBack.ThreadToRun IsNot Nothing Then
            CallBack.CancelTask()
            CallBack.Abort()
        End If
    End Sub
    Private Sub BarButtonItemImport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemImport.ItemClick
        Try
            Dim _CatalogueBASE As New CLS_ImportCatalogoNomina_BAL()
            _CatalogueBASE.CallBack = CallBack
            ' Convert.ToBoolean is False only for index 0, so accumulated payroll is cleared only
            ' for the first option.
            If Not Convert.ToBoolean(RadioGroup1.SelectedIndex) Then
                _CatalogueBASE.LimpiarAcumuladosNomina()
            End If
            ' For option 2 the migration starts only if SustituirAcum returns True.
            If RadioGroup1.SelectedIndex = 2 Then
                Dim vAcumTrab As Boolean = _CatalogueBASE.SustituirAcum()
                If vAcumTrab = False Then
                    MessageBox.Show("Error en acumulados Trab")
                    Exit Sub
                End If
            End If
            Dim vByRFC As Boolean = _ByRFC
            Dim vCancel As Boolean = False
            ' Only option 3 passes the cancel flag to the migration.
            If RadioGroup1.SelectedIndex = 3 Then
                vCancel = True
            End If
            ' Progress and the final FINISHED step come back through the same CallBack handler
            ' used by the prepare run.
            CallBack.RunMethod(New Thread(Sub() _CatalogueBASE.ExectStoredMigration(vByRFC, vCancel)))

        Catch ex As Exception
            MessageBox.Show($"BarButtonItemImport_ItemClick:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Exports whatever the error grid is currently showing.
    ''' </summary>
    Private Sub BarButtonItemExport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemExport.ItemClick
        CLS_Excel.ExportAndOpenExcelFile(GridControlGrlError)
    End Sub

    ''' <summary>
    ''' Ticking force lets the user import even when validation listed rows; unticking blocks import
    ''' again.
    ''' </summary>
    Private Sub CheckEditForzar_CheckedChanged(sender As Object, e As EventArgs) Handles CheckEditForzar.CheckedChanged
        Try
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
End Namespace
