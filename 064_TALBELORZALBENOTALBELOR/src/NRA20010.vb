' Shows the rows returned by a SQL Server stored procedure for a date range in a read-only Windows
' Forms DataGrid, and offers an export of that grid. The caller builds the form with a year and a
' start and end date. On Load the form first adds column styles to the grid's existing table
' style, then fetches the rows and binds them. GetReportData opens a connection from the global
' configuration's connection string, runs the procedure with the stored dates and fills a
' DataTable. Each step catches its own exceptions and reports them in a message box, so a failure
' leaves the grid empty or unstyled while the form stays open.
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Imports LORVAVEX.PROCNASA

Imports System.Data.SqlClient

Imports System.ComponentModel

Public Class NRA20010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Year and month values handed to GetReportData when the rows are loaded; _anio is set by the
    ''' three-argument constructor.
    ''' </summary>
    Private _anio As Integer
    Private _mes As Integer

    Private _fecha_i As Date
    Private _fecha_f As Date

#Region " Windows Forms Designer Support Code "

	''' <summary>
	''' Designer constructor. It leaves the year and both dates at their default values, because
	''' only the three-argument constructor assigns them.
	''' </summary>
	Public Sub New()
		MyBase.New()
		InitializeComponent()
    End Sub

    ''' <summary>
    ''' Stores the year and date range that Load uses later. Nothing is queried here, so the values
    ''' are in place before the form is shown.
    ''' </summary>
    Public Sub New(Anio As Integer, FechaInicial As Date, FechaFinal As Date)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        _anio = Anio
        _fecha_i = FechaInicial
        _fecha_f = FechaFinal
    End Sub
#End Region

    ''' <summary>
    ''' Columns are styled before the data is bound, so the first display already uses the custom
    ''' headers, widths and formats.
    ''' </summary>
    Private Sub NRA20010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle()
        SetCatalogosGenerales()
    End Sub

    Private Sub NRA20010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

    End Sub

    Private Sub NRA20010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    ''' <summary>
    ''' Hands the grid as it is currently bound to Funciones.ExportaDataGrid2Excel. If that call
    ''' throws, the error is reported in a message box.
    ''' </summary>
    Private Sub btnExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        Try
            ' The wait cursor is shown during the export. The Finally block restores the default
            ' cursor even when the export throws.
            Cursor.Current = Cursors.WaitCursor
            Funciones.ExportaDataGrid2Excel(Me.dgDatos)
        Catch ex As Exception
            MessageBox.Show("btnExcel_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

    End Sub

    ''' <summary>
    ''' Loads the rows and binds them to the grid. If GetReportData fails, it has already shown its
    ''' own message and returned Nothing, so the grid is bound to Nothing and shows no rows.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        Try
            Dim dt As DataTable = GetReportData(_anio, _mes)
            Me.dgDatos.DataSource = dt

        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one DataGridTextBoxColumn per result column to the grid's first table style. When that
    ''' style is the one applied, only these columns are displayed, and each MappingName must match
    ''' a returned column name exactly, including spellings such as descricpion_contrato. Text and
    ''' date columns show a blank cell for DBNull.
    ''' </summary>
    Private Sub SetTableStyle()
        Try

            ' TableStyles(0) must already exist from the designer. If the collection is empty,
            ' this throws, the catch below shows the message, and no column styles are added.
            Dim ts As DataGridTableStyle = dgDatos.TableStyles(0)
            Dim tc As DataGridTextBoxColumn

            ' The same variable tc is reused to build each column, but every column gets its own
            ' new instance before it is added.
            tc = New DataGridTextBoxColumn
            tc.MappingName = "año"
            tc.HeaderText = "Año"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 50
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "mes"
            tc.HeaderText = "Mes"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 50
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "codigo_empresa"
            tc.HeaderText = "Código.Empresa"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 100
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "codigo_cuenta_cotizacion"
            tc.HeaderText = "Código.Cuenta.Cotización"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 100
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "centro_trabajo"
            tc.HeaderText = "Centro.Trabajo"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 200
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "codigo_trabajador"
            tc.HeaderText = "Código.Trabajador"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 100
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "fecha_alta"
            tc.HeaderText = "Fecha.Alta"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "fecha_baja"
            tc.HeaderText = "Fecha.Baja"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "fecha_fin_contrato"
            tc.HeaderText = "Fecha.Fin.Contrato"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "fecha_alta_it"
            tc.HeaderText = "Fecha.Alta.IT"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "codigo_banco"
            tc.HeaderText = "Código.Banco"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 100
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "nombre_banco"
            tc.HeaderText = "Nombre.Banco"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 150
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "codigo_departamento"
            tc.HeaderText = "Código.Depto"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 100
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "descripcion_departamento"
            tc.HeaderText = "Descripción.Departamento"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 200
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "codigo_categoria"
            tc.HeaderText = "Código.Categoría"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 100
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "descripcion_categoria"
            tc.HeaderText = "Descripción.Categoría"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 200
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "DNI"
            tc.HeaderText = "DNI"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 150
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "nombre_trabajador"
            tc.HeaderText = "Nombre.Trabajador"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 200
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "codigo_contrato"
            tc.HeaderText = "Código.Contrato"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 100
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "subcodigo_contrato"
            tc.HeaderText = "Subcodigo.Contrato"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 100
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "descricpion_contrato"
            tc.HeaderText = "Descripción.Contrato"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 200
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            ' Count columns: DBNull shows as "0", and "###" prints whole numbers without padding.
            ' For example, 15 shows as "15", while a stored 0 prints as an empty cell because "#"
            ' never forces a digit.
            tc.MappingName = "dias_baja"
            tc.HeaderText = "Dias.Baja"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = "0"
            tc.Format = "###"
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "jornadas_trabajadas"
            tc.HeaderText = "Jornadas.Trabajadas"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = "0"
            tc.Format = "###"
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            ' Money columns: "#,###,##0.00" always prints two decimals and at least one integer
            ' digit. In a culture with comma grouping and a dot decimal, 1234.5 shows as 1,234.50
            ' and 0 as 0.00. DBNull shows the same "0.00" text through NullText.
            tc.MappingName = "coste"
            tc.HeaderText = "Coste"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = "0.00"
            tc.Format = "#,###,##0.00"
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "comisiones"
            tc.HeaderText = "Comisiones"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = "0.00"
            tc.Format = "#,###,##0.00"
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "gratificacion"
            tc.HeaderText = "Gratificación"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = "0.00"
            tc.Format = "#,###,##0.00"
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "incentivo"
            tc.HeaderText = "Incentivo"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = "0.00"
            tc.Format = "#,###,##0.00"
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "manutencion"
            tc.HeaderText = "Manutención"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = "0.00"
            tc.Format = "#,###,##0.00"
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "diferencia_salarios"
            tc.HeaderText = "Diferencia.Salarios"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = "0.00"
            tc.Format = "#,###,##0.00"
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "plus_extrasalarial"
            tc.HeaderText = "Plus.Extrasalarial"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = "0.00"
            tc.Format = "#,###,##0.00"
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "suplidos"
            tc.HeaderText = "Suplidos"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = "0.00"
            tc.Format = "#,###,##0.00"
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "dietas"
            tc.HeaderText = "Dietas"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = "0.00"
            tc.Format = "#,###,##0.00"
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "plus_transporte"
            tc.HeaderText = "Plus.Transporte"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = "0.00"
            tc.Format = "#,###,##0.00"
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "anticipos"
            tc.HeaderText = "anticipos"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = "0.00"
            tc.Format = "#,###,##0.00"
            ts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "rendimientos_exentos"
            tc.HeaderText = "Rendimientos.Exentos"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 100
            tc.NullText = "0.00"
            tc.Format = "#,###,##0.00"
            ts.GridColumnStyles.Add(tc)

            ' Read-only stops in-grid editing of the report, and hiding the row headers removes
            ' the leftmost selector column.
            ts.ReadOnly = True
            ts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the stored procedure for the stored date range and returns the filled table. If
    ''' anything throws, it shows the error and returns Nothing.
    ''' </summary>
    Private Function GetReportData(Anio As Integer, Mes As Integer) As DataTable
        Dim dt As New DataTable

        Try
            ' The Using block closes the connection when the Return inside it leaves the block,
            ' and also when Open or Fill throws.
            Using cn As New SqlConnection(gCONFIG.SystemConnectionString)
            cn.Open()

            Dim cm As New SqlCommand
            cm.Connection = cn
            ' Allows 150 seconds for the procedure, longer than the 30-second default of
            ' SqlCommand.
            cm.CommandTimeout = 150
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresVigentesByFecha3_"
            ' Parameters are added by name with the form's date fields as values, and the SQL type
            ' is inferred from each value's type.
            cm.Parameters.Add("@fecha_i", _fecha_i)
            cm.Parameters.Add("@fecha_f", _fecha_f)

            Dim da As New SqlDataAdapter(cm)
            ' Fill creates the table's columns from the result set's schema. The column styles'
            ' mapping names refer to these columns.
            da.Fill(dt)
            Return dt
            End Using

        Catch ex As Exception
            MessageBox.Show("GetReportData : " & ex.Message)
        End Try
        ' Reached only when an exception was caught above.
        Return Nothing
    End Function

End Class
