' Loads two tables for one company, fiscal year and month from CLS_PERIODO, shows them in two
' read-only grids on separate tabs with summary labels, and exports the grid on the selected tab
' to a new Excel workbook. The caller must set the four properties before the form is shown,
' because Load reads them straight away. Load builds the column styles, then fetches both tables,
' binds each grid only when its table has rows, and finally hands both tables to sumatotales for
' the counts and totals. The export reads the bound DataTable through the grid's first table
' style, so the style and the data must agree on column names.
Imports System.Data
Imports System.Data.SqlClient

Imports MinetraPresentation.v5
Imports MinetraCore.v5
Imports MinetraLogic.v5

Namespace ZALBENO.REPNOM
Public Class NR990018

    ''' <summary>
    ''' These three strings stay Nothing until their properties are set, and Load calls Trim on
    ''' each, so showing the form with any of them unset throws. _Ejercicio defaults to 0.
    ''' </summary>
    Private _CveEmp As String
    Private _NomEmp As String
    Private _Ejercicio As Integer
    Private _Mes As String

#Region " Variables Locales "

    ''' <summary>
    ''' Only Load assigns these tables. The grids and sumatotales use the same instances, so the
    ''' labels always describe the rows that were fetched.
    ''' </summary>
    Dim dtMOVIMIENTOS As DataTable
    Dim dtCONFRONTA As DataTable

#End Region
    Public Property CveEmp() As String
        Get
            Return Me._CveEmp
        End Get
        Set(ByVal value As String)
            Me._CveEmp = value
        End Set
    End Property

    Public Property NomEmp() As String
        Get
            Return Me._NomEmp
        End Get
        Set(ByVal value As String)
            Me._NomEmp = value
        End Set
    End Property

    Public Property Ejercicio() As Integer
        Get
            Return Me._Ejercicio
        End Get
        Set(ByVal value As Integer)
            Me._Ejercicio = value
        End Set
    End Property

    Public Property Mes() As String
        Get
            Return Me._Mes
        End Get
        Set(ByVal value As String)
            Me._Mes = value
        End Set
    End Property

    ''' <summary>
    ''' The order matters. The styles are added before any DataSource is assigned so the grids bind
    ''' with the intended columns, and the totals run last, once both tables are known.
    ''' </summary>
    Private Sub NR990018_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim MSG_VERSION As String
        Dim VERSION As String

        MSG_VERSION = My.Application.Info.Copyright.ToString.Trim
        VERSION = "19.12.16.1230"
        Me.sbpMensaje.Text = VERSION.Trim

        Me.Label1.Text = "Empresa : " & Me._CveEmp.Trim & " - " & Me._NomEmp.Trim
        Me.Label2.Text = "Ejercicio : " & Me._Ejercicio & "          Mes : " & Me._Mes.Trim

        Me.SetTableStyle1_()
        Me.SetTableStyle2_()

        ' Both queries receive the same trimmed company and month, so the two tabs always cover
        ' the same period.
        Me.dtMOVIMIENTOS = CLS_PERIODO.GetConsultaTimbradoDetalle(Me._CveEmp.Trim, Me._Ejercicio, Me._Mes.Trim)
        Me.dtCONFRONTA = CLS_PERIODO.GetConsultaTimbradoConfronta(Me._CveEmp.Trim, Me._Ejercicio, Me._Mes.Trim)

        ' A table with no rows is never bound, which leaves DataSource as Nothing.
        ' ExportaDataGridToExcel then reports that there is nothing to export.
        If Me.dtMOVIMIENTOS IsNot Nothing Then
            If Me.dtMOVIMIENTOS.Rows.Count > 0 Then Me.dtgTrab1.DataSource = Me.dtMOVIMIENTOS
        End If

        If Me.dtCONFRONTA IsNot Nothing Then
            If Me.dtCONFRONTA.Rows.Count > 0 Then Me.dtgConfronta.DataSource = Me.dtCONFRONTA
        End If
        ' When a query returns Nothing, an empty DataTable is substituted so sumatotales still
        ' runs and shows zero counts and totals.
        Call sumatotales(If(Me.dtMOVIMIENTOS, New DataTable), If(Me.dtCONFRONTA, New DataTable))
    End Sub

    Private Sub NR990018_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Pressing Enter moves focus to the next control, just as Tab would.
        If (e.KeyCode = Keys.Enter) Then ProcessTabKey(True)
    End Sub

    ''' <summary>
    ''' Adds eight columns to the detail grid's first table style. Each MappingName must match a
    ''' column name in the detail table; the export also relies on these names.
    ''' </summary>
    Private Sub SetTableStyle1_()

        Try

            Dim TableStyle As DataGridTableStyle
            Dim Columna As DataGridTextBoxColumn
            ' Item(0) assumes the grid already holds a table style. If it holds none, the
            ' exception is caught below and shown, and the grid keeps its default layout.
            TableStyle = Me.dtgTrab1.TableStyles.Item(0)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "TIPO_NOMINA"
            Columna.HeaderText = "Periodicidad"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 80
            Columna.NullText = ""
            TableStyle.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "CLAVE_PERIODO"
            Columna.HeaderText = "Periodo"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 70
            Columna.NullText = ""
            TableStyle.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "FECHA_PAGO"
            Columna.HeaderText = "Fecha Pago"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 70
            Columna.NullText = ""
            TableStyle.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "CLAVE_TRABAJADOR"
            Columna.HeaderText = "Clave"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 60
            Columna.NullText = ""
            TableStyle.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "NOMBRE"
            Columna.HeaderText = "Nombre"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 200
            Columna.NullText = ""
            TableStyle.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "RFC"
            Columna.HeaderText = "Rfc"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 110
            Columna.NullText = ""
            TableStyle.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "UUID"
            Columna.HeaderText = "UUID"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 250
            Columna.NullText = ""
            TableStyle.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "PAGADO"
            Columna.HeaderText = "Importe"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Width = 71
            Columna.NullText = ""
            ' With this format, 1234.5 displays as "1,234.50" and 0 as "0.00", because the "0"
            ' placeholders force one integer digit and two decimals.
            Columna.Format = "###,###,##0.00"
            TableStyle.GridColumnStyles.Add(Columna)

            ' Editing is disabled and row headers are hidden for the whole style, so the grid only
            ' displays data.
            TableStyle.ReadOnly = True
            TableStyle.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the confronta grid's columns in the same way as SetTableStyle1_. It also needs an
    ''' existing style at index 0, and the mapping names must exist in the confronta table.
    ''' </summary>
    Private Sub SetTableStyle2_()

        Try

            Dim TableStyle As DataGridTableStyle
            Dim Columna As DataGridTextBoxColumn
            TableStyle = Me.dtgConfronta.TableStyles.Item(0)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "SERIE"
            Columna.HeaderText = "Serie"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 80
            Columna.NullText = ""
            TableStyle.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "FECHA_TIMBRADO"
            Columna.HeaderText = "Fecha Timbrado"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 90
            Columna.NullText = ""
            TableStyle.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "RFC_EMISOR"
            Columna.HeaderText = "RFC Emisor"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 80
            Columna.NullText = ""
            TableStyle.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "RAZON_SOCIAL"
            Columna.HeaderText = "Razon Social"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 150
            Columna.NullText = ""
            TableStyle.GridColumnStyles.Add(Columna)


            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "UUID"
            Columna.HeaderText = "UUID"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 250
            Columna.NullText = ""
            TableStyle.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "TRABAJADOR"
            Columna.HeaderText = "Trabajador"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 205
            Columna.NullText = ""
            TableStyle.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "TOTAL"
            Columna.HeaderText = "Total"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Width = 71
            Columna.NullText = ""
            Columna.Format = "###,###,##0.00"
            TableStyle.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "CALCULADO"
            Columna.HeaderText = "Calculado"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Width = 71
            Columna.NullText = ""
            Columna.Format = "###,###,##0.00"
            TableStyle.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "DIFERENCIA"
            Columna.HeaderText = "Diferencia"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Width = 71
            Columna.NullText = ""
            Columna.Format = "###,###,##0.00"
            TableStyle.GridColumnStyles.Add(Columna)

            TableStyle.ReadOnly = True
            TableStyle.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Tab index 0 exports the detail grid. Any other index exports the confronta grid.
    ''' </summary>
    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        If Me.TabControl1.SelectedIndex = 0 Then
            ExportaDataGridToExcel(Me.dtgTrab1)
        Else
            ExportaDataGridToExcel(Me.dtgConfronta)
        End If
    End Sub

    ''' <summary>
    ''' Writes the headers of the grid's first table style to row 1 of a late-bound Excel sheet,
    ''' then one row per DataRow, in style column order. Columns without a style are not exported.
    ''' </summary>
    Public Overloads Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim xI As Integer = 0
        Dim xJ As Integer
        Dim xK As Integer = 1

        Dim xdr As DataRow

        Dim xCol As DataColumn

        Dim xApp As Object

        Dim xtgs As DataGridTableStyle
        ' Index 0 to 200 gives room for 201 styled columns. A style with more columns would
        ' overflow the array, and that error would be caught below.
        Dim xcolsTitle(200) As String
        Dim xCols(200) As String
        Dim xCont As Integer
        Dim xTitle As String

        Dim xForColumn As String

        Try

            ' A grid left unbound by Load stops here, before Excel is started.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            xCont = 0
            If Not Datos.TableStyles.Item(0) Is Nothing Then
                xtgs = Datos.TableStyles.Item(0)
                ' Titles and mapping names are stored at the same index, so header cell n and data
                ' cell n describe the same column.
                For Each xgcs As DataGridColumnStyle In xtgs.GridColumnStyles
                    xcolsTitle(xCont) = xgcs.HeaderText
                    xCols(xCont) = xgcs.MappingName
                    xCont = xCont + 1
                Next

            End If

            ' Excel is created through late binding, so no interop reference is needed, but every
            ' member call is resolved at run time.
            xApp = CreateObject("Excel.Application")

            ' La aplicación es invisible 

            With xApp

                ' One sheet per new workbook means Worksheets(1) is the only sheet, and all output
                ' goes there.
                .SheetsInNewWorkbook = 1

                .Workbooks.Add()

                .Worksheets(1).Select()

                ' This dialog blocks until the user confirms. Only after that does the
                ' cell-by-cell write begin.
                System.Windows.Forms.MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Poner los nombres de las Columnas en la primera fila.

                For xI = 0 To (xCont - 1)
                    xTitle = xcolsTitle(xI)
                    .Cells(xK, xI + 1).Value = xTitle

                Next

                ' xK is now 2, so the first DataRow lands in row 2. For example, three DataRows
                ' fill rows 2 to 4.
                xK = xK + 1

                ' Recorremos todas las filas, y por cada fila todas las columnas, para ir obteniendo los datos. 

                For Each xdr In CType(Datos.DataSource, DataTable).Rows
                    xI = 1
                    xJ = 0

                    For xI = 0 To xCont - 1

                        ' Each value is looked up by its trimmed mapping name. A style column
                        ' missing from the table throws and ends the export through the catch.
                        .Cells(xK, xI + 1).Value = xdr.Item(xCols(xI).Trim)
                    Next
                    xK = xK + 1
                Next

                ' Presentar Libro 

                xApp.Visible = True

            End With

        Catch ex As Exception
            ' On failure, alerts are turned off before Quit so Excel does not ask to save the
            ' partial workbook. Any error from Quit itself is ignored so the original message is
            ' still shown.
            If xApp IsNot Nothing Then
                Try
                    xApp.DisplayAlerts = False
                    xApp.Quit()
                Catch
                End Try
            End If
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            ' Quitar de la memoria la instancia del libro de 
            If xApp IsNot Nothing Then Runtime.InteropServices.Marshal.ReleaseComObject(xApp)

        End Try

    End Sub

    ''' <summary>
    ''' Fills the summary labels. It reads the detail table by ordinal 10 and the confronta table by
    ''' ordinals 5 and 8, not by name, so changing the column order of either query changes these
    ''' totals.
    ''' </summary>
    Sub sumatotales(dtd As DataTable, dtc As DataTable)

        Dim _totimp As Double = 0
        Dim _reg As Integer = 0
        Dim _sc As Integer = 0

        Me.Label4.Text = "Empleados : " & Format(dtd.Rows.Count, "###,###,##0")

        ' This loop runs while _reg <= Count - 1. With 0 rows the bound is -1, so the loop never
        ' runs and the total stays 0.
        While Not _reg > dtd.Rows.Count - 1
            ' The value at ordinal 10 of each detail row is added to a Double. For example, rows
            ' of 100.50 and 200 display as "300.50".
            _totimp += dtd.Rows(_reg).Item(10)
            _reg += 1
        End While
        Me.Label5.Text = "Total Pagado : " & Format(_totimp, "###,###,##0.00")

        _reg = 0
        _totimp = 0
        _sc = 0
        While Not _reg > dtc.Rows.Count - 1
            ' A confronta row counts as unmatched when the value at ordinal 5 equals an empty
            ' string.
            If dtc.Rows(_reg).Item(5) = String.Empty Then _sc = _sc + 1
            ' The values at ordinal 8 are summed into the same accumulator, which was reset above,
            ' and shown as Diferencia.
            _totimp += dtc.Rows(_reg).Item(8)
            _reg += 1
        End While
        ' After the loop, _reg equals the row count. For example, 3 rows leave _reg at 3, so it
        ' doubles as the receipt count.
        Me.Label6.Text = "Comprobantes : " & Format(_reg, "###,###,##0")
        Me.Label7.Text = "Sin Confrontar : " & Format(_sc, "###,###,##0")
        Me.Label8.Text = "Diferencia : " & Format(_totimp, "###,###,##0.00")

    End Sub

End Class
End Namespace
