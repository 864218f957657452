' Shows payroll UUID rows in a grid in one of three modes chosen by Operacion, and lets the user
' export the grid or apply the loaded data. A caller sets Dtmovs, Operacion and Tipo before the
' form loads, because the Load handler reads them to set labels and buttons and then calls
' SetCatalogosGenerales. SetCatalogosGenerales picks the source table, uses llenacolummnas to
' choose the visible grid columns, binds the grid and fills the total and count labels. Modes 0
' and 2 read a temporary relation table through CLS_CATALOGOS and can write it back with the
' Afectar button, while mode 1 shows the table passed in Dtmovs. Export goes through CLS_Excel,
' and a separate public routine writes a DataGrid into a new Excel workbook through late-bound
' automation.
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.Constantes.Fg
Imports LORVAVEX.PROCNASA.Constantes.FgCall
Imports LORVAVEX.MINETRA.WinForms.Common.Classes

Namespace ZALBENO.REPNOM
Public Class NR990016
    Inherits System.Windows.Forms.Form

    Private da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    ''' <summary>
    ''' The table currently bound to the grid. SetCatalogosGenerales assigns it and reads its first
    ''' row for the totals.
    ''' </summary>
    Dim dtUUID As DataTable

    ''' <summary>
    ''' The values "N" and "F" choose which column list llenacolummnas shows in mode 1. The trimmed
    ''' value is also passed to AfectaTmpRelacionUUID.
    ''' </summary>
    Dim _tipo As String
    ''' <summary>
    ''' Holds 0, 1 or 2. Any other value leaves Label1 unchanged, takes the table from Dtmovs and
    ''' gets no grid columns from llenacolummnas.
    ''' </summary>
    Dim _Operacion As Integer
    ''' <summary>
    ''' Read only when Operacion is neither 0 nor 2. In those two modes the data comes from
    ''' CLS_CATALOGOS instead.
    ''' </summary>
    Dim _dtmovs As DataTable

    ''' <summary>
    ''' Must be assigned before the form is shown, because the Load handler reads it to fill the
    ''' grid.
    ''' </summary>
    Public Property Dtmovs() As DataTable
        Get
            Return _dtmovs
        End Get
        Set(ByVal value As DataTable)
            _dtmovs = value
        End Set
    End Property
    Public Property Operacion() As Integer
        Get
            Return _Operacion
        End Get
        Set(ByVal value As Integer)
            _Operacion = value
        End Set
    End Property
    Public Property Tipo() As String
        Get
            Return _tipo
        End Get
        Set(ByVal value As String)
            _tipo = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Starts with both action buttons hidden and turns on only what the current mode needs. It
    ''' then loads the data, which reveals Exportar only when there are rows.
    ''' </summary>
    Private Sub NR990016_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        btnAfectar.Visible = False
        btnExportar.Visible = False
        ' The stamped-amount and difference labels appear only in mode 1, because only that mode
        ' fills them from SUMA_IMPORTE and SUMA_DIFERENCIA.
        lblTimbrado.Visible = IIf(_Operacion = 1, True, False)
        lblDiferencia.Visible = IIf(_Operacion = 1, True, False)

        ' Mode 0 shows Afectar at once. Mode 2 shows and enables it at the end of
        ' SetCatalogosGenerales instead.
        If _Operacion = 0 Then
            btnAfectar.Visible = True

            Label1.Text = "SINCRONIZAR UUID"
        ElseIf _Operacion = 1 Then
            Label1.Text = "CONSULTAR UUID"
        ElseIf _Operacion = 2 Then
            Label1.Text = "UUID CANCELADOS"
        End If

        SetCatalogosGenerales_()
    End Sub


    Private Sub NR990016_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control in tab order, as Tab would.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub
    ''' <summary>
    ''' Chooses the source table by mode, binds it to the grid and writes the labels. A null table
    ''' and an empty table both clear the grid, hide Exportar and show zero totals.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        If _Operacion = 0 Or _Operacion = 2 Then
            dtUUID = CLS_CATALOGOS.GetTmpRelacionUUID()
        Else
            dtUUID = _dtmovs
        End If


        If Not dtUUID Is Nothing Then
            If dtUUID.Rows.Count > 0 Then

                ' The view's columns are rebuilt from the table's column names before binding, so
                ' only the columns allowed for the current mode and Tipo appear.
                llenacolummnas(dtUUID)

                ' Clearing the data source first makes the grid rebind even when the same table
                ' instance is assigned again.
                GridControl1.DataSource = Nothing
                GridControl1.DataSource = dtUUID

                ' Auto width is turned off so BestFitColumns can size each column to its content.
                ' Wide UUID columns then scroll instead of squeezing the others.
                GridView1.OptionsView.ColumnAutoWidth = False
                GridView1.BestFitColumns()
                ' Lets pending paint messages run so the grid redraws before the labels are
                ' updated.
                Application.DoEvents()
                btnExportar.Visible = True

                ' The sums are taken from the first row only, so the query must put SUMA_TOTAL
                ' and, in mode 1, the other sum columns on that row.
                Dim Row2 As DataRow = dtUUID.Rows(0)
                ' A DBNull sum shows as 0. For example, 1234567.5 is shown as "1,234,567.50", and
                ' 0 as "0.00".
                lblTotal.Text = "Total Nomina : " + Format(IIf(Not IsDBNull(Row2("SUMA_TOTAL")), Row2("SUMA_TOTAL"), 0), "###,###,##0.00")
                If _Operacion = 1 Then
                    lblTimbrado.Text = "Timbrado : " + Format(IIf(Not IsDBNull(Row2("SUMA_IMPORTE")), Row2("SUMA_IMPORTE"), 0), "###,###,##0.00")
                    lblDiferencia.Text = "Diferencia : " + Format(IIf(Not IsDBNull(Row2("SUMA_DIFERENCIA")), Row2("SUMA_DIFERENCIA"), 0), "###,###,##0.00")
                End If
            Else
                GridControl1.DataSource = Nothing
                btnExportar.Visible = False
                lblTotal.Text = "Total Nomina : 0"
                If _Operacion = 1 Then
                    lblTimbrado.Text = "Timbrado : 0"
                    lblDiferencia.Text = "Diferencia : 0"
                End If
            End If
        Else
            GridControl1.DataSource = Nothing
            btnExportar.Visible = False
            lblTotal.Text = "Total Nomina : 0"
            If _Operacion = 1 Then
                lblTimbrado.Text = "Timbrado : 0"
                lblDiferencia.Text = "Diferencia : 0"
            End If
        End If

        ' This runs whether or not rows were loaded, so in mode 2 Afectar is available even for an
        ' empty table.
        If _Operacion = 2 Then
            btnAfectar.Visible = True
            btnAfectar.Enabled = True
        End If

        If Not dtUUID Is Nothing Then
            ' Counts the rows of whatever table was loaded, for example 1234 rows gives
            ' "Empleados: 1,234".
            Label2.Text = "Empleados: " + Format(dtUUID.Rows.Count, "#,##0")
        Else
            Label2.Text = "Empleados: 0"
        End If

    End Sub

    Private Sub SetTableStyle_N_()
        Dim dgtscBase As DataGridTextBoxColumn
        Dim dgtscBoolBase As DataGridBoolColumn
        Dim dgts As DataGridTableStyle = Nothing
        Try

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "EMPRESA"
            dgtscBase.HeaderText = "EMPRESA"
            dgtscBase.Alignment = HorizontalAlignment.Left
            dgtscBase.Width = 100
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "SUCURSAL"
            dgtscBase.HeaderText = "SUCURSAL"
            dgtscBase.Alignment = HorizontalAlignment.Left
            dgtscBase.Width = 100
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)

            If _tipo = "N" Then
                dgtscBase = New DataGridTextBoxColumn
                dgtscBase.MappingName = "NOMINA"
                dgtscBase.HeaderText = "NOMINA"
                dgtscBase.Alignment = HorizontalAlignment.Left
                dgtscBase.Width = 100
                dgtscBase.NullText = ""
                dgts.GridColumnStyles.Add(dgtscBase)

                dgtscBase = New DataGridTextBoxColumn
                dgtscBase.MappingName = "CLAVE_PERIODO"
                dgtscBase.HeaderText = "PERIODO"
                dgtscBase.Alignment = HorizontalAlignment.Left
                dgtscBase.Width = 70
                dgtscBase.NullText = ""
                dgts.GridColumnStyles.Add(dgtscBase)
            End If

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "EMPLEADO"
            dgtscBase.HeaderText = "EMPLEADO"
            dgtscBase.Alignment = HorizontalAlignment.Left
            dgtscBase.Width = 100
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "FECHA"
            dgtscBase.HeaderText = "FECHA PAGO"
            dgtscBase.Alignment = HorizontalAlignment.Left
            dgtscBase.Width = 70
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "FOLIO_UUID"
            dgtscBase.HeaderText = "UUID"
            dgtscBase.Alignment = HorizontalAlignment.Left
            dgtscBase.Width = 260
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "TOTAL"
            dgtscBase.HeaderText = "TOTAL"
            dgtscBase.Alignment = HorizontalAlignment.Right
            dgtscBase.Width = 80
            dgtscBase.Format = "#,##0.00"
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)


            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "FECHACANCELACION"
            dgtscBase.HeaderText = "FECHA CANCELACION"
            dgtscBase.Alignment = HorizontalAlignment.Left
            dgtscBase.Width = 70
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)

            dgts.ReadOnly = True
            dgts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_N_ : " + ex.Message)
        End Try

    End Sub

    Private Sub SetTableStyle_C_()
        Dim dgtscBase As DataGridTextBoxColumn
        Dim dgtscBoolBase As DataGridBoolColumn
        Dim dgts As DataGridTableStyle = Nothing
        Try

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "NUMERO_POLIZA"
            dgtscBase.HeaderText = "POLIZA"
            dgtscBase.Alignment = HorizontalAlignment.Left
            dgtscBase.Width = 70
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "FECHA_POLIZA"
            dgtscBase.HeaderText = "FECHA"
            dgtscBase.Alignment = HorizontalAlignment.Left
            dgtscBase.Width = 70
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "EMPRESA"
            dgtscBase.HeaderText = "EMPRESA"
            dgtscBase.Alignment = HorizontalAlignment.Left
            dgtscBase.Width = 100
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "SUCURSAL"
            dgtscBase.HeaderText = "SUCURSAL"
            dgtscBase.Alignment = HorizontalAlignment.Left
            dgtscBase.Width = 100
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)

            If _tipo = "N" Then
                dgtscBase = New DataGridTextBoxColumn
                dgtscBase.MappingName = "NOMINA"
                dgtscBase.HeaderText = "NOMINA"
                dgtscBase.Alignment = HorizontalAlignment.Left
                dgtscBase.Width = 100
                dgtscBase.NullText = ""
                dgts.GridColumnStyles.Add(dgtscBase)
            End If

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "PERIODO"
            dgtscBase.HeaderText = "PERIODO"
            dgtscBase.Alignment = HorizontalAlignment.Left
            dgtscBase.Width = 70
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)


            If _tipo = "F" Then
                dgtscBase = New DataGridTextBoxColumn
                dgtscBase.MappingName = "FECHA_APLICACION"
                dgtscBase.HeaderText = "FECHA_APLICACION"
                dgtscBase.Alignment = HorizontalAlignment.Left
                dgtscBase.Width = 100
                dgtscBase.NullText = ""
                dgts.GridColumnStyles.Add(dgtscBase)
            End If


            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "EMPLEADO"
            dgtscBase.HeaderText = "EMPLEADO"
            dgtscBase.Alignment = HorizontalAlignment.Left
            dgtscBase.Width = 100
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)


            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "PAGADO"
            dgtscBase.HeaderText = "PAGADO"
            dgtscBase.Alignment = HorizontalAlignment.Right
            dgtscBase.Width = 70
            dgtscBase.NullText = ""
            dgtscBase.Format = "#,##0.00"
            dgts.GridColumnStyles.Add(dgtscBase)

            If _tipo = "F" Then
                dgtscBase = New DataGridTextBoxColumn
                dgtscBase.MappingName = "LIQ_FA"
                dgtscBase.HeaderText = "LIQ_FA"
                dgtscBase.Alignment = HorizontalAlignment.Left
                dgtscBase.Width = 70
                dgtscBase.NullText = ""
                dgtscBase.Format = "#,##0.00"
                dgts.GridColumnStyles.Add(dgtscBase)

                dgtscBase = New DataGridTextBoxColumn
                dgtscBase.MappingName = "SUBTOTAL"
                dgtscBase.HeaderText = "SUBTOTAL"
                dgtscBase.Alignment = HorizontalAlignment.Left
                dgtscBase.Width = 70
                dgtscBase.NullText = ""
                dgtscBase.Format = "#,##0.00"
                dgts.GridColumnStyles.Add(dgtscBase)
            End If

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "UUID"
            dgtscBase.HeaderText = "UUID"
            dgtscBase.Alignment = HorizontalAlignment.Left
            dgtscBase.Width = 260
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "IMPORTE"
            dgtscBase.HeaderText = "IMPORTE"
            dgtscBase.Alignment = HorizontalAlignment.Right
            dgtscBase.Width = 80
            dgtscBase.Format = "#,##0.00"
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "DIFERENCIA"

            dgtscBase.HeaderText = "DIFERENCIA"
            dgtscBase.Alignment = HorizontalAlignment.Right
            dgtscBase.Width = 80
            dgtscBase.Format = "#,##0.00"
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "CANCELADA"
            dgtscBase.HeaderText = "CANCELADA"
            dgtscBase.Alignment = HorizontalAlignment.Right
            dgtscBase.Width = 80
            dgtscBase.Format = "#,##0.00"
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)


            If _tipo <> "F" Then
                dgtscBase = New DataGridTextBoxColumn
                dgtscBase.MappingName = "FECHA_APLICACION"
                dgtscBase.HeaderText = "Fecha Pago"
                dgtscBase.Alignment = HorizontalAlignment.Right
                dgtscBase.Width = 80
                dgtscBase.NullText = ""
                dgts.GridColumnStyles.Add(dgtscBase)
            End If

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "FECHATIMBRADO"
            dgtscBase.HeaderText = "Fecha Timbrado"
            dgtscBase.Alignment = HorizontalAlignment.Right
            dgtscBase.Width = 80
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)

            dgtscBase = New DataGridTextBoxColumn
            dgtscBase.MappingName = "FECHACANCELADO"
            dgtscBase.HeaderText = "FECHA CANCELACION"
            dgtscBase.Alignment = HorizontalAlignment.Left
            dgtscBase.Width = 70
            dgtscBase.NullText = ""
            dgts.GridColumnStyles.Add(dgtscBase)


            dgts.ReadOnly = True
            dgts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_C_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only in modes 0 and 2 and sends the trimmed Tipo and the mode to CLS_CATALOGOS. Any
    ''' exception, including one from Trim when Tipo was never set, is shown in a message box.
    ''' </summary>
    Private Sub btnAfectar_Click(sender As Object, e As EventArgs) Handles btnAfectar.Click
        Try
            If _Operacion = 0 Or _Operacion = 2 Then
                CLS_CATALOGOS.AfectaTmpRelacionUUID(_tipo.Trim(), _Operacion)
                ' Disabled after a successful run so the same load cannot be applied twice from
                ' this form. The grid is not reloaded and still shows the rows as they were
                ' before.
                btnAfectar.Enabled = False
                MessageBox.Show("Afectacion de UUID Terminada.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            MessageBox.Show("btnAfectar : " + ex.Message)
        End Try

    End Sub


    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        ' The whole form is disabled while the grid is exported, so the user cannot click anything
        ' mid-export.
        Enabled = False
        CLS_Excel.ExportAndOpenExcelFile(GridControl1)
        Enabled = True
    End Sub

    ''' <summary>
    ''' Writes the rows of a DataGrid into a new Excel workbook, using the header texts and column
    ''' order of its first table style. The grid's DataSource must be a DataTable, because the rows
    ''' are read through a cast to that type.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim row As DataRow
        Dim col As DataColumn

        Dim xlLibro As Object
        Dim f, c As Integer

        Dim w As Integer

        Dim mcolstil As DataGridTableStyle
        Dim mcolcol As DataGridColumnStyle

        ' Each array has room for 201 column styles, indexes 0 to 200. nomcols holds the header
        ' texts and valcols the data column names, at matching positions.
        Dim nomcols(200) As String
        Dim valcols(200) As String

        Dim numcols As Integer

        Dim xlNomHoja As String
        Dim valores As String


        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' This blocking message appears before Excel starts, so the wait begins only after the
            ' user closes it.
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            w = 1
            f = 0
            numcols = 0
            ' Only the first table style is used. A style with no columns gives numcols 0, which
            ' writes no headers and no cells.
            If Not Datos.TableStyles(0) Is Nothing Then
                mcolstil = Datos.TableStyles(0)
                For Each mcolcol In mcolstil.GridColumnStyles
                    nomcols(numcols) = mcolcol.HeaderText
                    valcols(numcols) = mcolcol.MappingName
                    numcols = numcols + 1
                Next
            End If

            ' Excel is created with CreateObject and driven through an Object variable, so every
            ' member call after this is resolved at run time.
            xlLibro = CreateObject("Excel.Application")
            With xlLibro
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                ' The headers go in row 1, one cell per column style starting at column A. For
                ' example, with two styles the cells are A1 and B1.
                For f = 0 To numcols - 1
                    xlNomHoja = nomcols(f)
                    .Cells(w, f + 1).value = xlNomHoja
                Next

                w = w + 1

                ' Each DataTable row goes on its own sheet row starting at row 2, and each value
                ' is looked up by its trimmed MappingName. For example, the third record lands in
                ' row 4.
                For Each row In CType(Datos.DataSource, DataTable).Rows
                    f = 1
                    c = 0
                    For f = 0 To numcols - 1
                        .Cells(w, f + 1).value = row(valcols(f).Trim)
                    Next
                    w = w + 1
                Next
                ' Excel becomes visible only after every cell is written, so the user sees the
                ' finished sheet.
                xlLibro.Visible = True
            End With

        Catch ex As Exception
            If Not xlLibro Is Nothing Then
                ' The hidden instance is closed without saving so no Excel process is left running.
                xlLibro.DisplayAlerts = False
                xlLibro.Quit()
            End If
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
        Finally
            If Not xlLibro Is Nothing Then
                ' Releases this process's reference only. After a successful export Excel stays
                ' open and visible for the user.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(xlLibro)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid view's columns from the table's columns, keeping only names on the list
    ''' for the current mode. The columns appear in the table's order, not the list's order.
    ''' </summary>
    Private Sub llenacolummnas(ByVal dt As DataTable)

        GridView1.Columns.Clear()

        For x As Integer = 0 To dt.Columns.Count - 1
            If _Operacion = 0 Or _Operacion = 2 Then
                ' Modes 0 and 2 share one list. Names are compared after trimming, but each column
                ' is added under its exact name so it stays bound to the table's field.
                If dt.Columns(x).ColumnName.Trim = "EMPRESA" Or dt.Columns(x).ColumnName.Trim = "SUCURSAL" Or dt.Columns(x).ColumnName.Trim = "NOMINA" Or dt.Columns(x).ColumnName.Trim = "CLAVE_PERIODO" _
                Or dt.Columns(x).ColumnName.Trim = "EMPLEADO" Or dt.Columns(x).ColumnName.Trim = "FECHA" Or dt.Columns(x).ColumnName.Trim = "FOLIO_UUID" Or dt.Columns(x).ColumnName.Trim = "TOTAL" Then
                    GridView1.Columns.AddVisible(dt.Columns(x).ColumnName)
                End If
            End If

            ' In mode 1, Tipo "N" and "F" have separate lists, and "F" adds LIQ_FA and
            ' FECHA_APLICACION. Any other Tipo adds no columns.
            If _Operacion = 1 Then
                If _tipo = "N" Then
                    If dt.Columns(x).ColumnName.Trim = "NUMERO_POLIZA" Or dt.Columns(x).ColumnName.Trim = "FECHA_POLIZA" Or dt.Columns(x).ColumnName.Trim = "EMPRESA" Or dt.Columns(x).ColumnName.Trim = "SUCURSAL" Or dt.Columns(x).ColumnName.Trim = "NOMINA" Or dt.Columns(x).ColumnName.Trim = "PERIODO" _
                    Or dt.Columns(x).ColumnName.Trim = "EMPLEADO" Or dt.Columns(x).ColumnName.Trim = "PAGADO" Or dt.Columns(x).ColumnName.Trim = "SUBTOTAL" Or dt.Columns(x).ColumnName.Trim = "UUID" Or dt.Columns(x).ColumnName.Trim = "IMPORTE" Or dt.Columns(x).ColumnName.Trim = "DIFERENCIA" Or dt.Columns(x).ColumnName.Trim = "FECHATIMBRADO" _
                    Or dt.Columns(x).ColumnName.Trim = "FECHACANCELADO" Or dt.Columns(x).ColumnName.Trim = "CANCELADA" Then
                        GridView1.Columns.AddVisible(dt.Columns(x).ColumnName)
                    End If
                End If
                If _tipo = "F" Then
                    If dt.Columns(x).ColumnName.Trim = "NUMERO_POLIZA" Or dt.Columns(x).ColumnName.Trim = "FECHA_POLIZA" Or dt.Columns(x).ColumnName.Trim = "EMPRESA" Or dt.Columns(x).ColumnName.Trim = "SUCURSAL" Or dt.Columns(x).ColumnName.Trim = "NOMINA" _
                    Or dt.Columns(x).ColumnName.Trim = "EMPLEADO" Or dt.Columns(x).ColumnName.Trim = "PAGADO" Or dt.Columns(x).ColumnName.Trim = "LIQ_FA" Or dt.Columns(x).ColumnName.Trim = "SUBTOTAL" Or dt.Columns(x).ColumnName.Trim = "UUID" Or dt.Columns(x).ColumnName.Trim = "IMPORTE" Or dt.Columns(x).ColumnName.Trim = "DIFERENCIA" Or dt.Columns(x).ColumnName.Trim = "FECHA_APLICACION" Or dt.Columns(x).ColumnName.Trim = "FECHATIMBRADO" Or dt.Columns(x).ColumnName.Trim = "FECHACANCELADO" _
                    Or dt.Columns(x).ColumnName.Trim = "CANCELADA" Then
                        GridView1.Columns.AddVisible(dt.Columns(x).ColumnName)
                    End If
                End If
            End If

        Next
    End Sub

End Class
End Namespace
