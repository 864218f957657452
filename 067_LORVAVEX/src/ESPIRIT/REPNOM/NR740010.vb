' Windows Forms screen that lets the user pick a group, company, payroll type and period, loads
' three result tables for that choice into three grids, and can write all three into a new Excel
' workbook. Load sets up the grid columns, fills the group combo and runs the cascade
' FiltraPorGrupo, FiltraPorEmpresa, FiltraPeriodos. Each step stores its selected key in a Filtro
' field that the next step and btnGenerar read. The lContinua flag keeps the combo change handlers
' idle until that first cascade has finished. Export runs as a fixed chain: dgDatos3 rows, then
' dgDatos with a header row, then dgDatos2, all writing into one Excel object and moving down the
' shared row counter i.
Option Strict Off
Option Explicit On

Imports LORVAVEX.PROCNASA.General
Imports LORVAVEX.PROCNASA.DataAccess

Imports System.Drawing
Imports LORVAVEX.ESPIRIT
Imports System.Data

Namespace ESPIRIT.REPNOM
Public Class NR740010
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' dtTIPONOMINA, dtGRUPOS and dtPERIODOS stay bound to the combos; dtDATOS, dtDATOS2 and
    ''' dtDATOS3 hold the last btnGenerar result for dgDatos, dgDatos2 and dgDatos3.
    ''' </summary>
    Dim dt, dtTIPONOMINA, dtGRUPOS, dtPERIODOS, dtDATOS, dtDATOS2, dtDATOS3 As DataTable
    Dim da As DataHelper
    Dim dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Gate for the three SelectedIndexChanged handlers. It is False during Load, so the index
    ''' changes raised while binding the combos are ignored. Once FiltraPorGrupo has run, it is True
    ''' in both of its branches.
    ''' </summary>
    Dim lContinua As Boolean = False
    ''' <summary>
    ''' Current keys of the selected group, company, payroll type and period, trimmed at each use.
    ''' Each Filtra method reads the keys set by the steps before it, so they must run in group,
    ''' company, type order.
    ''' </summary>
    Dim FiltroEmpresa, FiltroGrupo, FiltroTipoNom, FiltroCvePeriodo As String
    ''' <summary>
    ''' Untyped, so it holds the late-bound Excel application created by CreateObject; the Option
    ''' Strict Off setting is what allows the untyped Cells/font calls on it. All three export
    ''' methods write through this one field.
    ''' </summary>
    Dim Excel
    ''' <summary>
    ''' Excel row cursor shared by the three export methods; each one advances it, so the next block
    ''' starts below the previous one.
    ''' </summary>
    Dim i As Integer
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub NR740010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Starts with no results bound and both Aceptar and Exportar disabled.
        Limpia()

        ' Each SetTableStyle method reads TableStyles(0) of its grid, so each grid must already
        ' hold a table style; otherwise the error is caught and shown as a message box.
        SetTableStyle_()
        SetTableStyle2_()
        SetTableStyle3_()

        dtGRUPOS = CLS_CATALOGOS.GetCatalogoGrupo("")
        ' With no groups returned, nothing else is bound and lContinua stays False, so no combo
        ' handler ever runs.
        If Not dtGRUPOS Is Nothing Then
            If dtGRUPOS.Rows.Count > 0 Then
                cmbGrupo.Enabled = True
                cmbGrupo.DataSource = dtGRUPOS
                cmbGrupo.DisplayMember = "DESCRIPCION"
                cmbGrupo.ValueMember = "CLAVE"
                ' This raises cmbGrupo_SelectedIndexChanged, but lContinua is still False here, so
                ' the cascade is started by the explicit call below instead.
                cmbGrupo.SelectedIndex = 0
                FiltraPorGrupo()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets only the result side: the three grids, the record label and the Aceptar/Exportar
    ''' buttons. Combos, Filtro fields and btnGenerar are left as they are. Disabling Exportar here
    ''' means an export can only start after a successful btnGenerar.
    ''' </summary>
    Private Sub Limpia()

        btnAceptar.Enabled = False
        btnExportar.Enabled = False

        dgDatos.DataSource = Nothing
        dgDatos2.DataSource = Nothing
        dgDatos3.DataSource = Nothing


        Label7.Text = "Registros : 0"

    End Sub

    Private Sub FiltraPorGrupo()
        FiltroGrupo = CStr(cmbGrupo.SelectedValue)
        ' Companies are filtered by the logged-in user's login and the chosen group. The group key
        ' is read straight from the combo's SelectedValue.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasByGrupoPfl(gUSUARIO.Login.Trim(), FiltroGrupo.Trim, "*")
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            cmbNomina.Enabled = True
            btnGenerar.Enabled = True
            ' The company cascade runs before lContinua is set, so on the first pass the company
            ' combo's own index change does not trigger it a second time.
            FiltraPorEmpresa()
            lContinua = True
        Else
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            btnAceptar.Enabled = False
            btnGenerar.Enabled = False
            lContinua = True
        End If
    End Sub
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)
        ' Needs FiltroGrupo, so it is only valid after FiltraPorGrupo has stored it.
        dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaByGrupoPfl(gUSUARIO.Login, FiltroEmpresa.Trim, FiltroGrupo.Trim)
        cmbNomina.DataSource = dtTIPONOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' After selecting the first payroll type, the periods are reloaded for it.
        cmbNomina.SelectedIndex = 0
        FiltraPeriodos()
    End Sub

    ''' <summary>
    ''' Loads periods for the current type, company and group keys. The period combo shows and
    ''' returns CLAVE_PERIODO and has no change handler; its value is read only when Generar is
    ''' pressed.
    ''' </summary>
    Private Sub FiltraPeriodos()
        FiltroTipoNom = CStr(cmbNomina.SelectedValue)
        dtPERIODOS = CLS_CATALOGOS.GetPeriodosByTipoNominaEmpresaByGrupo(FiltroTipoNom.Trim, FiltroEmpresa.Trim, FiltroGrupo.Trim)
        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.ValueMember = "CLAVE_PERIODO"
        cmbPeriodos.SelectedIndex = 0
    End Sub


    Private Sub NR740010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control, the same as Tab.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    ''' <summary>
    ''' Discards the shown results and disables Aceptar and Exportar again until the next Generar.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Limpia()

    End Sub


    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    Private Sub cmbGrupo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbGrupo.SelectedIndexChanged
        If lContinua Then
            FiltraPorGrupo()
        End If
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then
            FiltraPeriodos()
        End If
    End Sub

    Private Sub btnGenerar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerar.Click
        FiltroCvePeriodo = CStr(cmbPeriodos.SelectedValue)
        ' All four keys are the same for the three calls; only the last argument differs. "D"
        ' feeds dgDatos, "R" feeds dgDatos2 and "E" feeds dgDatos3. All three queries run before
        ' any result is checked.
        dtDATOS = CLS_PERIODO.GetCaratulaNominaDetalle(FiltroGrupo.Trim(), FiltroEmpresa.Trim(), FiltroTipoNom.Trim(), FiltroCvePeriodo.Trim(), "D")
        dtDATOS2 = CLS_PERIODO.GetCaratulaNominaDetalle(FiltroGrupo.Trim(), FiltroEmpresa.Trim(), FiltroTipoNom.Trim(), FiltroCvePeriodo.Trim(), "R")
        dtDATOS3 = CLS_PERIODO.GetCaratulaNominaDetalle(FiltroGrupo.Trim(), FiltroEmpresa.Trim(), FiltroTipoNom.Trim(), FiltroCvePeriodo.Trim(), "E")

        If Not dtDATOS Is Nothing AndAlso dtDATOS.Rows.Count > 0 Then
            dgDatos.DataSource = dtDATOS
            btnAceptar.Enabled = True
            btnExportar.Enabled = True
            ' The shown count is one less than the rows returned and is formatted with thousands
            ' separators; for example, 1,235 rows display as "Registros : 1,234".
            Label7.Text = "Registros : " & Format(dtDATOS.Rows.Count - 1, "#,##0")

            If Not dtDATOS2 Is Nothing AndAlso dtDATOS2.Rows.Count > 0 Then
                dgDatos2.DataSource = dtDATOS2
            Else
                ' Limpia also unbinds dgDatos and disables Exportar and Aceptar. So if either the
                ' "R" or "E" table comes back empty, no result stays on screen, even though the
                ' success message below still appears.
                Limpia()
            End If

            If Not dtDATOS3 Is Nothing AndAlso dtDATOS3.Rows.Count > 0 Then
                dgDatos3.DataSource = dtDATOS3
            Else
                Limpia()
            End If

            MessageBox.Show("Consulta Satisfactoria", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' An empty or missing "D" table clears everything whatever the other two returned.
            MessageBox.Show("No hay Informacion a Mostrar", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Limpia()
        End If
    End Sub

    ''' <summary>
    ''' Appends 26 text columns to the first table style of dgDatos. Their order is the column order
    ''' the Excel export uses, and ExportaDataGridToExcelParte2 picks cells by position. Inserting
    ''' or moving a column here shifts which Excel column gets bolded or number-formatted.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            dgDatos.AllowNavigation = True

            Dim tsMaster_ As DataGridTableStyle 'Este es el master
            Dim column As DataGridTextBoxColumn

            ' The columns are added to the existing style, not a new one, so running this twice
            ' would append them again.
            tsMaster_ = dgDatos.TableStyles(0)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "CLAVE_TRABAJADOR"
                .HeaderText = "CLAVE"
                .Alignment = HorizontalAlignment.Left
                ' Unlike the other columns, no NullText is set here, so a DBNull key shows the
                ' grid's default null text instead of a blank.
                .Width = 60
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "NOMBRE_TRABAJADOR"
                .HeaderText = "NOMBRE DEL TRABAJADOR"
                .Alignment = HorizontalAlignment.Left
                .Width = 300
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            'CURP, RFC, PUESTO, NSS, REGISTRO,
            'DIAS_LABORADOS, SALARIO_DIARIO,
            'SALARIO_BASE_COTIZACION
            column = New DataGridTextBoxColumn
            With column
                .MappingName = "CURP"
                .HeaderText = "CURP"
                .Alignment = HorizontalAlignment.Left
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "RFC"
                .HeaderText = "RFC"
                .Alignment = HorizontalAlignment.Left
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "PUESTO_DESCRIPCION"
                .HeaderText = "PUESTO"
                .Alignment = HorizontalAlignment.Left
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "NSS"
                .HeaderText = "NSS"
                .Alignment = HorizontalAlignment.Left
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "REGISTRO"
                .HeaderText = "REGISTRO"
                .Alignment = HorizontalAlignment.Right
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "DIAS_LABORADOS"
                .HeaderText = "DIAS LABORADOS"
                .Alignment = HorizontalAlignment.Right
                ' Days show two decimals without grouping; for example, 15 shows as "15.00".
                .Format = "##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "SALARIO_DIARIO"
                .HeaderText = "SALARIO DIARIO"
                .Alignment = HorizontalAlignment.Right
                ' Money columns use grouping and two decimals; for example, 1234.5 shows as
                ' "1,234.50".
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "SALARIO_BASE_COTIZACION"
                .HeaderText = "SALARIO COTIZACION"
                .Alignment = HorizontalAlignment.Right
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)


            'TOTAL_PERCEPCIONES, INFONAVIT, DESCUENTOS_CASA_BLANCA, 
            'CREDITO_FONACOT, DESCUENTOS_GTOS_MEDICOS, PORC_5, 
            'CAJA_AHORRO, PENSION_ALIMENTICIA, TOTAL_RETENCIONES, 
            'TOTAL_PAGAR, TOTAL_PAGAR_IRRV, MARKETING, BANCO, 
            'CUENTA, CLABE

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "TOTAL_PERCEPCIONES"
                .HeaderText = "TOTAL PERCEPCIONES"
                .Alignment = HorizontalAlignment.Right
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "INFONAVIT"
                .HeaderText = "INFONAVIT"
                .Alignment = HorizontalAlignment.Right
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            ' This is position 12 of the style (Excel column 13), the one column Parte2 bolds on
            ' ordinary rows.
            column = New DataGridTextBoxColumn
            With column
                .MappingName = "DESCUENTOS_CASA_BLANCA"
                .HeaderText = "DESCUENTOS CASA BLANCA"
                .Alignment = HorizontalAlignment.Right
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "CREDITO_FONACOT"
                .HeaderText = "CREDITO FONACOT"
                .Alignment = HorizontalAlignment.Right
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)


            column = New DataGridTextBoxColumn
            With column
                .MappingName = "DESCUENTOS_GTOS_MEDICOS"
                .HeaderText = "DESCUENTOS GTOS MEDICOS"
                .Alignment = HorizontalAlignment.Right
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "PORC_5"
                .HeaderText = "$0.05"
                .Alignment = HorizontalAlignment.Right
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "CAJA_AHORRO"
                .HeaderText = "CAJA AHORRO"
                .Alignment = HorizontalAlignment.Right
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "PENSION_ALIMENTICIA"
                .HeaderText = "PENSION ALIMENTICIA"
                .Alignment = HorizontalAlignment.Right
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "TOTAL_RETENCIONES"
                .HeaderText = "TOTAL RETENCIONES"
                .Alignment = HorizontalAlignment.Right
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "TOTAL_PAGAR"
                .HeaderText = "TOTAL PAGAR"
                .Alignment = HorizontalAlignment.Right
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "TOTAL_PAGAR_IRRV"
                .HeaderText = "TOTAL PAGAR IRRV"
                .Alignment = HorizontalAlignment.Right
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "TOTAL_PAGAR_RT"
                .HeaderText = "TOTAL PAGAR RT"
                .Alignment = HorizontalAlignment.Right
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "MARKETING"
                .HeaderText = "MARKETING"
                .Alignment = HorizontalAlignment.Right
                .Format = "#,###,##0.00"
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "BANCO"
                .HeaderText = "BANCO"
                .Alignment = HorizontalAlignment.Left
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "CUENTA"
                .HeaderText = "CUENTA"
                .Alignment = HorizontalAlignment.Left
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "CLABE"
                .HeaderText = "CLABE"
                .Alignment = HorizontalAlignment.Left
                .Width = 80
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            ' Set after all columns are added, so the whole grid is view-only.
            tsMaster_.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Two columns, DESCRIPCION then IMPORTE. Parte3 writes position 0 as is and formats position 1
    ''' as a number, so this order must stay.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Try
            dgDatos2.AllowNavigation = True

            Dim tsMaster_ As DataGridTableStyle 'Este es el master
            Dim column As DataGridTextBoxColumn

            tsMaster_ = dgDatos2.TableStyles(0)
            column = New DataGridTextBoxColumn
            With column
                .MappingName = "DESCRIPCION"
                .HeaderText = "DESCRIPCION"
                .Alignment = HorizontalAlignment.Left
                .Width = 100
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            With column
                .MappingName = "IMPORTE"
                .HeaderText = "IMPORTE"
                .Alignment = HorizontalAlignment.Right
                .Width = 80
                .Format = "#,###,##0.00"
                .NullText = ""
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            tsMaster_.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' A single TITULO column. Its rows are written in bold at the top of the Excel sheet by
    ''' ExportaDataGridToExcel.
    ''' </summary>
    Private Sub SetTableStyle3_()
        Try
            dgDatos3.AllowNavigation = True

            Dim tsMaster_ As DataGridTableStyle 'Este es el master
            Dim column As DataGridTextBoxColumn

            tsMaster_ = dgDatos3.TableStyles(0)
            column = New DataGridTextBoxColumn
            With column
                .MappingName = "TITULO"
                .HeaderText = "TITULO"
                .Alignment = HorizontalAlignment.Left
                .Width = 300
            End With
            'Esto agrega la columna al Grid
            tsMaster_.GridColumnStyles.Add(column)

            tsMaster_.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle3_ : " & ex.Message)
        End Try
    End Sub
    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' The export always starts from dgDatos3; the chain then adds dgDatos and dgDatos2, so one
        ' click writes all three grids. Exportar is only enabled when all three are bound.
        ExportaDataGridToExcel(dgDatos3)
    End Sub
    ''' <summary>
    ''' First link of the export chain. It starts Excel, writes the rows of the given grid without a
    ''' header row, then calls Parte2, and only then makes Excel visible.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim Fila As DataRow, Colum As DataColumn, c, n As Integer
        Dim Estilo As DataGridTableStyle, Columns As DataGridColumnStyle
        ' The name arrays have 201 slots (0 to 200); a style with more columns than that raises an
        ' error, which is caught below.
        Dim Titulos(200), Nombres(200), lo_Col As String
        Dim nTotales As Integer
        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' Starting from 1 and adding 1 before the first row puts the first value on row 2,
            ' leaving row 1 empty.
            i = 1
            c = 0
            nTotales = 0

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            If Not Datos.TableStyles.Item(0) Is Nothing Then
                Estilo = Datos.TableStyles.Item(0)


                ' Only columns present in the table style are exported, in style order; DataTable
                ' columns without a style are skipped.
                For Each Columns In Estilo.GridColumnStyles

                    Titulos(nTotales) = Columns.HeaderText 'EL TITULO DE LA COLUMNA
                    Nombres(nTotales) = Columns.MappingName 'EL NOMBRE DE LA VARIABLE
                    nTotales += 1

                Next

            End If

            ' Creates a new Excel instance on every export; it stays hidden while the cells are
            ' filled.
            Excel = CreateObject("Excel.Application")

            With Excel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

            End With

            Dim xl As Object = Excel

            i += 1

            ' The grid's DataSource must be a DataTable, or the cast fails and the error is
            ' reported below.
            For Each Fila In CType(Datos.DataSource, DataTable).Rows

                c = 1
                n = 0

                For c = 0 To nTotales - 1
                    xl.Cells(i, c + 1).font.bold = True
                    ' Values are read by the style's MappingName, so each name must exist as a
                    ' column in the bound table.
                    xl.Cells(i, c + 1).Value = Fila.Item(Nombres(c).Trim)
                Next

                i += 1

            Next

            ' Parte2 and Parte3 catch their own errors, so a failure there still lets this method
            ' show Excel with whatever was written.
            ExportaDataGridToExcelParte2(dgDatos)

            xl.Visible = True

            xl = Nothing

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            ' Runs on success and on error. The field is not set to Nothing, but the next export
            ' replaces it with a new CreateObject call.
            If Excel IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(Excel)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Second link of the chain. It writes a header row of column titles, then the detail rows of
    ''' the given grid (dgDatos), then calls Parte3. It does not check DataSource for Nothing; it
    ''' relies on Exportar being enabled only while all three grids are bound.
    ''' </summary>
    Public Sub ExportaDataGridToExcelParte2(ByVal Datos As DataGrid)
        Dim la_Col_Ya_Existe As Boolean = False
        Dim Fila As DataRow, Colum As DataColumn, c, n As Integer
        Dim Estilo As DataGridTableStyle, Columns As DataGridColumnStyle
        Dim Titulos(200), Nombres(200), Col_a_Llanar As String
        Dim nTotales As Integer
        Try

            c = 0
            nTotales = 0

            If Not Datos.TableStyles.Item(0) Is Nothing Then
                Estilo = Datos.TableStyles.Item(0)


                For Each Columns In Estilo.GridColumnStyles

                    Titulos(nTotales) = Columns.HeaderText 'EL TITULO DE LA COLUMNA
                    Nombres(nTotales) = Columns.MappingName 'EL NOMBRE DE LA VARIABLE
                    nTotales += 1

                Next

            End If

            Dim xl As Object = Excel

            With xl
                ' Leaves one empty row after the previous block. For example, with 3 rows from
                ' Parte1 written on rows 2 to 4, i is 5, so the header lands on row 6 and data
                ' starts on row 7.
                i += 1

                For c = 0 To nTotales - 1
                    Col_a_Llanar = Titulos(c)
                    .cells(i, c + 1).Value = Col_a_Llanar
                Next

                i += 1

                For Each Fila In CType(Datos.DataSource, DataTable).Rows


                    c = 1
                    n = 0
                    For c = 0 To nTotales - 1
                        Col_a_Llanar = Fila.Item(Nombres(c).Trim).ToString()
                        ' When a cell reads TOTALES, i moves down mid-row. Cells to its left stay
                        ' on the current row; this cell and those to its right go one row lower.
                        ' For example, TOTALES at position 1 on row 10 leaves position 0 on row
                        ' 10, writes the rest on row 11, and the next row starts at 12.
                        If Col_a_Llanar.Trim = "TOTALES" Then
                            i += 1
                            ' The flag is never reset, so every row from the TOTALES row to the
                            ' end is treated as a totals row.
                            la_Col_Ya_Existe = True
                            .cells(i, c + 1).font.bold = True
                        End If
                        If c > 1 Then
                            ' Before TOTALES is seen, only position 12 (Excel column 13) is bold.
                            ' From then on, every position from 2 up is bold. Positions 0 and 1
                            ' are bold only in the cell that reads TOTALES.
                            If (c = 12 And la_Col_Ya_Existe = False) Or (la_Col_Ya_Existe = True) Then
                                .cells(i, c + 1).font.bold = True
                            End If
                            ' From position 2 on, every value, text columns included, goes through
                            ' Format with two decimals and grouping; positions 0 and 1 are written
                            ' as they are.
                            .cells(i, c + 1).Value = Format(Fila.Item(Nombres(c).Trim), "#,##0.00")
                        Else
                            .cells(i, c + 1).Value = Fila.Item(Nombres(c).Trim)
                        End If
                    Next

                    i += 1

                Next


            End With

            ' Only reached if this method finished without an error, so a failure here also skips
            ' the dgDatos2 block.
            ExportaDataGridToExcelParte3(dgDatos2)

            xl = Nothing

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcelParte2 : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Last link of the chain. It writes the rows of the given grid (dgDatos2) with no header,
    ''' shifted right by x so they start at Excel column 12.
    ''' </summary>
    Public Sub ExportaDataGridToExcelParte3(ByVal Datos As DataGrid)

        Dim Fila As DataRow, Colum As DataColumn, c, n As Integer
        Dim Estilo As DataGridTableStyle, Columns As DataGridColumnStyle
        Dim Titulos(200), Nombres(200) As String
        Dim nTotales As Integer
        Dim lo_Col As String
        ' Column offset: position 0 goes to Excel column 12 and position 1 to column 13, the same
        ' column Parte2 bolds and that holds DESCUENTOS_CASA_BLANCA.
        Dim x As Integer = 12
        Try

            c = 0
            nTotales = 0

            If Not Datos.TableStyles.Item(0) Is Nothing Then
                Estilo = Datos.TableStyles.Item(0)


                For Each Columns In Estilo.GridColumnStyles

                    Titulos(nTotales) = Columns.HeaderText 'EL TITULO DE LA COLUMNA
                    Nombres(nTotales) = Columns.MappingName 'EL NOMBRE DE LA VARIABLE
                    nTotales += 1

                Next

            End If

            Dim xl As Object = Excel

            ' One more empty row before this block. Following the earlier example with 10 detail
            ' rows on rows 7 to 16, i is 17, so these rows start on row 18.
            i += 1

            For Each Fila In CType(Datos.DataSource, DataTable).Rows


                c = 1
                n = 0
                For c = 0 To nTotales - 1
                    If c > 0 Then
                        ' Every column after the first is written as text formatted with grouping
                        ' and two decimals; for example, 2500 becomes "2,500.00".
                        xl.cells(i, c + x).Value = Format(Fila.Item(Nombres(c).Trim), "#,##0.00")
                    Else
                        xl.cells(i, c + x).Value = Fila.Item(Nombres(c).Trim)
                    End If
                Next

                i += 1

            Next

            xl = Nothing

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcelParte3 : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
