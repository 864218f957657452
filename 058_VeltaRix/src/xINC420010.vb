''' <summary>
''' Shows a result table and concept key handed in by the caller in a report form, and lets the user
''' export the grid to Excel. The caller must set dtRes and CveConcepto before the form loads,
''' because Load copies them into the editor and grid only once.
''' </summary>
Public Class xINC420010
    Private _dtRes As DataTable
    Public Property dtRes() As DataTable
        Get
            Return _dtRes
        End Get
        Set(value As DataTable)
            _dtRes = value
        End Set
    End Property

    Private _CveConcepto As String

    Public Property CveConcepto As String
        Get
            Return _CveConcepto
        End Get
        Set(value As String)
            _CveConcepto = value
        End Set
    End Property

    Private Sub xINC420010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            FormNameBarStaticItem.Caption = "xINC420010"
            Text = "Reporte Detalles Layout-Concepto"
            TextEditCveConcepto.Text = CveConcepto
            GridControlLayout.DataSource = dtRes
            ' Column widths are fitted after binding, so they reflect the rows just loaded.
            GridViewLayout.BestFitColumns()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        ' The shared bEnableEvents flag is cleared during the export, so clicks that arrive while
        ' it runs are ignored.
        If Not bEnableEvents Then Exit Sub
        Try
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            ' With no grid rows, the user gets a message and no Excel file is created.
            If GridViewLayout.RowCount > 0 Then
                LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(GridControlLayout)
            Else
                MessageBox.Show("No se encontraron registros para exportar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show($"BarButtonItem1_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' Restoring the flag in Finally keeps the button working after a failed export;
            ' otherwise every later click would exit at the guard.
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub
End Class
