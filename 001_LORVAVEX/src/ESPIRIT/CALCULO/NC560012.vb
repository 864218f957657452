' Shows a read-only grid of employee results for one of three operations and can copy that grid
' into a new Excel workbook. The caller sets the properties first and then shows the form. The
' Load handler reads Operacion to choose a title, a column-style builder and a data source. That
' data either comes from CLS_TRABAJADORc or is supplied through dtDatatable. Each style builder
' adds columns to DataGridTableStyle1, and the export walks those same column styles, so the Excel
' headers and fields match what the grid shows.
Namespace ESPIRIT.CALCULO
Public Class NC560012
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Holds the table fetched for the "N" and "AA" operations. It is cleared for "RI", where the
    ''' caller's table is shown instead.
    ''' </summary>
    Private dtNEGATIVOS As DataTable

    Dim _cveemp As String
    Dim _cvenom As String
    Dim _cveper As String
    Dim _filsuc As String
    Dim _Operacion As String
    Dim _dtDatatable As DataTable

    ''' <summary>
    ''' Threshold passed to ExecutaAvisoAusentismos in the "AA" operation; the other operations
    ''' ignore it.
    ''' </summary>
    Dim _tope_ause As Integer
    Public Property Tope_Ause() As Integer
        Get
            Return _tope_ause
        End Get
        Set(ByVal Value As Integer)
            _tope_ause = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects the mode read in Load: "N", "RI" or "AA". Any other value leaves the form with its
    ''' designer title, no columns and a hidden label. It must be set before the form loads.
    ''' </summary>
    Public Property Operacion() As String
        Get
            Return _Operacion
        End Get
        Set(ByVal Value As String)
            _Operacion = Value
        End Set
    End Property

    ''' <summary>
    ''' Rows shown for the "RI" operation; the caller supplies them and this form does not fetch
    ''' them.
    ''' </summary>
    Public Property dtDatatable() As DataTable
        Get
            Return _dtDatatable
        End Get
        Set(ByVal Value As DataTable)
            _dtDatatable = Value
        End Set
    End Property

    Public Property FilSuc() As String
        Get
            Return _filsuc
        End Get
        Set(ByVal Value As String)
            _filsuc = Value
        End Set
    End Property


    Public Property CveEmp() As String
        Get
            Return _cveemp
        End Get
        Set(ByVal Value As String)
            _cveemp = Value
        End Set
    End Property

    Public Property CveNom() As String
        Get
            Return _cvenom
        End Get
        Set(ByVal Value As String)
            _cvenom = Value
        End Set
    End Property

    Public Property CvePer() As String
        Get
            Return _cveper
        End Get
        Set(ByVal Value As String)
            _cveper = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The three blocks test distinct codes, so at most one runs. For "N", all four key properties
    ''' must be non-null before showing the form, because they are trimmed. For "AA", only CveEmp
    ''' and CvePer must be non-null.
    ''' </summary>
    Private Sub NC560012_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The label stays hidden unless a row count above zero is available.
        Label1.Visible = False
        If _Operacion = "N" Then
            Me.Text = "Empleados en Negativo"
            SetTableStyleN_()
            dtNEGATIVOS = CLS_TRABAJADORc.ValidaCalEmpleadosNegativos(_cveemp.Trim, _cvenom.Trim, _filsuc.Trim, _cveper.Trim)
            dgContratos.DataSource = dtNEGATIVOS

            If Not dtNEGATIVOS Is Nothing AndAlso dtNEGATIVOS.Rows.Count > 0 Then
                Label1.Visible = True
                ' Under an English-style culture, a table of 1234 rows shows "Empleados: 1,234".
                Label1.Text = "Empleados: " + Format(dtNEGATIVOS.Rows.Count, "#,##0")
            End If
        End If

        If _Operacion = "RI" Then
            Me.Text = "Revision de Integridad"
            SetTableStyleRI_()
            dtNEGATIVOS = Nothing
            dgContratos.DataSource = dtDatatable
            ' The count shown is one less than the row count. A table of 5 rows shows "Errores:
            ' 4", and a table of 1 row leaves the label hidden.
            If Not dtDatatable Is Nothing AndAlso dtDatatable.Rows.Count - 1 > 0 Then
                Label1.Visible = True
                Label1.Text = "Errores: " + Format(dtDatatable.Rows.Count - 1, "#,##0")
            End If
        End If

        If _Operacion = "AA" Then
            Me.Text = "Aviso de Ausentismos"
            SetTableStyleAA_()
            dtNEGATIVOS = CLS_TRABAJADORc.ExecutaAvisoAusentismos(_cveemp.Trim, _cveper.Trim, _tope_ause)
            dgContratos.DataSource = dtNEGATIVOS

            If Not dtNEGATIVOS Is Nothing AndAlso dtNEGATIVOS.Rows.Count > 0 Then
                Label1.Visible = True
                Label1.Text = "Empleados: " + Format(dtNEGATIVOS.Rows.Count, "#,##0")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds three columns to the designer's table style. Each MappingName must match a column name
    ''' in the table from ValidaCalEmpleadosNegativos. The export reuses both MappingName and
    ''' HeaderText, so renaming either changes the Excel output. Any failure is reported in a
    ''' message box and not raised.
    ''' </summary>
    Private Sub SetTableStyleN_()
        Try
            Dim tcs As DataGridTextBoxColumn
            Dim ts As DataGridTableStyle = Me.DataGridTableStyle1

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "CLAVE_TRABAJADOR"
            tcs.HeaderText = "CLAVE"
            tcs.Alignment = HorizontalAlignment.Left
            tcs.Width = 100
            tcs.NullText = ""
            ts.GridColumnStyles.Add(tcs)

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "NOMBRE"
            tcs.HeaderText = "Nombre"
            tcs.Alignment = HorizontalAlignment.Left
            tcs.Width = 300
            tcs.NullText = ""
            ts.GridColumnStyles.Add(tcs)

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "IMPORTE"
            tcs.HeaderText = "IMPORTE"
            tcs.Alignment = HorizontalAlignment.Left
            tcs.Width = 100
            tcs.NullText = ""
            ' With this format, 1234.5 displays as "1,234.50" under an English-style culture.
            tcs.Format = "##,###0.00"
            ts.GridColumnStyles.Add(tcs)

        Catch ex As Exception
            MessageBox.Show("SetTableStyleN_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same layout as SetTableStyleN_, except that the third column maps AUSENTISMOS and the name
    ''' column is 282 wide.
    ''' </summary>
    Private Sub SetTableStyleAA_()
        Try
            Dim tcs As DataGridTextBoxColumn
            Dim ts As DataGridTableStyle = Me.DataGridTableStyle1

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "CLAVE_TRABAJADOR"
            tcs.HeaderText = "CLAVE"
            tcs.Alignment = HorizontalAlignment.Left
            tcs.Width = 100
            tcs.NullText = ""
            ts.GridColumnStyles.Add(tcs)

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "NOMBRE"
            tcs.HeaderText = "Nombre"
            tcs.Alignment = HorizontalAlignment.Left
            tcs.Width = 282
            tcs.NullText = ""
            ts.GridColumnStyles.Add(tcs)

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "AUSENTISMOS"
            tcs.HeaderText = "AUSENTISMOS"
            tcs.Alignment = HorizontalAlignment.Left
            tcs.Width = 100
            tcs.NullText = ""
            tcs.Format = "##,###0.00"
            ts.GridColumnStyles.Add(tcs)

        Catch ex As Exception
            MessageBox.Show("SetTableStyleAA_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds four columns for the integrity review. The dtDatatable supplied by the caller needs
    ''' columns named CLAVE_TRABAJADOR, NOMBRE, DESCRIPCION and REF_CALCULO.
    ''' </summary>
    Private Sub SetTableStyleRI_()
        Try
            Dim tcs As DataGridTextBoxColumn
            Dim ts As DataGridTableStyle = Me.DataGridTableStyle1

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "CLAVE_TRABAJADOR"
            tcs.HeaderText = "CLAVE"
            tcs.Alignment = HorizontalAlignment.Left
            tcs.Width = 80
            tcs.NullText = ""
            ts.GridColumnStyles.Add(tcs)

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "NOMBRE"
            tcs.HeaderText = "Nombre"
            tcs.Alignment = HorizontalAlignment.Left
            tcs.Width = 300
            tcs.NullText = ""
            ts.GridColumnStyles.Add(tcs)

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "DESCRIPCION"
            tcs.HeaderText = "Descripcion"
            tcs.Alignment = HorizontalAlignment.Left
            tcs.Width = 300
            tcs.NullText = ""
            ts.GridColumnStyles.Add(tcs)


            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "REF_CALCULO"
            tcs.HeaderText = "Referencia"
            tcs.Alignment = HorizontalAlignment.Left
            tcs.Width = 120
            tcs.NullText = ""
            ts.GridColumnStyles.Add(tcs)

        Catch ex As Exception
            MessageBox.Show("SetTableStyleRI_ : " & ex.Message)
        End Try
    End Sub

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ExportaDataGridToExcel(dgContratos)
    End Sub

    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        ' The header and mapping arrays have an upper bound of 200, which gives 201 slots and caps
        ' how many style columns can be collected. Excel is driven through late-bound COM calls,
        ' one cell at a time.
        Dim indicefila As Integer, _
        fila As DataRow, _
        columna As DataColumn, _
        app As Object, _
        indiceCol As Integer, _
        indiceDatos As Integer, _
        dataGridTable As DataGridTableStyle, _
        dataGridColumn As DataGridColumnStyle, _
        encabezados(200) As String, _
        mapeoColumnas(200) As String, _
        numColumnas As Integer, _
        encabezado As String, _
        mapeoColumna As String
        Dim libro As Object

        Try
            ' Only a null DataSource stops the export here. An empty table still opens Excel,
            ' showing only the header row.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            indicefila = 1
            indiceCol = 0
            numColumnas = 0

            'Obtenemos los encabezados para Excel
            If Not Datos.TableStyles(0) Is Nothing Then
                ' Only the first table style is read, which is where the SetTableStyle methods
                ' place their columns.
                dataGridTable = Datos.TableStyles(0)
                For Each dataGridColumn In dataGridTable.GridColumnStyles
                    encabezados(numColumnas) = dataGridColumn.HeaderText
                    mapeoColumnas(numColumnas) = dataGridColumn.MappingName
                    numColumnas += 1
                Next
            End If

            'Creamos los encabezados en Excel
            app = CreateObject("Excel.Application")
            ' libro refers to the same Application object as app. Setting SheetsInNewWorkbook to 1
            ' before Workbooks.Add gives a single-sheet workbook, and Cells then addresses that
            ' active sheet.
            libro = app
            libro.SheetsInNewWorkbook = 1
            libro.Workbooks.Add()
            libro.Worksheets(1).Select()

            ' Excel cells are 1-based, so the header at array index 0 goes to row 1, column 1.
            For indiceCol = 0 To numColumnas - 1

                encabezado = encabezados(indiceCol)
                libro.Cells(indicefila, indiceCol + 1).Value = encabezado

            Next

            ' Data rows start at Excel row 2, just below the headers.
            indicefila += 1

            'recorremos las filas del objeto DataGrid
            For Each fila In DirectCast(Datos.DataSource, DataTable).Rows
                ' Rows come from the bound DataTable, not from the grid display. Values are
                ' therefore written raw, without the grid's Format strings, and in the table's own
                ' row order. Each cell is looked up by its mapped column name. If a style column
                ' is missing from the table, the error is handled below.
                indiceCol = 1
                indiceDatos = 0

                For indiceCol = 0 To numColumnas - 1

                    libro.Cells(indicefila, indiceCol + 1).Value = fila(mapeoColumnas(indiceCol).Trim())

                Next
                indicefila += 1

            Next

            ' Excel is made visible only after every cell is written. This leaves the new workbook
            ' open and unsaved for the user.
            app.Visible = True

            libro = Nothing
        Catch ex As Exception
            ' Excel is still hidden here, so close it without saving before reporting the error.
            If Not app Is Nothing Then
                Try
                    app.DisplayAlerts = False
                    app.Quit()
                Catch
                End Try
            End If
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            ' The COM reference is released on both the success and failure paths. After success,
            ' Excel keeps running because it was made visible and never quit.
            If Not app Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(app)
            End If
        End Try

    End Sub


    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form closes its window.
        Dispose(True)
    End Sub
End Class
End Namespace
