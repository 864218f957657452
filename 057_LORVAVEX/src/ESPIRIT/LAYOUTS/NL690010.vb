' Lets the user pick a company, payroll type, period and a set of branches, loads the matching
' payroll detail rows into a read-only grid, and exports that grid to a new Excel workbook. A
' company change cascades: the branches and payroll types are reloaded, then the periods, and the
' period reload clears any shown results through BorraConsulta. lContinua stays False during Load,
' so the selection handlers do not rerun this cascade while the combo boxes are first bound. The
' query filters on the checked branch keys, which armaCadenaSQL turns into an IN clause. The
' export takes its column order and mappings from the grid table style built by SetTableStyle1_.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports System.Data.OleDb

Namespace ESPIRIT.LAYOUTS
Public Class NL690010
    Dim da As DataHelper
    Dim dt As DataTable, row As DataRow
    Dim lSeleccionado As Boolean = False
    Dim lContinua As Boolean = False
    ''' <summary>
    ''' Remembers the toggle state of btnSeleccionar3. seleccionarTodo flips it and returns the new
    ''' value, which is stored back here.
    ''' </summary>
    Dim lSeleccionado3 As Boolean = False
    ''' <summary>
    ''' dtNOMINA holds the last query result and is the grid's DataSource, which the export casts
    ''' back to a DataTable.
    ''' </summary>
    Dim dtCOMPANIAS, dtPERIODOS As DataTable, dtNOMINA As DataTable, dtSUCURSALES As DataTable
    ''' <summary>
    ''' Key of the selected company. FiltraPorEmpresa sets it, and FiltraPeriodos and the query
    ''' reuse it instead of reading cmbEmpresa again.
    ''' </summary>
    Dim FiltroEmpresa As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' The column styles are built before any data is bound. Setting SelectedIndex to 0 needs the
    ''' company catalog to have at least one row, since an empty list makes that assignment raise an
    ''' exception.
    ''' </summary>
    Private Sub NL690010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        btnExportar.Enabled = False
        btnConsulta.Enabled = True
        SetTableStyle1_()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        cmbEmpresa.DataSource = dtCOMPANIAS
        cmbEmpresa.DisplayMember = "nombre_compania"
        cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
        cmbEmpresa.SelectedIndex = 0
        ' This call is explicit because lContinua is still False, so the SelectedIndexChanged
        ' raised by the line above did not cascade.
        FiltraPorEmpresa()
        ' From here on, changes to the company and payroll type combo boxes rebuild the dependent
        ' lists.
        lContinua = True
    End Sub

    Private Sub NL690010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, the same way Tab does.
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

    Private Sub FiltraPeriodos()
        ' Periods depend on both the selected payroll type and the current company key.
        dtPERIODOS = CLS_CATALOGOS.GetPeriodosByTipoNominaEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)
        cmbPeriodos.DataSource = dtPERIODOS
        ' No ValueMember is set, and the query reads cmbPeriodos.Text, so the displayed
        ' CLAVE_PERIODO is the value that is sent.
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.SelectedIndex = 0
        BorraConsulta()
    End Sub

    Private Sub SetTableStyle1_()
        Try
            ' The first table style must already exist on the grid, because columns are added to
            ' it rather than to a new style. Each MappingName must match a column name in the
            ' result table.
            Dim tsDatos As DataGridTableStyle = dtgDatos.TableStyles(0)
            Dim temp As DataGridTextBoxColumn
            ' Column order matters. The export uses positions 0, 2, 4, 6, 8 and 13 (company,
            ' branch, department, position and worker keys, and CURP) to write cells as text.
            temp = New DataGridTextBoxColumn
            temp.MappingName = "CLAVE_COMPANIA"
            temp.HeaderText = "CLAVE_COMPANIA"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "nombre_compania"
            temp.HeaderText = "nombre_compania"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "CLAVE_SUCURSAL"
            temp.HeaderText = "CLAVE_SUCURSAL"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "nombre_sucursal"
            temp.HeaderText = "nombre_sucursal"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "CLAVE_DEPTO"
            temp.HeaderText = "CLAVE_DEPTO"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "nombre_depto"
            temp.HeaderText = "nombre_depto"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "CLAVE_PUESTO"
            temp.HeaderText = "CLAVE_PUESTO"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "nombre_puesto"
            temp.HeaderText = "nombre_puesto"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "CLAVE_TRABAJADOR"
            temp.HeaderText = "CLAVE_TRABAJADOR"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "nombre"
            temp.HeaderText = "NOMBRE"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "paterno"
            temp.HeaderText = "PATERNO"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "materno"
            temp.HeaderText = "MATERNO"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "RFC"
            temp.HeaderText = "RFC"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "CURP"
            temp.HeaderText = "CURP"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)


            temp = New DataGridTextBoxColumn
            temp.MappingName = "tipo_concepto"
            temp.HeaderText = "TIPO_CONCEPTO"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "clave_concepto"
            temp.HeaderText = "CLAVE_CONCEPTO"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "descripcion_concepto"
            temp.HeaderText = "DESCRIPCION_CONCEPTO"
            temp.Alignment = HorizontalAlignment.Left
            temp.Width = 92
            temp.NullText = ""
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "importe"
            temp.HeaderText = "IMPORTE"
            temp.Alignment = HorizontalAlignment.Right
            temp.Width = 92
            temp.NullText = ""
            ' "##,##0.00" shows 1234.5 as 1,234.50 and 0 as 0.00.
            temp.Format = "##,##0.00"
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "saldo_anterior"
            temp.HeaderText = "SALDO_ANTERIOR"
            temp.Alignment = HorizontalAlignment.Right
            temp.Width = 92
            temp.NullText = ""
            temp.Format = "##,##0.00"
            tsDatos.GridColumnStyles.Add(temp)

            temp = New DataGridTextBoxColumn
            temp.MappingName = "saldo_actual"
            temp.HeaderText = "SALDO_ACTUAL"
            temp.Alignment = HorizontalAlignment.Right
            temp.Width = 92
            temp.NullText = ""
            temp.Format = "##,##0.00"
            tsDatos.GridColumnStyles.Add(temp)

            tsDatos.ReadOnly = True
            tsDatos.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub

    Private Sub FiltraPorEmpresa()
        Dim dtCATSUC As DataTable, row As DataRow
        ' The selected value, which is the CLAVE_COMPANIA of the chosen row, is kept as a string
        ' for the catalog calls below.
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        ' The branch list is cleared first and rebound only when the company has at least one
        ' branch. Otherwise it stays empty.
        chkLSucursal.DataSource = Nothing
        If Not dtSUCURSALES Is Nothing Then
            If dtSUCURSALES.Rows.Count > 0 Then
                chkLSucursal.DataSource = dtSUCURSALES
                chkLSucursal.DisplayMember = "nombre_sucursal"
                chkLSucursal.ValueMember = "CLAVE_SUCURSAL"
                ' Every branch starts checked, so a query run right after a company change covers
                ' all of that company's branches.
                CheckAllListItems(chkLSucursal)
            End If
        End If

        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(MOD_GLOBAL.gUSUARIO.Login, FiltroEmpresa)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' When lContinua is True, setting this index also raises the handler that reloads periods.
        ' The explicit call below covers the Load path, where the flag is still False.
        cmbNomina.SelectedIndex = 0
        FiltraPeriodos()

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Skipped during Load, when Load itself calls FiltraPorEmpresa once after binding.
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then
            FiltraPeriodos()
        End If
    End Sub

    Private Sub btnConsulta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConsulta.Click
        Dim row As DataRow
        Dim PERCEPCIONES, DEDUCCIONES, CHEQUES, TOTAL As Double, TRABAJADORES As Integer
        Dim sucursales As String = ""
        ' armaCadenaSQL returns a single space when nothing is checked, which is why the check
        ' below trims before comparing to an empty string.
        sucursales = armaCadenaSQL(chkLSucursal, "(t.cve111 IN (", "'")
        If sucursales.Trim = "" Then
            System.Windows.Forms.MessageBox.Show("Seleccione al menos una sucursal", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' This closes both parentheses opened by the prefix. With branches 01 and 05 checked, the
        ' filter becomes "(t.cve111 IN ('01','05'))".
        sucursales = sucursales & "))"

        dtNOMINA = CLS_CATALOGOS.GetNominaFENRAREX(FiltroEmpresa.Trim, cmbNomina.SelectedValue, _
        cmbPeriodos.Text.Trim, sucursales.Trim)

        ' The grid is bound and export enabled only when rows come back. An empty or missing
        ' result clears the screen instead.
        If Not dtNOMINA Is Nothing AndAlso dtNOMINA.Rows.Count > 0 Then
            dtgDatos.DataSource = dtNOMINA
            btnExportar.Enabled = True
            dtgDatos.Select(0)
            Label3.Text = "Registros : " + Format(dtNOMINA.Rows.Count, "#,##0")

            'TRABAJADORES
            row = dtNOMINA.Rows(0)
            TRABAJADORES = CInt(row.Item("cifra_trab"))
            PERCEPCIONES = CDbl(row.Item("cifra_perc"))
            DEDUCCIONES = CDbl(row.Item("cifra_dedu"))
            CHEQUES = CDbl(row.Item("cifra_cheq"))
            TOTAL = CDbl(row.Item("cifra_tota"))

            ' Each amount uses "#,##0.00", so 1234.5 appears as 1,234.50. The worker count has no
            ' decimals.
            Label1.Text = "Cifras Control: Trabajadores: " + Format(TRABAJADORES, "#,##0") + _
            "    Percepciones: " + Format(PERCEPCIONES, "#,##0.00") + _
            "    Deducciones: " + Format(DEDUCCIONES, "#,##0.00") + _
            "    Electronico: " + Format(CHEQUES, "#,##0.00") + _
            "    Efectivo: " + Format(TOTAL, "#,##0.00")

        Else
            System.Windows.Forms.MessageBox.Show("No hay datos para consultar", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop)
            btnExportar.Enabled = False
            BorraConsulta()

        End If
    End Sub

    ''' <summary>
    ''' This handler is attached to all three combo boxes and does not check lContinua, so any
    ''' filter change clears the shown results, even during Load.
    ''' </summary>
    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged, cmbEmpresa.SelectedIndexChanged, cmbNomina.SelectedIndexChanged
        BorraConsulta()
    End Sub

    ''' <summary>
    ''' Resets the grid, the buttons and both labels to their empty state. Only a new query
    ''' re-enables export.
    ''' </summary>
    Private Sub BorraConsulta()
        dtgDatos.DataSource = Nothing
        btnExportar.Enabled = False
        btnConsulta.Enabled = True
        Label3.Text = "Registros : 0"
        Label1.Text = "Cifras Control: Trabajadores: 0    Percepciones: 0    Deducciones: 0    Electronico: 0    Efectivo: 0"
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ExportaDataGridToExcel(dtgDatos)
    End Sub

    Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim row As DataRow
        Dim ExcelApp As Object = Nothing
        Dim columns(500) As String, expresion As String
        Dim j As Integer, ncolumnas As Integer, i As Integer
        Dim fila As Integer
        Try
            ' Export needs a bound grid. DataSource is only set here from btnConsulta_Click, where
            ' it is a DataTable, and the cast further down relies on that.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            fila = 1
            j = 0
            Dim table As DataGridTableStyle
            Dim col As DataGridColumnStyle
            ' The 501-entry arrays set the most columns that can be exported. The table style
            ' defines 20.
            Dim mapping(500) As String
            ncolumnas = 0
            If Datos.TableStyles.Item(0) IsNot Nothing Then
                table = Datos.TableStyles.Item(0)
                For Each col In table.GridColumnStyles
                    columns(ncolumnas) = col.HeaderText
                    mapping(ncolumnas) = col.MappingName
                    ncolumnas = ncolumnas + 1
                Next
            End If


            ' Excel is started through late-bound COM, so this fails and falls to the Catch when
            ' Excel is not installed.
            ExcelApp = CreateObject("Excel.Application")
            With ExcelApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                ' The message box blocks until dismissed, before the cell-by-cell writes begin.
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                For j = 0 To ncolumnas - 1
                    expresion = columns(j)
                    ' Row 1 of the sheet holds the header texts, and data starts on row 2.
                    .Cells(fila, j + 1).Value = columns(j)
                Next
                fila = fila + 1
                ' Each value is written with its own COM call per cell, so large results take a
                ' while. The message above warns about this.
                For Each row In CType(Datos.DataSource, DataTable).Rows
                    j = 1
                    i = 0
                    For j = 0 To ncolumnas - 1
                        ' These positions are the key columns and CURP. The leading apostrophe
                        ' makes Excel store them as text, so keys such as 007 keep their leading
                        ' zeros.
                        If j = 0 Or j = 2 Or j = 4 Or j = 6 Or j = 8 Or j = 13 Then 'NUMEROS COMO STRING
                            .Cells(fila, j + 1).Value = "'" & row(mapping(j).Trim)
                        Else
                            .Cells(fila, j + 1).Value = row(mapping(j).Trim)
                        End If
                    Next
                    fila = fila + 1
                Next
                ' Excel becomes visible only after every row is written.
                ExcelApp.Visible = True
            End With
        Catch ex As Exception
            ' On failure the half-filled instance is closed. DisplayAlerts is set to False first
            ' so Excel does not ask to save the workbook.
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            If ExcelApp IsNot Nothing Then
                Try
                    ExcelApp.DisplayAlerts = False
                    ExcelApp.Quit()
                Catch
                End Try
            End If
        Finally
            If ExcelApp IsNot Nothing Then
                ' This releases this process's reference to Excel. After a successful export the
                ' visible Excel instance stays open for the user.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelApp)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Checks every item by index. Both calls set the same checked state.
    ''' </summary>
    Private Sub CheckAllListItems(ByVal chkList As CheckedListBox)

        Dim count As Integer
        For count = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(count, CheckState.Checked)
            chkList.SetItemChecked(count, True)

        Next
    End Sub

    Private Sub btnSeleccionar3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar3.Click
        ' lSeleccionado3 starts False, so the first click checks every branch and relabels the
        ' button. The next click unchecks them all.
        lSeleccionado3 = seleccionarTodo(chkLSucursal, btnSeleccionar3, lSeleccionado3)
    End Sub

    ''' <summary>
    ''' Flips the given state, applies it to every item, sets the button caption to match, and
    ''' returns the new state for the caller to store.
    ''' </summary>
    Function seleccionarTodo(ByVal clb As CheckedListBox, ByVal btn As Button, ByVal lseleccion As Boolean) As Boolean
        lseleccion = Not lseleccion
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemChecked(i, lseleccion)
        Next
        If lseleccion Then
            btn.Text = "Deselecionar Todo"
        Else
            btn.Text = "Selecionar Todo"
        End If
        Return lseleccion
    End Function

    ''' <summary>
    ''' Builds the campo prefix followed by each checked item's value, wrapped in caracter and
    ''' separated by commas. With nothing checked it returns a single space.
    ''' </summary>
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String, ByVal caracter As String) As String
        Dim cadena As String = " "
        If clb.CheckedItems.Count > 0 Then
            cadena = campo
            Dim checkedItems As CheckedListBox.CheckedItemCollection = clb.CheckedItems
            Dim i As Integer

            For i = 0 To checkedItems.Count - 1
                ' Selecting each checked item makes SelectedValue return its ValueMember value
                ' (the branch key) instead of the display text. As a side effect, the list is left
                ' with its last checked item selected.
                clb.SelectedItem = checkedItems.Item(i)
                ' Single quotes inside a key are doubled, so the value stays inside its SQL string
                ' literal.
                cadena = cadena & caracter & clb.SelectedValue.ToString.Trim.Replace("'", "''") & caracter & ","

            Next
            ' This drops the trailing comma, turning "(t.cve111 IN ('01','05'," into "(t.cve111 IN
            ' ('01','05'". The caller adds the closing parentheses.
            cadena = Mid(cadena, 1, Len(cadena) - 1)
        End If
        Return cadena

    End Function

End Class
End Namespace
