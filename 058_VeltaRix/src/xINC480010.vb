' Shows a grid of per-employee ISR figures for the period chosen by the caller and lets the user
' export it to Excel. The caller sets Anio, Mes and dtRes before the form loads, because Load
' copies them into the editors and binds dtRes to the grid. Export is guarded by the shared
' bEnableEvents flag.
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Columns
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports System.Windows.Forms

Public Class xINC480010

#Region "Properties"
    Public Property Anio As Integer
    Public Property Mes As Integer
    Public Property dtRes As DataTable
#End Region

#Region "Events"
    Private Sub xINC480010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Personalizar Dialogo
            Text = "ISR Empleados"
            FormNameBarStaticItem.Caption = "xINC480010"

            ' Datos
            ComboBoxEditAnio.EditValue = Anio
            ' Mes is used directly as the zero-based item index, so it has to match the order of
            ' the month items.
            ComboBoxEditMes.SelectedIndex = Mes

            ' Configurar grid
            GridControlISREmp.DataSource = dtRes
            GridViewISREmp.BestFitColumns()

            ' Formateo de las columnas
            For Each xCol As GridColumn In GridViewISREmp.Columns
                ' Every column other than the three identifying ones is treated as an amount:
                ' currency with two decimals plus a sum summary. NumEmpleado gets a count summary
                ' instead, giving the number of listed employees.
                If xCol.FieldName <> "NumEmpleado" AndAlso xCol.FieldName <> "ReceptorRFC" AndAlso xCol.FieldName <> "Nombre" Then
                    GridViewISREmp.Columns.Item(xCol.FieldName).DisplayFormat.FormatType = FormatType.Numeric
                    GridViewISREmp.Columns.Item(xCol.FieldName).DisplayFormat.FormatString = "c2"
                    GridViewISREmp.Columns.Item(xCol.FieldName).Summary.Add(SummaryItemType.Sum, xCol.FieldName, "{0:c2}")
                ElseIf xCol.FieldName = "NumEmpleado" Then
                    GridViewISREmp.Columns.Item(xCol.FieldName).Summary.Add(SummaryItemType.Count, xCol.FieldName, "{0:n0}")
                End If
            Next
        Catch ex As Exception
            MessageBox.Show($"xINC480010_Load: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub BarButtonItemExpExcel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExpExcel.ItemClick
        Try
            ' Clearing the flag makes repeated clicks do nothing while an export runs. Finally
            ' sets it back to True even when the export throws.
            If bEnableEvents Then
                bEnableEvents = False
                Cursor = Cursors.WaitCursor

                ' Validar que existan registros
                If GridViewISREmp.RowCount > 0 Then
                    ' Exporta el archivo Excel y lo abre
                    CLS_Excel.ExportAndOpenExcelFile(GridControlISREmp)
                Else
                    MessageBox.Show("No se encontraron registros para exportar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            End If
        Catch ex As Exception
            MessageBox.Show($"BarButtonItemExpExcel_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub
#End Region

End Class
