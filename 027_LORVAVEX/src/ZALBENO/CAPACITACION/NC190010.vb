' Shows one of two STPS catalogs in a read-only grid and can export the grid to an Excel sheet.
' When the form loads, origen_operacion sets both the title and which catalog is fetched: "O"
' gives occupations, and any other value gives thematic areas. The column styles CLAVE and
' DESCRIPCION are built before the data is bound. The export later reads those same styles to
' decide which headers and fields go to the sheet. origen_operacion must be set before the form
' loads, because Load reads it only then.
Namespace ZALBENO.CAPACITACION
Public Class NC190010
    Private _origen_operacion As String
    Private dtSTPS As DataTable
    Private lcontinua As Boolean = False
    Private _operacion As String
    Public Property origen_operacion() As String
        Get
            Return Me._origen_operacion
        End Get
        Set(ByVal Value As String)
            Me._origen_operacion = Value
        End Set
    End Property

    Private Sub NC190010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            dtSTPS = New DataTable
            Label1.Text = IIf(Me._origen_operacion = "O", "OCUPACIONES STPS", "AREAS TEMATICAS STPS")
            ' Column styles are built before the catalog is fetched, and the Excel export relies
            ' on them for its headers and field names.
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True

        Catch ex As Exception
            MessageBox.Show("NC190010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub SetCatalogosGenerales()
        Try
            If Me._origen_operacion = "O" Then
                dtSTPS = CLS_CATALOGOS.GetCatalogoSTPSOcupaciones()
            Else
                dtSTPS = CLS_CATALOGOS.GetCatalogoSTPSTematicas()
            End If
            ' When the catalog comes back Nothing or empty, neither branch runs and the grid keeps
            ' whatever DataSource it already had.
            If dtSTPS IsNot Nothing AndAlso dtSTPS.Rows.Count > 0 Then
                If dtSTPS.Rows.Count > 0 Then
                    dgDatos.DataSource = dtSTPS
                    ' Highlights the first row so a row is selected as soon as data appears.
                    dgDatos.Select(0)
                Else
                    dgDatos.DataSource = Nothing
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales : " & ex.Message)
        End Try
    End Sub
    Private Sub NC190010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control in tab order, as Tab would.
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Whichever cell the user clicks, the current cell is forced to column 0 of that row and the
    ''' whole row is selected, so the grid acts as a row picker.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim pos As DataGridCell
        pos.RowNumber = dgDatos.CurrentRowIndex
        pos.ColumnNumber = 0
        dgDatos.CurrentCell = pos
        dgDatos.Select(pos.RowNumber)
    End Sub

    Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose(True)
    End Sub
    ''' <summary>
    ''' Adds two text columns to tsConocimientos, 100 and 350 pixels wide. Their MappingName values
    ''' must match the catalog's CLAVE and DESCRIPCION columns, or the cells stay empty.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            Dim dgTableStyle As DataGridTableStyle = tsConocimientos
            Dim dgcTextBoxColumn As DataGridTextBoxColumn

            dgcTextBoxColumn = New DataGridTextBoxColumn
            dgcTextBoxColumn.MappingName = "CLAVE"
            dgcTextBoxColumn.HeaderText = "CLAVE"
            dgcTextBoxColumn.Alignment = HorizontalAlignment.Left
            dgcTextBoxColumn.Width = 100
            ' An empty NullText shows DBNull values as blank instead of the grid's default
            ' "(null)" text.
            dgcTextBoxColumn.NullText = ""
            dgTableStyle.GridColumnStyles.Add(dgcTextBoxColumn)

            dgcTextBoxColumn = New DataGridTextBoxColumn
            dgcTextBoxColumn.MappingName = "DESCRIPCION"
            dgcTextBoxColumn.HeaderText = "DESCRIPCION"
            dgcTextBoxColumn.Alignment = HorizontalAlignment.Left
            dgcTextBoxColumn.Width = 350
            dgcTextBoxColumn.NullText = ""
            dgTableStyle.GridColumnStyles.Add(dgcTextBoxColumn)

            dgTableStyle.ReadOnly = True
            dgTableStyle.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub btnExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        Try
            ExportaDataGridToExcel(dgDatos)
        Catch ex As Exception
            MessageBox.Show("btnExcel_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Drives Excel through late-bound COM automation. Headers go in row 1 and data rows start at
    ''' row 2, with one sheet column per column style.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim excel As Object

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If


            Dim i As Integer = 1
            Dim j As Integer = 0
            Dim _TableStyle As DataGridTableStyle
            Dim _DataGridColumn As DataGridColumnStyle
            ' The arrays hold up to 201 column styles, and count records how many were filled.
            Dim encabezados(200) As String
            Dim columnas(200) As String
            Dim count As Integer = 0

            Dim columnName As String

            'llenar los encabezados de la tabla en excel
            If Datos.TableStyles.Item(0) IsNot Nothing Then
                _TableStyle = Datos.TableStyles(0)
                For Each _DataGridColumn In _TableStyle.GridColumnStyles
                    encabezados(count) = _DataGridColumn.HeaderText
                    columnas(count) = _DataGridColumn.MappingName
                    count += 1
                Next
            End If

            excel = CreateObject("Excel.Application")

            With excel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                ' With the two styles from SetTableStyle_, count is 2, so the headers land in A1
                ' and B1.
                For j = 0 To count - 1
                    columnName = encabezados(j)
                    .Cells(i, j + 1).Value = columnName
                Next

                i += 1

                ' Rows are read from the bound DataTable in its own row order, so any sorting done
                ' in the grid is not carried over.
                For Each r As DataRow In CType(Datos.DataSource, DataTable).Rows
                    j = 1
                    Dim cont As Integer = 0

                    'llenar los datos de la tabla en excel
                    For j = 0 To count - 1
                        If j = 0 Then
                            ' The leading apostrophe makes Excel store the key as text, so a key
                            ' such as "007" keeps its zeros instead of becoming 7.
                            .Cells(i, j + 1).Value = "'" & r.Item(columnas(j).Trim())
                        Else
                            .Cells(i, j + 1).Value = r.Item(columnas(j).Trim())
                        End If
                    Next

                    ' The first data row lands in sheet row 2 and the third in row 4.
                    i += 1
                Next

                ' Excel is shown only after every cell is written, and the workbook is left open
                ' for the user.
                excel.Visible = True
            End With

        Catch ex As System.Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            Exit Sub
        Finally
            If excel IsNot Nothing Then
                ' Releases this code's COM reference to Excel. Excel is not told to quit, so the
                ' visible instance stays open.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(excel)
            End If
        End Try
    End Sub

End Class
End Namespace
