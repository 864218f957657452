' Shows a read-only grid of worker records with IMSS wage columns, narrows it as the user types a
' worker key, and can export the grid to Excel. On load, columns are first added to the grid's
' first table style, and then the table is fetched from CLS_IMSS and bound. The key box drives a
' RowFilter on the table's default view. The F4 or double-click lookup writes the chosen key back
' into that box, so it reuses the same filtering path. dtKARDEX is the one table shared by the
' grid, the filter and the lookup.
Imports LORVAVEX.PROCNASA.Funciones
Imports System.Math
Imports System.Data.OleDb

Namespace ESPIRIT.IMSS
Public Class NC400010

    ''' <summary>
    ''' Assigned only in SetControlCatalogo_, so it stays Nothing when loading fails.
    ''' </summary>
    Dim dtKARDEX As DataTable
    Dim lContinua As Boolean = True

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Styles are set before the table is bound. Each step catches its own errors, so a failure in
    ''' one still lets the other run.
    ''' </summary>
    Private Sub NM400010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SetTableStyle_()
        SetControlCatalogo_()

    End Sub

    Private Sub NM400010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    End Sub

    Private Sub NM400010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        ' The hint appears in the status bar panel only while the key box has focus.
        sbpMensajes.Text = "<F4> Ayuda Trabajadores"
    End Sub

    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        ' Only F4 opens the lookup; other keys are left to the text box.
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadores_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadores_()
        lContinua = True
    End Sub

    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus

    End Sub

    ''' <summary>
    ''' The filter is rebuilt from scratch on each change, so deleting characters widens the match
    ''' again. A text of only spaces trims to empty, which gives an empty RowFilter that shows every
    ''' row.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged

        Dim lsC As String
        Dim lnCount As Int32

        If txtClave.Text.Trim = "" Then
            lsC = ""
        Else
            ' EscapaLike_ (ZALBENO.MOD_FUNCIONES) wraps [ ] * % in [] so they match literally in a
            ' RowFilter LIKE, and doubles a single quote so it cannot end the quoted filter literal.
            ' The trailing * makes this a prefix match, so typing "A1" shows every key starting
            ' with "A1". A key typed as "A*1" becomes LIKE 'A[*]1*', matching a literal asterisk.
            lsC = "CLAVE_TRABAJADOR LIKE '" & EscapaLike_(txtClave.Text) & "*'"
        End If
        ' This guard covers a failed load; without it, setting RowFilter on Nothing would throw on
        ' every keystroke.
        If dtKARDEX Is Nothing Then Exit Sub
        dtKARDEX.DefaultView.RowFilter = lsC
        lnCount = dtKARDEX.DefaultView.Count
        ' The first matching row is highlighted so the selection follows the filter. With zero
        ' matches, nothing is selected.
        If lnCount > 0 Then
            dgDatos.Select(0)
        End If

    End Sub

    ''' <summary>
    ''' Whatever cell is clicked, the current cell moves to column 0 of the same row and the whole
    ''' row is selected, so the grid acts as a row picker rather than a cell editor.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim loCell As DataGridCell
        loCell.RowNumber = dgDatos.CurrentRowIndex
        loCell.ColumnNumber = 0
        dgDatos.CurrentCell = loCell
        dgDatos.Select(loCell.RowNumber)
    End Sub

    Private Sub SetControlCatalogo_()
        Try

            ' If this call throws, the message box shows the error, dtKARDEX keeps its old value
            ' and the grid stays unbound.
            dtKARDEX = CLS_IMSS.GatKardexVariableDeImss()

            dgDatos.DataSource = dtKARDEX

        Catch ex As Exception
            MessageBox.Show("SetControlCatalogo_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds eleven columns to the first table style, which must already exist; with no style,
    ''' TableStyles(0) throws and the error is shown. A column shows data only when its MappingName
    ''' names a column of the bound table.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim tsColumn As DataGridTextBoxColumn = New DataGridTextBoxColumn
        Try

            Dim ts As DataGridTableStyle = dgDatos.TableStyles(0)

            tsColumn = New DataGridTextBoxColumn
            tsColumn.MappingName = "CLAVE_TRABAJADOR"
            tsColumn.HeaderText = "Clave"
            tsColumn.Alignment = HorizontalAlignment.Left
            tsColumn.Width = 50
            tsColumn.NullText = ""
            ts.GridColumnStyles.Add(tsColumn)

            tsColumn = New DataGridTextBoxColumn
            tsColumn.MappingName = "nombre_completo"
            tsColumn.HeaderText = "Nombre"
            tsColumn.Alignment = HorizontalAlignment.Left
            tsColumn.NullText = ""
            tsColumn.Width = 350
            ts.GridColumnStyles.Add(tsColumn)

            tsColumn = New DataGridTextBoxColumn
            tsColumn.MappingName = "numero_afiliacion"
            tsColumn.HeaderText = "Reg.Imss"
            tsColumn.Alignment = HorizontalAlignment.Left
            tsColumn.NullText = ""
            tsColumn.Width = 90
            ts.GridColumnStyles.Add(tsColumn)

            tsColumn = New DataGridTextBoxColumn
            tsColumn.MappingName = "fecha_ingreso"
            tsColumn.HeaderText = "Ingreso"
            tsColumn.Alignment = HorizontalAlignment.Center
            tsColumn.Width = 70
            tsColumn.NullText = ""
            ' Dates appear in day/month/year order with a two-digit day and month.
            tsColumn.Format = "dd/MM/yyyy"
            ts.GridColumnStyles.Add(tsColumn)

            tsColumn = New DataGridTextBoxColumn
            tsColumn.MappingName = "antiguedad"
            tsColumn.HeaderText = "Ant."
            tsColumn.Alignment = HorizontalAlignment.Right
            tsColumn.Width = 40
            ' Numeric columns show "0" rather than a blank for DBNull. This one keeps one decimal,
            ' so 2.46 shows as 2.5.
            tsColumn.NullText = "0"
            tsColumn.Format = "#0.0"
            ts.GridColumnStyles.Add(tsColumn)

            tsColumn = New DataGridTextBoxColumn
            tsColumn.MappingName = "tipo_factor"
            tsColumn.HeaderText = "Factor"
            tsColumn.Alignment = HorizontalAlignment.Center
            tsColumn.NullText = ""
            tsColumn.Width = 50
            ts.GridColumnStyles.Add(tsColumn)

            tsColumn = New DataGridTextBoxColumn
            tsColumn.MappingName = "factor_integracion"
            tsColumn.HeaderText = "F.I."
            tsColumn.Alignment = HorizontalAlignment.Right
            tsColumn.NullText = "0"
            tsColumn.Width = 50
            ' Four decimals are kept, so 1.05 shows as 1.0500.
            tsColumn.Format = "#0.0000"
            ts.GridColumnStyles.Add(tsColumn)

            tsColumn = New DataGridTextBoxColumn
            tsColumn.MappingName = "sueldo_diario"
            tsColumn.HeaderText = "S. Diario"
            tsColumn.Alignment = HorizontalAlignment.Right
            tsColumn.NullText = "0"
            tsColumn.Width = 70
            ' The wage columns use grouping and two decimals, so 12345.6 shows as 12,345.60, with
            ' separators following the current culture.
            tsColumn.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tsColumn)

            tsColumn = New DataGridTextBoxColumn
            tsColumn.MappingName = "sueldo_variable"
            tsColumn.HeaderText = "Var."
            tsColumn.Alignment = HorizontalAlignment.Right
            tsColumn.NullText = "0"
            tsColumn.Width = 70
            tsColumn.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tsColumn)

            tsColumn = New DataGridTextBoxColumn
            tsColumn.MappingName = "sueldo_integrado"
            tsColumn.HeaderText = "SDI"
            tsColumn.Alignment = HorizontalAlignment.Right
            tsColumn.NullText = "0"
            tsColumn.Width = 70
            tsColumn.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tsColumn)

            tsColumn = New DataGridTextBoxColumn
            tsColumn.MappingName = "sueldo_infonavit"
            tsColumn.HeaderText = "SDInf"
            tsColumn.Alignment = HorizontalAlignment.Right
            tsColumn.NullText = "0"
            tsColumn.Width = 70
            tsColumn.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tsColumn)

            ' Read-only applies to every column of the style. Hiding row headers removes the left
            ' selector strip.
            ts.ReadOnly = True
            ts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The lookup runs over the same table, listing nombre_completo and clave_trabajador. A
    ''' returned row's trimmed key goes into txtClave, and that raises TextChanged, which filters
    ''' the grid to keys starting with it. When Nothing comes back, the box is left as is.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Dim oDR As DataRow = ayudaF4x_(dtKARDEX, _
                                       "", _
                                       "Catalogo Trabajadores", _
                                       "nombre_completo", "Nombre", "clave_trabajador", "Clave", "", "", "", "")
        If Not oDR Is Nothing Then
            txtClave.Text = Trim(CStr(oDR.Item("CLAVE_TRABAJADOR")))
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form closes it and releases its controls.
        Me.Dispose(True)
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' The grid control itself, rather than dtKARDEX, is handed to the export helper.
        ExportaDataGridToExcel(dgDatos)
    End Sub

End Class
End Namespace
