' Shows a worker cost report on four tabs: detail, summary, average detail and average summary.
' The caller sets the properties before showing the form. Load then adds the column styles and
' runs Calc_Costos, which passes the trimmed values to Calculo_Costos, fetches four DataTables and
' binds each one to its grid, count label and export button. On the two worker tabs, a key box
' narrows the bound table's DefaultView by prefix as the user types, and SoloNumeros limits which
' keys can be typed. Each export button sends its grid to ExportaDataGridToExcel, which copies the
' styled columns into a new Excel workbook through late-bound COM.
Imports System.Runtime.InteropServices
Imports LORVAVEX.ZALBENO.CLS_CATALOGOS

Namespace ZALBENO.REPNOM
''' <summary>
''' Holds three kinds of state: the parameter fields that Calc_Costos reads, the four DataTables
''' that back the grids and the key filters, and the form's controls. The tables are assigned only
''' in Calc_Costos. Both key handlers read them afterwards, so they always work on whatever tables
''' Load left in place.
''' </summary>
Public Class NR920011
    ''' <summary>
    ''' Backing fields for the public properties. They are read only once, in Calc_Costos during
    ''' Load, so values changed after Load do not alter the data shown.
    ''' </summary>
    Dim _FiltroEmpresa As String
    ''' <summary>
    ''' The six filter fields are handed to Calculo_Costos in the order empresa, nómina, activo,
    ''' sucursal, tipo trabajador, agrupado. All six are String, so swapping two of them in the call
    ''' still compiles and silently passes each value in the other's place.
    ''' </summary>
    Dim _FiltroNomina As String
    Dim _FiltroActivo As String
    Dim _FiltroSucursal As String
    Dim _FiltroTipoTrabajador As String
    Dim _FiltroAgrupado As String
    Dim _OpcionSeleccionada As String
    Dim _Ejercicio As String
    ''' <summary>
    ''' An Integer that is never set stays 0, and that 0 is passed on as it is. No default day count
    ''' is substituted anywhere in this class.
    ''' </summary>
    Dim _DiasCosto As Integer
    Dim _Staffing As String
    ''' <summary>
    ''' Both increment fields are Double and stay 0.0 when the caller never sets them. They are
    ''' forwarded untouched, without trimming or rounding, in the order IncSalMin then IncSueldo.
    ''' </summary>
    Dim _IncSalMin As Double
    Dim _IncSueldo As Double
    ''' <summary>
    ''' Passed last to Calculo_Costos, right after IncSueldo. Like every string field here it is
    ''' trimmed first, so a value with spaces around it arrives without them, and an empty string
    ''' arrives empty.
    ''' </summary>
    Dim _AplicaStaffing As String
    ''' <summary>
    ''' Each property below is a plain pass-through: the setter stores the value with no check, and
    ''' only Calc_Costos trims the strings later. Reading a property back returns the untrimmed
    ''' value exactly as it was set.
    ''' </summary>
    Public Property AplicaStaffing() As String
        Get
            Return _AplicaStaffing
        End Get
        Set(ByVal Value As String)
            _AplicaStaffing = Value
        End Set
    End Property
    Public Property IncSueldo() As Double
        Get
            Return _IncSueldo
        End Get
        Set(ByVal Value As Double)
            _IncSueldo = Value
        End Set
    End Property
    Public Property IncSalMin() As Double
        Get
            Return _IncSalMin
        End Get
        Set(ByVal Value As Double)
            _IncSalMin = Value
        End Set
    End Property
    Public Property Staffing() As String
        Get
            Return _Staffing
        End Get
        Set(ByVal Value As String)
            _Staffing = Value
        End Set
    End Property
    ''' <summary>
    ''' Any Integer is accepted, including 0 or a negative number. Neither this setter nor
    ''' Calc_Costos limits the range before the value reaches Calculo_Costos.
    ''' </summary>
    Public Property DiasCosto() As Integer
        Get
            Return _DiasCosto
        End Get
        Set(ByVal Value As Integer)
            _DiasCosto = Value
        End Set
    End Property

    ''' <summary>
    ''' The exercise is kept as text rather than as a number, and no parsing happens in this class.
    ''' Calc_Costos only trims it before passing it on.
    ''' </summary>
    Public Property Ejercicio() As String
        Get
            Return _Ejercicio
        End Get
        Set(ByVal Value As String)
            _Ejercicio = Value
        End Set
    End Property
    Public Property FiltroEmpresa() As String
        Get
            Return _FiltroEmpresa
        End Get
        Set(ByVal Value As String)
            _FiltroEmpresa = Value
        End Set
    End Property
    Public Property FiltroNomina() As String
        Get
            Return _FiltroNomina
        End Get
        Set(ByVal Value As String)
            _FiltroNomina = Value
        End Set
    End Property
    Public Property FiltroActivo() As String
        Get
            Return _FiltroActivo
        End Get
        Set(ByVal Value As String)
            _FiltroActivo = Value
        End Set
    End Property
    Public Property FiltroSucursal() As String
        Get
            Return _FiltroSucursal
        End Get
        Set(ByVal Value As String)
            _FiltroSucursal = Value
        End Set
    End Property
    Public Property FiltroTipoTrabajador() As String
        Get
            Return _FiltroTipoTrabajador
        End Get
        Set(ByVal Value As String)
            _FiltroTipoTrabajador = Value
        End Set
    End Property
    Public Property FiltroAgrupado() As String
        Get
            Return _FiltroAgrupado
        End Get
        Set(ByVal Value As String)
            _FiltroAgrupado = Value
        End Set
    End Property
    Public Property OpcionSeleccionada() As String
        Get
            Return _OpcionSeleccionada
        End Get
        Set(ByVal Value As String)
            _OpcionSeleccionada = Value
        End Set
    End Property

#Region " Código generado por el Diseñador de Windows Forms "

    ''' <summary>
    ''' Only builds the designer controls; no data is read here. That gap lets the caller set the
    ''' properties between New and Show, and Load reads them afterwards.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' One table per tab: detail, summary, average detail and average summary. Each may be Nothing
    ''' after Calc_Costos.
    ''' </summary>
    Private dtCostosDET As DataTable
    ''' <summary>
    ''' dtCostosRES also backs the txtClaveRes filter, just as dtCostosDET backs txtClaveDet. Both
    ''' key handlers leave at once when their table is Nothing, so typing on a tab that had no data
    ''' does nothing.
    ''' </summary>
    Private dtCostosRES As DataTable
    ''' <summary>
    ''' The two average tables have no key box. Their Registros labels are therefore set once, in
    ''' Calc_Costos, and never change afterwards.
    ''' </summary>
    Private dtCostosTOT As DataTable
    Private dtCostosTOTRES As DataTable

    Private lContinua As Boolean = True

#Region " Load Form "
    ''' <summary>
    ''' Handles MyBase.Load, so it runs once, when the form is first shown. It runs after the caller
    ''' has set the properties.
    ''' </summary>
    Private Sub NR920011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Export starts disabled. Calc_Costos enables each button only when its table has rows.
        btnExportar1.Enabled = False
        btnExportar2.Enabled = False
        btnExportar3.Enabled = False
        btnExportar4.Enabled = False
        ' Column styles are added before Calc_Costos binds the tables, so the styles are already
        ' in place when the grids first receive data.
        SetTableStyle1_()
        ' The four style builders do not depend on each other, and each catches its own exception.
        ' A failure in one therefore still lets the remaining builders and Calc_Costos run.
        SetTableStyle2_()
        SetTableStyle3_()
        SetTableStyle4_()

        ' Runs inside Load, so the form is not displayed until the calculation and all four
        ' bindings finish.
        Me.Calc_Costos()
    End Sub

#End Region

#Region " Funcion Calc Costos"
    ''' <summary>
    ''' Takes no parameters: its inputs are the backing fields, and its outputs go to the four table
    ''' fields, the four grids, the four labels and the four export buttons. The four result blocks
    ''' below differ only in those names and in the label wording, so a change to one usually
    ''' belongs in all four.
    ''' </summary>
    Private Sub Calc_Costos()
        ' Every string property (the six filters, Ejercicio, Staffing and AplicaStaffing) must be
        ' set before the form loads, because .Trim on Nothing raises NullReferenceException.
        ' DiasCosto, IncSalMin and IncSueldo are passed as given, with no range check here.
        Calculo_Costos(_FiltroEmpresa.Trim, _FiltroNomina.Trim, _FiltroActivo.Trim, _FiltroSucursal.Trim, _FiltroTipoTrabajador.Trim, _FiltroAgrupado.Trim, _Ejercicio.Trim, _DiasCosto, _Staffing.Trim, _IncSalMin, _IncSueldo, _AplicaStaffing.Trim)
        ' The four tables are fetched after Calculo_Costos runs with the values above. Any of them
        ' may come back Nothing or empty, which the blocks below handle.
        dtCostosDET = GetCostosDetalle()
        ' The fetches do not depend on each other: a Nothing from one does not keep the others
        ' from running, and each result is checked on its own below.
        dtCostosRES = GetCostosResumen()
        dtCostosTOT = GetCostosTotales()
        dtCostosTOTRES = GetCostosTotalesRes()


        ' Nothing and an empty table are treated alike: the label shows 0, the grid is unbound and
        ' export stays disabled.
        If Not dtCostosDET Is Nothing Then
            ' Rows.Count counts every row of the table. No RowFilter has been set yet at this
            ' point, so this count equals the number of rows the grid will show.
            If dtCostosDET.Rows.Count > 0 Then
                ' AllowNew False removes the blank entry row the DataGrid would otherwise show at
                ' the bottom of the bound view.
                dtCostosDET.DefaultView.AllowNew = False
                ' A DataGrid bound to a DataTable shows that table's DefaultView, the same view
                ' the key filter later narrows, so filtering updates the grid without rebinding. A
                ' table style is applied only when its MappingName matches this table's TableName.
                dgDatosDet.DataSource = dtCostosDET
                ' Highlights the first row. The Count > 0 check above guarantees that row 0
                ' exists.
                dgDatosDet.Select(0)
                ' The first export button is switched on only here and in the detail key handler.
                ' Both places tie it to there being at least one row to show.
                btnExportar1.Enabled = True
                ' The worker count is the row count minus one: 11 rows show "Trabajadores: 10",
                ' and a single row shows "Trabajadores: 0". The two average tabs below report the
                ' full row count instead.
                Label4.Text = "Trabajadores: " & dtCostosDET.Rows.Count - 1
            Else
                ' For an empty table, the grid is unbound rather than bound to zero rows. An
                ' unbound DataSource is exactly what ExportaDataGridToExcel tests before showing
                ' its no-data message.
                Label4.Text = "Trabajadores: 0"
                dgDatosDet.DataSource = Nothing
                btnExportar1.Enabled = False
            End If
        Else
            Label4.Text = "Trabajadores: 0"
            dgDatosDet.DataSource = Nothing
            btnExportar1.Enabled = False
        End If

        ' The summary block works like the detail one, using dgDatosRes, Label5 and the second
        ' export button. Its worker count also drops one row.
        If Not dtCostosRES Is Nothing Then
            If dtCostosRES.Rows.Count > 0 Then
                ' AllowNew belongs to each table's own DefaultView, so it has to be set once per
                ' table. Setting it on one view does not affect the other three.
                dtCostosRES.DefaultView.AllowNew = False
                dgDatosRes.DataSource = dtCostosRES
                dgDatosRes.Select(0)
                btnExportar2.Enabled = True
                ' With 1 row this shows "Trabajadores: 0", and the Else branches show the same
                ' text for 0 rows, so the label alone does not tell those two cases apart.
                Label5.Text = "Trabajadores: " & dtCostosRES.Rows.Count - 1
            Else
                Label5.Text = "Trabajadores: 0"
                dgDatosRes.DataSource = Nothing
                btnExportar2.Enabled = False
            End If
        Else
            Label5.Text = "Trabajadores: 0"
            dgDatosRes.DataSource = Nothing
            btnExportar2.Enabled = False
        End If

        ' The average detail block binds dgDatosTot and uses Label6 and the third export button.
        ' Example: a table of 7 rows shows "Registros: 7".
        If Not dtCostosTOT Is Nothing Then
            If dtCostosTOT.Rows.Count > 0 Then
                dtCostosTOT.DefaultView.AllowNew = False
                dgDatosTot.DataSource = dtCostosTOT
                dgDatosTot.Select(0)
                btnExportar3.Enabled = True
                ' The average tabs count every row, without the minus one used for the worker
                ' tabs.
                Label6.Text = "Registros: " & dtCostosTOT.Rows.Count
            Else
                Label6.Text = "Registros: 0"
                dgDatosTot.DataSource = Nothing
                btnExportar3.Enabled = False
            End If
        Else
            Label6.Text = "Registros: 0"
            dgDatosTot.DataSource = Nothing
            btnExportar3.Enabled = False
        End If


        ' The average summary block is the same as the one above, but it uses dgDatosTotRes,
        ' Label7 and the fourth export button.
        If Not dtCostosTOTRES Is Nothing Then
            If dtCostosTOTRES.Rows.Count > 0 Then
                dtCostosTOTRES.DefaultView.AllowNew = False
                dgDatosTotRes.DataSource = dtCostosTOTRES
                dgDatosTotRes.Select(0)
                btnExportar4.Enabled = True
                Label7.Text = "Registros: " & dtCostosTOTRES.Rows.Count
            Else
                Label7.Text = "Registros: 0"
                dgDatosTotRes.DataSource = Nothing
                btnExportar4.Enabled = False
            End If
        Else
            Label7.Text = "Registros: 0"
            dgDatosTotRes.DataSource = Nothing
            btnExportar4.Enabled = False
        End If
    End Sub
#End Region

#Region " Eventos de DATAGRID "
    Private Sub dgDatosDet_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgDatosDet.CurrentCellChanged
    End Sub

    Private Sub dgDatosRes_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgDatosRes.CurrentCellChanged
    End Sub

#End Region

#Region " Presentación del Grid "
    ''' <summary>
    ''' Detail tab columns. Worker and organisation names come first. Each contribution branch
    ''' follows with its PATRON column headed PAT, its TRABAJADOR column headed OBR, and its total.
    ''' The branch totals and the per-item COSTEO columns close the list. The order here is also the
    ''' column order of the spreadsheet export.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Dim Col As New DataGridTextBoxColumn
        ' The columns are added to tsCostoDet one at a time, so the order of these Add calls is
        ' the left-to-right order of the grid.
        Try
            With tsCostoDet
                ' Each field gets a new DataGridTextBoxColumn assigned to the same Col variable.
                ' After each Add, only the style collection still holds the previous column.
                Col = New DataGridTextBoxColumn
                With Col
                    ' The grid links MappingName to a column of the bound table, and the export
                    ' reads each row by the same string. CLAVE_TRABAJADOR is also the field that
                    ' the txtClaveDet filter searches.
                    .MappingName = "CLAVE_TRABAJADOR"
                    .HeaderText = "Clave"
                    .Alignment = HorizontalAlignment.Left
                    ' Widths are in pixels. In this style, the key and the factor are 60 wide, the
                    ' worker name 250, the other names 100, and every numeric column 90.
                    .Width = 60
                    ' NullText "" shows DBNull as a blank cell. The numeric columns below do not
                    ' set NullText and keep the grid default.
                    .NullText = ""
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_TRABAJADOR"
                    .HeaderText = "Nombre"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 250
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_COMPANIA"
                    .HeaderText = "Empresa"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_SUCURSAL"
                    .HeaderText = "Sucursal"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_DEPTO"
                    .HeaderText = "Departamento"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)


                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_PUESTO"
                    .HeaderText = "Puesto"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    ' It is left-aligned and has no Format, so the factor is shown as plain text,
                    ' like the name columns, rather than as a formatted number.
                    .MappingName = "CLAVE_FACTOR"
                    .HeaderText = "Factor"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 60
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "SUELDO_DIARIO"
                    .HeaderText = "Sueldo Diario"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    ' "#,##0.00" shows 1234.5 as 1,234.50. The group separator and the decimal
                    ' mark follow the current culture.
                    .Format = "#,##0.00"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    ' The two wage columns use two decimals, while every contribution, total and
                    ' COSTEO column from CUOTA_FIJA on uses four.
                    .MappingName = "SUELDO_INTEGRADO"
                    .HeaderText = "Sueldo Integrado"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "#,##0.00"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "CUOTA_FIJA"
                    .HeaderText = "Cuota Fija"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    ' "##,##0.0000" keeps four decimals, so 1234.5 shows as 1,234.5000. The extra
                    ' leading # does not change the output.
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    ' Cuota fija is the only item shown as a value plus its total, with no PAT and
                    ' OBR split.
                    .MappingName = "TOTAL_CUOTA_FIJA"
                    .HeaderText = "Total Cuota Fija"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    ' Five branches take this three-column shape: gastos médicos, invalidez y
                    ' vida, cesentia y vejez, excedente 3SMDF and prestaciones dinero. Retiro,
                    ' Infonavit, Guarderia and Riesgo Trabajo then use one value and one total
                    ' instead.
                    .MappingName = "GASTOS_MEDICOS_PATRON"
                    .HeaderText = "Gastos Medicos PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "GASTOS_MEDICOS_TRABAJADOR"
                    .HeaderText = "Gastos Medicos OBR"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_GASTOS_MEDICOS"
                    .HeaderText = "Total Gastos Medicos"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)



                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "INVALIDEZ_VIDA_PATRON"
                    .HeaderText = "Invalidez y Vida PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "INVALIDEZ_VIDA_TRABAJADOR"
                    .HeaderText = "Invalidez y Vida OBR"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_INVALIDEZ_VIDA"
                    .HeaderText = "Total Invalidez y Vida"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)


                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "CESENTIA_VEJEZ_PATRON"
                    .HeaderText = "Cesentia y Vejez PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "CESENTIA_VEJEZ_TRABAJADOR"
                    .HeaderText = "Cesentia y Vejez OBR"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_CESENTIA_VEJEZ"
                    .HeaderText = "Total Cesentia y Vejez"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)


                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "EXCEDENTE_3SMDF_PATRON"
                    .HeaderText = "Excedente 3SMDF PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "EXCEDENTE_3SMDF_TRABAJADOR"
                    .HeaderText = "Excedente 3SMDF OBR"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_EXCEDENTE_3SMDF"
                    .HeaderText = "Total Excedente 3SMDF"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "PREST_DINERO_PATRON"
                    .HeaderText = "Prestaciones Dinero PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "PREST_DINERO_TRABAJADOR"
                    .HeaderText = "Prestaciones Dinero OBR"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_PREST_DINERO"
                    .HeaderText = "Total Prestaciones Dinero"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    ' From Retiro on, each item has one value column and one total, with no
                    ' TRABAJADOR column. That holds through TOTAL_RIESGO_T.
                    .MappingName = "RETIRO"
                    .HeaderText = "Retiro"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_RETIRO"
                    .HeaderText = "Total Retiro"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "INFONAVIT"
                    .HeaderText = "Infonavit"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_INFONAVIT"
                    .HeaderText = "Total Infonavit"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "GUARDERIA"
                    .HeaderText = "Guarderia"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_GUARDERIA"
                    .HeaderText = "Total Guarderia"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    ' Mapped to the PATRON field but headed only Riesgo Trabajo, without the PAT
                    ' suffix used on the three-column branches above.
                    .MappingName = "RIESGO_T_PATRON"
                    .HeaderText = "Riesgo Trabajo"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_RIESGO_T"
                    .HeaderText = "Total Riesgo Trabajo"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    ' The grand totals follow: ramas PAT, ramas OBR and ramas mensual, then
                    ' bimestral PAT, OBR and total. From this group, the summary style keeps only
                    ' TOTAL_BIMESTRAL_PATRONALES, and the average summary keeps
                    ' TOTAL_RAMAS_MENSUAL and TOTAL_BIMESTRAL.
                    .MappingName = "TOTAL_RAMAS_PATRONALES"
                    .HeaderText = "Total Ramas PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_RAMAS_TRABAJADOR"
                    .HeaderText = "Total Ramas OBR"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_RAMAS_MENSUAL"
                    .HeaderText = "Total Ramas Mensual"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_BIMESTRAL_PATRONALES"
                    .HeaderText = "Total Bimetral PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_BIMESTRAL_TRABAJADOR"
                    .HeaderText = "Total Bimetral OBR"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_BIMESTRAL"
                    .HeaderText = "Total Bimestral"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    ' The nine COSTEO columns appear in the same order in all four styles: sueldo,
                    ' aguinaldo, vacaciones, prima vac., fondo, vales, premio P, premio A and
                    ' 2PSN. The summary style adds COSTEO_TOTAL after them.
                    .MappingName = "COSTEO_SUELDO"
                    .HeaderText = "Costeo Sueldo"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_AGUINALDO"
                    .HeaderText = "Costeo Aguinaldo"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_VACACIONES"
                    .HeaderText = "Costeo Vacaciones"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_PVACA"
                    .HeaderText = "Costeo Prima Vac."
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_FONDO"
                    .HeaderText = "Costeo Fondo Ahorro"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_VALES"
                    .HeaderText = "Costeo Vales Despensa"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_PREMIO_P"
                    .HeaderText = "Costeo Premio Puntualidad"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_PREMIO_A"
                    .HeaderText = "Costeo Premio Asistencia"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    ' This is the 49th and last column of the style, so the export writes it to
                    ' sheet column 49.
                    .MappingName = "COSTEO_2PSN"
                    .HeaderText = "Costeo 2PSN"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                ' ReadOnly on the style blocks editing in every column. RowHeadersVisible False
                ' hides the row selector column.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            ' A failure shows the message and keeps the columns already added. The form goes on
            ' loading with a partial layout.
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Summary tab. It has the same identity columns as the detail tab, followed by the monthly and
    ''' bimonthly employer totals, the nine per-item COSTEO columns and COSTEO_TOTAL, 21 columns in
    ''' all.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Dim Col As New DataGridTextBoxColumn
        Try
            ' The first nine columns repeat the detail style field for field, with the same
            ' widths, formats and NullText, so the left side of both worker tabs looks the same.
            With tsCostoRes
                Col = New DataGridTextBoxColumn
                With Col
                    ' txtClaveRes filters on this field name, so the summary table must carry
                    ' CLAVE_TRABAJADOR for the key box on this tab to work.
                    .MappingName = "CLAVE_TRABAJADOR"
                    .HeaderText = "Clave"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 60
                    .NullText = ""
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_TRABAJADOR"
                    .HeaderText = "Nombre"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 250
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_COMPANIA"
                    .HeaderText = "Empresa"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_SUCURSAL"
                    .HeaderText = "Sucursal"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_DEPTO"
                    .HeaderText = "Departamento"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_PUESTO"
                    .HeaderText = "Puesto"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "CLAVE_FACTOR"
                    .HeaderText = "Factor"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 60
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "SUELDO_DIARIO"
                    .HeaderText = "Sueldo Diario"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "#,##0.00"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "SUELDO_INTEGRADO"
                    .HeaderText = "Sueldo Integrado"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "#,##0.00"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    ' Bound to TOTAL_MENSUAL_PATRONALES, a column the detail style does not show.
                    .MappingName = "TOTAL_MENSUAL_PATRONALES"
                    .HeaderText = "Mensual PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    ' The detail tab shows this same field under a longer header. Here it sits
                    ' next to the monthly employer total.
                    .MappingName = "TOTAL_BIMESTRAL_PATRONALES"
                    .HeaderText = "Bimestral PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    ' The COSTEO columns follow the two totals directly. None of the per-branch
                    ' contribution columns appears on this tab.
                    .MappingName = "COSTEO_SUELDO"
                    .HeaderText = "Costeo Sueldo"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_AGUINALDO"
                    .HeaderText = "Costeo Aguinaldo"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_VACACIONES"
                    .HeaderText = "Costeo Vacaciones"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)


                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_PVACA"
                    .HeaderText = "Costeo Prima Vac."
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_FONDO"
                    .HeaderText = "Costeo Fondo Ahorro"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_VALES"
                    .HeaderText = "Costeo Vales Despensa"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_PREMIO_P"
                    .HeaderText = "Costeo Premio Puntualidad"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_PREMIO_A"
                    .HeaderText = "Costeo Premio Asistencia"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_2PSN"
                    .HeaderText = "Costeo 2PSN"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    ' COSTEO_TOTAL appears only on this tab. No other style maps it, so no other
                    ' export includes it.
                    .MappingName = "COSTEO_TOTAL"
                    .HeaderText = "Costeo Total"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                ' Every one of the four styles ends with these two settings.
                .ReadOnly = True
                .RowHeadersVisible = False

            End With
        Catch ex As Exception
            ' The routine name heads the message, so a failure in one of the four style builders
            ' can be told apart from the others.
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Average detail tab. Rows carry company, branch, department and position names plus the
    ''' TRABAJADORES and STAFFING counts, with no worker key. For that reason this tab has no key
    ''' filter box. It has 48 columns.
    ''' </summary>
    Private Sub SetTableStyle3_()
        Dim Col As New DataGridTextBoxColumn
        Try
            ' The style starts with the four organisation names. The worker key, worker name and
            ' factor columns of the detail style are absent.
            With tsCostoTot
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_COMPANIA"
                    .HeaderText = "Empresa"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_SUCURSAL"
                    .HeaderText = "Sucursal"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_DEPTO"
                    .HeaderText = "Departamento"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_PUESTO"
                    .HeaderText = "Puesto"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    ' The label on this tab counts rows, not workers. For example, 3 rows whose
                    ' TRABAJADORES values are 4, 5 and 6 show "Registros: 3", not 15.
                    .MappingName = "TRABAJADORES"
                    .HeaderText = "Num. Trabajadores"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    ' "##,##0" shows whole numbers with grouping, so 1234 shows as 1,234, and a
                    ' fraction is rounded to the nearest unit.
                    .Format = "##,##0"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    ' Uses the same whole-number format as TRABAJADORES, so a fractional value is
                    ' shown rounded; for example, 2.6 shows as 3.
                    .MappingName = "STAFFING"
                    .HeaderText = "Staffing"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "SUELDO_DIARIO"
                    .HeaderText = "Sueldo Diario"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "#,##0.00"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "SUELDO_INTEGRADO"
                    .HeaderText = "Sueldo Integrado"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "#,##0.00"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    ' From CUOTA_FIJA on, this style repeats the detail style's last 40 columns in
                    ' the same order, with the same headers, widths and formats.
                    .MappingName = "CUOTA_FIJA"
                    .HeaderText = "Cuota Fija"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_CUOTA_FIJA"
                    .HeaderText = "Total Cuota Fija"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "GASTOS_MEDICOS_PATRON"
                    .HeaderText = "Gastos Medicos PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "GASTOS_MEDICOS_TRABAJADOR"
                    .HeaderText = "Gastos Medicos OBR"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_GASTOS_MEDICOS"
                    .HeaderText = "Total Gastos Medicos"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)



                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "INVALIDEZ_VIDA_PATRON"
                    .HeaderText = "Invalidez y Vida PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "INVALIDEZ_VIDA_TRABAJADOR"
                    .HeaderText = "Invalidez y Vida OBR"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_INVALIDEZ_VIDA"
                    .HeaderText = "Total Invalidez y Vida"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)


                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "CESENTIA_VEJEZ_PATRON"
                    .HeaderText = "Cesentia y Vejez PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "CESENTIA_VEJEZ_TRABAJADOR"
                    .HeaderText = "Cesentia y Vejez OBR"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_CESENTIA_VEJEZ"
                    .HeaderText = "Total Cesentia y Vejez"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)


                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "EXCEDENTE_3SMDF_PATRON"
                    .HeaderText = "Excedente 3SMDF PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "EXCEDENTE_3SMDF_TRABAJADOR"
                    .HeaderText = "Excedente 3SMDF OBR"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_EXCEDENTE_3SMDF"
                    .HeaderText = "Total Excedente 3SMDF"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "PREST_DINERO_PATRON"
                    .HeaderText = "Prestaciones Dinero PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "PREST_DINERO_TRABAJADOR"
                    .HeaderText = "Prestaciones Dinero OBR"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_PREST_DINERO"
                    .HeaderText = "Total Prestaciones Dinero"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "RETIRO"
                    .HeaderText = "Retiro"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_RETIRO"
                    .HeaderText = "Total Retiro"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "INFONAVIT"
                    .HeaderText = "Infonavit"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_INFONAVIT"
                    .HeaderText = "Total Infonavit"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "GUARDERIA"
                    .HeaderText = "Guarderia"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_GUARDERIA"
                    .HeaderText = "Total Guarderia"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "RIESGO_T_PATRON"
                    .HeaderText = "Riesgo Trabajo"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_RIESGO_T"
                    .HeaderText = "Total Riesgo Trabajo"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_RAMAS_PATRONALES"
                    .HeaderText = "Total Ramas PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_RAMAS_TRABAJADOR"
                    .HeaderText = "Total Ramas OBR"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_RAMAS_MENSUAL"
                    .HeaderText = "Total Ramas Mensual"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_BIMESTRAL_PATRONALES"
                    .HeaderText = "Total Bimetral PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_BIMESTRAL_TRABAJADOR"
                    .HeaderText = "Total Bimetral OBR"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_BIMESTRAL"
                    .HeaderText = "Total Bimestral"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_SUELDO"
                    .HeaderText = "Costeo Sueldo"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_AGUINALDO"
                    .HeaderText = "Costeo Aguinaldo"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_VACACIONES"
                    .HeaderText = "Costeo Vacaciones"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_PVACA"
                    .HeaderText = "Costeo Prima Vac."
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_FONDO"
                    .HeaderText = "Costeo Fondo Ahorro"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_VALES"
                    .HeaderText = "Costeo Vales Despensa"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_PREMIO_P"
                    .HeaderText = "Costeo Premio Puntualidad"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_PREMIO_A"
                    .HeaderText = "Costeo Premio Asistencia"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_2PSN"
                    .HeaderText = "Costeo 2PSN"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                ' The two average grids are not ReadOnly on the control itself, so this style
                ' setting is what keeps their cells from being edited.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle3_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Average summary tab: the same name and count columns as the average detail tab, then the two
    ''' totals and the nine COSTEO columns, 19 columns in all.
    ''' </summary>
    Private Sub SetTableStyle4_()
        Dim Col As New DataGridTextBoxColumn
        Try
            ' The first eight columns match the average detail style (names, counts and wages).
            ' After them come two totals and the COSTEO list, with none of the contribution
            ' branches.
            With tsCostoTotRes
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_COMPANIA"
                    .HeaderText = "Empresa"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_SUCURSAL"
                    .HeaderText = "Sucursal"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_DEPTO"
                    .HeaderText = "Departamento"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "NOMBRE_PUESTO"
                    .HeaderText = "Puesto"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 100
                End With
                .GridColumnStyles.Add(Col)
                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TRABAJADORES"
                    .HeaderText = "Num. Trabajadores"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "STAFFING"
                    .HeaderText = "Staffing"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "SUELDO_DIARIO"
                    .HeaderText = "Sueldo Diario"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "#,##0.00"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "SUELDO_INTEGRADO"
                    .HeaderText = "Sueldo Integrado"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "#,##0.00"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    ' The header reads Mensual PAT, but the bound column is TOTAL_RAMAS_MENSUAL,
                    ' while the summary tab binds TOTAL_MENSUAL_PATRONALES under the same header.
                    ' Likewise, TOTAL_BIMESTRAL below sits under Bimestral PAT. Renaming a
                    ' MappingName here also changes what the export reads.
                    .MappingName = "TOTAL_RAMAS_MENSUAL"
                    .HeaderText = "Mensual PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "TOTAL_BIMESTRAL"
                    .HeaderText = "Bimestral PAT"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_SUELDO"
                    .HeaderText = "Costeo Sueldo"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_AGUINALDO"
                    .HeaderText = "Costeo Aguinaldo"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_VACACIONES"
                    .HeaderText = "Costeo Vacaciones"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)


                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_PVACA"
                    .HeaderText = "Costeo Prima Vac."
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_FONDO"
                    .HeaderText = "Costeo Fondo Ahorro"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_VALES"
                    .HeaderText = "Costeo Vales Despensa"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_PREMIO_P"
                    .HeaderText = "Costeo Premio Puntualidad"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_PREMIO_A"
                    .HeaderText = "Costeo Premio Asistencia"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                With Col
                    .MappingName = "COSTEO_2PSN"
                    .HeaderText = "Costeo 2PSN"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .Format = "##,##0.0000"
                End With
                .GridColumnStyles.Add(Col)

                .ReadOnly = True
                .RowHeadersVisible = False

            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle4_ : " & ex.Message)
        End Try
    End Sub
#End Region

#Region " Botones del Form "
    'Boton CANCELAR
    Private Sub btnCancelar1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar1.Click, btnCancelar2.Click, btnCancelar3.Click, btnCancelar4.Click
        ' One handler serves the Cancel button on all four tabs. Disposing the form closes its
        ' window and releases its controls.
        Me.Dispose(True)
    End Sub
    ''' <summary>
    ''' Runs on every change to the box. Each keystroke, backspace or deletion reapplies the filter
    ''' to the table's view, recounts the label and re-evaluates the export button.
    ''' </summary>
    Private Sub txtClaveDet_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveDet.TextChanged
        Dim FiltroBusca_ As String
        ' Builds a prefix match: typing 12 gives CLAVE_TRABAJADOR LIKE '12*', which keeps 12, 120
        ' and 1234. Single quotes are doubled so the typed text cannot close the literal early. An
        ' empty or blank box clears the filter and shows all rows again. The box takes at most 10
        ' characters and upper-cases them.
        If dtCostosDET Is Nothing Then Exit Sub
        ' IIf is a function, so both branch values are computed before one is picked, and the LIKE
        ' string is built even for a blank box. The pattern uses the untrimmed text, which the
        ' KeyPress rule keeps free of spaces when it is typed.
        FiltroBusca_ = IIf(txtClaveDet.Text.Trim = "", "", "CLAVE_TRABAJADOR LIKE '" & txtClaveDet.Text.Replace("'", "''") & "*'")
        ' RowFilter narrows only the view that the grid shows; the table's rows stay as they are.
        dtCostosDET.DefaultView.RowFilter = FiltroBusca_
        ' With no key typed, the count is again one less than the visible rows, matching the label
        ' set in Calc_Costos. Once a filter is active, the full filtered count is shown. Example:
        ' 11 rows unfiltered show 10, and a filter matching 3 rows shows 3.
        Label4.Text = "Trabajadores: " & IIf(txtClaveDet.Text.Trim = "", CStr(dtCostosDET.DefaultView.Count - 1), CStr(dtCostosDET.DefaultView.Count))
        ' Enabled by the number of visible rows. The export itself writes from the table, not the
        ' view.
        btnExportar1.Enabled = IIf(dtCostosDET.DefaultView.Count > 0, True, False)
        If Not dtCostosDET Is Nothing Then
            ' Row 0 exists only when the filtered view is not empty, so the selection is skipped
            ' when nothing matches.
            If dtCostosDET.DefaultView.Count > 0 Then
                ' Select(0) highlights the first row of the filtered view, which may be any row of
                ' the underlying table.
                dgDatosDet.Select(0)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirrors the detail handler for the summary tab, using dtCostosRES, Label5, btnExportar2 and
    ''' dgDatosRes.
    ''' </summary>
    Private Sub txtClaveRes_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveRes.TextChanged
        Dim FiltroBusca_ As String
        ' Same prefix filter as the detail tab, applied to the summary table.
        If dtCostosRES Is Nothing Then Exit Sub
        ' A RowFilter that names a column the table lacks makes the DataView raise an exception.
        ' This filter therefore relies on the summary table having CLAVE_TRABAJADOR.
        FiltroBusca_ = IIf(txtClaveRes.Text.Trim = "", "", "CLAVE_TRABAJADOR LIKE '" & txtClaveRes.Text.Replace("'", "''") & "*'")
        dtCostosRES.DefaultView.RowFilter = FiltroBusca_
        ' Same counting rule as the detail label: one less than the rows when unfiltered, the full
        ' count when filtered.
        Label5.Text = "Trabajadores: " & IIf(txtClaveRes.Text.Trim = "", CStr(dtCostosRES.DefaultView.Count - 1), CStr(dtCostosRES.DefaultView.Count))
        ' Example: a prefix that matches no key leaves the view empty, so the label shows
        ' "Trabajadores: 0" and the second export button is disabled.
        btnExportar2.Enabled = IIf(dtCostosRES.DefaultView.Count > 0, True, False)
        If Not dtCostosRES Is Nothing Then
            If dtCostosRES.DefaultView.Count > 0 Then
                dgDatosRes.Select(0)
            End If
        End If

    End Sub
#End Region

#Region " Exportar a EXCEL "
    'Boton EXPORTAR
    Private Sub btnExportar1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportar1.Click
        ' Each tab's export button passes its own grid, so the sheet layout follows that grid's
        ' table style.
        ExportaDataGridToExcel(dgDatosDet)
    End Sub

    ''' <summary>
    ''' The summary style has 21 columns, so this sheet gets 21 header cells and 21 values per row.
    ''' </summary>
    Private Sub btnExportar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar2.Click
        ExportaDataGridToExcel(dgDatosRes)
    End Sub

    ''' <summary>
    ''' The average detail style has 48 columns, each written to its own sheet column.
    ''' </summary>
    Private Sub btnExportar3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar3.Click
        ExportaDataGridToExcel(dgDatosTot)
    End Sub
    ''' <summary>
    ''' The average summary style has 19 columns, each written to its own sheet column.
    ''' </summary>
    Private Sub btnExportar4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar4.Click
        ExportaDataGridToExcel(dgDatosTotRes)
    End Sub

    ''' <summary>
    ''' Writes the grid's styled columns to a new workbook: one header row from HeaderText, then one
    ''' row per table row in table order.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        ' Tracks the current sheet row: 1 for the headers, then one more per data row, so a table
        ' of n rows ends on row n + 1.
        Dim NumeroFila As Integer
        Dim NumeroColumna As Integer
        Dim Registro As DataRow
        Dim Campo As DataColumn
        Dim Excel As Object
        Dim j As Integer
        Dim TableStyle As DataGridTableStyle
        Dim ColumnStyle As DataGridColumnStyle
        ' Both arrays have 100 slots (indexes 0 to 99), so a table style may hold at most 100
        ' column styles. The largest here is the detail style with 49. A 101st would raise
        ' IndexOutOfRangeException, which the Catch reports.
        Dim nombre(99) As String
        ' Campos(k) holds the MappingName for the header stored in nombre(k). Keeping them at the
        ' same index is what ties each header to its data.
        Dim Campos(99) As String
        ' Counts the column styles read. Every loop below runs from 0 to nc - 1, so only the first
        ' nc slots of each array are used; with an empty style, nc stays 0 and the sheet gets no
        ' columns.
        Dim nc As Integer
        Try
            ' Tabs whose table was empty or missing have DataSource set to Nothing by Calc_Costos,
            ' and this is the path they take.
            If Datos.DataSource Is Nothing Then
                ' ExportaDataGridToExcel is Public, so any caller can pass any grid. This check
                ' stops an unbound one before Excel is started.
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            NumeroFila = 1
            NumeroColumna = 0
            nc = 0
            ' Only the first table style is read; each grid has exactly one, added in
            ' InitializeComponent. The order of headers and fields in the sheet is the order in
            ' which the SetTableStyle routines add their columns.
            If Not Datos.TableStyles(0) Is Nothing Then
                TableStyle = Datos.TableStyles(0)
                For Each ColumnStyle In TableStyle.GridColumnStyles
                    nombre(nc) = ColumnStyle.HeaderText
                    Campos(nc) = ColumnStyle.MappingName
                    nc = nc + 1
                Next
            End If
            ' Late binding through CreateObject and an Object variable means there is no
            ' compile-time reference to Excel. Every member used below is resolved at run time and
            ' fails only when it is called.
            Excel = CreateObject("Excel.Application")
            With Excel
                ' Set before Workbooks.Add so the new workbook is created with a single sheet,
                ' which Worksheets(1) then selects.
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                ' Cells on the Application object refers to the active sheet, which this Select
                ' makes the single new sheet.
                .Worksheets(1).Select()
                ' The box is modal, so nothing is written to the sheet until the user dismisses
                ' it.
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                For NumeroColumna = 0 To nc - 1
                    ' Excel cells are 1-based, so grid column 0 goes to sheet column 1. Headers
                    ' fill row 1, and data starts at row 2.
                    .Cells(NumeroFila, NumeroColumna + 1).Value = nombre(NumeroColumna)
                Next
                NumeroFila = NumeroFila + 1           'Aumentamos el contador de fila para empezar a escribir a continuación
                ' Rows come from the bound DataTable, not its DefaultView, so every row is written
                ' even while a key filter narrows the grid. With 120 rows and a filter showing 5,
                ' the sheet still gets 120 data rows.
                For Each Registro In CType(Datos.DataSource, DataTable).Rows
                    NumeroColumna = 1
                    j = 0
                    ' Values go in raw: the grid's Format strings are not applied, so Excel shows
                    ' numbers with its own cell formatting, for example 1234.5 rather than
                    ' 1,234.5000.
                    For NumeroColumna = 0 To nc - 1
                        ' Each value is looked up by the style's MappingName, so every column
                        ' style must name a column that exists in the table. A missing name makes
                        ' the DataRow indexer throw, and the Catch ends the export partway. Each
                        ' assignment is a separate COM call into Excel: 500 rows by the 49 detail
                        ' columns is 24,500 calls, which is why the user is asked to wait.
                        .Cells(NumeroFila, NumeroColumna + 1).Value = Registro(Campos(NumeroColumna))
                    Next
                    NumeroFila = NumeroFila + 1           'Aumentamos el contador de fila para empezar a escribir a continuación
                Next
                ' Excel is shown only after all cells are filled, so the user never sees a
                ' half-written sheet. If a cell write throws, the Catch runs and this line is
                ' skipped.
                Excel.Visible = True
            End With
        Catch ex As Exception
            ' Errors from CreateObject, from a missing field name or from any cell write all end
            ' here with one message. Cells already written stay in the workbook.
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            ' Excel is still Nothing when the method leaves early for a grid with no data, or when
            ' CreateObject fails, so the release is guarded. ReleaseComObject drops only this
            ' process's reference; it does not close the Excel instance.
            If Not Excel Is Nothing Then
                Marshal.ReleaseComObject(Excel)
            End If
        End Try
    End Sub
#End Region

#Region " Validaciones de Teclado "
    ''' <summary>
    ''' One handler serves both key boxes. Setting Handled swallows the key whenever SoloNumeros
    ''' returns 0.
    ''' </summary>
    Private Sub txtClaveDet_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtClaveRes.KeyPress, txtClaveDet.KeyPress
        Dim Caracter_ As Short
        ' Asc gives the character code, so '5' becomes 53 and '.' becomes 46, which are the codes
        ' SoloNumeros tests.
        Caracter_ = CShort(Asc(e.KeyChar))
        ' The check uses the box's text before this key is added.
        Caracter_ = SoloNumeros(Caracter_, CType(sender, System.Windows.Forms.TextBox).Text)
        ' Setting Handled to True keeps the TextBox from inserting the character, so a rejected
        ' key never reaches TextChanged.
        If Caracter_ = 0 Then
            e.Handled = True
        Else
            ' Any nonzero result lets the key through unchanged, because SoloNumeros returns the
            ' same code it was given.
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' Returns the key code to accept the key, or 0 to reject it. Accepted keys are backspace (8),
    ''' the digits 0 to 9, and a period (46) only while texto has none. Other control keys, such as
    ''' Ctrl+C (3) or Ctrl+V (22), are rejected as well.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        ' Backspace returns before any other test, so the user can always delete a character, even
        ' right after a second period was refused.
        If (Keyascii = 8) Then Return Keyascii
        ' Only the period needs the extra check on texto; every other code goes straight to the
        ' digit test.
        Select Case Keyascii
            Case Is = 46
                ' A second period falls through to the digit test below, where it is not found, so
                ' 0 is returned.
                If InStr(texto, ".") = 0 Then
                    ' Returning here accepts the first period, and the digit test below is never
                    ' reached for it.
                    Return Keyascii
                End If
        End Select
        ' Chr turns the code back into a character, and InStr looks for it in the digit list.
        ' Example: 55 ('7') is found at position 7 and kept, while 65 ('A') is not found, so 0 is
        ' returned.
        If (InStr("1234567890", Chr(Keyascii)) = 0) Then
            Return 0
        Else
            Return Keyascii
        End If
    End Function
#End Region

End Class
End Namespace
