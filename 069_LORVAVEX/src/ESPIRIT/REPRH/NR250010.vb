' A Windows form that queries a grouped workforce summary for a company, date range, payroll type,
' branch set and grouping. It shows the result in a DataGrid and can copy it into a new Excel
' workbook; the grid's column headers name the figures: employees, hires, terminations, permanent,
' temporary, active, inactive, men, women, and average age, tenure and salary. Load reads the
' company catalogue and passes through FiltraPorEmpresa, which fills the payroll combo and the
' branch, cost-center, department, position and factor catalogues. MuestraFiltro then chooses
' which catalogue the grouping checklist shows. The query button runs PreparaFiltros, which turns
' the combo and checklist state into the Filtro strings, and then ConsultaMovimientos, which
' passes those strings to CLS_CATALOGOS.GetTableroControl. The _lcontinua flag stays False until
' Load ends, so combo events raised while controls are being filled do not start that chain too
' early.
Imports LORVAVEX.ESPIRIT
Namespace ESPIRIT.REPRH
Public Class NR250010

    ' *************************************************************************************
    '   VARIABLES GLOBALES PARA EL MANEJO DE LA INFORMACIÓN
    ' *************************************************************************************

    Dim dtCOMPANIAS, dtMOVSTABLERO, dtSUCURSALES As DataTable
    ''' <summary>
    ''' Per-company catalogues reloaded by FiltraPorEmpresa; MuestraFiltro binds one of them to the
    ''' grouping checklist.
    ''' </summary>
    Dim dtCENTROCOSTO, dtDEPARTAMENTOS, dtPUESTO As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    ''' <summary>
    ''' FiltroEmpresa is set by FiltraPorEmpresa from the company combo; the other three are built
    ''' by PreparaFiltros. ConsultaMovimientos calls Trim on them, and they stay Nothing until the
    ''' first PreparaFiltros, so that call must come first.
    ''' </summary>
    Dim FiltroEmpresa, FiltroNomina, FiltroAgrupado, FiltroSucursal As String
    ''' <summary>
    ''' False until Load completes. The combo and button handlers check it, so events raised while
    ''' Load sets SelectedIndex and DataSource do nothing. If Load throws before its last step, it
    ''' stays False and those handlers stay inert.
    ''' </summary>
    Dim _lcontinua As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal FormaPadre As Form)
        InitializeComponent()
        ' Opens the form as an MDI child of the given parent.
        Me.MdiParent = FormaPadre
    End Sub

    ''' <summary>
    ''' Order matters here. The grouping combo is set to index 0 before any catalogue exists, which
    ''' is harmless only because _lcontinua is still False and its handler skips MuestraFiltro. For
    ''' the same reason SetCatalogosGenerales_ calls FiltraPorEmpresa itself. Export stays disabled
    ''' until a query returns rows.
    ''' </summary>
    Private Sub NR250010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            dtpFecIni.Value = Now.Date
            dtpFecFin.Value = Now.Date

            cmbAgrupado.SelectedIndex = 0

            Label12.Visible = False

            SetCatalogosGenerales_()
            SetTableStyle_()

            btnExportaExcel.Enabled = False
            _lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NR250010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub NR250010_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control in tab order, just as Tab does.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

    ''' <summary>
    ''' Puts the current cell back on column 0 of the current row and selects that row, so clicking
    ''' any cell highlights the whole row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(sender As Object, e As EventArgs)
        Dim myCell As DataGridCell
        myCell.RowNumber = dgDatos.CurrentRowIndex
        myCell.ColumnNumber = 0
        dgDatos.CurrentCell = myCell
        dgDatos.Select(myCell.RowNumber)
    End Sub

    ''' <summary>
    ''' Appends one column style per field to the first table style, so TableStyles(0) must already
    ''' exist. Each MappingName must match a column name in the table GetTableroControl returns. The
    ''' order of the Add calls sets the grid column order and also the Excel column order, because
    ''' ExportaDataGridToExcel walks the same GridColumnStyles. Only Load calls this; a second call
    ''' would append duplicate columns.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim Columna As New DataGridTextBoxColumn
        Try

            Dim TablaEstilos As DataGridTableStyle = dgDatos.TableStyles(0)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "CLAVE_AGRUPADO"
            Columna.HeaderText = "Clave"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 65
            Columna.NullText = ""
            TablaEstilos.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "DESC_AGRUPADO"
            Columna.HeaderText = "Descripcion"
            Columna.Alignment = HorizontalAlignment.Left
            Columna.Width = 200
            Columna.NullText = ""
            TablaEstilos.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "UNI_EMP"
            Columna.HeaderText = "Empleados"
            Columna.Alignment = HorizontalAlignment.Right
            ' '#,##0' groups thousands and shows no decimals, so 1234 appears as 1,234 under a
            ' culture that groups with commas. Hires and terminations below use '##0', which has
            ' no grouping.
            Columna.Format = "#,##0"
            Columna.Width = 80
            Columna.NullText = ""
            TablaEstilos.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "ALTAS"
            Columna.HeaderText = "Altas"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Format = "##0"
            Columna.Width = 60
            Columna.NullText = ""
            TablaEstilos.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "BAJAS"
            Columna.HeaderText = "Bajas"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Format = "##0"
            Columna.Width = 60
            Columna.NullText = ""
            TablaEstilos.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "PLANTA"
            Columna.HeaderText = "Plantas"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Format = "#,##0"
            Columna.Width = 70
            Columna.NullText = ""
            TablaEstilos.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "EVENTUAL"
            Columna.HeaderText = "Eventuales"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Format = "#,##0"
            Columna.Width = 70
            Columna.NullText = ""
            TablaEstilos.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "ACTIVOS"
            Columna.HeaderText = "Activos"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Format = "#,##0"
            Columna.Width = 60
            Columna.NullText = ""
            TablaEstilos.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "INACTIVOS"
            Columna.HeaderText = "Inactivos"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Format = "#,##0"
            Columna.Width = 60
            Columna.NullText = ""
            TablaEstilos.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "HOMBRES"
            Columna.HeaderText = "Hombres"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Format = "#,##0"
            Columna.Width = 60
            Columna.NullText = ""
            TablaEstilos.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "MUJERES"
            Columna.HeaderText = "Mujeres"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Format = "#,##0"
            Columna.Width = 60
            Columna.NullText = ""
            TablaEstilos.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "EPROM_H"
            Columna.HeaderText = "Edad Prom. H"
            Columna.Alignment = HorizontalAlignment.Right
            ' Two fixed decimals: 35.456 is shown as 35.46.
            Columna.Format = "#,##0.00"
            Columna.Width = 90
            Columna.NullText = ""
            TablaEstilos.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "EPROM_M"
            Columna.HeaderText = "Edad Prom. M"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Format = "#,##0.00"
            Columna.Width = 90
            Columna.NullText = ""
            TablaEstilos.GridColumnStyles.Add(Columna)

            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "APROM_H"
            Columna.HeaderText = "Ant. Prom. H"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Format = "#,##0.00"
            Columna.Width = 90
            Columna.NullText = ""

            TablaEstilos.GridColumnStyles.Add(Columna)
            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "APROM_M"
            Columna.HeaderText = "Ant. Prom. M"
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Format = "#,##0.00"
            Columna.Width = 90
            Columna.NullText = ""

            TablaEstilos.GridColumnStyles.Add(Columna)
            Columna = New DataGridTextBoxColumn
            Columna.MappingName = "PROM_SDO"
            Columna.HeaderText = "Sueldo Prom."
            Columna.Alignment = HorizontalAlignment.Right
            Columna.Format = "#,##0.00"
            Columna.Width = 90
            Columna.NullText = ""

            TablaEstilos.GridColumnStyles.Add(Columna)


            ' Read-only report view. Together with AllowNew being off in ConsultaMovimientos, no
            ' blank entry row appears.
            TablaEstilos.ReadOnly = True
            TablaEstilos.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the companies this login may see. When there are rows, binding and selecting index 0
    ''' fires cmbEmpresa_SelectedIndexChanged, but _lcontinua is still False during Load, so
    ''' FiltraPorEmpresa is called directly here. When there are none, the company and grouping
    ''' combos are disabled and FiltroEmpresa stays Nothing.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            FiltraPorEmpresa()
        Else
            cmbEmpresa.Enabled = False
            cmbAgrupado.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Reloads everything that depends on the chosen company: the payroll combo and the five
    ''' catalogue tables. The branch checklist is rebound with every branch checked, so any earlier
    ''' branch selection is lost.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        ' SelectedValue is an Object holding the CLAVE_COMPANIA value; assigning it to a String
        ' relies on late-bound conversion.
        FiltroEmpresa = cmbEmpresa.SelectedValue

        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)

        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursal, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
        CheckListItems_(chkSucursal)
        ' Reloading the branch list checks all of its items, so its caption goes to its "Des" form.
        btnSeleccion1.Text = btnSeleccion1.Text.Replace("S", "Des")

        ' Enabled here, but MuestraFiltro disables them again when the grouping text is not one of
        ' the four that have a checklist.
        chkAgrupado.Enabled = True
        btnSeleccion4.Enabled = True
        MuestraFiltro()
    End Sub

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it and releases its controls.
        Me.Dispose(True)
    End Sub

    Private Sub ConsultaMovimientos()
        Try

            dgDatos.DataSource = Nothing
            ' The grouping is passed as the combo's index, so the order of its items matters to
            ' GetTableroControl, just as it does to the index-to-field mapping in PreparaFiltros.
            dtMOVSTABLERO = CLS_CATALOGOS.GetTableroControl(FiltroEmpresa, cmbAgrupado.SelectedIndex, dtpFecIni.Value, dtpFecFin.Value, FiltroNomina.Trim, FiltroSucursal.Trim, FiltroAgrupado.Trim)
            ' Stops the DataGrid from showing a blank append row at the bottom.
            If dtMOVSTABLERO IsNot Nothing Then dtMOVSTABLERO.DefaultView.AllowNew = False
            If dtMOVSTABLERO IsNot Nothing AndAlso dtMOVSTABLERO.Rows.Count > 0 Then
                dgDatos.DataSource = dtMOVSTABLERO
                Label3.Text = "Registros : " & Format(dtMOVSTABLERO.Rows.Count - 1, "#,##0")
                btnExportaExcel.Enabled = True
            Else
                ' A missing or empty result clears the grid and keeps export disabled.
                dgDatos.DataSource = Nothing
                Label3.Text = "Registros : 0"
                btnExportaExcel.Enabled = False
            End If

        Catch ex As Exception
            MessageBox.Show("ConsultaMovimientos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The export runs on the UI thread. Label4 is the busy notice, and disabling the button blocks
    ''' a second click until the export returns, whether it finished or its error was caught.
    ''' </summary>
    Private Sub btnExportaExcel_Click(sender As Object, e As EventArgs) Handles btnExportaExcel.Click
        Label4.Visible = True
        btnExportaExcel.Enabled = False
        ExportaDataGridToExcel(dgDatos)
        Label4.Visible = False
        btnExportaExcel.Enabled = True
    End Sub

    ''' <summary>
    ''' Copies the grid's bound DataTable into a new Excel workbook through late-bound COM
    ''' automation. Headers and the fields to read come from TableStyles(0), so only styled columns
    ''' are exported, in style order. Row 1 holds the headers and data starts at row 2; with three
    ''' data rows the sheet fills rows 1 to 4.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(Datos As DataGrid)

        Dim wshellObjeto As Object = Nothing
        ' Saved so that the Finally block can restore the thread culture after the temporary
        ' switch below.
        Dim culturaOriginal As System.Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            Dim Renglon As DataRow
            Dim Col As DataColumn
            Dim Renglones As Integer = 1
            Dim Columnas As Integer = 0

            Dim CantCol As Integer = 0
            ' Fixed 100-slot arrays hold up to 100 column styles. A 101st would raise
            ' IndexOutOfRangeException, which the Catch reports. This form defines 16.
            Dim Title(99) As String
            Dim TitleMap(99) As String
            Dim NumCol As Integer

            If Datos.TableStyles(0) IsNot Nothing Then
                Dim Tabla As DataGridTableStyle = Datos.TableStyles(0)
                For Each Columna As DataGridColumnStyle In Tabla.GridColumnStyles()
                    Title(CantCol) = Columna.HeaderText
                    TitleMap(CantCol) = Columna.MappingName
                    CantCol = CantCol + 1
                Next
            End If

            ' Late-bound Excel instance; it needs Excel installed, and the member calls below rely
            ' on late binding.
            wshellObjeto = CreateObject("Excel.Application")

            'Don`t ask me why but this changes to get a right conversion from double to string!!!!
            Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

            With wshellObjeto
                ' One sheet per new workbook, so Worksheets(1) is the only sheet.
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                For NumCol = 0 To CantCol - 1
                    ' Excel cells are 1-based, hence NumCol + 1 when reading the 0-based arrays.
                    .Cells(Renglones, NumCol + 1).Value = Title(NumCol)
                Next

                Renglones = Renglones + 1

                ' Walks the table's Rows, so rows come out in stored order rather than any sort
                ' applied in the grid. Each value is looked up by its mapped column name; a style
                ' whose MappingName is not a table column throws and ends the export in the Catch.
                For Each Renglon In CType(Datos.DataSource, DataTable).Rows
                    NumCol = 1
                    Columnas = 0
                    For NumCol = 0 To CantCol - 1
                        .Cells(Renglones, NumCol + 1).Value = Renglon(TitleMap(NumCol))
                    Next
                    Renglones = Renglones + 1
                Next

                ' Excel is shown only after every cell is written. The application is never quit,
                ' so the workbook is left open for the user.
                wshellObjeto.Visible = True
            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            ' Releases only this process's COM reference; Excel stays open because it was made
            ' visible. The Finally also runs on the early Exit Sub path, when no Excel object
            ' exists yet and the culture is unchanged.
            If wshellObjeto IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(wshellObjeto)
            Threading.Thread.CurrentThread.CurrentCulture = culturaOriginal
        End Try
    End Sub

    Private Sub cmbAgrupado_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAgrupado.SelectedIndexChanged
        ' Guarded so that the SelectedIndex = 0 set during Load does not bind catalogues that are
        ' not loaded yet.
        If _lcontinua Then MuestraFiltro()
    End Sub

    ''' <summary>
    ''' Chooses the checklist source by the combo's display text, while PreparaFiltros and
    ''' GetTableroControl use its index. The items at indices 1 to 4 must therefore read 'Centro
    ''' Costo', 'Departamento', 'Puesto' and 'Factor' in that order, or the list shown and the field
    ''' filtered disagree. Each listed grouping rebinds the list and checks every item.
    ''' </summary>
    Private Sub MuestraFiltro()
        If cmbAgrupado.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupado.Text = "Factor" Then
            infoLstconceptos(chkAgrupado, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupado.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupado.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            ' Any other text, including the grouping at index 0, means no checklist: it is
            ' unchecked and disabled, and the button caption returns to its S form.
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
    End Sub

    Private Sub btnSeleccion1_Click(sender As Object, e As EventArgs) Handles btnSeleccion1.Click
        If _lcontinua Then selecdeselec(chkSucursal, btnSeleccion1, 1)
    End Sub

    Private Sub btnSeleccion4_Click(sender As Object, e As EventArgs) Handles btnSeleccion4.Click
        If _lcontinua Then selecdeselec(chkAgrupado, btnSeleccion4, 1)
    End Sub

    ''' <summary>
    ''' Shows the busy label, disables the button and clears the grid. DoEvents lets those changes
    ''' paint before the blocking calls. PreparaFiltros must come before ConsultaMovimientos because
    ''' the query reads the fields it sets.
    ''' </summary>
    Private Sub btnConsulta_Click(sender As Object, e As EventArgs) Handles btnConsulta.Click
        If _lcontinua = True Then
            Label12.Visible = True
            btnConsulta.Enabled = False

            dgDatos.DataSource = Nothing
            Label3.Text = "Registros : 0"
            btnExportaExcel.Enabled = False
            Application.DoEvents()

            Call PreparaFiltros()
            Call ConsultaMovimientos()
            Label12.Visible = False
            btnConsulta.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Each company change reloads every dependent catalogue and resets both checklists.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If _lcontinua Then FiltraPorEmpresa()
    End Sub

    ''' <summary>
    ''' Turns the control state into filter strings. Checked branches go into a NOT IN clause: with
    ''' '01' and '03' checked, the result is (CLAVE_SUCURSAL NOT IN ('01','03')), and with none
    ''' checked it is (CLAVE_SUCURSAL IN ('')). The grouping filter follows the same pattern on the
    ''' field chosen by index, except that nothing checked gives an empty string.
    ''' </summary>
    Private Sub PreparaFiltros()
        Dim Campo As String
        Dim Seleccionados As CheckedListBox.CheckedItemCollection
        Dim constante As String
        Dim i As Integer

        If cmbNomina.Text.ToUpper.Trim = "TODOS" Then
            FiltroNomina = ""
        Else
            FiltroNomina = cmbNomina.SelectedValue.Trim
        End If

        Campo = "CLAVE_SUCURSAL"
        Seleccionados = chkSucursal.CheckedItems
        If Seleccionados.Count > 0 Then
            FiltroSucursal = "(" & Campo & " NOT IN ("
            For i = 0 To Seleccionados.Count - 1
                ' The value behind a checked item is read by making it the selected item and then
                ' reading SelectedValue, so after the loop the list's selection rests on the last
                ' checked item.
                chkSucursal.SelectedItem = Seleccionados(i)
                constante = chkSucursal.SelectedValue.ToString().Trim
                FiltroSucursal += "'" & constante & "'"
                If i < Seleccionados.Count - 1 Then FiltroSucursal += ","
            Next
            FiltroSucursal += "))"
        Else
            FiltroSucursal = "(" & Campo & " IN (''))"
        End If

        ' Index to field: 0 CLAVE_COMPANIA, 1 CLAVE_CENTRO, 2 CLAVE_DEPTO, 3 CLAVE_PUESTO, 4
        ' CLAVE_FACTOR. This must follow the combo's item order, which MuestraFiltro reads by
        ' text.
        If cmbAgrupado.SelectedIndex = 0 Then
            Campo = "CLAVE_COMPANIA"
        ElseIf cmbAgrupado.SelectedIndex = 1 Then
            Campo = "CLAVE_CENTRO"
        ElseIf cmbAgrupado.SelectedIndex = 2 Then
            Campo = "CLAVE_DEPTO"
        ElseIf cmbAgrupado.SelectedIndex = 3 Then
            Campo = "CLAVE_PUESTO"
        ElseIf cmbAgrupado.SelectedIndex = 4 Then
            Campo = "CLAVE_FACTOR"
        End If

        If cmbAgrupado.SelectedIndex = 0 Then
            ' Index 0 has no checklist, so the filter names only the selected company, as in
            ' (CLAVE_COMPANIA NOT IN ('X')), with a leading space.
            FiltroAgrupado = " (" & Campo & " NOT IN ('" & cmbEmpresa.SelectedValue.trim & "'))"
        Else
            Seleccionados = chkAgrupado.CheckedItems
            If Seleccionados.Count > 0 Then
                FiltroAgrupado = " (" & Campo & " NOT IN ("
                For i = 0 To Seleccionados.Count - 1
                    chkAgrupado.SelectedItem = Seleccionados(i)
                    constante = chkAgrupado.SelectedValue.ToString().Trim
                    FiltroAgrupado += "'" & constante & "'"
                    If i < Seleccionados.Count - 1 Then FiltroAgrupado += ","
                Next
                FiltroAgrupado += "))"
            Else
                FiltroAgrupado = ""
            End If
        End If

    End Sub

    'Combo en Checklist
    Public Function infoLstconceptos(ByVal clb As System.Windows.Forms.CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        ' DataSource is set first and then the display and value fields are named. Callers check
        ' or uncheck items only after this binding.
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    'Inicializamos como chequeados
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        ' Walks only the items bound at this moment, so it must follow infoLstconceptos; with an
        ' empty list the loop does nothing.
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub
    'Inicializamos sin chequear
    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Toggles a whole checklist and flips its button caption, whose first letter records the next
    ''' action. When the caption starts with 'S', or nothing is checked, every item is checked and
    ''' the caption takes its Des form; otherwise every item is unchecked and the caption returns to
    ''' the S form. For example, a caption starting with 'D' and 2 of 5 items checked unchecks all
    ''' 5.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim letra As String
        letra = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or letra = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
End Class
End Namespace
