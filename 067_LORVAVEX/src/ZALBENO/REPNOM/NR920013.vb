' Runs a projection through Calculo_Proyeccion and shows the results in five read-only grids, each
' with its own Excel export button. The caller sets the filter and year properties first. Load
' then builds five column layouts and calls Calc_Proyeccion, which runs the calculation and binds
' the tables returned by GetCalculoProyeccionDet, GetCalculoProyeccionStaff and
' GetCalculoProyeccionResGral. Two key-filter text boxes narrow the first two tables through their
' DefaultView, and their key presses are limited to digits, backspace and one dot. The export
' reads the same DefaultView and column styles, so the sheet matches the filtered grid.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient.SqlConnection
Imports CLS_CATALOGOS
Namespace ZALBENO.REPNOM
''' <summary>
''' The form holds the five result tables as fields so the filter handlers and the exporter can use
''' them after Load. It keeps no other state between events.
''' </summary>
Public Class NR920013
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These four strings are trimmed and passed to Calculo_Proyeccion. Each must be non-Nothing
    ''' before the form loads, because Calc_Proyeccion calls .Trim on it and Nothing would raise a
    ''' NullReferenceException.
    ''' </summary>
    Private _FiltroEmpresa As String
    Private _FiltroSucursal As String
    Private _FiltroTipoTrabajador As String
    Private _FiltroAgrupado As String

    ''' <summary>
    ''' These four Int32 values go unchanged to Calculo_Proyeccion. Any left unset reaches the
    ''' calculation as 0.
    ''' </summary>
    Private _EjercicioActual As Int32
    Private _EjercicioProyecta As Int32
    Private _EjercicioAcumulado As Int32
    Private _Acumulado As Int32

    ''' <summary>
    ''' Per-worker tables. DET feeds dgDatosDet and RES feeds dgDatosRes, and each is filtered
    ''' separately by its own text box.
    ''' </summary>
    Private dtProyeccionDET As DataTable
    Private dtProyeccionRES As DataTable
    ''' <summary>
    ''' Grouped tables and the general summary, bound to dgDatosTot, dgDatosTotRes and
    ''' dgDatosResGral. No filter box is wired to any of these three.
    ''' </summary>
    Private dtProyeccionTOT As DataTable
    Private dtProyeccionTOTRES As DataTable
    Private dtProyeccionRESGRAL As DataTable

    ''' <summary>
    ''' Plain pass-through properties. Only Calc_Proyeccion reads the backing fields, and only Load
    ''' calls it, so setting a value after the form has loaded changes nothing on screen.
    ''' </summary>
    Public Property EjercicioAcumulado() As Int32
        Get
            Return _EjercicioAcumulado
        End Get
        Set(ByVal value As Int32)
            _EjercicioAcumulado = value
        End Set
    End Property

    Public Property Acumulado() As Int32
        Get
            Return _Acumulado
        End Get
        Set(ByVal value As Int32)
            _Acumulado = value
        End Set
    End Property

    Public Property EjercicioActual() As Int32
        Get
            Return _EjercicioActual
        End Get
        Set(ByVal value As Int32)
            _EjercicioActual = value
        End Set
    End Property

    Public Property EjercicioProyecta() As Int32
        Get
            Return _EjercicioProyecta
        End Get
        Set(ByVal value As Int32)
            _EjercicioProyecta = value
        End Set
    End Property

    ''' <summary>
    ''' The filter properties take any string, including empty. Only Nothing breaks the .Trim calls
    ''' made on Load.
    ''' </summary>
    Public Property FiltroEmpresa() As String
        Get
            Return _FiltroEmpresa
        End Get
        Set(ByVal value As String)
            _FiltroEmpresa = value
        End Set
    End Property

    Public Property FiltroSucursal() As String
        Get
            Return _FiltroSucursal
        End Get
        Set(ByVal value As String)
            _FiltroSucursal = value
        End Set
    End Property

    Public Property FiltroTipoTrabajador() As String
        Get
            Return _FiltroTipoTrabajador
        End Get
        Set(ByVal value As String)
            _FiltroTipoTrabajador = value
        End Set
    End Property

    Public Property FiltroAgrupado() As String
        Get
            Return _FiltroAgrupado
        End Get
        Set(ByVal value As String)
            _FiltroAgrupado = value
        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent must run before Load, because Load uses the grids, buttons, labels and
    ''' the tsCosto/tsResumen table styles it creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private lContinua As Boolean = True

    ''' <summary>
    ''' Export buttons 1 to 4 start disabled. Calc_Proyeccion enables each one only when its table
    ''' comes back with rows.
    ''' </summary>
    Private Sub NR920013_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        btnExportar1.Enabled = False
        btnExportar2.Enabled = False
        btnExportar3.Enabled = False
        btnExportar4.Enabled = False
        ' The five column layouts are filled before Calc_Proyeccion binds any data, so the columns
        ' are already defined when rows first appear.
        Call SetTableStyle1_()
        Call SetTableStyle2_()
        Call SetTableStyle3_()
        Call SetTableStyle4_()
        Call SetTableStyle5_()
        ' The whole calculation runs synchronously inside Load, so the form is not shown until it
        ' finishes.
        Call Calc_Proyeccion()
    End Sub

    ''' <summary>
    ''' Runs the calculation once and then binds each of the five tables with the same pattern. A
    ''' non-empty table is bound, its first row is selected, its export button is enabled and the
    ''' count label is set. An empty or Nothing table gets an unbound grid, a count of 0 and a
    ''' disabled export button.
    ''' </summary>
    Private Sub Calc_Proyeccion()
        ' The calculation runs first and the Get functions are read afterwards. Keep this order
        ' when adding tables, because the tables are fetched only after Calculo_Proyeccion has
        ' returned.
        Call Calculo_Proyeccion(_FiltroEmpresa.Trim, _EjercicioActual, _EjercicioProyecta, _FiltroSucursal.Trim, _FiltroTipoTrabajador.Trim, _FiltroAgrupado.Trim, _EjercicioAcumulado, _Acumulado)

        ' DET and RES come from the same function, as do TOT and TOTRES below. Each pair differs
        ' only in the grid and column layout used to show it.
        dtProyeccionDET = GetCalculoProyeccionDet()
        dtProyeccionRES = GetCalculoProyeccionDet()
        dtProyeccionTOT = GetCalculoProyeccionStaff()
        dtProyeccionTOTRES = GetCalculoProyeccionStaff()
        ' The general summary comes from its own function, and the five-column tsResumenGral
        ' layout describes it.
        dtProyeccionRESGRAL = GetCalculoProyeccionResGral()

        ' The Nothing check comes before Rows.Count, so a missing table and an empty table take
        ' the same else branch.
        If Not dtProyeccionDET Is Nothing AndAlso dtProyeccionDET.Rows.Count > 0 Then
            ' AllowNew = False stops the DataGrid from showing the blank append row at the bottom
            ' of the bound view.
            dtProyeccionDET.DefaultView.AllowNew = False
            dgDatosDet.DataSource = dtProyeccionDET
            ' Select(0) highlights the first row. It only runs in this branch because a row is
            ' known to exist.
            dgDatosDet.Select(0)

            btnExportar1.Enabled = True
            ' For example, 1234 rows gives "Registros: 1,234". The filter handlers later rewrite
            ' this label as "Trabajadores: n".
            Label4.Text = "Registros: " & Format$(dtProyeccionDET.Rows.Count, "#,##0")
        Else
            Label4.Text = "Registros: 0"
            ' Clearing DataSource also makes ExportaDataGridToExcel stop at its "no data" warning
            ' if the button is ever clicked.
            dgDatosDet.DataSource = Nothing
            btnExportar1.Enabled = False
        End If

        If Not dtProyeccionRES Is Nothing AndAlso dtProyeccionRES.Rows.Count > 0 Then
            dtProyeccionRES.DefaultView.AllowNew = False
            dgDatosRes.DataSource = dtProyeccionRES
            dgDatosRes.Select(0)

            btnExportar2.Enabled = True
            Label5.Text = "Registros: " & Format$(dtProyeccionRES.Rows.Count, "#,##0")
        Else
            Label5.Text = "Registros: 0"
            dgDatosRes.DataSource = Nothing
            btnExportar2.Enabled = False
        End If

        If Not dtProyeccionTOT Is Nothing AndAlso dtProyeccionTOT.Rows.Count > 0 Then
            dtProyeccionTOT.DefaultView.AllowNew = False
            dgDatosTot.DataSource = dtProyeccionTOT
            dgDatosTot.Select(0)

            btnExportar3.Enabled = True
            Label6.Text = "Registros: " & Format$(dtProyeccionTOT.Rows.Count, "#,##0")
        Else
            Label6.Text = "Registros: 0"
            dgDatosTot.DataSource = Nothing
            btnExportar3.Enabled = False
        End If

        If Not dtProyeccionTOTRES Is Nothing AndAlso dtProyeccionTOTRES.Rows.Count > 0 Then
            dtProyeccionTOTRES.DefaultView.AllowNew = False
            dgDatosTotRes.DataSource = dtProyeccionTOTRES
            dgDatosTotRes.Select(0)

            btnExportar4.Enabled = True
            Label7.Text = "Registros: " & Format$(dtProyeccionTOTRES.Rows.Count, "#,##0")
        Else
            Label7.Text = "Registros: 0"
            dgDatosTotRes.DataSource = Nothing
            btnExportar4.Enabled = False
        End If

        ' The general summary has no count label. Only its grid binding and the btnExportar5 state
        ' follow the row count.
        If Not dtProyeccionRESGRAL Is Nothing AndAlso dtProyeccionRESGRAL.Rows.Count > 0 Then
            dtProyeccionRESGRAL.DefaultView.AllowNew = False
            dgDatosResGral.DataSource = dtProyeccionRESGRAL
            dgDatosResGral.Select(0)
            btnExportar5.Enabled = True
        Else
            dgDatosResGral.DataSource = Nothing
            btnExportar5.Enabled = False
        End If
    End Sub


    Private Sub dgDatosDet_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatosDet.CurrentCellChanged

    End Sub

    Private Sub dgDatosRes_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatosRes.CurrentCellChanged

    End Sub

#Region "Armando tablas para imprimir"
    ''' <summary>
    ''' Builds the widest layout: identity columns, salary figures, each contribution line and its
    ''' total, and the cost lines. The Add order sets the display order, and ExportaDataGridToExcel
    ''' uses the same order for the sheet columns. In every block the pattern is a new
    ''' DataGridTextBoxColumn, then settings, then Add.
    ''' </summary>
    Private Sub SetTableStyle1_()

        Dim col As DataGridTextBoxColumn = New DataGridTextBoxColumn
        Try
            ' Columns are added to an existing table style rather than a new one, so calling this
            ' method twice would append a second copy of every column.
            With tsCostoDet

                col = New DataGridTextBoxColumn
                ' MappingName must equal a column name in the bound table. The exporter looks up
                ' each value by this name, so a name missing from the table makes the export fail
                ' with an error message.
                col.MappingName = "EJERCICIO_ORIGEN"
                col.HeaderText = "Ejercicio Origen"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 60
                ' NullText "" shows a DBNull cell as blank. The numeric columns below do not set
                ' it, so theirs keep the DataGrid's default null text.
                col.NullText = ""
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "EJERCICIO_PROYECTADO"
                col.HeaderText = "Ejercicio Proyectado"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 60
                col.NullText = ""
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "CLAVE_TRABAJADOR"
                col.HeaderText = "Clave"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 60
                col.NullText = ""
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "NOMBRE"
                col.HeaderText = "Nombre"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                ' Names get the widest column, 250 pixels. Most other identity columns are 60 or
                ' 100.
                col.Width = 250
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "EMPRESA"
                col.HeaderText = "Empresa"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "SUCURSAL"
                col.HeaderText = "Sucursal"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "CENTRO_COSTO"
                col.HeaderText = "Centro Costo"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "DEPARTAMENTO"
                col.HeaderText = "Departamento"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "PUESTO"
                col.HeaderText = "Puesto"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "ESTATUS"
                col.HeaderText = "Estatus"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 70
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                ' ANTIGUEDAD and FACTOR are left-aligned with no Format, so they show exactly as
                ' the table returns them.
                col.MappingName = "ANTIGUEDAD"
                col.HeaderText = "Antiguedad"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 80
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "FACTOR"
                col.HeaderText = "Factor"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 60
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                ' Money-style columns are right-aligned with "#,##0.00". For example, 1234.5 shows
                ' as "1,234.50" and 0 shows as "0.00".
                col.MappingName = "SUELDO_DIARIO"
                col.HeaderText = "Sueldo Diario"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 80
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "SUELDO_INTEGRADO"
                col.HeaderText = "Sueldo Integrado"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "PORCENTAJE"
                col.HeaderText = "Porcentaje"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "IMPORTE"
                col.HeaderText = "Importe"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "INCREMENTO"
                col.HeaderText = "Incremento"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "NUEVO_SUELDO_DIARIO"
                col.HeaderText = "Nuevo Sueldo Diario"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "NUEVO_SUELDO_INTEGRADO"
                col.HeaderText = "Nuevo Sueldo Integrado"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "DIAS_PROYECCION"
                col.HeaderText = "Dias Proyeccion"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                ' "#,##0" shows whole numbers with grouping. For example, 365 shows as "365" and
                ' 1200.6 rounds to "1,201".
                col.Format = "#,##0"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "SUELDO_BASE_PROYECTADO"
                col.HeaderText = "Sueldo Base Proyectado"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "CUOTA_FIJA"
                col.HeaderText = "Cuota Fija"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_CUOTA_FIJA"
                col.HeaderText = "Total Cuota Fija"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                ' Each contribution is listed as a pair: a rate or per-day column followed by its
                ' TOTAL_ column. Keep the pairs together when reordering so the export stays
                ' readable.
                col.MappingName = "GASTOS_MEDICOS_PAT"
                col.HeaderText = "Gastos Medicos PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_GASTOS_MEDICOS"
                col.HeaderText = "Total Gastos Medicos"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "INVALIDEZ_VIDA_PAT"
                col.HeaderText = "Invalidez y Vida PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_INVALIDEZ_VIDA"
                col.HeaderText = "Total Invalidez y Vida"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "CESENTIA_VEJEZ_PAT"
                col.HeaderText = "Cesentia y Vejez PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_CESENTIA_VEJEZ"
                col.HeaderText = "Total Cesentia y Vejez"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "EXCEDENTE_3SMDF_PAT"
                col.HeaderText = "Excedente 3SMDF PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_EXCEDENTE_3SMDF"
                col.HeaderText = "Total Excedente 3SMDF"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "PRESTACIONES_DINERO_PAT"
                col.HeaderText = "Prestaciones Dinero PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_PRESTACIONES_DINERO"
                col.HeaderText = "Total Prestaciones Dinero"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "RETIRO"
                col.HeaderText = "Retiro"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_RETIRO"
                col.HeaderText = "Total Retiro"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "INFONAVIT"
                col.HeaderText = "Infonavit"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_INFONAVIT"
                col.HeaderText = "Total Infonavit"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "GUARDERIA"
                col.HeaderText = "Guarderia"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_GUARDERIA"
                col.HeaderText = "Total Guarderia"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "RIESGO_TRABAJO"
                col.HeaderText = "Riesgo Trabajo"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_RIESGO_TRABAJO"
                col.HeaderText = "Total Riesgo Trabajo"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                ' These three totals sit between the contribution pairs and the cost lines, both
                ' here and in the grouped layout of SetTableStyle3_.
                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_RAMAS_PAT"
                col.HeaderText = "Total Ramas PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_RAMAS_MENSUAL"
                col.HeaderText = "Total Ramas Mensual"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_BIMESTRAL_PAT"
                col.HeaderText = "Total Bimetral PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_SUELDO"
                col.HeaderText = "Costeo Sueldo"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_AGUINALDO"
                col.HeaderText = "Costeo Aguinaldo"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_VACACIONES"
                col.HeaderText = "Costeo Vacaciones"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_PRIMA_VAC"
                col.HeaderText = "Costeo Prima Vac."
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_FONDO_AHORRO"
                col.HeaderText = "Costeo Fondo Ahorro"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_VALES_DESPENSA"
                col.HeaderText = "Costeo Vales Despensa"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_PREMIO_PUNTUALIDAD"
                col.HeaderText = "Costeo Premio Puntualidad"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_PREMIO_ASISTENCIA"
                col.HeaderText = "Costeo Premio Asistencia"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_2PSN"
                col.HeaderText = "Costeo 2PSN"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                ' ReadOnly on the table style blocks editing in every column at once. Hiding row
                ' headers removes the selector column at the left edge.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With

        Catch ex As Exception
            ' An exception stops the remaining Adds, but columns already added stay in the style,
            ' so the grid shows a partial layout after this message.
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Per-worker summary layout. It keeps the identity columns through PUESTO and skips the
    ''' original salary and contribution detail. It goes straight to the new salaries, the monthly
    ''' and bimonthly totals, the cost lines, TOTAL_GRATIFICACION and COSTEO_TOTAL.
    ''' </summary>
    Private Sub SetTableStyle2_()

        Dim col As DataGridTextBoxColumn = New DataGridTextBoxColumn
        Try
            With tsCostoRes

                col = New DataGridTextBoxColumn
                col.MappingName = "EJERCICIO_ORIGEN"
                col.HeaderText = "Ejercicio Origen"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 60
                col.NullText = ""
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "EJERCICIO_PROYECTADO"
                col.HeaderText = "Ejercicio Proyectado"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 60
                col.NullText = ""
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "CLAVE_TRABAJADOR"
                col.HeaderText = "Clave"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 60
                col.NullText = ""
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "NOMBRE"
                col.HeaderText = "Nombre"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 250
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "EMPRESA"
                col.HeaderText = "Empresa"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "SUCURSAL"
                col.HeaderText = "Sucursal"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "CENTRO_COSTO"
                col.HeaderText = "Centro Costo"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "DEPARTAMENTO"
                col.HeaderText = "Departamento"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "PUESTO"
                col.HeaderText = "Puesto"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                ' The new salary columns follow PUESTO directly. Whatever fields the bound table
                ' holds but this style omits stay hidden in the grid and are left out of the
                ' export.
                col.MappingName = "NUEVO_SUELDO_DIARIO"
                col.HeaderText = "Nuevo Sueldo Diario"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "NUEVO_SUELDO_INTEGRADO"
                col.HeaderText = "Nuevo Sueldo Integrado"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_RAMAS_MENSUAL"
                col.HeaderText = "Total Ramas Mensual"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_BIMESTRAL_PAT"
                col.HeaderText = "Total Bimetral PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_SUELDO"
                col.HeaderText = "Costeo Sueldo"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_AGUINALDO"
                col.HeaderText = "Costeo Aguinaldo"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_VACACIONES"
                col.HeaderText = "Costeo Vacaciones"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_PRIMA_VAC"
                col.HeaderText = "Costeo Prima Vac."
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_FONDO_AHORRO"
                col.HeaderText = "Costeo Fondo Ahorro"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_VALES_DESPENSA"
                col.HeaderText = "Costeo Vales Despensa"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_PREMIO_PUNTUALIDAD"
                col.HeaderText = "Costeo Premio Puntualidad"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_PREMIO_ASISTENCIA"
                col.HeaderText = "Costeo Premio Asistencia"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_2PSN"
                col.HeaderText = "Costeo 2PSN"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                ' The header "Gratificacion" drops the TOTAL_ prefix. The export writes this
                ' HeaderText to the sheet, not the MappingName.
                col.MappingName = "TOTAL_GRATIFICACION"
                col.HeaderText = "Gratificacion"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                ' COSTEO_TOTAL closes the per-worker summary. The grouped summary in
                ' SetTableStyle4_ does not include it.
                col.MappingName = "COSTEO_TOTAL"
                col.HeaderText = "Costeo Total"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Grouped detail layout. It has no worker key or name and adds NUM_TRABAJADORES and STAFFING
    ''' after PUESTO, so each row is a group rather than a person. From SUELDO_DIARIO on, the money
    ''' columns follow the same order as SetTableStyle1_ and end with COSTEO_TOTAL.
    ''' </summary>
    Private Sub SetTableStyle3_()

        Dim col As DataGridTextBoxColumn = New DataGridTextBoxColumn
        Try
            With tsCostoTot

                col = New DataGridTextBoxColumn
                col.MappingName = "EJERCICIO_ORIGEN"
                col.HeaderText = "Ejercicio Origen"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 60
                col.NullText = ""
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "EJERCICIO_PROYECTADO"
                col.HeaderText = "Ejercicio Proyectado"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 60
                col.NullText = ""
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "EMPRESA"
                col.HeaderText = "Empresa"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "SUCURSAL"
                col.HeaderText = "Sucursal"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "CENTRO_COSTO"
                col.HeaderText = "Centro Costo"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "DEPARTAMENTO"
                col.HeaderText = "Departamento"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "PUESTO"
                col.HeaderText = "Puesto"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                ' NUM_TRABAJADORES and STAFFING are left-aligned text with NullText "", so no
                ' number format applies to them.
                col.MappingName = "NUM_TRABAJADORES"
                col.HeaderText = "Num Trabajadores"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 70
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "STAFFING"
                col.HeaderText = "Staffing"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 80
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "SUELDO_DIARIO"
                col.HeaderText = "Sueldo Diario"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 80
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "SUELDO_INTEGRADO"
                col.HeaderText = "Sueldo Integrado"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                ' Unlike SetTableStyle1_, this layout goes from the salaries straight to
                ' CUOTA_FIJA. It has no PORCENTAJE, IMPORTE, INCREMENTO, new-salary,
                ' DIAS_PROYECCION or base-projected columns.
                col = New DataGridTextBoxColumn
                col.MappingName = "CUOTA_FIJA"
                col.HeaderText = "Cuota Fija"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_CUOTA_FIJA"
                col.HeaderText = "Total Cuota Fija"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "GASTOS_MEDICOS_PAT"
                col.HeaderText = "Gastos Medicos PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_GASTOS_MEDICOS"
                col.HeaderText = "Total Gastos Medicos"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "INVALIDEZ_VIDA_PAT"
                col.HeaderText = "Invalidez y Vida PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_INVALIDEZ_VIDA"
                col.HeaderText = "Total Invalidez y Vida"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "CESENTIA_VEJEZ_PAT"
                col.HeaderText = "Cesentia y Vejez PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_CESENTIA_VEJEZ"
                col.HeaderText = "Total Cesentia y Vejez"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "EXCEDENTE_3SMDF_PAT"
                col.HeaderText = "Excedente 3SMDF PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_EXCEDENTE_3SMDF"
                col.HeaderText = "Total Excedente 3SMDF"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "PRESTACIONES_DINERO_PAT"
                col.HeaderText = "Prestaciones Dinero PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_PRESTACIONES_DINERO"
                col.HeaderText = "Total Prestaciones Dinero"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "RETIRO"
                col.HeaderText = "Retiro"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_RETIRO"
                col.HeaderText = "Total Retiro"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "INFONAVIT"
                col.HeaderText = "Infonavit"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_INFONAVIT"
                col.HeaderText = "Total Infonavit"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "GUARDERIA"
                col.HeaderText = "Guarderia"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_GUARDERIA"
                col.HeaderText = "Total Guarderia"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "RIESGO_TRABAJO"
                col.HeaderText = "Riesgo Trabajo"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_RIESGO_TRABAJO"
                col.HeaderText = "Total Riesgo Trabajo"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_RAMAS_PAT"
                col.HeaderText = "Total Ramas PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_RAMAS_MENSUAL"
                col.HeaderText = "Total Ramas Mensual"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_BIMESTRAL_PAT"
                col.HeaderText = "Total Bimetral PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_SUELDO"
                col.HeaderText = "Costeo Sueldo"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_AGUINALDO"
                col.HeaderText = "Costeo Aguinaldo"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_VACACIONES"
                col.HeaderText = "Costeo Vacaciones"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_PRIMA_VAC"
                col.HeaderText = "Costeo Prima Vac."
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_FONDO_AHORRO"
                col.HeaderText = "Costeo Fondo Ahorro"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_VALES_DESPENSA"
                col.HeaderText = "Costeo Vales Despensa"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_PREMIO_PUNTUALIDAD"
                col.HeaderText = "Costeo Premio Puntualidad"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_PREMIO_ASISTENCIA"
                col.HeaderText = "Costeo Premio Asistencia"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_2PSN"
                col.HeaderText = "Costeo 2PSN"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_TOTAL"
                col.HeaderText = "Costeo Total"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle3_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Grouped summary layout. It has the same group keys as SetTableStyle3_ and the two salaries,
    ''' then only the monthly and bimonthly totals, the cost lines and TOTAL_GRATIFICACION.
    ''' </summary>
    Private Sub SetTableStyle4_()

        Dim col As DataGridTextBoxColumn = New DataGridTextBoxColumn
        Try
            With tsCostoResumen

                col = New DataGridTextBoxColumn
                col.MappingName = "EJERCICIO_ORIGEN"
                col.HeaderText = "Ejercicio Origen"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 60
                col.NullText = ""
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "EJERCICIO_PROYECTADO"
                col.HeaderText = "Ejercicio Proyectado"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 60
                col.NullText = ""
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "EMPRESA"
                col.HeaderText = "Empresa"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "SUCURSAL"
                col.HeaderText = "Sucursal"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "CENTRO_COSTO"
                col.HeaderText = "Centro Costo"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "DEPARTAMENTO"
                col.HeaderText = "Departamento"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "PUESTO"
                col.HeaderText = "Puesto"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "NUM_TRABAJADORES"
                col.HeaderText = "Num Trabajadores"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 70
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "STAFFING"
                col.HeaderText = "Staffing"
                col.Alignment = HorizontalAlignment.Left
                col.NullText = ""
                col.Width = 80
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "SUELDO_DIARIO"
                col.HeaderText = "Sueldo Diario"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 80
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "SUELDO_INTEGRADO"
                col.HeaderText = "Sueldo Integrado"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_RAMAS_MENSUAL"
                col.HeaderText = "Total Ramas Mensual"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_BIMESTRAL_PAT"
                col.HeaderText = "Total Bimetral PAT"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_SUELDO"
                col.HeaderText = "Costeo Sueldo"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_AGUINALDO"
                col.HeaderText = "Costeo Aguinaldo"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_VACACIONES"
                col.HeaderText = "Costeo Vacaciones"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_PRIMA_VAC"
                col.HeaderText = "Costeo Prima Vac."
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_FONDO_AHORRO"
                col.HeaderText = "Costeo Fondo Ahorro"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_VALES_DESPENSA"
                col.HeaderText = "Costeo Vales Despensa"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_PREMIO_PUNTUALIDAD"
                col.HeaderText = "Costeo Premio Puntualidad"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_PREMIO_ASISTENCIA"
                col.HeaderText = "Costeo Premio Asistencia"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)


                col = New DataGridTextBoxColumn
                col.MappingName = "COSTEO_2PSN"
                col.HeaderText = "Costeo 2PSN"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                ' This layout ends at the gratification column and has no COSTEO_TOTAL. Add one
                ' here if that total should appear for groups as well.
                col = New DataGridTextBoxColumn
                col.MappingName = "TOTAL_GRATIFICACION"
                col.HeaderText = "Gratificacion"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle4_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' General summary layout: a description followed by three amounts, which the headers label as
    ''' accumulated, projection and difference. The values come from the table as they are, and no
    ''' arithmetic is done here.
    ''' </summary>
    Private Sub SetTableStyle5_()

        Dim col As DataGridTextBoxColumn = New DataGridTextBoxColumn
        Try
            With tsResumenGral

                col = New DataGridTextBoxColumn
                col.MappingName = "DESCRIPCION"
                col.HeaderText = "Descripcion"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 220
                col.NullText = ""
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                ' All three amount columns share the "#,##0.00" format. For example, -1500 shows
                ' as "-1,500.00".
                col.MappingName = "IMPORTE_ACUM"
                col.HeaderText = "Acumulado"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "IMPORTE_PROY"
                col.HeaderText = "Proyeccion"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                col = New DataGridTextBoxColumn
                col.MappingName = "DIFERENCIA"
                col.HeaderText = "Diferencia"
                col.Alignment = HorizontalAlignment.Right
                col.Width = 90
                col.Format = "#,##0.00"
                .GridColumnStyles.Add(col)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle5_ : " & ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' One handler serves all four cancel buttons. Dispose(True) releases the form and its
    ''' controls, so nothing on it may be used after this.
    ''' </summary>
    Private Sub btnCancelar1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar1.Click, btnCancelar2.Click, btnCancelar3.Click, btnCancelar4.Click
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Narrows the detail grid to keys that start with the typed text. Clearing the box, or typing
    ''' only spaces, removes the filter.
    ''' </summary>
    Private Sub txtClaveDet_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveDet.TextChanged
        ' Single quotes are doubled so they stay inside the filter literal, and the trailing *
        ' makes LIKE a prefix match. For example, typing 12 gives CLAVE_TRABAJADOR LIKE '12*',
        ' which keeps 120 and 1299 but not 312.
        Dim lFiltro As String = IIf(txtClaveDet.Text.Trim = "", "", "CLAVE_TRABAJADOR LIKE '" & txtClaveDet.Text.Replace("'", "''") & "*'")
        ' The filter is set on the table's DefaultView, which the grid displays and the exporter
        ' walks. A filtered export therefore contains only the matching rows.
        dtProyeccionDET.DefaultView.RowFilter = lFiltro
        ' After filtering, the label reads "Trabajadores: n" with no thousands grouping, while
        ' Calc_Proyeccion writes "Registros: n,nnn".
        Label4.Text = "Trabajadores: " & CStr(dtProyeccionDET.DefaultView.Count)
        ' Export turns off when the filter leaves no rows. Note that btnExportar1 is still enabled
        ' or disabled here even though only the row count changed.
        btnExportar1.Enabled = IIf(dtProyeccionDET.DefaultView.Count > 0, True, False)

        ' Row 0 is selected only when the filtered view still has rows, so an empty match leaves
        ' the grid without a selection.
        If Not dtProyeccionDET Is Nothing AndAlso dtProyeccionDET.DefaultView.Count > 0 Then
            dgDatosDet.Select(0)
        End If
    End Sub

    ''' <summary>
    ''' Same prefix filter as txtClaveDet_TextChanged, applied to the per-worker summary table and
    ''' its own label and button.
    ''' </summary>
    Private Sub txtClaveRes_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveRes.TextChanged
        Dim lFiltro As String = IIf(txtClaveRes.Text.Trim = "", "", "CLAVE_TRABAJADOR LIKE '" & txtClaveRes.Text.Replace("'", "''") & "*'")
        dtProyeccionRES.DefaultView.RowFilter = lFiltro
        Label5.Text = "Trabajadores: " & CStr(dtProyeccionRES.DefaultView.Count)
        btnExportar2.Enabled = IIf(dtProyeccionRES.DefaultView.Count > 0, True, False)

        If Not dtProyeccionRES Is Nothing AndAlso dtProyeccionRES.DefaultView.Count > 0 Then
            dgDatosRes.Select(0)
        End If

    End Sub


    ''' <summary>
    ''' Each export button passes its own grid. The exporter reads that grid's first table style and
    ''' its DataTable.
    ''' </summary>
    Private Sub btnExportar1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar1.Click
        ExportaDataGridToExcel(dgDatosDet)
    End Sub

    Private Sub btnExportar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar2.Click
        ExportaDataGridToExcel(dgDatosRes)
    End Sub

    Private Sub btnExportar3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar3.Click
        ExportaDataGridToExcel(dgDatosTot)
    End Sub

    Private Sub btnExportar4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar4.Click
        ExportaDataGridToExcel(dgDatosTotRes)
    End Sub

    Private Sub btnExportar5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar5.Click
        ExportaDataGridToExcel(dgDatosResGral)
    End Sub

    ''' <summary>
    ''' Writes a grid to a new Excel workbook through late-bound COM. Row 1 gets each column style's
    ''' HeaderText, and each later row gets the values of one DefaultView row, taken by MappingName
    ''' in style order. Excel is left visible for the user on success and quit on failure. The
    ''' Finally block runs in both cases.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        ' recibe como parámetro el nombre del datagrid
        Dim Fila As Integer
        Dim Renglon As DataRow
        Dim Columna As DataColumn
        Dim MiExcel As Object = Nothing
        Try
            Try
                ' An unbound grid, as set by Calc_Proyeccion for empty results, stops here with a
                ' warning and never starts Excel.
                If Datos.DataSource Is Nothing Then
                    MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                ' Both arrays hold at most 100 column styles (indices 0 to 99). A style with more
                ' columns would raise an index error, which the Catch reports. AColumnas holds
                ' header texts and AEncabezados holds mapping names.
                Dim AColumnas(99) As String
                Dim AEncabezados(99) As String
                Fila = 1
                Dim Columnas As Integer = 0
                Dim AEstilos As DataGridTableStyle
                Dim AColumnsEstilos As DataGridColumnStyle
                Dim idx As Integer = 0
                ' Only the first table style is read. If it is Nothing, idx stays 0 and the sheet
                ' gets neither headers nor cell values.
                If Not Datos.TableStyles(0) Is Nothing Then
                    'Pasa Encabezados y columnas a arreglos
                    AEstilos = Datos.TableStyles(0)
                    For Each AColumnsEstilos In AEstilos.GridColumnStyles
                        ' idx ends as the number of column styles. Both write loops below run from
                        ' 0 to idx - 1.
                        AColumnas(idx) = AColumnsEstilos.HeaderText
                        AEncabezados(idx) = AColumnsEstilos.MappingName
                        idx = idx + 1
                    Next
                End If
                ' Exporta a Excel lo seleccionado
                'Se crea el libro de Excel
                MiExcel = CreateObject("Excel.Application")
                ' If Excel cannot be created, the exception goes to the Catch with MiExcel still
                ' Nothing, so nothing is quit or released.
                With MiExcel
                    ' SheetsInNewWorkbook is set before Workbooks.Add, so the new workbook starts
                    ' with one sheet, and Worksheets(1) refers to it.
                    .SheetsInNewWorkbook = 1
                    .Workbooks.Add()
                    .Worksheets(1).Select()

                    ' This message box blocks until dismissed, so the filling below starts only
                    ' after the user clicks OK.
                    MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    'Encabezados
                    For Columnas = 0 To idx - 1
                        ' Excel cells are 1-based, so array index 0 goes to column A. For example,
                        ' the third style column goes to column C in row 1.
                        .Cells(Fila, Columnas + 1).Value = AColumnas(Columnas)
                    Next

                    'Datos del Cursor
                    Fila = Fila + 1
                    ' DataSource is cast to DataTable, which is what Calc_Proyeccion binds.
                    ' DefaultView applies the current RowFilter, so the sheet rows match what the
                    ' grid shows.
                    For Each RenglonVista As DataRowView In CType(Datos.DataSource, DataTable).DefaultView
                        Renglon = RenglonVista.Row
                        Columnas = 1
                        Dim Indice As Integer = 0
                        For Columnas = 0 To idx - 1
                            ' Each cell is a separate COM call, so the cost grows with rows times
                            ' columns. For example, 500 rows by 50 columns means 25,000 calls,
                            ' which is why the earlier message asks the user to wait.
                            .Cells(Fila, Columnas + 1).Value = Renglon(AEncabezados(Columnas))
                        Next
                        Fila = Fila + 1
                    Next

                    'Que sea visible
                    MiExcel.Visible = True
                End With

            Catch ex As Exception
                ' On failure Excel is quit with DisplayAlerts off so it does not stop on a save
                ' prompt. The inner Try ignores errors from an instance that is already gone.
                If Not MiExcel Is Nothing Then
                    Try
                        MiExcel.DisplayAlerts = False
                        MiExcel.Quit()
                    Catch
                    End Try
                End If
                ' The message carries only ex.Message, prefixed with the method name. No partial
                ' workbook is left open after a failure.
                MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            End Try
        Finally
            If Not MiExcel Is Nothing Then
                ' Releases only this process's reference to the Excel object. After a successful
                ' export Excel stays open with the workbook visible for the user.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(MiExcel)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both key-filter boxes. The sender's current text is passed so SoloNumeros
    ''' can check for a dot already typed.
    ''' </summary>
    Private Sub txtClaveDet_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtClaveDet.KeyPress, txtClaveRes.KeyPress
        Dim keyAscii As Short = Asc(e.KeyChar)
        ' A result of 0 means the key is rejected. Setting e.Handled to True keeps the character
        ' out of the box.
        keyAscii = SoloNumeros(keyAscii, CType(sender, TextBox).Text)
        If keyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the key code to accept a key, or 0 to reject it. Backspace (8) and digits are
    ''' accepted. A dot (46) is accepted only while texto has no dot yet, and every other key
    ''' returns 0. It checks keystrokes only, so text pasted into the box is not filtered here.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        ' Backspace is let through before any other check so the user can always delete
        ' characters.
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
        Else
            ' InStr returns 0 when the character is not among the ten digits, and that rejection
            ' stands unless the dot case below overrides it.
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                SoloNumeros = 0
            Else
                SoloNumeros = Keyascii
            End If
            ' The dot case runs after the digit check and can turn a rejection into an acceptance.
            ' For example, a dot typed into "12" is accepted, while a second dot typed into "1.2"
            ' returns 0.
            Select Case Keyascii
                Case 46     'Punto
                    If InStr(texto, ".") = 0 Then
                        SoloNumeros = Keyascii
                    End If
            End Select
        End If
    End Function

End Class
End Namespace
