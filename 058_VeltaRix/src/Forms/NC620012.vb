' Loads a monthly tax adjustment table from CLS_NETOSBAL for the year, month, payroll type and
' company set through the properties. For each row it works out a table-based tax net of subsidy
' and the difference against the tax already recorded, then shows the result in a read-only grid.
' Two combos and a key text box filter the table's DefaultView, and a label shows how many rows
' are visible. Export copies the styled columns to a new Excel workbook through late-bound COM,
' applying the combo criteria row by row. The properties must be set before the form loads,
' because Load reads the backing fields to run the query.
Imports GarreVel.BusinessLayer
Imports LORVAVEX

Namespace Forms
Public Class NC620012
    ''PROPIEDADES 
#Region " Region de propiedades de la clase "
    ''' <summary>
    ''' Of these backing fields, SetAjuste_ reads year, payroll type, company key and month when the
    ''' form loads, so changing them after Load does not reload the data.
    ''' </summary>
    Private _anio As Integer
    Private _dias_mayor As Integer
    Private _ingreso_mayor As Double
    Private _sp_tiponomina As String
    Private _DevolverISPT As String
    Private _AplicaCred As String
    Private _CveEmpresa As String
    Private _Prevision As String
    Private _NominaActual As String
    Private _mes As Integer
    Public Property Mes() As Integer
        Get
            Return _mes
        End Get
        Set(ByVal Value As Integer)
            _mes = Value
        End Set
    End Property
    Public Property AplicaCred() As String
        Get
            Return _AplicaCred
        End Get
        Set(ByVal Value As String)
            _AplicaCred = Value
        End Set
    End Property
    Public Property NominaActual() As String
        Get
            Return _NominaActual
        End Get
        Set(ByVal Value As String)
            _NominaActual = Value
        End Set
    End Property
    Public Property Prevision() As String
        Get
            Return _Prevision
        End Get
        Set(ByVal Value As String)
            _Prevision = Value
        End Set
    End Property
    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property
    Public Property DevolverISPT() As String
        Get
            Return _DevolverISPT
        End Get
        Set(ByVal Value As String)
            _DevolverISPT = Value
        End Set
    End Property
    Public Property Anio() As Integer
        Get
            Return _anio
        End Get
        Set(ByVal Value As Integer)
            _anio = Value
        End Set
    End Property
    Public Property DiasMayor() As Integer
        Get
            Return _dias_mayor
        End Get
        Set(ByVal Value As Integer)
            _dias_mayor = Value
        End Set
    End Property
    Public Property IngresoMayor() As Double
        Get
            Return _ingreso_mayor
        End Get
        Set(ByVal Value As Double)
            _ingreso_mayor = Value
        End Set
    End Property
    Public Property SP_TipoNomina_CALCULO() As String
        Get
            Return _sp_tiponomina
        End Get
        Set(ByVal Value As String)
            _sp_tiponomina = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Business object that supplies the monthly and annual adjustment tables and takes per-worker
    ''' adjustment updates; Load replaces this instance with a new one.
    ''' </summary>
    Private mAJUSTE As New CLS_NETOSBAL
    ''' <summary>
    ''' Grid source whose DefaultView.RowFilter is set by both MostrarFiltro and
    ''' txtClave_TextChanged and counted by ContaReg; it stays Nothing until a load succeeds.
    ''' </summary>
    Private dtAJUSTE As DataTable
    Private dtNOMINA As DataTable
    Private dtAUSENTISMOS As DataTable

    Dim lContinua As Boolean = True

    Private nID As Integer
    Private clave As String
    Private nombre As String

    Private ajuste As String

    ''' <summary>
    ''' _Continua is kept False while the combo indexes are set, so their change events do not
    ''' filter a table that is not loaded yet. Column styles are built before data binding.
    ''' MostrarFiltro runs last: with both combos at index 1, the first view shows only rows where
    ''' ingreso_mes and diferencia are both nonzero.
    ''' </summary>
    Private Sub NC620012_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _Continua = False
        cmbMostrar.SelectedIndex = 1
        cmbIngresos.SelectedIndex = 1
        mAJUSTE = New CLS_NETOSBAL

        SetTableStyle_()
        SetAjuste_()
        _Continua = True
        MostrarFiltro()
    End Sub

    ''' <summary>
    ''' Status-bar hint shown while the key box has focus.
    ''' </summary>
    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4> Ayuda Trabajadores"
    End Sub
    ''' <summary>
    ''' F4 opens the same worker lookup as a double-click.
    ''' </summary>
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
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
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        ' Assigning RowFilter replaces the whole filter, including the one MostrarFiltro set from
        ' the combos; that filter applies again when a combo changes or the key is cleared.
        If txtClave.Text.Trim = "" Then
            MostrarFiltro()
        Else
            ' Doubling single quotes keeps the filter expression valid, and the trailing wildcard
            ' makes it a prefix match: typing O'B gives CLAVE_TRABAJADOR LIKE 'O''B*'.
            dtAJUSTE.DefaultView.RowFilter = "CLAVE_TRABAJADOR LIKE '" & txtClave.Text.Replace("'", "''") & "*'"
            ContaReg()
        End If
        ' Highlights the first visible row after each change, so the grid is never left with no
        ' row selected while matches exist.
        If dtAJUSTE.DefaultView.Count > 0 Then dgDatos.Select(0)
    End Sub
    Private Sub btnExportar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ExportaDataGridToExcel(dgDatos)
    End Sub
    Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Closing is done by disposing the form.
        Me.Dispose(True)
    End Sub
    ''' <summary>
    ''' Moves the current cell back to column 0 and selects the whole row, so the grid always
    ''' behaves as row selection whatever cell is clicked.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        With dgDatos
            Dim dgc As DataGridCell

            dgc.RowNumber = dgDatos.CurrentRowIndex
            dgc.ColumnNumber = 0
            dgDatos.CurrentCell = dgc
            dgDatos.Select(dgc.RowNumber)
        End With
    End Sub
    ''' <summary>
    ''' The order of these styles sets both the grid column order and the Excel export order,
    ''' because the export enumerates GridColumnStyles. Each MappingName must match a column of the
    ''' loaded table.
    ''' </summary>
    Private Sub SetTableStyle_()
        ' This first instance is replaced before its first use.
        Dim column As New DataGridTextBoxColumn

        Try
            With tsAjuste

                column = New DataGridTextBoxColumn
                column.MappingName = "CLAVE_TRABAJADOR"
                column.HeaderText = "Clave"
                column.Alignment = HorizontalAlignment.Left
                column.NullText = ""
                column.Width = 57
                .GridColumnStyles.Add(column)

                column = New DataGridTextBoxColumn
                column.MappingName = "nombre_completo"
                column.HeaderText = "Nombre"
                column.Alignment = HorizontalAlignment.Left
                column.NullText = ""
                column.Width = 250
                .GridColumnStyles.Add(column)

                column = New DataGridTextBoxColumn
                column.MappingName = "fecha_alta_reingreso"
                column.HeaderText = "Alta/Reing."
                column.Alignment = HorizontalAlignment.Center
                column.NullText = ""
                column.Width = 90
                column.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(column)

                column = New DataGridTextBoxColumn
                column.MappingName = "activo"
                column.HeaderText = "Activo"
                column.Alignment = HorizontalAlignment.Center
                column.NullText = ""
                column.Width = 50
                .GridColumnStyles.Add(column)

                column = New DataGridTextBoxColumn
                column.MappingName = "CLAVE_FACTOR"
                column.HeaderText = "Factor"
                column.Alignment = HorizontalAlignment.Center
                column.NullText = ""
                column.Width = 50
                .GridColumnStyles.Add(column)

                column = New DataGridTextBoxColumn
                column.MappingName = "sueldo_diario"
                column.HeaderText = "S.Diario"
                column.Alignment = HorizontalAlignment.Right
                ' Numeric columns show 0 for nulls, while text and date columns stay blank.
                column.NullText = "0"
                column.Width = 70
                ' With this format, 12345.6 displays as 12,345.60.
                column.Format = "##,##0.00"
                .GridColumnStyles.Add(column)

                column = New DataGridTextBoxColumn
                column.MappingName = "zona"
                column.HeaderText = "Zona"
                column.Alignment = HorizontalAlignment.Right
                column.NullText = "0"
                column.Width = 50
                .GridColumnStyles.Add(column)

                column = New DataGridTextBoxColumn
                column.MappingName = "dias_mes"
                column.HeaderText = "Dias Mes"
                column.Alignment = HorizontalAlignment.Right
                column.NullText = "0"
                column.Width = 70
                column.Format = "##,##0.00"
                .GridColumnStyles.Add(column)

                column = New DataGridTextBoxColumn
                column.MappingName = "ingreso_mes"
                column.HeaderText = "Ingreso Mes"
                column.Alignment = HorizontalAlignment.Right
                column.NullText = "0"
                column.Width = 120
                column.Format = "##,##0.00"
                .GridColumnStyles.Add(column)

                column = New DataGridTextBoxColumn
                column.MappingName = "exento_mes"
                column.HeaderText = "Exento Mes"
                column.Alignment = HorizontalAlignment.Right
                column.NullText = "0"
                column.Width = 120
                column.Format = "##,##0.00"
                .GridColumnStyles.Add(column)

                column = New DataGridTextBoxColumn
                column.MappingName = "gravado_mes"
                column.HeaderText = "Gravado Mes"
                column.Alignment = HorizontalAlignment.Right
                column.NullText = "0"
                column.Width = 120
                column.Format = "##,##0.00"
                .GridColumnStyles.Add(column)

                column = New DataGridTextBoxColumn
                column.MappingName = "psgr_mes"
                column.HeaderText = "PS Grav. Mes"
                column.Alignment = HorizontalAlignment.Right
                column.NullText = "0"
                column.Width = 120
                column.Format = "##,##0.00"
                .GridColumnStyles.Add(column)

                column = New DataGridTextBoxColumn
                column.MappingName = "impuesto_mes"
                column.HeaderText = "Impuesto Mes"
                column.Alignment = HorizontalAlignment.Right
                column.NullText = "0"
                column.Width = 120
                column.Format = "##,##0.00"
                .GridColumnStyles.Add(column)

                column = New DataGridTextBoxColumn
                column.MappingName = "subsidio_mes"
                column.HeaderText = "Subsidio Mes"
                column.Alignment = HorizontalAlignment.Right
                column.NullText = "0"
                column.Width = 120
                column.Format = "##,##0.00"
                .GridColumnStyles.Add(column)

                ' tabla_mes_ispt and diferencia hold the values written by CalculaImpuestoMensual,
                ' not the values read from the query.
                column = New DataGridTextBoxColumn
                column.MappingName = "tabla_mes_ispt"
                column.HeaderText = "Tabla Mensual ISPT"
                column.Alignment = HorizontalAlignment.Right
                column.NullText = "0"
                column.Width = 120
                column.Format = "##,##0.00"
                .GridColumnStyles.Add(column)

                column = New DataGridTextBoxColumn
                column.MappingName = "diferencia"
                column.HeaderText = "Diferencia"
                column.Alignment = HorizontalAlignment.Right
                column.NullText = "0"
                column.Width = 120
                column.Format = "##,##0.00"
                .GridColumnStyles.Add(column)

                ' The grid is read-only; values change only through code.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Opens a searchable list over the loaded table, keyed by name, which returns the chosen row
    ''' or Nothing when cancelled. Setting txtClave.Text raises TextChanged, which then filters the
    ''' view to that key.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Dim seleccion As DataRow

        seleccion = PROCNASA.Funciones.ayudaF4x_(dtAJUSTE, "", "Catalogo Trabajadores", "nombre_completo", "Nombre", "clave_trabajador", "Clave", "", "", "", "")
        If seleccion IsNot Nothing Then
            txtClave.Text = Trim(seleccion.Item("CLAVE_TRABAJADOR"))
        End If
    End Sub
    ''' <summary>
    ''' Year, company, payroll type and month come from the properties; the other arguments are
    ''' passed as zero or Nothing. On an exception the message is shown and dtAJUSTE may stay
    ''' Nothing, in which case MostrarFiltro does nothing.
    ''' </summary>
    Private Sub SetAjuste_()
        Try
            dtAJUSTE = mAJUSTE.AjusteMensual(_anio, 0, 0, _sp_tiponomina, _CveEmpresa, Nothing, Nothing, Nothing, Me._mes)
            CalculaImpuestoMensual(dtAJUSTE)
            ' AllowNew False removes the grid's blank row for appending new records.
            dtAJUSTE.DefaultView.AllowNew = False

            ' An empty result is never bound, so the grid stays empty.
            If dtAJUSTE.Rows.Count > 0 Then
                dgDatos.DataSource = dtAJUSTE
                ContaReg()
            End If
        Catch ex As Exception
            MessageBox.Show("SetAjuste_ : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Works like SetAjuste_ but takes its table from GetAjusteAnual and does not refresh the
    ''' record count.
    ''' </summary>
    Private Sub GetAjusteAnual_()
        Try
            dtAJUSTE = mAJUSTE.GetAjusteAnual
            CalculaImpuestoMensual(dtAJUSTE)
            dtAJUSTE.DefaultView.AllowNew = False

            If dtAJUSTE.Rows.Count > 0 Then
                dgDatos.DataSource = dtAJUSTE
            End If
        Catch ex As Exception
            MessageBox.Show("GetAjusteAnual_ : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Restores the grid's height and gives it focus.
    ''' </summary>
    Private Sub LimpiaCampos()
        dgDatos.Height = 398
        dgDatos.Focus()
    End Sub
    ''' <summary>
    ''' For each row, the tax from the table minus the subsidy from the table, each rounded to 2
    ''' decimals, is floored at zero and written to tabla_mes_ispt. Then impuesto_mes minus that
    ''' value goes to diferencia. Example: gravado_mes 10000, table tax 950.46, subsidy 0,
    ''' impuesto_mes 1000 gives tabla_mes_ispt 950.46 and diferencia 49.54.
    ''' </summary>
    Private Sub CalculaImpuestoMensual(ByVal dt As DataTable)

        Dim row As DataRow
        Dim mes As Double
        Dim mesIMP As Double
        Dim mesSub As Double
        Dim Tabla As Decimal
        Dim dblCalculado As Double
        Dim dblSubsidio As Double
        Dim dblAjuste As Double
        Dim ImpuestosBAL As CLS_ImpuestosBAL

        Try
            ImpuestosBAL = New CLS_ImpuestosBAL
            For Each row In dt.Rows
                ' Null column values are read as 0, so a null gravado_mes takes the zero path
                ' below.
                mes = IIf(Not IsDBNull(row.Item("gravado_mes")), row.Item("gravado_mes"), 0)
                mesIMP = IIf(Not IsDBNull(row.Item("impuesto_mes")), row.Item("impuesto_mes"), 0)
                mesSub = IIf(Not IsDBNull(row.Item("subsidio_mes")), row.Item("subsidio_mes"), 0)

                Tabla = 0
                dblCalculado = 0
                dblSubsidio = 0
                dblAjuste = 0

                ' When gravado_mes is zero or negative, both output columns are written as 0,
                ' whatever impuesto_mes holds.
                If mes > 0 Then
                    ' The same fixed table code is passed to both the tax and the subsidy lookup.
                    Tabla = ImpuestosBAL.CalculoImpuestosSegunTabla("66", mes)
                    dblSubsidio = ImpuestosBAL.CalculoSubsidioSegunTabla("66", mes)

                    ' Math.Round rounds midpoints to even by default, so a Decimal 950.445 becomes
                    ' 950.44 and 950.455 becomes 950.46.
                    Tabla = Math.Round(Tabla, 2)
                    dblSubsidio = Math.Round(dblSubsidio, 2)
                    dblCalculado = Tabla - dblSubsidio

                    ' When the subsidy exceeds the tax, the result is 0. For example, tax 100 and
                    ' subsidy 150 give 0, so diferencia equals the full impuesto_mes.
                    dblCalculado = IIf(dblCalculado < 0, 0, dblCalculado)
                    dblAjuste = mesIMP - dblCalculado
                End If

                ' Rows are changed in place in the bound table. If an exception stops the loop,
                ' earlier rows keep their new values and later rows keep the values they were
                ' loaded with.
                row.Item("diferencia") = dblAjuste
                row.Item("tabla_mes_ispt") = dblCalculado
            Next
        Catch ex As Exception
            MessageBox.Show("CalculaImpuestoMensual : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sends each row's worker key and diferencia to UpdateTrabajadorAjuste. It goes over every row
    ''' of the table, not only the rows visible through the current filter. The first exception
    ''' stops the loop, and the calls already made are not undone here.
    ''' </summary>
    Private Sub ActualizaAjusteImpuestos()

        Dim Clave As String
        Dim Ajuste As Double
        Dim row As DataRow

        Try
            If Not dtAJUSTE Is Nothing Then
                For Each row In dtAJUSTE.Rows
                    Clave = row.Item("CLAVE_TRABAJADOR")
                    Ajuste = row.Item("diferencia")
                    mAJUSTE.UpdateTrabajadorAjuste(Clave, Ajuste)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("ActualizaAjusteImpuestos : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Collects header texts and mapping names from the first table style, starts Excel through
    ''' CreateObject, and writes the headers to row 1 and the data from row 2. Rows come from the
    ''' whole DataSource table, checked against the same combo rules as MostrarFiltro, so a key
    ''' prefix typed in txtClave does not limit the export.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim oExcel As Object
        Dim oBooks As Object
        Dim oSheets As Object
        Dim oBook As Object
        Dim oSheet As Object

        Dim li_Row As Integer
        Dim li_Cols As Integer
        Dim row As DataRow

        Dim column As DataGridColumnStyle
        Dim bShow As Boolean
        Dim Enumx As System.Collections.IEnumerator

        ' Each array holds 100 entries, enough for the 16 column styles built in SetTableStyle_.
        Dim aryDgColHead(99) As String
        Dim aryDgColName(99) As String

        Dim tot_Campos As Integer

        Try
            btnExportar.Enabled = False
            btnSalir.Enabled = False

            ' Data rows start at sheet row 2, so with N rows all exported the last progress value
            ' is N+1, which is this maximum.
            Me.ProgressBar1.Maximum = dtAJUSTE.Rows.Count + 1

            bShow = False

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Exit Sub inside Try still runs Finally, which enables the buttons again.
                Exit Sub
            End If

            'Verificamos que propiedades se muestran            
            li_Row = 1
            li_Cols = 0
            tot_Campos = 0

            If Datos.TableStyles(0) IsNot Nothing Then
                With Datos.TableStyles(0)
                    Enumx = .GridColumnStyles.GetEnumerator
                    While Enumx.MoveNext = True
                        column = Enumx.Current()
                        aryDgColHead(tot_Campos) = column.HeaderText
                        aryDgColName(tot_Campos) = column.MappingName
                        tot_Campos = tot_Campos + 1
                    End While
                End With
            End If

            'Creamos la instancia
            oExcel = CreateObject("Excel.Application")
            ' With one sheet per new workbook, the .Cells calls below write to the active, and
            ' only, sheet.
            With oExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                ' This dialog blocks until the user acknowledges it, before any cell is written.
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.Label7.Visible = True
                Me.ProgressBar1.Visible = True

                For li_Cols = 0 To tot_Campos - 1
                    .Cells(li_Row, li_Cols + 1).Value = aryDgColHead(li_Cols)
                Next

                li_Row = li_Row + 1

                For Each row In CType(Datos.DataSource, DataTable).Rows
                    li_Cols = 1

                    bShow = False
                    ' Combo index 0 and 1 follow the same meaning as in MostrarFiltro; row values
                    ' are compared to 0 through late binding.
                    If cmbIngresos.SelectedIndex = 0 And cmbMostrar.SelectedIndex = 0 Then 'Todos
                        bShow = True
                    ElseIf cmbIngresos.SelectedIndex = 0 And cmbMostrar.SelectedIndex = 1 Then
                        If row.Item("diferencia") <> 0 Then
                            bShow = True
                        End If
                    ElseIf cmbIngresos.SelectedIndex = 1 And cmbMostrar.SelectedIndex = 0 Then
                        If row.Item("ingreso_mes") <> 0 Then
                            bShow = True
                        End If
                    ElseIf cmbIngresos.SelectedIndex = 1 And cmbMostrar.SelectedIndex = 1 Then
                        If row.Item("ingreso_mes") <> 0 And row.Item("diferencia") <> 0 Then
                            bShow = True
                        End If
                    End If

                    If bShow = True Then
                        For li_Cols = 0 To tot_Campos - 1
                            ' Values are written raw by mapping name, so dates and amounts keep
                            ' their stored values rather than the grid's display formats.
                            .Cells(li_Row, li_Cols + 1).Value = row.Item(aryDgColName(li_Cols))
                            Me.ProgressBar1.Value = li_Row
                        Next
                        li_Row = li_Row + 1
                    End If
                Next

                ' Excel becomes visible only after every row is written.
                oExcel.Visible = True
            End With
            Me.Label7.Visible = False
            Me.ProgressBar1.Visible = False
            btnExportar.Enabled = True
            btnSalir.Enabled = True
            MessageBox.Show("Exportacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
            If oExcel IsNot Nothing Then
                Try
                    ' Turning off alerts lets Quit close the unsaved workbook without a save
                    ' prompt.
                    oExcel.DisplayAlerts = False
                    oExcel.Quit()
                Catch
                End Try
            End If
        Finally
            ' Runs on every path. It enables the buttons and releases the form's COM reference to
            ' Excel. After a successful export Excel stays open for the user, and only the
            ' reference is dropped.
            btnExportar.Enabled = True
            btnSalir.Enabled = True
            If oExcel IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)
                oExcel = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' One handler serves both combos, and _Continua keeps it from filtering during Load.
    ''' </summary>
    Private Sub cmbMostrar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMostrar.SelectedIndexChanged, cmbIngresos.SelectedIndexChanged
        If _Continua Then MostrarFiltro()
    End Sub
    ''' <summary>
    ''' Index pairs (Ingresos, Mostrar) map to filters: 0,0 shows all rows; 0,1 shows nonzero
    ''' diferencia; 1,0 shows nonzero ingreso_mes; 1,1 needs both. Any other index, such as -1,
    ''' leaves the current filter as it is, and the count is still refreshed.
    ''' </summary>
    Private Sub MostrarFiltro()
        If dtAJUSTE Is Nothing Then Exit Sub
        If cmbIngresos.SelectedIndex = 0 And cmbMostrar.SelectedIndex = 0 Then 'Todos
            dtAJUSTE.DefaultView.RowFilter = ""
        ElseIf cmbIngresos.SelectedIndex = 0 And cmbMostrar.SelectedIndex = 1 Then
            dtAJUSTE.DefaultView.RowFilter = "(diferencia <> 0)"
        ElseIf cmbIngresos.SelectedIndex = 1 And cmbMostrar.SelectedIndex = 0 Then
            dtAJUSTE.DefaultView.RowFilter = "(ingreso_mes <> 0)"
        ElseIf cmbIngresos.SelectedIndex = 1 And cmbMostrar.SelectedIndex = 1 Then
            dtAJUSTE.DefaultView.RowFilter = "(ingreso_mes <> 0) and (diferencia <> 0)"
        End If
        ContaReg()
    End Sub
    ''' <summary>
    ''' Counts the rows visible in the filtered view, formatted with thousands separators: 1234
    ''' shows as Registros: 1,234.
    ''' </summary>
    Private Sub ContaReg()
        Label4.Text = "Registros: " & Format(dtAJUSTE.DefaultView.Count, "#,##0")
    End Sub
    ''' <summary>
    ''' False until Load finishes; combo events test it before filtering.
    ''' </summary>
    Private _Continua As Boolean

End Class
End Namespace
