' Shows conciliation detail rows in a read-only grid and can export them to Excel. On load the
' form builds the grid's column styles, sets the filter combo to its first entry, then fetches
' rows through CLS_CATALOGOS.GetConciliacionDetalle using the combo's selected index. The
' lcontinua flag turns True only after that first fetch, so later combo changes refetch but the
' setup step does not fetch twice. Export reads header texts and mapping names from the grid's
' first table style, then writes the headers and every row of the bound DataTable into a new Excel
' workbook through late-bound COM.
Imports LORVAVEX.ESPIRIT.LOGIC.NR_CLS_CATALOGOS
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.REPNOM
Public Class NR940011
    Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    Dim dtCONCILIACION As DataTable
    ''' <summary>
    ''' Stays False while Load runs, so the SelectedIndexChanged raised by setting
    ''' cmbVer.SelectedIndex does not trigger a fetch before Load makes its own explicit one.
    ''' </summary>
    Dim lcontinua As Boolean = False

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

    Private Sub NR940011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle1_()
        ' This raises cmbVer_SelectedIndexChanged, but lcontinua is still False at this point, so
        ' the rows are loaded only once, by SetCatalogosGenerales_ on the next line.
        cmbVer.SelectedIndex = 0
        SetCatalogosGenerales_()
        lcontinua = True
    End Sub

    Private Sub NR940011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, as Tab would.
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub SetCatalogosGenerales_()

        MostrarDetalles()
    End Sub

    Private Sub MostrarDetalles()

        ' The combo's selected index, not its text, is passed as the filter, so the order of the
        ' combo's items decides which detail set is requested.
        dtCONCILIACION = CLS_CATALOGOS.GetConciliacionDetalle(cmbVer.SelectedIndex)
        If Not dtCONCILIACION Is Nothing AndAlso dtCONCILIACION.Rows.Count > 0 Then
            dgDatos.DataSource = dtCONCILIACION
            ' Highlights the first row; this happens only in this branch, where at least one row
            ' exists.
            dgDatos.Select(0)
            btnExportar.Enabled = True
            ' For example, a table of 25 rows shows "Movimientos: 25".
            Label2.Text = "Movimientos: " & dtCONCILIACION.Rows.Count
        Else
            Label2.Text = "Movimientos: 0"
            ' With DataSource cleared, the export routine would stop at its Nothing check, and the
            ' button is also disabled.
            dgDatos.DataSource = Nothing
            btnExportar.Enabled = False
        End If

    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' A new DataGridCell has column 0, so any click moves the current cell to the first column
        ' of the same row, and the whole row is then selected.
        Dim oCell As New DataGridCell()
        oCell.RowNumber = dgDatos.CurrentRowIndex
        dgDatos.CurrentCell = oCell
        dgDatos.Select(oCell.RowNumber)
    End Sub
    ''' <summary>
    ''' Adds ten text columns to the grid's first table style, which must already exist. Each
    ''' MappingName must match a column name in the DataTable from GetConciliacionDetalle, and table
    ''' columns not mapped here are not shown.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Dim column As DataGridTextBoxColumn
        Dim colbool As DataGridBoolColumn
        Try
            'Grid
            Dim ts1 As DataGridTableStyle = dgDatos.TableStyles.Item(0)
            'Clave Trabadador
            column = New DataGridTextBoxColumn
            column.MappingName = "CLAVE_TRABAJADOR"
            column.HeaderText = "Clave Trabajador"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 100
            ts1.GridColumnStyles.Add(column)

            'Nombre
            column = New DataGridTextBoxColumn
            column.MappingName = "NOMBRE"
            column.HeaderText = "Nombre"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 250
            ts1.GridColumnStyles.Add(column)

            'Clave_Concepto
            column = New DataGridTextBoxColumn
            column.MappingName = "CLAVE_CONCEPTO"
            column.HeaderText = "Concepto"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 70
            ts1.GridColumnStyles.Add(column)

            'Descripcion
            column = New DataGridTextBoxColumn
            column.MappingName = "DESCRIPCION"
            column.HeaderText = "Descripcion"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 200
            ts1.GridColumnStyles.Add(column)

            'Saldo_Ant
            column = New DataGridTextBoxColumn
            column.MappingName = "SALDO_ANT"
            column.HeaderText = "Saldo Anterior"
            column.Alignment = HorizontalAlignment.Right
            column.Width = 120
            ' With this pattern, 1234.5 displays as 1,234.50 and 0 displays as 0.00.
            column.Format = "##,##0.00"
            ts1.GridColumnStyles.Add(column)

            'Abono
            column = New DataGridTextBoxColumn
            column.MappingName = "ABONO"
            column.HeaderText = "Abono"
            column.Alignment = HorizontalAlignment.Right
            column.Width = 120
            column.Format = "##,##0.00"
            ts1.GridColumnStyles.Add(column)

            'Saldo_Nomina
            column = New DataGridTextBoxColumn
            column.MappingName = "SALDO_NOMINA"
            column.HeaderText = "Saldo en Nomina"
            column.Alignment = HorizontalAlignment.Right
            column.Width = 120
            column.Format = "##,##0.00"
            ts1.GridColumnStyles.Add(column)

            'Saldo_Prestamos
            column = New DataGridTextBoxColumn
            column.MappingName = "SALDO_PRESTAMOS"
            column.HeaderText = "Saldo en Prestamos"
            column.Alignment = HorizontalAlignment.Right
            column.Width = 120
            column.Format = "##,##0.00"
            ts1.GridColumnStyles.Add(column)

            'Diferencia
            column = New DataGridTextBoxColumn
            column.MappingName = "DIFERENCIA"
            column.HeaderText = "Diferencia"
            column.Alignment = HorizontalAlignment.Right
            column.Width = 80
            column.Format = "##,##0.00"
            ts1.GridColumnStyles.Add(column)

            'Referencia
            column = New DataGridTextBoxColumn
            column.MappingName = "REFERENCIA"
            column.HeaderText = "Referencia"
            column.Alignment = HorizontalAlignment.Right
            column.Width = 60
            ts1.GridColumnStyles.Add(column)

            ' The grid only displays and exports rows; editing is turned off for the whole style.
            ts1.ReadOnly = True
            ts1.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ExportaDataGridToExcel(dgDatos)
    End Sub

    ''' <summary>
    ''' Export follows the grid's column styles. Their order sets the Excel column order, HeaderText
    ''' fills row 1, and MappingName picks each value from the DataTable.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim xj As Integer = 1
        Dim xi As Integer = 0
        Dim xk As Integer
        Dim row As DataRow
        Dim col As DataColumn
        Dim objApp_Excel As Object

        Dim dtgcs As DataGridTableStyle
        Dim dgcs As DataGridColumnStyle

        Dim NombeCOL(500) As String
        Dim Columnas(500) As String
        Dim NumeroCOL As Integer
        Dim NombreReporte As String
        Dim Extension As String

        Try
            ' An empty grid (DataSource cleared by MostrarDetalles) ends the export here with a
            ' warning, before Excel is started.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", _
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            xj = 1
            xi = 0
            NumeroCOL = 0

            'Inicial Proceso
            Windows.Forms.MessageBox.Show("Este proceso puede tardar unos minutos", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            If Not (Datos.TableStyles(0) Is Nothing) Then
                dtgcs = Datos.TableStyles(0)

                ' NombeCOL and Columnas are filled in parallel, so index n holds both the header
                ' and the field name of the nth styled column.
                For Each dgcs In dtgcs.GridColumnStyles
                    NombeCOL(NumeroCOL) = dgcs.HeaderText
                    Columnas(NumeroCOL) = dgcs.MappingName
                    NumeroCOL = NumeroCOL + 1
                Next
            End If

            ' Late binding requires Excel to be installed. If it cannot be created, the error goes
            ' to the Catch block's message.
            objApp_Excel = CreateObject("Excel.Application")

            With objApp_Excel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                'Select sheet(1)
                .Worksheets(1).Select()

                'Colocar Encabezado -- 
                For xi = 0 To NumeroCOL - 1
                    NombreReporte = NombeCOL(xi)
                    ' Excel cells are 1-based, so grid column 0, "Clave Trabajador", lands in cell
                    ' (1,1).
                    .Cells(xj, xi + 1).Value = NombreReporte
                Next

                xj = xj + 1

                ' Rows are taken from the underlying DataTable, not from the grid's view. Data
                ' starts on Excel row 2, so the third table row goes to row 4.
                For Each row In DirectCast(Datos.DataSource, DataTable).Rows
                    xi = 1
                    xk = 0
                    For xi = 0 To NumeroCOL - 1
                        ' The mapping name is trimmed before the lookup, and each value is copied
                        ' cell by cell.
                        .Cells(xj, xi + 1).Value = row(Columnas(xi).Trim)
                    Next
                    xj = xj + 1
                Next

                ' Excel is shown only after all the cells are written, and the workbook is left
                ' open for the user to save.
                objApp_Excel.Visible = True
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If objApp_Excel IsNot Nothing Then
                ' Releases this code's reference to the Excel object; the visible Excel instance
                ' stays open with the workbook.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objApp_Excel)
            End If
        End Try

    End Sub

    Private Sub cmbVer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbVer.SelectedIndexChanged
        ' Ignores the change raised during Load and refetches on every later selection.
        If lcontinua Then MostrarDetalles()
    End Sub
End Class
End Namespace
