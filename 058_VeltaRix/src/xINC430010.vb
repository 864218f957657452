' Shows a caller-supplied table of detail rows for a chosen month and year and lets the user
' export it to Excel. The caller sets dtRes, Mes and Anio before the form is shown, because the
' Load handler reads them only once. Load binds the grid, presets the year and month selectors,
' sizes the columns, adds a row-count footer and applies currency formats. The toolbar button then
' exports the grid as it is displayed.
Imports LORVAVEX.MINETRA.WinForms.Common.Classes

Public Class xINC430010

    Private _dtRes As DataTable
    Public Property dtRes As DataTable
        Get
            Return _dtRes
        End Get
        Set(value As DataTable)
            _dtRes = value
        End Set
    End Property

    Private _Mes As Integer
    Public Property Mes As Integer
        Get
            Return _Mes
        End Get
        Set(value As Integer)
            _Mes = value
        End Set
    End Property

    Private _Anio As Integer
    Public Property Anio As Integer
        Get
            Return _Anio
        End Get
        Set(value As Integer)
            _Anio = value
        End Set
    End Property

    Private Sub xINC430010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            MyBase.Text = "Reporte Detalles Total Timbrados"
            FormNameBarStaticItem.Caption = "xINC430010"
            ' Binding comes first so the grid builds its columns from dtRes. The lookups below
            ' need dtRes to hold Serie, TotalPercepciones, TotalDeducciones, TotalOtrosPagos and
            ' Total.
            GridControlDetTimb.DataSource = dtRes
            ComboBoxEditAnio.EditValue = Anio
            ' Mes is used directly as the list position, so Mes = 3 selects the fourth entry of
            ' ComboBoxEditMes.
            ComboBoxEditMes.SelectedIndex = Mes

            GridViewDetTimb.BestFitColumns()
            ' The footer shows the receipt count, and the "n0" format prints it without decimals, so
            ' 5 appears as "5".
            GridViewDetTimb.Columns("Serie").SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Count
            GridViewDetTimb.Columns("Serie").SummaryItem.FieldName = "Serie"
            GridViewDetTimb.Columns("Serie").SummaryItem.DisplayFormat = "{0:n0}"

            GridViewDetTimb.Columns("TotalPercepciones").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            ' "c2" shows a currency value with two decimals in the current culture, so 1234.5
            ' appears as $1,234.50 under en-US.
            GridViewDetTimb.Columns("TotalPercepciones").DisplayFormat.FormatString = "c2"

            GridViewDetTimb.Columns("TotalDeducciones").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            GridViewDetTimb.Columns("TotalDeducciones").DisplayFormat.FormatString = "c2"

            GridViewDetTimb.Columns("TotalOtrosPagos").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            GridViewDetTimb.Columns("TotalOtrosPagos").DisplayFormat.FormatString = "c2"

            GridViewDetTimb.Columns("Total").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            GridViewDetTimb.Columns("Total").DisplayFormat.FormatString = "c2"
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Try
            ' Clearing the shared flag makes repeat clicks do nothing while an export runs.
            ' Finally restores the flag and the cursor even when the export throws.
            If bEnableEvents = True Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor
                ' An empty view shows a notice instead of calling the export.
                If GridViewDetTimb.RowCount > 0 Then
                    CLS_Excel.ExportAndOpenExcelFile(GridControlDetTimb)
                Else
                    MessageBox.Show("No se encontraron registros para exportar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItem1_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub
End Class
