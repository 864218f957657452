' Lists the backup log in a read-only grid. On load the form shows itself, adds column styles to
' the grid's first table style, then fetches the log table from the catalog layer and binds it.
' The styles link to the returned table only through their MappingName values, so a column renamed
' in the result loses its width and header. Moving the current cell always snaps back to the first
' column and highlights the whole row, so the grid works as a row picker.
Imports LORVAVEX.ZALBENO.WSPROCNASA
Namespace ZALBENO.RESPALDO
Partial Public Class NR100020

    Private dtBITACORA As New DataTable
    Private dtEMPRESA As New DataTable
    Private bContinua As Boolean = True
    Private txtCurrent As TextBox

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub NR100020_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Showing the form before the styling and data load lets it appear while the log is
            ' being fetched.
            Me.Show()
            ' Styles are added before the data is bound, so the grid already knows the columns
            ' when DataSource is set.
            SetTableStyle_()
            SetCatalogosGenerales()

        Catch ex As Exception
            ' Errors from either step appear in a message box and the form stays open.
            MessageBox.Show("NR100020_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        TomaCatalogo()

    End Sub

    Private Sub TomaCatalogo()
        Try
            ' On a null or empty result the grid is left unbound, but the field is still replaced
            ' by that result.
            dtBITACORA = CLS_CATALOGOS.GetBitacoraRespaldo()
            If dtBITACORA IsNot Nothing AndAlso dtBITACORA.Rows.Count > 0 Then
                dgDatos.DataSource = dtBITACORA
                ' Highlights the first row so a row is selected as soon as data appears.
                dgDatos.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyle_()
        Try
            dgDatos.AllowNavigation = True
            Dim col As DataGridTextBoxColumn
            Dim ts As DataGridTableStyle

            ' Relies on a table style already existing at index 0; without one the indexer throws,
            ' and the catch reports it without adding any columns.
            ts = dgDatos.TableStyles(0)

            col = New DataGridTextBoxColumn
            col.MappingName = "ID"
            col.HeaderText = "ID"
            col.Alignment = HorizontalAlignment.Left
            ' A width of 0 keeps the ID column bound but hidden.
            col.Width = 0
            ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "FECHA"
            col.HeaderText = "FECHA"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 70
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "HORA"
            col.HeaderText = "HORA"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 60
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "BASE"
            col.HeaderText = "BASE"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 60
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "ESTATUS"
            col.HeaderText = "ESTATUS"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 70
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "MODO"
            col.HeaderText = "MODO"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 90
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "RUTA_LOCAL"
            col.HeaderText = "RUTA LOCAL"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 400
            col.NullText = ""
            ts.GridColumnStyles.Add(col)


            col = New DataGridTextBoxColumn
            col.MappingName = "RUTA_EXT1"
            col.HeaderText = "RUTA EXTERNA 1"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 400
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "RUTA_EXT2"
            col.HeaderText = "RUTA EXTERNA 2"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 400
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            ' Making the whole style read-only stops cell editing in every column.
            ts.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim cell As DataGridCell
        cell.RowNumber = dgDatos.CurrentRowIndex
        ' For example, clicking row 3, column 5 leaves the current cell at row 3, column 0 with
        ' all of row 3 highlighted.
        cell.ColumnNumber = 0
        dgDatos.CurrentCell = cell
        dgDatos.Select(cell.RowNumber)
    End Sub

End Class
End Namespace
