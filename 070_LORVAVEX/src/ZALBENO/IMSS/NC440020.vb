' Shows a read-only grid of worker rows returned by CLS_IMSS.ConsultaVariablesImss for the company
' key, regpat, bimestre and ejercicio that the caller sets through the properties before the form
' loads. On load, the grid's first table style gets its column layout first, and then the table is
' fetched and bound. Typing in txtClave narrows the shown rows by key prefix. F4 or a double click
' opens a lookup that writes the chosen key back into that same box. The export button copies the
' styled columns of every row of the bound table into a new Excel workbook through late-bound COM.
Imports LORVAVEX.PROCNASA

Namespace ZALBENO.IMSS
Public Class NC440020
    Inherits System.Windows.Forms.Form
    Private _fecha_inicio As Date
    Private _fecha_fin As Date
    Private _fecha_aplica As Date
    Private _bimestre As Integer
    Private _bajas As String
    Private _regpat As String
    Private _AuseAPlica As String
    Private _IncaAPlica As String
    Private _ejercicio As Integer
    Private _Aplica As String
    Private _AplicaCandado As String
    Private _CveEmpresa As String
    Private _descripcion As String
    ''' <summary>
    ''' Created anew on each load by SetVariabilidad_, which copies the query parameters into it
    ''' before calling ConsultaVariablesImss.
    ''' </summary>
    Private mVARIABILIDAD As CLS_IMSS
    ''' <summary>
    ''' dtVARIABILIDAD is the one table behind the grid, the key filter, the worker lookup and the
    ''' Excel export, so all four see the same rows.
    ''' </summary>
    Private dtVARIABILIDAD, dtValidacionVariable As DataTable
    ''' <summary>
    ''' Cleared only while the worker lookup is open and set back right after it returns.
    ''' </summary>
    Private lContinua As Boolean = True
    ''' <summary>
    ''' Must be set before the form loads: SetVariabilidad_ calls Trim on it, so if it is left as
    ''' Nothing the load throws, the catch shows the message and no data is bound.
    ''' </summary>
    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property

    Public Property FechaInicial() As Date
        Get
            Return _fecha_inicio
        End Get
        Set(ByVal Value As Date)
            _fecha_inicio = Value
        End Set
    End Property
    Public Property FechaFinal() As Date
        Get
            Return _fecha_fin
        End Get
        Set(ByVal Value As Date)
            _fecha_fin = Value
        End Set
    End Property
    Public Property FechaAplicacion() As Date
        Get
            Return _fecha_aplica
        End Get
        Set(ByVal Value As Date)
            _fecha_aplica = Value
        End Set
    End Property
    ''' <summary>
    ''' Read only once, at load, when it is copied into CLS_IMSS; changing it afterwards does not
    ''' reload the grid.
    ''' </summary>
    Public Property Bimestre() As Integer
        Get
            Return _bimestre
        End Get
        Set(ByVal Value As Integer)
            _bimestre = Value
        End Set
    End Property
    Public Property Bajas() As String
        Get
            Return _bajas
        End Get
        Set(ByVal Value As String)
            _bajas = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed unchanged to CLS_IMSS at load, with no trimming, unlike CveEmpresa.
    ''' </summary>
    Public Property regpat() As String
        Get
            Return _regpat
        End Get
        Set(ByVal Value As String)
            _regpat = Value
        End Set
    End Property

    Public Property AuseAPlica() As String
        Get
            Return _AuseAPlica
        End Get
        Set(ByVal Value As String)
            _AuseAPlica = Value
        End Set
    End Property

    Public Property IncaAPlica() As String
        Get
            Return _IncaAPlica
        End Get
        Set(ByVal Value As String)
            _IncaAPlica = Value
        End Set
    End Property
    ''' <summary>
    ''' Copied into CLS_IMSS together with Bimestre; the pair chooses which period the query
    ''' returns.
    ''' </summary>
    Public Property Ejercicio() As Integer
        Get
            Return _ejercicio
        End Get
        Set(ByVal Value As Integer)
            _ejercicio = Value
        End Set
    End Property
    Public Property Aplica() As String
        Get
            Return _Aplica
        End Get
        Set(ByVal Value As String)
            _Aplica = Value
        End Set
    End Property
#Region " Código generado por el Diseñador de Windows Forms "
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

#Region " Variables de Trabajo "
    ''' <summary>
    ''' The column styles are added before any data is bound, so the grid shows the fixed layout
    ''' from the start and the export can read headers and mapping names in this order.
    ''' </summary>
    Private Sub NC410010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMensaje.Visible = False
        SetTableStyle_()
        SetVariabilidad_()
    End Sub
    Private Sub txtClave_GotFocus( _
    ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles txtClave.GotFocus
        sbpMensajes.Text = "<F4> Ayuda Trabajadores"
    End Sub
    Private Sub txtClave_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadores_()
            lContinua = True
        End If
    End Sub
    Private Sub txtClave_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadores_()
        lContinua = True
    End Sub
    Private Sub txtClave_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim sFilter As String
        If txtClave.Text.Trim = "" Then
            sFilter = ""
        Else
            ' Prefix match on the worker key, for example text "12" gives CLAVE_TRABAJADOR LIKE
            ' '12*', which keeps 12, 120 and 1250; the typed text passes through EscapaLike_
            ' before the wildcard is appended.
            sFilter = "CLAVE_TRABAJADOR LIKE '" + EscapaLike_(txtClave.Text) + "*'"
        End If

        ' Nothing is filtered while dtVARIABILIDAD is not loaded. This runs on every keystroke and
        ' also when the lookup sets the text.
        If dtVARIABILIDAD Is Nothing Then Exit Sub
        ' An empty filter string removes the filter and shows every row again, which is what
        ' happens when the box holds only spaces.
        dtVARIABILIDAD.DefaultView.RowFilter = sFilter
        Dim nFound As Integer = dtVARIABILIDAD.DefaultView.Count
        If nFound > 0 Then
            ' Highlights the first row still visible after filtering, so the grid points at the
            ' best prefix match.
            dgDatos.Select(0)
        Else
        End If

    End Sub
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form closes it without saving or logging anything.
        Me.Dispose(True)
    End Sub
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' Forces the current cell back to column 0 of the clicked row and selects the whole row,
        ' so navigation always works by row.
        Dim myCell As New DataGridCell
        myCell.RowNumber = dgDatos.CurrentRowIndex
        myCell.ColumnNumber = 0
        dgDatos.CurrentCell = myCell
        dgDatos.Select(myCell.RowNumber)
    End Sub
#End Region

#Region " Funciones y Procedimientos "
    Private Sub SetTableStyle_()
        Dim TextCol As New DataGridTextBoxColumn

        Try
            Dim table As DataGridTableStyle
            ' Relies on the grid already having a table style at index 0; if there is none the
            ' indexer throws, the catch shows the error, and no column gets this layout.
            table = Me.dgDatos.TableStyles(0)
            'Create a text box column.
            TextCol = New DataGridTextBoxColumn()
            ' Each MappingName must match a column name in the query result, and the order of
            ' these Add calls sets the column indexes the export uses to choose text columns.
            TextCol.MappingName = "CLAVE_TRABAJADOR"
            TextCol.HeaderText = "Clave"
            TextCol.Alignment = HorizontalAlignment.Left
            TextCol.Width = 50
            TextCol.NullText = ""
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "nombre_completo"
            TextCol.HeaderText = "Nombre"
            TextCol.Alignment = HorizontalAlignment.Left
            TextCol.NullText = ""
            TextCol.Width = 254
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "sucursal"
            TextCol.HeaderText = "Sucursal"
            TextCol.Alignment = HorizontalAlignment.Left
            TextCol.NullText = ""
            TextCol.Width = 60
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "dessucursal"
            TextCol.HeaderText = "Descripcion Sucursal"
            TextCol.Alignment = HorizontalAlignment.Left
            TextCol.NullText = ""
            TextCol.Width = 85
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "numero_afiliacion"
            TextCol.HeaderText = "Reg.Imss"
            TextCol.Alignment = HorizontalAlignment.Left
            TextCol.NullText = ""
            TextCol.Width = 85
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "fecha_ingreso"
            TextCol.HeaderText = "Ingreso"
            TextCol.Alignment = HorizontalAlignment.Center
            TextCol.Width = 70
            TextCol.NullText = ""
            ' Shows ingreso as day/month/year, for example 05/03/2021; the export writes the raw
            ' value instead.
            TextCol.Format = "dd/MM/yyyy"
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "tipo_factor"
            TextCol.HeaderText = "Tipo"
            TextCol.Alignment = HorizontalAlignment.Center
            TextCol.NullText = ""
            TextCol.Width = 45
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "antiguedad"
            TextCol.HeaderText = "Ant"
            TextCol.Alignment = HorizontalAlignment.Right
            TextCol.Width = 40
            ' NullText "0" makes a DBNull value show as 0 in every numeric column from here on,
            ' while the text columns show DBNull as blank.
            TextCol.NullText = "0"
            TextCol.Format = "#0.00"
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "nuevo_factor"
            TextCol.HeaderText = "Factor"
            TextCol.Alignment = HorizontalAlignment.Right
            TextCol.NullText = "0"
            TextCol.Width = 50
            TextCol.Format = "#0.0000"
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "total_ausentismos"
            TextCol.HeaderText = "D.Aus."
            TextCol.Alignment = HorizontalAlignment.Right
            TextCol.NullText = "0"
            TextCol.Width = 40
            TextCol.Format = "#0.00"
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "total_incapacidades"
            TextCol.HeaderText = "D.Inca."
            TextCol.Alignment = HorizontalAlignment.Right
            TextCol.NullText = "0"
            TextCol.Width = 40
            TextCol.Format = "#0.00"
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "dias_aplicar"
            TextCol.HeaderText = "D.Apli."
            TextCol.Alignment = HorizontalAlignment.Right
            TextCol.NullText = "0"
            TextCol.Width = 40
            TextCol.Format = "#0.00"
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "salario_diario"
            TextCol.HeaderText = "S. Diario"
            TextCol.Alignment = HorizontalAlignment.Right
            TextCol.NullText = "0"
            TextCol.Width = 70
            TextCol.Format = "##,##0.00"
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "total_variabilidad"
            TextCol.HeaderText = "Tot. Var."
            TextCol.Alignment = HorizontalAlignment.Right
            TextCol.NullText = "0"
            TextCol.Width = 70
            TextCol.Format = "##,##0.00"
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "total_prevision"
            TextCol.HeaderText = "Prev. Soc."
            TextCol.Alignment = HorizontalAlignment.Right
            TextCol.NullText = "0"
            TextCol.Width = 70
            TextCol.Format = "##,##0.00"
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "nuevo_variable"
            TextCol.HeaderText = "Var. Dia."
            TextCol.Alignment = HorizontalAlignment.Right
            TextCol.NullText = "0"
            TextCol.Width = 70
            TextCol.Format = "##,##0.00"
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "nuevo_integrado"
            TextCol.HeaderText = "SDI"
            TextCol.Alignment = HorizontalAlignment.Right
            TextCol.NullText = "0"
            TextCol.Width = 70
            TextCol.Format = "##,##0.00"
            table.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn()
            TextCol.MappingName = "nuevo_infonavit"
            TextCol.HeaderText = "SDInf."
            TextCol.Alignment = HorizontalAlignment.Right
            TextCol.NullText = "0"
            TextCol.Width = 66
            TextCol.Format = "##,##0.00"
            table.GridColumnStyles.Add(TextCol)

            ' The grid is read-only and has no row headers, so users can only browse and select
            ' rows here.
            table.ReadOnly = True
            table.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
    Private Sub ayudaTrabajadores_()
        Dim ldrTemp As DataRow
        ' Passes the same table the grid shows, so the lookup lists the workers of the loaded
        ' period, searched by name and keyed by clave_trabajador.
        ldrTemp = ayudaF4x_(dtVARIABILIDAD, _
            "", _
            "Catalogo Trabajadores", _
            "nombre_completo", _
            "Nombre", _
            "clave_trabajador", _
            "Clave", _
            "", "", "", "")
        If Not ldrTemp Is Nothing Then
            ' Setting Text raises TextChanged, which applies the prefix filter and selects the
            ' first matching row; cancelling the lookup returns Nothing and leaves the box as it
            ' was.
            txtClave.Text = Trim(ldrTemp("CLAVE_TRABAJADOR"))
        Else
        End If
    End Sub
    Private Sub SetVariabilidad_()
        Try
            mVARIABILIDAD = New CLS_IMSS()
            With mVARIABILIDAD
                .CveEmpresa = _CveEmpresa.Trim
                .regpat = _regpat
                .Bimestre = _bimestre
                .Ejercicio = _ejercicio
            End With
            dtVARIABILIDAD = mVARIABILIDAD.ConsultaVariablesImss()

            ' AllowNew is set to False so the grid offers no blank row for adding records.
            dtVARIABILIDAD.DefaultView.AllowNew = False
            dgDatos.DataSource = dtVARIABILIDAD
            If dtVARIABILIDAD.DefaultView.Count > 0 Then
                dgDatos.Select(0)
            Else
            End If
            ' The count is taken before any key filter is applied, so it shows the total of loaded
            ' workers.
            Label2.Text = "Empleados : " & dtVARIABILIDAD.DefaultView.Count
        Catch ex As Exception
            MessageBox.Show("SetVariabilidad_ : " & ex.Message)
        End Try
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        GeneraExcel()
    End Sub
    Private Sub GeneraExcel()
        ExportaDataGridToExcel(Me.dgDatos)
    End Sub
    ''' <summary>
    ''' Builds the sheet cell by cell from the grid's first table style, taking the header texts and
    ''' mapping names into parallel arrays and then reading each data row by mapping name.
    ''' </summary>
    Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim r, c, columnas As Integer
        Dim rowFila As DataRow
        Dim excel As Object = Nothing
        Dim k As Integer
        Dim myColTable As DataGridTableStyle
        Dim myColDG As DataGridColumnStyle
        ' Both arrays have room for 100 columns, indexes 0 to 99, and k counts how many of those
        ' slots are filled.
        Dim sEncabezado(99) As String
        Dim sColumnas(99) As String
        Dim culturaOriginal As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Excel cells are 1-based: row 1 holds the headers, data starts at row 2, and grid
            ' column c goes to sheet column c + 1.
            r = 1
            c = 0
            k = 0

            If Not Datos.TableStyles.Item(0) Is Nothing Then
                myColTable = Datos.TableStyles.Item(0)
                For Each myColDG In myColTable.GridColumnStyles
                    sEncabezado(k) = myColDG.HeaderText
                    sColumnas(k) = myColDG.MappingName
                    k = k + 1
                Next
            End If
            'Crea el libro y una hoja de excel
            excel = CreateObject("Excel.Application")
            ' Switches the whole UI thread to en-US before driving Excel through late-bound COM.
            ' The Finally block restores the previous culture once the export ends.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

            With excel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                'Cabecero
                For c = 0 To k - 1
                    .Cells(r, c + 1).Value = sEncabezado(c)
                Next
                'Registros
                r = r + 1
                ' Walks the table's Rows and not its DefaultView, so the export writes every
                ' loaded worker, in table order, even while the key filter hides some of them.
                For Each rowFila In CType(Datos.DataSource, DataTable).Rows
                    c = 1
                    columnas = 0
                    For c = 0 To k - 1
                        ' Indexes 0 to 4 and 6 are the key, name, branch, branch description,
                        ' Reg.Imss and type columns; the leading apostrophe makes Excel keep them
                        ' as text, so a key such as 00123 keeps its zeros.
                        If c = 0 Or c = 1 Or c = 2 Or c = 3 Or c = 4 Or c = 6 Then
                            .Cells(r, c + 1).Value = "'" & rowFila(sColumnas(c))
                        Else
                            ' Dates and numbers go in as raw values, with no grid format applied,
                            ' so Excel applies its own formatting to them.
                            .Cells(r, c + 1).Value = rowFila(sColumnas(c))
                        End If
                    Next
                    r = r + 1
                Next

                ' Excel is shown only after all rows are written, and it is left open for the
                ' user.
                .Visible = True
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = culturaOriginal
            If Not excel Is Nothing Then
                ' Releases only this form's reference to the Excel application object; the visible
                ' workbook stays open.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(excel)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes one log entry through CLS_PARAMETROS, built from the current user, time, executable
    ''' path, form name, machine name and _descripcion.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim obj As New CLS_PARAMETROS
            ' Keeps at most the first 4000 characters of the description, so longer text is cut
            ' before it is logged.
            _descripcion = Mid(_descripcion, 1, 4000)
            With obj
                .Bita_Fecha = Now.Date
                ' Date and time are stored apart: Bita_Fecha holds only the date, and the time is
                ' a 24-hour string such as 14:05:09.
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcion
                ' The machine name comes from the COMPUTERNAME environment variable of the running
                ' process.
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
#End Region
End Class
End Namespace
