' This form shows a summary table handed in by its caller, exports that grid to Excel, and starts
' a background detail query when certain cells are double-clicked. The Load handler must run
' first, because it attaches the background callback and creates the loading splash that the
' callback drives. Background work reports progress through StepCustom codes.
' CallBack_GralCallBack turns each code into splash updates or messages, or opens the detail form
' xINC430010 with the returned table and this form's year and month.
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Common.CLS_General
Imports COMMON = LORVAVEX.MINETRA.WinForms.Common
Imports LORVAVEX.PROCNASA.Common.CLS_XCRYPTER
Imports LORVAVEX.MINETRA.Logic
Imports LORVAVEX.MINETRA.Presentation
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash

Public Class xINC410010

    Private ReciboBAL As GarreVel.BusinessLayer.CLS_ReciboNomina_BAL
    Private CallBack As CLS_BackgroundCallBack
    Private Splash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Property dtRes As DataTable
    Property Mes As Integer
    Property Anio As Integer

#Region "Procesos Asincronos"
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            ' A code with no matching case falls through and changes nothing.
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Me.Splash.SetProgressValue(0)
                    Me.Splash.Show("Procesando", "Cargando...")
                    Me.Splash.Hide()
                Case "Load"
                    Me.Splash.Show("Consultado Recibos.", "Este proceso puede demorar varios minutos ...")
                Case "MESAGGE"
                    Me.Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "CLOSE"
                    Me.Splash.Hide()
                    MessageBox.Show("XML Exportados")
                ' TOTAL and PROCESS, like PROCESWSUPDATE, are accepted but do nothing.
                Case "TOTAL"
                Case "PROCESS"
                Case "FINISHED"
                    Me.Splash.Hide()
                Case "OPENRESUME"
                    Me.Splash.Hide()
                    ' The detail form is modal, so this branch blocks until it closes and then
                    ' disposes it.
                    Dim form As New xINC430010()
                    form.Anio = Me.Anio
                    form.Mes = Me.Mes
                    form.dtRes = e.Response.TableValue
                    form.ShowDialog()
                    form.Dispose()
                Case "INITWS"
                    Me.Splash.Show("Consultado Recibos.", "Este proceso puede demorar varios minutos ...")
                Case "PROCESWS"
                    Me.Splash.SetDescription(e.Response.MssgDet)
                    ' IntValue is passed straight to the progress bar as its value.
                    Me.Splash.SetProgressValue(e.Response.IntValue)
                Case "PROCESWSUPDATE"
                Case "PROCESWSFIN"
                    Me.Splash.Hide()
                    MessageBox.Show("Proceso terminado")
            End Select
        Catch ex As Exception
            ' Rethrowing with the method name prefixed shows where the failure came from.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' dtRes, Anio and Mes must be set before the form is shown. Any error here is shown in a
    ''' message, and the form may be left partly set up.
    ''' </summary>
    Private Sub xINC410010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.CallBack = New CLS_BackgroundCallBack()
            ' The handler has to be attached before RunMethod is called, or the steps the
            ' background work reports would reach no code in this form.
            AddHandler Me.CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Me.Splash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, eLoadingType.Spinner, DevExpress.Utils.HorzAlignment.Default)
            FormNameBarStaticItem.Caption = "xINC410010"
            Me.Text = "Resumen Timbrados"
            GridControlTotales.DataSource = dtRes
            ComboBoxEditAnio.EditValue = Anio
            ' Mes is used here as a zero-based index, while the double-click handler adds one. For
            ' example, Mes = 2 selects the third entry, and the detail query then receives 3.
            ComboBoxEditMes.SelectedIndex = Mes
        Catch ex As Exception
            MessageBox.Show(String.Format("xINC410010_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub GridViewTotales_DoubleClick(sender As Object, e As EventArgs) Handles GridViewTotales.DoubleClick
        Try
            ' A new business object is created on every double-click, even one outside the
            ' qualifying columns.
            Me.ReciboBAL = New GarreVel.BusinessLayer.CLS_ReciboNomina_BAL()
            Dim DxE As DevExpress.Utils.DXMouseEventArgs = DirectCast(e, DevExpress.Utils.DXMouseEventArgs)
            Dim hi As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = DirectCast(sender, DevExpress.XtraGrid.Views.Grid.GridView).CalcHitInfo(DxE.Location)
            ' Only data cells in the XML or VARIACION columns start the query. Header clicks and
            ' other columns do nothing.
            If hi.InRowCell AndAlso (hi.Column.FieldName = GridColumnXML.FieldName Or hi.Column.FieldName = GridColumnVARIACION.FieldName) Then
                Dim AnioSel As Integer = CInt(ComboBoxEditAnio.EditValue)
                Dim MesSel As Integer = ComboBoxEditMes.SelectedIndex + 1
                ' Year and month are copied into locals before the thread is built, so the
                ' background work uses the values chosen at the moment of the click.
                Dim thTask As System.Threading.Thread = New System.Threading.Thread(Sub() Me.ReciboBAL.GetResumeDETTimbrado(Me.CallBack, AnioSel, MesSel))
                ' Any exception raised up to this point is caught below and dropped without a
                ' message.
                Me.CallBack.RunMethod(thTask)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BarButtonItemExpExcel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExpExcel.ItemClick
        Try
            ' bEnableEvents blocks a second export while one is running. The Finally block sets it
            ' back to True and restores the cursor.
            If bEnableEvents Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor
                ' An empty grid produces a message instead of an export.
                If GridViewTotales.RowCount > 0 Then
                    CLS_Excel.ExportAndOpenExcelFile(GridControlTotales)
                Else
                    MessageBox.Show("No se encontraron registros para exportar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemExpExcel_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub
End Class
