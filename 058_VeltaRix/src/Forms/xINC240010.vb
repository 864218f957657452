' Shows a grid of records that a business object loads on a background thread for the values in
' RFC, Proceso and Clave. Load creates the business object, the callback and the splash, then
' starts GetDetalleVisorNomina on a new thread through CallBack.RunMethod. The callback handler
' reacts to each reported step by showing or hiding the splash and binding the returned table. The
' bEnableEvents flag is shared between the steps and the detail export: it is False while loading
' and True once data is bound.
Imports System.Threading
Imports GarreVel.BusinessLayer


Namespace Forms
Public Class xINC240010
    Public Property RFC As String
    Public Property Proceso As String
    ''' <summary>
    ''' Proceso and Clave need integer text, because Load passes them through CInt.
    ''' </summary>
    Public Property Clave As String

    Dim VisorBAL As CLS_VISORSATNOMINA_BAL
    Dim CallBack As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    Dim Splash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash


    ''' <summary>
    ''' CustomCallback
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponse)
        Try
            ' The step name picks the UI change, and any unlisted step name is ignored.
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.Hide()

                Case "INIT"
                    ' While bEnableEvents is False, the detail export ignores clicks; LOADDATA
                    ' sets it back to True.
                    bEnableEvents = False
                    GridControl1.DataSource = Nothing
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "LOADDATA"
                    Splash.Hide()
                    ' With zero rows the form closes before binding, so bEnableEvents never goes
                    ' back to True.
                    If e.Response.TableValue.Rows.Count = 0 Then Me.Close() : Exit Sub
                    GridControl1.DataSource = e.Response.TableValue
                    bEnableEvents = True

                Case "FINISHED"
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    bEnableEvents = True
                    Splash.Hide()
            End Select

        Catch ex As Exception
            ' Only the original message is kept in the wrapped exception.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Forms Load
    ''' </summary>
    Private Sub xINC240010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            VisorBAL = New CLS_VISORSATNOMINA_BAL
            FormNameBarStaticItem.Caption = Name

            'Create new Background Callbcak
            CallBack = New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
            ' The handler is attached before RunMethod below, so every step response reaches this
            ' form.
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack

            'Create Splash
            Splash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Notify, DevExpress.Utils.HorzAlignment.Default)

            Me.WindowState = FormWindowState.Maximized

            GridViewHeader.BestFitColumns()

            ' The lambda reads the backing fields and runs CInt on the started thread, not here.
            CallBack.RunMethod(New Thread(Sub() VisorBAL.GetDetalleVisorNomina(CallBack, _RFC, CInt(_Proceso), CInt(_Clave))))
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub BarButtonItemExcel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExcel.ItemClick
        GridViewHeader.BestFitColumns()
        GridViewHeader.BestFitColumns()
        LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(GridControl1)
        GridViewHeader.BestFitColumns()
        GridViewHeader.BestFitColumns()
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        ' Stops the export while loading or while an earlier export is still running.
        If Not bEnableEvents Then Exit Sub
        Try
            bEnableEvents = False : Cursor = Cursors.WaitCursor
            If GridViewHeader.RowCount > 0 Then
                LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(GridControl1, GridViewHeader, GridViewDetalle)
            Else
                MessageBox.Show("No hay registro para exportar", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemExportExcelDetail_ItemClick: {0}", ex.Message), "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' Runs on success and on failure, so the button and cursor always come back.
            bEnableEvents = True : Cursor = Cursors.Default
        End Try
    End Sub
End Class
End Namespace
