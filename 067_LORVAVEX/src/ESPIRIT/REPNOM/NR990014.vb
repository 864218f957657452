' Shows three DataTables from CLS_CATALOGOS in a tabbed set of grids and lets the user copy the
' grid on the chosen tab into a new Excel workbook. A caller sets the filter, period and date
' properties, and then the form's Load event does two things in order: it adds column styles to
' two grids, then fetches the tables using those property values. The fetched tables are kept in
' fields. Switching tabs then updates the record count label and turns the export button on or off
' without querying again. Export reads headers and mapping names from the grid's first table style
' and writes each bound row cell by cell through late-bound COM.
Option Explicit On
Imports System.Data.SqlClient.SqlConnection
Imports ReciboNETCore

Namespace ESPIRIT.REPNOM
Public Class NR990014

    Private da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    ''' <summary>
    ''' Only GeneraFideicomisos reads these filter values, and it runs during Load. It calls Trim on
    ''' the five filter strings and CvePeriodo, so each must be set to a non-Nothing string before
    ''' the form is shown. Otherwise every query throws and shows its error message instead of data.
    ''' </summary>
    Private _FiltroEmpresa As String
    Private _FiltroFideicomiso As String
    Private _FiltroSucursales As String
    Private _FiltroCentrosCosto As String
    Private _FiltroNomina As String
    Private _CvePeriodo As String
    ''' <summary>
    ''' EstadoFin and the two dates go to all three queries unchanged; this class does not check
    ''' that FecIni is on or before FecFin.
    ''' </summary>
    Private _EstadoFin As Integer
    Private _FecIni As Date
    Private _FecFin As Date

    Private dtRESUMEN As DataTable
    ''' <summary>
    ''' Each field holds the last table fetched for one tab. They stay Nothing when their query
    ''' throws, and tcFideicomisos_SelectedIndexChanged checks for that before counting rows.
    ''' </summary>
    Private dtFLUJONOMINA As DataTable
    Private dtFLUJORELATIVOS As DataTable
    Private dtFUSIONADOS As DataTable

    'Propiedades 
    Public Property FiltroEmpresa() As String
        Get
            Return Me._FiltroEmpresa
        End Get
        Set(ByVal Value As String)
            Me._FiltroEmpresa = Value
        End Set
    End Property

    Public Property FiltroFideicomiso() As String
        Get
            Return Me._FiltroFideicomiso
        End Get
        Set(ByVal Value As String)
            Me._FiltroFideicomiso = Value
        End Set
    End Property

    Public Property FiltroSucursales() As String
        Get
            Return Me._FiltroSucursales
        End Get
        Set(ByVal Value As String)
            Me._FiltroSucursales = Value
        End Set
    End Property

    Public Property FiltroCentrosCosto() As String
        Get
            Return Me._FiltroCentrosCosto
        End Get
        Set(ByVal Value As String)
            Me._FiltroCentrosCosto = Value
        End Set
    End Property

    Public Property FiltroNomina() As String
        Get
            Return Me._FiltroNomina
        End Get
        Set(ByVal Value As String)
            Me._FiltroNomina = Value
        End Set
    End Property

    Public Property CvePeriodo() As String
        Get
            Return Me._CvePeriodo
        End Get
        Set(ByVal Value As String)
            Me._CvePeriodo = Value
        End Set
    End Property

    Public Property EstadoFin() As Integer
        Get
            Return Me._EstadoFin
        End Get
        Set(ByVal Value As Integer)
            Me._EstadoFin = Value
        End Set
    End Property

    Public Property FecIni() As Date
        Get
            Return Me._FecIni
        End Get
        Set(ByVal Value As Date)
            Me._FecIni = Value
        End Set
    End Property

    Public Property FecFin() As Date
        Get
            Return Me._FecFin
        End Get
        Set(ByVal Value As Date)
            Me._FecFin = Value
        End Set
    End Property


    ''' <summary>
    ''' Only builds the controls. No data is fetched until the Load event, so properties assigned
    ''' after New and before the form is shown are the values the queries use.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub NR990014_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Column styles are added to both grids before GeneraFideicomisos binds any table, so the
        ' first display already uses these headers, widths and formats.
        Call SetTableStyle1_()
        Call SetTableStyle2_()

        Call GeneraFideicomisos()
    End Sub

    ''' <summary>
    ''' Form-level handler. Enter moves focus to the next control in tab order as Tab would, and
    ''' other keys are left alone.
    ''' </summary>
    Private Sub NR990014_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Fetches the three result sets with identical arguments and binds each to its own grid. Only
    ''' the first tab's record count is written here; the tab change handler refreshes it for the
    ''' others.
    ''' </summary>
    Private Sub GeneraFideicomisos()

        ' Each query has its own Try, so a failure in one still lets the other two load and bind.
        Try
            dtFLUJONOMINA = CLS_CATALOGOS.GetCalculoFideicomisoFlujoNomina(Me.FiltroEmpresa.Trim, Me.FiltroSucursales.Trim, Me.FiltroFideicomiso.Trim, Me.FiltroCentrosCosto.Trim, Me.FiltroNomina.Trim, Me.CvePeriodo.Trim, Me.EstadoFin, Me.FecIni, Me.FecFin)

            ' Format with "#,##0" adds group separators, so 1234 rows shows as "Registros : 1,234"
            ' under a comma-grouping culture.
            Label1.Text = "Registros : " & Format(Me.dtFLUJONOMINA.Rows.Count, "#,##0")

            ' An empty result clears DataSource rather than binding zero rows.
            ' ExportaDataGridToExcel treats a Nothing DataSource as "no data" and stops with a
            ' warning.
            If dtFLUJONOMINA IsNot Nothing AndAlso dtFLUJONOMINA.Rows.Count > 0 Then
                Me.dgFlujoNomina.DataSource = dtFLUJONOMINA
            Else
                Me.dgFlujoNomina.DataSource = Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("GeneraFideicomisos - Flujo de Nomina : " & ex.Message)
        End Try

        Try
            ' The nine arguments are passed in the same order as the flujo nomina call, so any
            ' change to the parameter list must be made in all three calls.
            dtFLUJORELATIVOS = CLS_CATALOGOS.GetCalculoFideicomisoFlujoRelativos(Me.FiltroEmpresa.Trim, Me.FiltroSucursales.Trim, Me.FiltroFideicomiso.Trim, Me.FiltroCentrosCosto.Trim, Me.FiltroNomina.Trim, Me.CvePeriodo.Trim, Me.EstadoFin, Me.FecIni, Me.FecFin)
            If dtFLUJORELATIVOS IsNot Nothing AndAlso dtFLUJORELATIVOS.Rows.Count > 0 Then
                Me.dgFlujoRelativos.DataSource = dtFLUJORELATIVOS
            Else
                Me.dgFlujoRelativos.DataSource = Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("GeneraFideicomisos - Relativos : " & ex.Message)
        End Try

        Try
            dtFUSIONADOS = CLS_CATALOGOS.GetCalculoFideicomisoFusionados(Me.FiltroEmpresa.Trim, Me.FiltroSucursales.Trim, Me.FiltroFideicomiso.Trim, Me.FiltroCentrosCosto.Trim, Me.FiltroNomina.Trim, Me.CvePeriodo.Trim, Me.EstadoFin, Me.FecIni, Me.FecFin)
            If dtFUSIONADOS IsNot Nothing AndAlso dtFUSIONADOS.Rows.Count > 0 Then
                Me.dgFusionados.DataSource = dtFUSIONADOS
            Else
                Me.dgFusionados.DataSource = Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("GeneraFideicomisos - Fusionados : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Appends nine text columns to the first table style already on dgFlujoNomina. If the grid has
    ''' no table style, Item(0) throws and the Catch reports it. Each MappingName must equal a
    ''' column name in the flujo nomina table. The order added is the order shown on screen and the
    ''' order the columns are written to Excel.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Try
            Dim ts As DataGridTableStyle = dgFlujoNomina.TableStyles.Item(0)
            Dim tc As DataGridTextBoxColumn

            'fideicomiso
            tc = New DataGridTextBoxColumn
            tc.MappingName = "CLAVE_FIDEICOMISO"
            tc.HeaderText = "FIDEICOMISO"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 92
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            'sucursal
            ts = dgFlujoNomina.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "DES_SUCURSAL"
            tc.HeaderText = "SUCURSAL"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 200
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            'EMPLEADOS
            ts = dgFlujoNomina.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "TOT_EMPLEADOS"
            tc.HeaderText = "EMPLEADOS"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 92
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            'Percepciones
            ts = dgFlujoNomina.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "TOT_PERCEPCIONES"
            tc.HeaderText = "PERCEPCIONES"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            ' "##,##0.00" always shows two decimals with grouping, so 1234.5 appears as 1,234.50
            ' with the culture's separators.
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            'Comisiones
            ts = dgFlujoNomina.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "TOT_COMISION"
            tc.HeaderText = "COMISION"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            'sub_total
            ts = dgFlujoNomina.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "SUB_TOTAL"
            tc.HeaderText = "SUB TOTAL"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            'IVA
            ts = dgFlujoNomina.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "TOTAL_IVA"
            tc.HeaderText = "IVA"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            'TOTAL
            ts = dgFlujoNomina.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "TOT_GENERAL"
            tc.HeaderText = "TOTAL"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            'Efectivo
            ts = dgFlujoNomina.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "TOT_EFECTIVO"
            tc.HeaderText = "EFECTIVO"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            ' ReadOnly and hidden row headers are set once, after all columns exist on the style.
            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as SetTableStyle1_, for dgFlujoRelativos, with thirteen columns. Two of them
    ''' share the header "TOTAL", but they map to TOTAL and TOT_GENERAL, so the grid and the export
    ''' each still read their own data column.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Try
            Dim ts As DataGridTableStyle = dgFlujoRelativos.TableStyles.Item(0)
            Dim tc As DataGridTextBoxColumn

            'fideicomiso
            tc = New DataGridTextBoxColumn
            tc.MappingName = "CLAVE_FIDEICOMISO"
            tc.HeaderText = "FIDEICOMISO"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 92
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            'sucursal
            ts = dgFlujoRelativos.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "DES_SUCURSAL"
            tc.HeaderText = "SUCURSAL"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 200
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            'EMPLEADOS
            ts = dgFlujoRelativos.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "TOT_EMPLEADOS"
            tc.HeaderText = "EMPLEADOS"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 92
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)

            'IMSS
            ts = dgFlujoRelativos.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "IMSS"
            tc.HeaderText = "IMSS"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            'PIMSP
            ts = dgFlujoRelativos.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "PIMSP"
            tc.HeaderText = "PIMSP"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            'PINFP
            ts = dgFlujoRelativos.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "PINFP"
            tc.HeaderText = "PINFP"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            'SAR
            ts = dgFlujoRelativos.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "SAR"
            tc.HeaderText = "SAR"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            'Aguinaldo
            ts = dgFlujoRelativos.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "AGUI"
            tc.HeaderText = "AGUI"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            'TOTAL
            ts = dgFlujoRelativos.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "TOTAL"
            tc.HeaderText = "TOTAL"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            'Comisiones
            ts = dgFlujoRelativos.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "TOT_COMISION"
            tc.HeaderText = "COMISION"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            'sub_total
            ts = dgFlujoRelativos.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "SUB_TOTAL"
            tc.HeaderText = "SUB TOTAL"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            'IVA
            ts = dgFlujoRelativos.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "TOTAL_IVA"
            tc.HeaderText = "IVA"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            'TOTAL
            ts = dgFlujoRelativos.TableStyles.Item(0)
            tc = New DataGridTextBoxColumn
            tc.MappingName = "TOT_GENERAL"
            tc.HeaderText = "TOTAL"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 92
            tc.NullText = ""
            tc.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tc)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The tab index picks the grid: 0 is flujo nomina, 1 relativos, 2 fusionados. Any other index
    ''' exports nothing.
    ''' </summary>
    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click

        Select Case tcFideicomisos.SelectedIndex
            Case 0
                ExportaDataGridToExcel(dgFlujoNomina)
            Case 1
                ExportaDataGridToExcel(dgFlujoRelativos)
            Case 2
                ExportaDataGridToExcel(dgFusionados)
        End Select

    End Sub

    ''' <summary>
    ''' Copies a DataGrid's bound DataTable into a new Excel workbook. Row 1 holds the header texts,
    ''' and each data row follows in grid column order. The column list comes from the grid's first
    ''' table style, so only styled columns are exported, and they appear in style order.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        'Declaraciones
        Dim ColI As Integer
        Dim RowI As Integer
        Dim rw As DataRow
        Dim col As DataColumn
        Dim ExcelApp As Object
        Dim CIni As Integer
        Dim CFin As Integer
        Dim styles As DataGridTableStyle
        Dim doCol As DataGridColumnStyle
        ' Header texts and mapping names are stored at matching indexes, up to index 1000.
        Dim ArrCol(1000) As String
        Dim ArrAte(1000) As String
        Dim I As Integer
        'DefIni de variables 
        Try
            'VERIFICACION DE OPERACION
            If Datos.DataSource Is Nothing Then
                ' DataSource is Nothing when GeneraFideicomisos found no rows or its query failed.
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If


            ' This dialog is modal, so Excel is not started until the user presses OK.
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            RowI = 1
            CIni = 0
            I = 0

            If Not Datos.TableStyles.Item(0) Is Nothing Then

                styles = Datos.TableStyles.Item(0)
                For Each doCol In styles.GridColumnStyles
                    ArrCol(I) = doCol.HeaderText
                    ArrAte(I) = doCol.MappingName
                    I = I + 1
                Next

            End If

            'Crea el objeto Excel 
            ExcelApp = CreateObject("Excel.Application")
            ' Sets the thread culture to en-US before the Excel calls. It is not restored
            ' afterwards, so later formatting on this thread also uses en-US.
            Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

            'Libro nuevo 
            With ExcelApp
                ' Each new workbook is created with a single sheet, and all writes go to that
                ' sheet.
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()

                .Worksheets(1).Select()

                'Encabezados 
                CFin = I - 1
                ' Excel Cells are 1-based while the arrays are 0-based, hence CIni + 1. With I =
                ' 9, headers fill columns 1 through 9 of row 1.
                CIni = 0
                For CIni = 0 To CFin
                    .Cells(RowI, CIni + 1).Value = ArrCol(CIni)
                Next
                RowI = RowI + 1

                'Registros 
                For Each rw In CType(Datos.DataSource, DataTable).Rows
                    ' DataSource is cast to DataTable, which matches what GeneraFideicomisos
                    ' binds. ColI is assigned but not read.
                    ColI = 1
                    CIni = 0

                    CFin = I - 1
                    CIni = 0
                    For CIni = 0 To CFin
                        ' Values are looked up by mapping name, so a styled column missing from
                        ' the table throws into the Catch. Data starts at row 2, so with 3 rows
                        ' the last row written is 4.
                        .Cells(RowI, CIni + 1).Value = rw(ArrAte(CIni))
                    Next

                    RowI = RowI + 1
                Next

                ' Excel is made visible only after every cell is written. The Catch below uses
                ' Visible to tell whether the export reached this point.
                ExcelApp.Visible = True
            End With

        Catch ex As Exception
            ' If the export failed before Excel was shown, the hidden instance is closed without
            ' prompts. Errors from that cleanup are ignored so that the original message still
            ' appears.
            If ExcelApp IsNot Nothing Then
                Try
                    If Not CBool(ExcelApp.Visible) Then
                        ExcelApp.DisplayAlerts = False
                        ExcelApp.Quit()
                    End If
                Catch
                End Try
            End If
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            'cierra conexión al Excel 
            If ExcelApp IsNot Nothing Then
                ' Runs whether or not the export succeeded, and drops this program's COM
                ' reference. A visible workbook stays open for the user.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelApp)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Refreshes the record count and export button for the newly selected tab from the stored
    ''' tables, without querying again.
    ''' </summary>
    Private Sub tcFideicomisos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcFideicomisos.SelectedIndexChanged

        Dim I As Integer

        I = tcFideicomisos.SelectedIndex

        Select Case I
            Case 0
                ' The If operator gives 0 for a table that is Nothing. The export button is on
                ' only when the table has at least one row, so a tab whose query failed or came
                ' back empty shows "Registros : 0" and cannot be exported.
                Label1.Text = "Registros : " & Format(If(Me.dtFLUJONOMINA Is Nothing, 0, Me.dtFLUJONOMINA.Rows.Count), "#,##0")
                btnExportar.Enabled = CBool(IIf(dtFLUJONOMINA IsNot Nothing AndAlso dtFLUJONOMINA.Rows.Count > 0, True, False))
            Case 1
                Label1.Text = "Registros : " & Format(If(Me.dtFLUJORELATIVOS Is Nothing, 0, Me.dtFLUJORELATIVOS.Rows.Count), "#,##0")
                btnExportar.Enabled = CBool(IIf(dtFLUJORELATIVOS IsNot Nothing AndAlso dtFLUJORELATIVOS.Rows.Count > 0, True, False))
            Case 2
                Label1.Text = "Registros : " & Format(If(Me.dtFUSIONADOS Is Nothing, 0, Me.dtFUSIONADOS.Rows.Count), "#,##0")
                btnExportar.Enabled = CBool(IIf(dtFUSIONADOS IsNot Nothing AndAlso dtFUSIONADOS.Rows.Count > 0, True, False))
        End Select
    End Sub
End Class
End Namespace
