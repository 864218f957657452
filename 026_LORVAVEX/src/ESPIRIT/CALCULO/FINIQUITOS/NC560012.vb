' Shows one of three employee listings in a single grid, picked by the Operacion property that the
' Load handler reads once. For "N" and "AA" the rows come from CLS_TRABAJADORc calls built from
' the key properties; for "RI" the caller supplies the table through dtDatatable. Each case first
' adds its own column layout to DataGridTableStyle1 and then binds dgContratos. The Excel button
' copies the columns named in the grid's first table style, in that order, into a new Excel
' workbook through late-bound COM automation. Callers must set the properties after New and before
' the form is shown, because nothing reloads when they change later.
Imports LORVAVEX.ESPIRIT.CALCULO

Namespace ESPIRIT.CALCULO.FINIQUITOS
Public Class NC560012

    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Holds the table fetched for "N" or "AA" and is set to Nothing for "RI", where the grid binds
    ''' the caller's table instead.
    ''' </summary>
    Dim dtNEGATIVOS As DataTable

    Private _cveemp As String
    Private _cvenom As String
    Private _cveper As String
    Private _filsuc As String
    Private _Operacion As String
    Private _dtDatatable As DataTable
    ''' <summary>
    ''' Passed only to the "AA" query and left unused by the other operations; it is 0 if the caller
    ''' never sets it.
    ''' </summary>
    Private _tope_ause As Integer


    Public Property Tope_Ause() As Integer
        Get
            Return _tope_ause
        End Get
        Set(ByVal Value As Integer)
            _tope_ause = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the exact, case-sensitive values "N", "RI" and "AA" are matched. Any other value leaves
    ''' the grid unbound with no column styles, and the export button then reports that there is no
    ''' data.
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
    ''' Read only when Operacion is "RI". Its column names must match the MappingName values in
    ''' SetTableStyleRI_, or those grid columns show nothing.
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


    ''' <summary>
    ''' Only builds the designer controls. No data is loaded here, so the properties can still be
    ''' assigned between New and Show.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' The three If blocks are independent, but their values are exclusive, so at most one runs.
    ''' Each block adds its column styles before setting DataSource, so the columns exist when the
    ''' rows are bound.
    ''' </summary>
    Private Sub NC560012_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'lee Datos del objeto para Negativos
        If _Operacion = "N" Then
            Me.Text = "Empleados en Negativo"
            SetTableStyleN_()
            ' Trim is called on each key, so CveEmp, CveNom, FilSuc and CvePer must all be set for
            ' "N". A Nothing value raises an exception inside Load, which has no handler of its
            ' own.
            dtNEGATIVOS = CLS_TRABAJADORc.ValidaCalEmpleadosNegativos(_cveemp.Trim, _cvenom.Trim, _filsuc.Trim, _cveper.Trim)
            dgContratos.DataSource = dtNEGATIVOS
        End If

        'lee Datos de la operacion Revision de Integridad
        If _Operacion = "RI" Then
            Me.Text = "Revision de Integridad"
            SetTableStyleRI_()
            dtNEGATIVOS = Nothing
            ' No query runs for this operation. The grid shows exactly the rows and values the
            ' caller placed in dtDatatable.
            dgContratos.DataSource = dtDatatable
        End If

        'lee Datos de la operacion Aviso de Ausentismos
        If _Operacion = "AA" Then
            Me.Text = "Aviso de Ausentismos"
            SetTableStyleAA_()
            ' Only the company key, the period key and Tope_Ause reach this call; CveNom and
            ' FilSuc are ignored for "AA".
            dtNEGATIVOS = CLS_TRABAJADORc.ExecutaAvisoAusentismos(_cveemp.Trim, _cveper.Trim, _tope_ause)
            dgContratos.DataSource = dtNEGATIVOS
        End If

    End Sub

    ''' <summary>
    ''' Appends three text columns to the shared table style; the grid's column order is the order
    ''' of these Add calls. Each MappingName must equal a column name in the table returned for "N".
    ''' </summary>
    Private Sub SetTableStyleN_()
        Try
            With Me.DataGridTableStyle1
                Dim txtCelda As DataGridTextBoxColumn

                ' Id 
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "CLAVE_TRABAJADOR"
                txtCelda.HeaderText = "CLAVE"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                ' An empty NullText makes DBNull cells show blank instead of the grid's default
                ' null marker.
                txtCelda.NullText = ""
                .GridColumnStyles.Add(txtCelda)

                ' Nombre
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "NOMBRE"
                txtCelda.HeaderText = "Nombre"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 300
                txtCelda.NullText = ""
                .GridColumnStyles.Add(txtCelda)

                ' Importe
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "IMPORTE"
                txtCelda.HeaderText = "IMPORTE"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                ' The custom .NET numeric format groups thousands and always keeps two decimals
                ' and a leading digit, e.g. 1234.5 shows as 1,234.50 and 0.5 as 0.50.
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

            End With

        Catch ex As Exception
            ' Any error is only shown in a message box. Load then goes on to bind the data with
            ' whatever columns were added before the failure.
            MessageBox.Show("SetTableStyleN_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the "N" layout, with the third column mapped to AUSENTISMOS and shown with
    ''' the same two-decimal format.
    ''' </summary>
    Private Sub SetTableStyleAA_()
        Try

            '"CLAVE_TRABAJADOR","NOMBRE","AUSENTISMOS"
            With Me.DataGridTableStyle1
                Dim txtCelda As DataGridTextBoxColumn

                ' Clave Trabajador
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "CLAVE_TRABAJADOR"
                txtCelda.HeaderText = "CLAVE"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                .GridColumnStyles.Add(txtCelda)

                ' Nombre
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "NOMBRE"
                txtCelda.HeaderText = "Nombre"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 282
                txtCelda.NullText = ""
                .GridColumnStyles.Add(txtCelda)

                ' AUSENTISMOS
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "AUSENTISMOS"
                txtCelda.HeaderText = "AUSENTISMOS"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyleAA_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lays out twenty columns: the key and two text columns, then numeric columns mostly in total,
    ''' sum and difference groups. All numeric columns use the same two-decimal format, and every
    ''' MappingName must exist in the table supplied through dtDatatable.
    ''' </summary>
    Private Sub SetTableStyleRI_()
        Try
            With Me.DataGridTableStyle1
                Dim txtCelda As DataGridTextBoxColumn


                ' Clave Trabajador
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "CLAVE_TRABAJADOR"
                txtCelda.HeaderText = "CLAVE"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 80
                txtCelda.NullText = ""
                .GridColumnStyles.Add(txtCelda)

                ' Nombre
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "NOMBRE"
                txtCelda.HeaderText = "Nombre"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 300
                txtCelda.NullText = ""
                .GridColumnStyles.Add(txtCelda)

                ' DESCRIPCION
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "DESCRIPCION"
                txtCelda.HeaderText = "Descripcion"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 300
                txtCelda.NullText = ""
                .GridColumnStyles.Add(txtCelda)

                ' TOTAL_PERC
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "TOTAL_PERC"
                txtCelda.HeaderText = "Total PERC"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' SUMA_PERC
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "SUMA_PERC"
                txtCelda.HeaderText = "Suma Percepciones"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 110
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' DIF_PERC
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "DIF_PERC"
                txtCelda.HeaderText = "Dif. PERC"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' TOTAL_DEDU
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "TOTAL_DEDU"
                txtCelda.HeaderText = "Total DEDU"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' SUMA_DEDU
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "SUMA_DEDU"
                txtCelda.HeaderText = "Suma Deducciones"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 110
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' DIF_DEDU
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "DIF_DEDU"
                txtCelda.HeaderText = "Dif. DEDU"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' TOTAL_EXEN
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "TOTAL_EXEN"
                txtCelda.HeaderText = "Total EXEN"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' SUMA_EXEN
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "SUMA_EXEN"
                txtCelda.HeaderText = "Suma Exentos"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' DIF_EXEN
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "DIF_EXEN"
                txtCelda.HeaderText = "Dif. EXEN"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' TOTAL_PAGADO
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "TOTAL_PAGADO"
                txtCelda.HeaderText = "Total Pagado"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' IMP1
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "IMP1"
                txtCelda.HeaderText = "IMP1"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' CRED
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "CRED"
                txtCelda.HeaderText = "CRED"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' ISPT
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "ISPT"
                txtCelda.HeaderText = "ISPT"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' TOTAL_PGR
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "TOTAL_PGR"
                txtCelda.HeaderText = "Total PGR"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' TOTAL_PREV
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "TOTAL_PREV"
                txtCelda.HeaderText = "Total Prev"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' EXEN_PREV
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "EXEN_PREV"
                txtCelda.HeaderText = "Exen Prev"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

                ' DIF_TOTAL
                txtCelda = New DataGridTextBoxColumn
                txtCelda.MappingName = "DIF_TOTAL"
                txtCelda.HeaderText = "Dif. TOTAL"
                txtCelda.Alignment = HorizontalAlignment.Left
                txtCelda.Width = 100
                txtCelda.NullText = ""
                txtCelda.Format = "##,###0.00"
                .GridColumnStyles.Add(txtCelda)

            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyleRI_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Exports whatever dgContratos is currently bound to, using its first table style for the
    ''' columns.
    ''' </summary>
    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ExportaDataGridToExcel(dgContratos)
    End Sub

    ''' <summary>
    ''' Writes the header texts to row 1 and one data row per DataTable row from row 2 down. Excel
    ''' cells are 1-based, hence column i + 1 for array index i. Column order and selection come
    ''' from the table style, not the DataTable, so table columns without a style are left out. The
    ''' arrays hold indices 0 to 200; more styles than that would overflow and end in the Catch.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim CurrentRow As DataRow
        Dim CurrentColumn As DataColumn

        Dim iExcel As Object
        Dim i As Integer
        Dim RowPtr As Integer
        Dim ColumnPtr As Integer
        Dim dGrid As DataGridTableStyle
        Dim dGridCol As DataGridColumnStyle
        Dim HeaderName(200) As String
        Dim MppingName(200) As String
        Dim NumCol As Integer

        Try

            ' Only a missing DataSource stops the export. An empty table still opens Excel with
            ' just the header row.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            RowPtr = 1
            i = 0
            NumCol = 0
            ' If no style columns are read, NumCol stays 0 and the workbook gets no headers and no
            ' cells.
            If Datos.TableStyles(0) IsNot Nothing Then
                dGrid = Datos.TableStyles(0)
                For Each dGridCol In dGrid.GridColumnStyles
                    HeaderName(NumCol) = dGridCol.HeaderText
                    MppingName(NumCol) = dGridCol.MappingName
                    NumCol += 1
                Next
            End If

            ' Late-bound creation, so Excel must be installed on the machine and each member call
            ' is resolved at run time.
            iExcel = CreateObject("Excel.Application")

            With iExcel
                ' Setting this before Workbooks.Add makes the new workbook start with a single
                ' sheet, which Worksheets(1) then targets.
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()

                .Worksheets(1).Select()

                For i = 0 To NumCol - 1
                    Dim MyHeader As String = HeaderName(i)
                    .Cells(RowPtr, (i + 1)).Value = MyHeader
                Next

                RowPtr = RowPtr + 1

                ' Se leen los DataRows del DataTable y se insertan en el renglon 2 de Excel                
                For Each CurrentRow In CType(Datos.DataSource, DataTable).Rows
                    i = 1
                    ColumnPtr = 0
                    For i = 0 To NumCol - 1
                        ' Reads the value by the trimmed style MappingName. A name that is not a
                        ' column of the table raises an exception that aborts the export through
                        ' the Catch.
                        .Cells(RowPtr, (i + 1)).Value = CurrentRow.Item(MppingName(i).Trim)
                    Next
                    RowPtr = RowPtr + 1
                Next

                ' Se hace visible el objeto 
                iExcel.Visible = True
            End With
        Catch ex As Exception
            ' Excel is still hidden here, so close it without saving before reporting the error.
            If iExcel IsNot Nothing Then
                ' The nested Try swallows any failure while quitting, so the original error
                ' message is still the one the user sees.
                Try
                    iExcel.DisplayAlerts = False
                    iExcel.Quit()
                Catch
                End Try
            End If
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
        Finally
            If iExcel IsNot Nothing Then
                ' Runs on both paths. On success Excel stays open and visible for the user; only
                ' this program's COM reference is released.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(iExcel)
            End If
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form also closes its window; the form cannot be shown again after this.
        Me.Dispose(True)
    End Sub

End Class
End Namespace
