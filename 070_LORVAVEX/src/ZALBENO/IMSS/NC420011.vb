' Shows the period detail rows that CLS_IMSS.GetDetallePeriodosError returns for the company key
' in CveEmpresa, and can copy them into a new Excel workbook. On load, the grid's first table
' style gets its ten read-only columns before the data is fetched, so the bound DataTable is drawn
' through those styles. ExportaDataGridToExcel reads that same table style to build the header row
' and to pick which DataTable columns to write, so the grid layout and the export stay in step.
' CveEmpresa has to be set before the form loads, because TomaCatalogo trims it.
#Region "Imports"

Imports System.Data.OleDb
Imports Microsoft.SqlServer
Imports System.Runtime.InteropServices
Imports LORVAVEX.ZALBENO.IMSS.NC42002

#End Region

Namespace ZALBENO.IMSS
    Partial Public Class NC420011

        Public Sub New()
            MyBase.New()

            'El Diseñador de Windows Forms requiere esta llamada.
            InitializeComponent()

        End Sub

#Region "Declaraciones"

#Region "Variables"
        ''' <summary>
        ''' Holds the table from the last TomaCatalogo call, and TomaCatalogo replaces it on each
        ''' call.
        ''' </summary>
        Dim dtDETPERIODOS As New DataTable
        Dim lcontinua As Boolean = False
        Private _CveEmpresa As String
#End Region

#End Region

#Region "Propiedades"
        ''' <summary>
        ''' The company key sent to the period query. If it is still Nothing when the form loads,
        ''' the Trim call throws, and the error only shows up in the TomaCatalogo message box.
        ''' </summary>
        Public Property CveEmpresa() As String
            Get
                Return _CveEmpresa
            End Get
            Set(ByVal Value As String)
                _CveEmpresa = Value
            End Set
        End Property

#End Region

#Region "Eventos"

        ''' <summary>
        ''' Shows the form first so it is visible while it loads. The column styles are added before
        ''' the data is bound.
        ''' </summary>
        Private Sub NC420011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try
                Me.Show()
                SetTableStyle_()
                TomaCatalogo()
                lcontinua = True

            Catch ex As Exception
                MessageBox.Show("NC420011_Load : " & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Disposing the form closes it and releases its controls.
        ''' </summary>
        Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
            Me.Dispose(True)
        End Sub

#End Region

#Region "Metodos"

        ''' <summary>
        ''' When the table has rows, it binds the grid, selects the first row and enables export.
        ''' When the result is Nothing or empty, it unbinds the grid and disables export, so
        ''' ExportaDataGridToExcel then sees a null DataSource.
        ''' </summary>
        Private Sub TomaCatalogo()
            Try
                dtDETPERIODOS = CLS_IMSS.GetDetallePeriodosError(_CveEmpresa.Trim)
                If dtDETPERIODOS IsNot Nothing AndAlso dtDETPERIODOS.Rows.Count > 0 Then
                    dgDatos.DataSource = dtDETPERIODOS
                    dgDatos.Select(0)
                    btnExcel.Enabled = True
                Else
                    dgDatos.DataSource = Nothing
                    btnExcel.Enabled = False
                End If

            Catch ex As Exception
                MessageBox.Show("TomaCatalogo : " & ex.Message)
            End Try

        End Sub

        Private Sub SetTableStyle_()
            Try
                dgDatos.AllowNavigation = True
                ' Needs a table style at index 0 to exist already. Without one, the indexer throws
                ' and none of the columns below are added.
                Dim ts As DataGridTableStyle = Me.dgDatos.TableStyles(0)
                Dim CTS As DataGridTextBoxColumn

                ' Each MappingName has to match a column name in the table returned by the query.
                ' The exporter reads the same names to fetch cell values. Widths are in pixels.
                CTS = New DataGridTextBoxColumn
                CTS.MappingName = "TIPONOM"
                CTS.HeaderText = "Nomina"
                CTS.Alignment = HorizontalAlignment.Left
                CTS.Width = 52
                ts.GridColumnStyles.Add(CTS)

                CTS = New DataGridTextBoxColumn
                CTS.MappingName = "PERIODO"
                CTS.HeaderText = "Periodo"
                CTS.Alignment = HorizontalAlignment.Left
                CTS.Width = 53
                CTS.NullText = ""
                ts.GridColumnStyles.Add(CTS)

                CTS = New DataGridTextBoxColumn
                CTS.MappingName = "ESTADO"
                CTS.HeaderText = "Estado"
                CTS.Alignment = HorizontalAlignment.Left
                CTS.Width = 67
                CTS.NullText = ""
                ts.GridColumnStyles.Add(CTS)

                CTS = New DataGridTextBoxColumn
                CTS.MappingName = "MES"
                CTS.HeaderText = "Mes"
                CTS.Alignment = HorizontalAlignment.Left
                CTS.Width = 80
                CTS.NullText = ""
                ts.GridColumnStyles.Add(CTS)

                CTS = New DataGridTextBoxColumn
                CTS.MappingName = "SECUENCIA"
                CTS.HeaderText = "Secuencia"
                CTS.Alignment = HorizontalAlignment.Left
                CTS.Width = 60
                CTS.NullText = ""
                ts.GridColumnStyles.Add(CTS)

                CTS = New DataGridTextBoxColumn
                CTS.MappingName = "NUMPERIODOS"
                CTS.HeaderText = "Periodos"
                CTS.Alignment = HorizontalAlignment.Left
                CTS.Width = 59
                CTS.NullText = ""
                ts.GridColumnStyles.Add(CTS)

                CTS = New DataGridTextBoxColumn
                CTS.MappingName = "INIBIM"
                CTS.HeaderText = "IniBim"
                CTS.Alignment = HorizontalAlignment.Left
                CTS.Width = 47
                CTS.NullText = ""
                ts.GridColumnStyles.Add(CTS)

                CTS = New DataGridTextBoxColumn
                CTS.MappingName = "FINBIM"
                CTS.HeaderText = "FinBim"
                CTS.Alignment = HorizontalAlignment.Left
                CTS.Width = 47
                CTS.NullText = ""
                ts.GridColumnStyles.Add(CTS)

                CTS = New DataGridTextBoxColumn
                CTS.MappingName = "INIMES"
                CTS.HeaderText = "IniMes"
                CTS.Alignment = HorizontalAlignment.Left
                CTS.Width = 47
                CTS.NullText = ""
                ts.GridColumnStyles.Add(CTS)


                CTS = New DataGridTextBoxColumn
                CTS.MappingName = "FINMES"
                CTS.HeaderText = "FinMes"
                CTS.Alignment = HorizontalAlignment.Left
                CTS.Width = 47
                CTS.NullText = ""
                ts.GridColumnStyles.Add(CTS)

                ' Makes every column read-only, so the grid is only for viewing.
                ts.ReadOnly = True
            Catch ex As Exception
                MessageBox.Show("SetTableStyle_ : " & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Both buttons are disabled during the export so the form cannot be closed or the export
        ''' started again. They are turned back on after the export, even if it failed.
        ''' </summary>
        Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
            btnCerrar.Enabled = False
            btnExcel.Enabled = False

            ExportaDataGridToExcel(dgDatos)

            btnCerrar.Enabled = True
            btnExcel.Enabled = True
        End Sub

        Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
            Dim Fila As Integer
            Dim Columna As Integer
            Dim renglon As Integer
            Dim drowi As DataRow
            Dim dcolj As DataColumn
            Dim MyXls As Object
            Dim iCols As Integer
            Dim dgTableStyle As DataGridTableStyle
            Dim dgColumnStyle As DataGridColumnStyle
            ' Indices 0 to 200 give room for 201 column styles. More than that would throw inside
            ' the Try.
            Dim Titulos(200) As String
            Dim Campos(200) As String
            Dim titulo As String
            Dim Campo As String

            Try
                ' Only checks that a DataSource is bound. TomaCatalogo unbinds it when there are
                ' no rows.
                If Datos.DataSource Is Nothing Then
                    MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' renglon is the 1-based Excel row. Row 1 gets the headers and data starts at row
                ' 2.
                renglon = 1
                Fila = 0
                iCols = 0

                If Not Datos.TableStyles(0) Is Nothing Then
                    dgTableStyle = Datos.TableStyles(0)

                    For Each dgColumnStyle In dgTableStyle.GridColumnStyles
                        Titulos(iCols) = dgColumnStyle.HeaderText
                        Campos(iCols) = dgColumnStyle.MappingName
                        iCols = iCols + 1
                    Next
                End If

                ' A late-bound COM call, so Excel must be installed. If it is not, CreateObject
                ' throws and the error goes to the message box.
                MyXls = CreateObject("Excel.Application")

                With MyXls
                    .SheetsInNewWorkbook = 1
                    .Workbooks.Add()
                    .Worksheets(1).Select()

                    For Fila = 0 To iCols - 1
                        titulo = Titulos(Fila)
                        ' Excel cells are 1-based, so array index Fila maps to column Fila+1. For
                        ' example, the third style, ESTADO, at index 2, lands in column C.
                        .Cells(renglon, Fila + 1).Value = titulo
                    Next

                    renglon = renglon + 1
                    ' Rows are written in the DataTable's own order, not in any sort shown in the
                    ' grid. With 5 rows, data fills Excel rows 2 to 6.
                    For Each drowi In CType(Datos.DataSource, DataTable).Rows
                        Fila = 1
                        Columna = 0

                        For Fila = 0 To iCols - 1

                            ' Each value is looked up by the column style's MappingName. A name
                            ' with no matching table column throws here.
                            .Cells(renglon, Fila + 1).Value = drowi(Campos(Fila).Trim)

                        Next
                        renglon = renglon + 1
                    Next
                    ' Excel becomes visible only after every cell is written. It is left open for
                    ' the user.
                    MyXls.Visible = True
                End With

            Catch ex As Exception
                MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            Finally
                If MyXls IsNot Nothing Then
                    ' Releases only the .NET reference to the Excel object. The visible Excel
                    ' instance keeps running.
                    Marshal.ReleaseComObject(MyXls)
                End If
            End Try

        End Sub
        ''' <summary>
        ''' Whatever cell is clicked, focus moves to column 0 of the current row and the whole row
        ''' is selected, so the grid behaves like a row picker.
        ''' </summary>
        Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
            Dim grdCelda As DataGridCell
            grdCelda.RowNumber = dgDatos.CurrentRowIndex
            grdCelda.ColumnNumber = 0
            dgDatos.CurrentCell = grdCelda
            dgDatos.Select(grdCelda.RowNumber)
        End Sub

#End Region

    End Class
End Namespace
