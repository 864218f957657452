' Shows a payroll "XML versus layout" variation report in a grid, filtered by year, month, concept
' type, SAT key and concept key. A caller can preset the public properties with a result table,
' and Load then shows it as is. Otherwise the year and month combos are filled from the current
' date. Searches and grid double-clicks build a thread around a CLS_ReciboNomina_BAL call and pass
' it to CallBack.RunMethod. Results come back as string-tagged GralCallBack events, which drive
' the splash, rebind the grid or open detail forms.
Imports System.Xml
Imports System.Data.SqlClient
Imports GarreVel.BusinessLayer
Imports GarreVel.DTO
Imports GarreVel.Common
Imports GarreVel.BusinessEntities
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.ExceptionMessages


Public Class xINC400010
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    ''' <summary>
    ''' Assigned only in the double-click handler, and a new instance is created on each
    ''' double-click.
    ''' </summary>
    Private ReciboBAL As CLS_ReciboNomina_BAL
    ''' <summary>
    ''' Created and subscribed in Load, so every thread built later in this form reports its
    ''' progress through this instance.
    ''' </summary>
    Private CallBack As CLS_BackgroundCallBack
    ''' <summary>
    ''' Tied to this form in Load; the callback handler shows, updates and hides it as the
    ''' background steps arrive.
    ''' </summary>
    Private Splash As CTRL_LoadingSplash
    ''' <summary>
    ''' When the caller sets this with at least one row, Load binds it directly and the other preset
    ''' properties fill the filters.
    ''' </summary>
    Public Property dtRes As DataTable
    Public Property Anio As Integer
    Public Property Mes As Integer
    Public Property TipoConcepto As Integer
    Public Property CveSAT As String
    Public Property CveConcepto As String


    ''' <summary>
    ''' Dispatches each background step by its StepCustom tag. Steps tagged PROCESS, TOTAL or
    ''' PROCESWSUPDATE, and any unknown tag, are ignored.
    ''' </summary>
    Private Sub CallBack_GralCallBack(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)

        Try

            Dim EstatusEvento As String = e.Response.StepCustom
            Select Case EstatusEvento
                Case "ERROR"
                    MessageBox.Show($"{e.Response.MssgError}")
                    ' The progress bar is reset to 0 before the splash is shown and hidden, so a
                    ' later run starts its progress from zero.
                    Splash.SetProgressValue(0)
                    Splash.Show("Procesando", "Cargando...")
                    Splash.Hide()
                    Exit Sub
                Case "Load"
                    Splash.Show("Consultado Recibos.", "Este proceso puede demorar varios minutos ...")

                Case "MESAGGE"
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)

                Case "CLOSE"
                    Splash.Hide()
                    MessageBox.Show("XML Exportados")

                Case "PROCESS"

                Case "FINISHED"
                    Splash.Hide()

                Case "TOTAL"

                ' The detail forms opened here receive the table and key carried by the response
                ' and are shown modally.
                Case "OPENXML"
                    Splash.Hide()
                    Dim F As New xINC390010
                    F.dtRes = e.Response.TableValue
                    F.CveConcepto = e.Response.StrValue
                    F.ShowDialog()

                ' Replaces the grid content with the new result instead of opening another form,
                ' then refits the columns to the new data.
                Case "OPENVARIACION"
                    Splash.Hide()
                    Me.GridControlVariacionDet.DataSource = e.Response.TableValue
                    Me.GridViewVariacionDet.BestFitColumns()

                ' The year comes from the Anio property, not from the combo, so a preset form
                ' passes its original year even if the combo was changed.
                Case "OPENRESUMEXML"
                    Splash.Hide()
                    Dim F As New xINC440010
                    F.dtRes = e.Response.TableValue
                    F.Anio = Me.Anio
                    F.ShowDialog()

                Case "OPENLAYOUT"
                    Splash.Hide()
                    Dim F As New xINC420010
                    F.CveConcepto = e.Response.StrValue
                    F.dtRes = e.Response.TableValue
                    F.ShowDialog()

                Case "INITWS"
                    Splash.Show("Consultado Recibos.", "Este proceso puede demorar varios minutos ...")

                ' IntValue feeds the progress bar directly, so the background side sets the scale.
                Case "PROCESWS"
                    Splash.SetDescription(e.Response.MssgDet)
                    Splash.SetProgressValue(e.Response.IntValue)
                Case "PROCESWSUPDATE"

                Case "PROCESWSFIN"
                    Splash.Hide()
                    MessageBox.Show("Proceso terminado")

            End Select

        Catch ex As Exception
            ' Rewraps the error with the handler name, so the original stack trace is not kept.
            Throw New Exception($"CallBack_GralCallBack:{ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Fills the year combo with seven years, from the current year back to six years earlier, and
    ''' selects the current year and month.
    ''' </summary>
    Public Sub LoadCombos()
        Try
            ComboBoxEditAnio.Properties.Items.Add(Now.Year)
            ComboBoxEditAnio.Properties.Items.Add(Now.AddYears(-1).Year)
            ComboBoxEditAnio.Properties.Items.Add(Now.AddYears(-2).Year)
            ComboBoxEditAnio.Properties.Items.Add(Now.AddYears(-3).Year)
            ComboBoxEditAnio.Properties.Items.Add(Now.AddYears(-4).Year)
            ComboBoxEditAnio.Properties.Items.Add(Now.AddYears(-5).Year)
            ComboBoxEditAnio.Properties.Items.Add(Now.AddYears(-6).Year)
            ComboBoxEditAnio.EditValue = Now.Year
            ' Month items are zero-based, so March (month 3) selects index 2.
            ComboBoxEditMes.SelectedIndex = Now.Month - 1
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Preset data takes priority; only when dtRes is empty or Nothing are the combos filled from
    ''' today's date.
    ''' </summary>
    Private Sub xINC400010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.FormNameBarStaticItem.Caption = "xINC400010"
            Me.Text = "Reporte Variación de XML-LAYOUT"

            If dtRes IsNot Nothing AndAlso dtRes.Rows.Count > 0 Then
                Me.GridControlVariacionDet.DataSource = dtRes
                Me.ComboBoxEditAnio.EditValue = Anio
                ' The month combo holds full month names, so Mes = 3 selects the third month's
                ' name; Buscar later turns the index back into 3.
                Me.ComboBoxEditMes.EditValue = MonthName(Mes, False)
                ' TipoConcepto doubles as the radio index (0, 1 or 2) and is read again by the
                ' first double-click branch.
                Me.RadioGroupTConcepto.SelectedIndex = TipoConcepto

                Me.ComboBoxEditCveSAT.EditValue = CveSAT
                Me.ComboBoxEditCveConcepto.EditValue = CveConcepto
                Me.GridViewVariacionDet.BestFitColumns()

            Else
                LoadCombos()

            End If

            ' CallBack and Splash must exist before any search or double-click, because every
            ' handler and thread uses them.
            CallBack = New CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.BackGroundTask, HorzAlignment.Default)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub SimpleButtonBuscar_Click(sender As Object, e As EventArgs) Handles SimpleButtonBuscar.Click
        Try
            Dim Anio As Integer = CInt(ComboBoxEditAnio.EditValue)
            ' Index plus one gives the month number, e.g. index 11 gives 12.
            Dim Mes As Integer = ComboBoxEditMes.SelectedIndex + 1
            ' Two-digit concept code from the radio index, e.g. index 1 gives "01".
            Dim Concepto As String = RadioGroupTConcepto.SelectedIndex.ToString("0#")

            Dim CveConcepto As String = CStr(ComboBoxEditCveConcepto.EditValue)
            Dim CveSAT As String = CStr(ComboBoxEditCveSAT.EditValue)
            Dim Thread As System.Threading.Thread
            ' The lambda captures the local values, so later edits to the filters do not affect a
            ' running query. The thread is not started here; it goes to CallBack.RunMethod.
            Thread = New Threading.Thread(Sub() ReciboBAL.GetRecibosXML_RESUMENConcepto(CallBack, Anio, Mes, Concepto, CveConcepto, CveSAT))
            CallBack.RunMethod(Thread)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BarButtonItemExportarExcel_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles BarButtonItemExportarExcel.ItemClick
        Try
            ' bEnableEvents blocks a second export while one is in progress; Finally restores it
            ' even after an error.
            If Not bEnableEvents Then Exit Sub
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            If GridViewVariacionDet.RowCount > 0 Then
                CLS_Excel.ExportAndOpenExcelFile(GridControlVariacionDet)
            Else
                MessageBox.Show("No se encontraron registros para exportar.", "Información",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show($"BarButtonItemExportarExcel_ItemClick: {ex.Message}", "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub xINC400010_DoubleClick(sender As Object, e As EventArgs) Handles MyBase.DoubleClick

    End Sub

    Private Sub GridControlVariacionDet_DoubleClick(sender As Object, e As EventArgs) Handles GridControlVariacionDet.DoubleClick

    End Sub

    ''' <summary>
    ''' Uses the hit-test at the mouse position to decide which column was double-clicked, then
    ''' starts the matching background query for the focused row's worker key.
    ''' </summary>
    Private Sub GridViewVariacionDet_DoubleClick(sender As Object, e As EventArgs) Handles GridViewVariacionDet.DoubleClick
        Try

            ' Cast from the handler's EventArgs to DXMouseEventArgs to get the click location.
            Dim ex As DXMouseEventArgs = e
            Dim view As GridView = sender
            Dim info As GridHitInfo = view.CalcHitInfo(ex.Location)
            If info.InRowCell Then
                ' This branch filters by the letter code P, D or O, mapped from the TipoConcepto
                ' property (0, 1 or 2). The concept key comes from the CveConcepto property.
                If info.Column.FieldName = GridColumnNorberia.FieldName Then
                    Dim Thread As System.Threading.Thread

                    ReciboBAL = New CLS_ReciboNomina_BAL

                    Dim FocusedRowHandle As Integer = GridViewVariacionDet.FocusedRowHandle
                    Dim Clave_Trabajador As String = GridViewVariacionDet.GetRowCellValue(FocusedRowHandle, GridColumnCveTrab.FieldName)
                    Dim Concepto As String = String.Empty
                    Select Case TipoConcepto
                        Case 0
                            Concepto = "P"
                        Case 1
                            Concepto = "D"
                        Case 2
                            Concepto = "O"
                    End Select
                    Dim Clave_Concepto As String = CveConcepto
                    ' The year here is read from the combo, but the month comes from the Mes
                    ' property.
                    Dim Anio As Integer = ComboBoxEditAnio.EditValue
                    Dim Mes As Integer = Me.Mes
                    Thread = New Threading.Thread(Sub() ReciboBAL.GetNominaPorEmpleadoMes(CallBack, Anio, Mes, Clave_Trabajador, Concepto, Clave_Concepto))
                    CallBack.RunMethod(Thread)

                End If

                ' This branch takes the concept key and type from the current filter controls, not
                ' from the preset properties.
                If info.Column.FieldName = GridColumnNomina.FieldName Then

                    Dim Thread As System.Threading.Thread

                    ReciboBAL = New CLS_ReciboNomina_BAL

                    Dim Anio As Integer = Me.Anio
                    Dim Mes As Integer = Me.Mes
                    Dim FocusedRowHandle As Integer = GridViewVariacionDet.FocusedRowHandle
                    ' Negative handles, such as group or new-item rows, skip the query.
                    If FocusedRowHandle >= 0 Then
                        Dim Clave_Trabajador As String = GridViewVariacionDet.GetRowCellValue(FocusedRowHandle, GridColumnCveTrab)
                        Dim Clave_Concepto As String = ComboBoxEditCveConcepto.EditValue
                        Dim Concepto As String = String.Empty
                        ' Here index 0 maps to "01", 2 to "03", which differs from Buscar's
                        ' ToString("0#") mapping of the same index.
                        Select Case RadioGroupTConcepto.SelectedIndex
                            Case 0
                                Concepto = "01"
                            Case 1
                                Concepto = "02"
                            Case 2
                                Concepto = "03"
                        End Select

                        ' Without a concept key no thread is built and a message is shown instead.
                        If Not String.IsNullOrEmpty(Clave_Concepto) Then
                            Thread = New Threading.Thread(Sub() ReciboBAL.GetResumeLayout(CallBack, Anio, Mes, Concepto, Clave_Concepto, Clave_Trabajador))
                            CallBack.RunMethod(Thread)
                        Else
                            MessageBox.Show("No se logró recuperar la clave del concepto", "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
