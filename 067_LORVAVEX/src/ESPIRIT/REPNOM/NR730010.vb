' Windows Forms screen that narrows a payroll query through cascading group, company, payroll-type
' and period combos, then loads three result tables for the chosen period and can copy them into a
' new Excel workbook. Each filter step stores its combo's value in a Filtro field and then rebinds
' the next combo, so later steps and the query read those fields rather than the combos. The
' lContinua flag keeps the combo change handlers inert until the first group cascade has found
' companies. Export runs as a chain, ExportaDataGridToExcel, then ExportaDataGridToExcelParte2,
' then ExportaDataGridToExcelParte3, and all three share the Excel object and the row cursor i.
Namespace ESPIRIT.REPNOM
Public Class NR730010

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Private dt As DataTable
    ''' <summary>
    ''' Catalog tables that back the combos, plus the three result tables from the last query, which
    ''' feed dgDatos, dgDatos2 and dgDatos3 in that order.
    ''' </summary>
    Private dtTIPONOMINA, dtGRUPOS, dtPERIODOS, dtDATOS, dtDATOS2, dtDATOS3 As DataTable
    Private da As PROCNASA.DataAccess.DataHelper
    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Stays False until FiltraPorGrupo first finds companies, so the binding and SelectedIndex
    ''' changes made during Load do not re-enter the cascade through the SelectedIndexChanged
    ''' handlers.
    ''' </summary>
    Dim lContinua As Boolean = False
    ''' <summary>
    ''' Values captured by the filter methods. They are trimmed without a null check, so each combo
    ''' must have a selected value when its step runs.
    ''' </summary>
    Dim FiltroEmpresa, FiltroGrupo, FiltroTipoNom, FiltroCvePeriodo As String
    ''' <summary>
    ''' Late-bound Excel application. ExportaDataGridToExcel creates it, and both later export parts
    ''' write into the same instance.
    ''' </summary>
    Dim Excel As Object
    ''' <summary>
    ''' Excel row cursor shared by the three export methods. Each part continues from the row where
    ''' the previous part stopped.
    ''' </summary>
    Dim i As Integer

#Region " Code Added by the Code Wizard "
    ''' <summary>
    ''' Sets up the three grid column layouts before any data is bound, then starts the cascade from
    ''' the first group if the group catalog has rows. With no groups, the other combos stay as
    ''' designed.
    ''' </summary>
    Private Sub NR730010_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Call Limpia()
        Call SetTableStyle_()
        Call SetTableStyle2_()
        Call SetTableStyle3_()
        dtGRUPOS = CLS_CATALOGOS.GetCatalogoGrupo("")

        If Not dtGRUPOS Is Nothing AndAlso dtGRUPOS.Rows.Count > 0 Then
            cmbGrupo.Enabled = True
            cmbGrupo.DataSource = dtGRUPOS
            cmbGrupo.DisplayMember = "DESCRIPCION"
            cmbGrupo.ValueMember = "CLAVE"
            ' This raises cmbGrupo_SelectedIndexChanged, but lContinua is still False here, so the
            ' cascade runs only once, through the explicit call below.
            cmbGrupo.SelectedIndex = 0
            FiltraPorGrupo()

        End If

    End Sub

    ''' <summary>
    ''' Clears all three grids and disables both buttons. Every empty or partial query result goes
    ''' through here, so the buttons are only left enabled after a complete load.
    ''' </summary>
    Private Sub Limpia()
        btnAceptar.Enabled = False
        btnExportar.Enabled = False
        dgDatos.DataSource = Nothing
        dgDatos2.DataSource = Nothing
        dgDatos3.DataSource = Nothing
        Label7.Text = "Registros : 0"

    End Sub

    ''' <summary>
    ''' First cascade step. It loads the companies the logged-in user may see in the selected group,
    ''' then continues down to payroll types and periods. When no companies are found, the lower
    ''' combos and the Aceptar button are disabled and lContinua keeps its current value.
    ''' </summary>
    Private Sub FiltraPorGrupo()
        FiltroGrupo = cmbGrupo.SelectedValue
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasByGrupoPfl(gUSUARIO.Login.Trim, FiltroGrupo.Trim, "*")
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            cmbNomina.Enabled = True
            FiltraPorEmpresa()
            ' Set only after the first full cascade. From then on, rebinding cmbEmpresa in later
            ' calls also fires its change handler, so FiltraPorEmpresa can run more than once for
            ' a single group change.
            lContinua = True
        Else
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            btnAceptar.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Second step. It binds the payroll types for the current company and group, then refreshes
    ''' the periods using the new type.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaByGrupoPfl(gUSUARIO.Login, FiltroEmpresa.Trim, FiltroGrupo.Trim)
        cmbNomina.DataSource = dtTIPONOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' Unlike FiltraPeriodos, this has no row-count guard, so it expects the payroll-type
        ' catalog to return at least one row.
        cmbNomina.SelectedIndex = 0
        FiltraPeriodos()
    End Sub

    ''' <summary>
    ''' Last step. It binds the periods for the current type, company and group, and only selects
    ''' the first entry when there is one, so an empty result leaves cmbPeriodos with no selection.
    ''' </summary>
    Private Sub FiltraPeriodos()
        FiltroTipoNom = cmbNomina.SelectedValue
        dtPERIODOS = CLS_CATALOGOS.GetPeriodosByTipoNominaEmpresaByGrupo(FiltroTipoNom.Trim, FiltroEmpresa.Trim, FiltroGrupo.Trim)
        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.ValueMember = "CLAVE_PERIODO"
        If Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then
            cmbPeriodos.SelectedIndex = 0
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Pressing Enter moves focus to the next control in tab order, as Tab would.
    ''' </summary>
    Private Sub NR730010_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If

    End Sub

    ''' <summary>
    ''' Only clears the grids and disables the buttons. No data is saved here.
    ''' </summary>
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Call Limpia()
    End Sub

    ''' <summary>
    ''' All three handlers re-run the cascade from their level downward, but only after lContinua
    ''' has been set.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    Private Sub cmbGrupo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbGrupo.SelectedIndexChanged
        If lContinua Then
            FiltraPorGrupo()
        End If
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then
            FiltraPeriodos()
        End If
    End Sub

    ''' <summary>
    ''' Runs the same detail query three times for the selected period, changing only the last
    ''' argument, and binds each non-empty result to its own grid.
    ''' </summary>
    Private Sub btnGenerar_Click(sender As Object, e As EventArgs) Handles btnGenerar.Click
        ' Only the period is read from its combo here. Group, company and payroll type come from
        ' the fields the cascade stored.
        FiltroCvePeriodo = cmbPeriodos.SelectedValue
        dtDATOS = CLS_PERIODO.GetManifiestoDetalle(FiltroGrupo.Trim, FiltroEmpresa.Trim, FiltroTipoNom.Trim, FiltroCvePeriodo.Trim, "D")
        dtDATOS2 = CLS_PERIODO.GetManifiestoDetalle(FiltroGrupo.Trim, FiltroEmpresa.Trim, FiltroTipoNom.Trim, FiltroCvePeriodo.Trim, "R")
        dtDATOS3 = CLS_PERIODO.GetManifiestoDetalle(FiltroGrupo.Trim, FiltroEmpresa.Trim, FiltroTipoNom.Trim, FiltroCvePeriodo.Trim, "E")
        ' The first table decides success. If it is empty, nothing is shown. If either of the
        ' other two is empty, Limpia clears every grid, including dgDatos, and disables export, so
        ' export stays enabled only when all three tables returned rows.
        If Not dtDATOS Is Nothing AndAlso dtDATOS.Rows.Count > 0 Then
            dgDatos.DataSource = dtDATOS
            btnAceptar.Enabled = True
            btnExportar.Enabled = True
            Label7.Text = "Registros : " & Format(dtDATOS.Rows.Count - 1, "#,##0")
            If Not dtDATOS2 Is Nothing AndAlso dtDATOS2.Rows.Count > 0 Then
                dgDatos2.DataSource = dtDATOS2
            Else
                Call Limpia()
            End If
            If Not dtDATOS3 Is Nothing AndAlso dtDATOS3.Rows.Count > 0 Then
                dgDatos3.DataSource = dtDATOS3
            Else
                Call Limpia()
            End If
            ' Shown whenever the first table had rows, even if Limpia then cleared the grids
            ' because a later table was empty.
            MessageBox.Show("Consulta Satisfactoria", "", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Else
            MessageBox.Show("No hay Informacion a Mostrar", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Call Limpia()
        End If

    End Sub

    ''' <summary>
    ''' Builds the column layout for the main grid. Column order matters to the export: index 0 to 4
    ''' hold identity text, 5 to 16 hold amounts and 17 to 19 hold bank data, which is how
    ''' ExportaDataGridToExcelParte2 picks formatting and bold cells.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            Dim column As DataGridTextBoxColumn
            Dim gts As DataGridTableStyle

            dgDatos.AllowNavigation = True
            ' Expects the grid to already hold a table style at index 0. Without one, the indexer
            ' throws and the Catch shows the message instead of the layout.
            gts = dgDatos.TableStyles(0)
            'Creates first Column
            column = New DataGridTextBoxColumn
            column.MappingName = "CLAVE_TRABAJADOR"
            column.HeaderText = "CVE.TRABAJADOR"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 60
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            column.MappingName = "DEPTO_DESCRIPCION"
            column.HeaderText = "DEPTO"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 60
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "NOMBRE_TRABAJADOR"
            column.HeaderText = "NOMBRE DEL EMPLEADO"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 300
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "RFC"
            column.HeaderText = "RFC"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 100
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "CURP"
            column.HeaderText = "CURP"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 150
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            ' Index 5, the first amount column and the lower bound of the numeric range used
            ' during export.
            column.MappingName = "COSTO_SOCIAL"
            column.HeaderText = "COSTO SOCIAL INTEGRADO"
            column.Alignment = HorizontalAlignment.Right
            column.Format = "#,###,##0.00"
            column.Width = 80
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "SUELDO"
            column.HeaderText = "SUELDO"
            column.Alignment = HorizontalAlignment.Right
            column.Format = "#,###,##0.00"
            column.Width = 80
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "VACACIONES"
            column.HeaderText = "VACACIONES"
            column.Alignment = HorizontalAlignment.Right
            column.Format = "#,###,##0.00"
            column.Width = 80
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "PRIMA_VACACIONAL"
            column.HeaderText = "PRIMA VACACIONAL"
            column.Alignment = HorizontalAlignment.Right
            column.Format = "#,###,##0.00"
            column.Width = 80
            column.NullText = ""
            gts.GridColumnStyles.Add(column)


            column = New DataGridTextBoxColumn()
            column.MappingName = "GUARDIA"
            column.HeaderText = "GUARDIA"
            column.Alignment = HorizontalAlignment.Right
            column.Format = "#,###,##0.00"
            column.Width = 80
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "BONOS"
            column.HeaderText = "BONOS"
            column.Alignment = HorizontalAlignment.Right
            column.Format = "#,###,##0.00"
            column.Width = 80
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "APOYO_CAMIONES"
            column.HeaderText = "APOYO CAMIONES"
            column.Alignment = HorizontalAlignment.Right
            column.Format = "#,###,##0.00"
            column.Width = 80
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "COMISIONES"
            column.HeaderText = "COMISIONES"
            column.Alignment = HorizontalAlignment.Right
            column.Format = "#,###,##0.00"
            column.Width = 80
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "AUSENTISMOS"
            column.HeaderText = "AUSENTISMOS"
            column.Alignment = HorizontalAlignment.Right
            column.Format = "#,###,##0.00"
            column.Width = 80
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "PRIMA_DOMINICAL"
            column.HeaderText = "PRIMA DOMINICAL"
            column.Alignment = HorizontalAlignment.Right
            column.Format = "#,###,##0.00"
            column.Width = 80
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "DEDUCCIONES"
            column.HeaderText = "DEDUCCIONES"
            column.Alignment = HorizontalAlignment.Right
            column.Format = "#,###,##0.00"
            column.Width = 80
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            ' Index 16, the last amount column. The export always writes this value in bold.
            column = New DataGridTextBoxColumn()
            column.MappingName = "NETO"
            column.HeaderText = "NETO"
            column.Alignment = HorizontalAlignment.Right
            column.Format = "#,###,##0.00"
            column.Width = 80
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            ' Index 17 onward falls outside the numeric range, so on export these values are
            ' written as text with a leading apostrophe.
            column = New DataGridTextBoxColumn()
            column.MappingName = "BANCO"
            column.HeaderText = "BANCO"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 60
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "CUENTA"
            column.HeaderText = "CUENTA"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 60
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "TARJETA"
            column.HeaderText = "TARJETA"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 60
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            ' Marks the style read-only so the grid cannot be edited.
            gts.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Layout for the second result table. The export places its two columns beside the last amount
    ''' columns of the main table.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Try
            Dim column As DataGridTextBoxColumn
            Dim gts As DataGridTableStyle

            dgDatos2.AllowNavigation = True
            gts = dgDatos2.TableStyles(0)

            column = New DataGridTextBoxColumn()
            column.MappingName = "DESCRIPCION"
            column.HeaderText = "DESCRIPCION"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 100
            gts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn()
            column.MappingName = "IMPORTE"
            column.HeaderText = "IMPORTE"
            column.Alignment = HorizontalAlignment.Right
            column.Width = 80
            column.Format = "#,###,##0.00"
            column.NullText = ""
            gts.GridColumnStyles.Add(column)

            gts.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Single-column layout for the third result table. The export uses its rows as the heading
    ''' block at the top of the sheet.
    ''' </summary>
    Private Sub SetTableStyle3_()
        Try
            Dim column As DataGridTextBoxColumn
            Dim gts As DataGridTableStyle

            dgDatos3.AllowNavigation = True
            gts = dgDatos3.TableStyles(0)

            column = New DataGridTextBoxColumn()
            column.MappingName = "TITULO"
            column.HeaderText = "TITULO"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 300
            gts.GridColumnStyles.Add(column)

            gts.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle3_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Export starts from the title grid. The other two grids are added by the chained calls that
    ''' follow it.
    ''' </summary>
    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        ExportaDataGridToExcel(dgDatos3)

    End Sub

    ''' <summary>
    ''' First export part. It opens a one-sheet workbook, writes each row of the given grid in bold
    ''' from row 2, then hands off to Parte2. Excel is made visible only after the whole chain
    ''' returns.
    ''' </summary>
    Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim row As DataRow
        Dim Column As DataColumn
        Dim r As Integer = 0
        Dim c As Integer = 0
        Dim gts As DataGridTableStyle
        Dim cs As DataGridColumnStyle
        ' VB arrays declared with 200 have 201 slots, so a grid with more than 201 column styles
        ' would throw and end the export through the Catch.
        Dim encabezado(200) As String 'Es el arreglo que contendra los encabezados del DataGrid
        Dim columnMap(200) As String 'Es el arreglo que contendra los nombres de la tabla correspondientes a cada columna
        Dim contCols As Integer = 0
        Dim Ecabezado2 As String


        Try
            ' The DataSource is cast to DataTable further down, so this check only guards against
            ' an unbound grid.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' Starting at 1 and adding 1 before the loop leaves sheet row 1 empty. For example,
            ' three title rows land on rows 2, 3 and 4 and leave i at 5.
            i = 1
            c = 0
            contCols = 0

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            'Obtiene cuantas columnas fueron creadas en el grid
            If Not Datos.TableStyles(0) Is Nothing Then
                gts = Datos.TableStyles(0)
                With gts
                    ' Columns are taken from the table style, not from the DataTable, so only the
                    ' styled columns are exported, in the order they were styled.
                    For Each cs In gts.GridColumnStyles
                        encabezado(contCols) = cs.HeaderText
                        columnMap(contCols) = cs.MappingName
                        contCols = contCols + 1
                    Next
                End With
            End If

            ' CreateObject needs Excel to be installed. Every later call on this object is
            ' late-bound and resolved at run time.
            Excel = CreateObject("Excel.Application")
            With Excel
                .SheetsInNewWorkbook = 1 'Agrega un libro de trabajo
                .Workbooks.Add()

                'Selecciona la hoja 1 como activa
                .Worksheets(1).Select()
                'Recorre el grid agregando columna por columna en el renglon (fila=1, columna = contador)
                i = i + 1
                ' Each cell is looked up by the column's MappingName, so a style whose name is
                ' missing from the table makes the indexer throw.
                For Each row In DirectCast(Datos.DataSource, DataTable).Rows
                    c = 1
                    r = 0
                    For c = 0 To contCols - 1
                        .Cells(i, c + 1).font.bold = True
                        .Cells(i, c + 1).Value = row(columnMap(c).Trim())
                    Next
                    i += 1
                Next
            End With

            ' Parte2 and Parte3 each catch their own errors, so a failure there shows a message
            ' but still lets the workbook become visible below.
            ExportaDataGridToExcelParte2(dgDatos)

            Excel.Visible = True
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            ' Releases this code's COM reference to Excel after the workbook has been shown,
            ' leaving the Excel window open for the user.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Excel)
        End Try
    End Sub

    ''' <summary>
    ''' Second export part. It writes one blank line, a header row from the grid's HeaderText
    ''' values, and then the main table, then passes to Parte3 for the second table. Continuing the
    ''' example, the header goes on row 6 and the data starts on row 7.
    ''' </summary>
    Sub ExportaDataGridToExcelParte2(ByVal Datos As DataGrid)

        Dim row As DataRow
        Dim Column As DataColumn
        Dim r As Integer = 0
        Dim c As Integer = 0
        Dim gts As DataGridTableStyle
        Dim cs As DataGridColumnStyle
        Dim encabezado(200) As String 'Es el arreglo que contendra los encabezados del DataGrid
        Dim columnMap(200) As String 'Es el arreglo que contendra los nombres de la tabla correspondientes a cada columna
        Dim contCols As Integer = 0
        Dim Ecabezado2 As String
        Dim Totales As Boolean = False

        Try
            c = 0
            contCols = 0

            'Obtiene cuantas columnas fueron creadas en el grid
            If Not Datos.TableStyles(0) Is Nothing Then
                gts = Datos.TableStyles(0)
                With gts
                    For Each cs In gts.GridColumnStyles
                        encabezado(contCols) = cs.HeaderText
                        columnMap(contCols) = cs.MappingName
                        contCols = contCols + 1
                    Next
                End With
            End If

            With Excel
                'Recorre el grid agregando columna por columna en el renglon (fila=1, columna = contador)
                i += 1
                For c = 0 To contCols - 1
                    Ecabezado2 = encabezado(c)
                    .Cells(i, c + 1).Value = Ecabezado2
                Next
                ' Moves past the header row so the first data row sits directly below it.
                i += 1
                For Each row In DirectCast(Datos.DataSource, DataTable).Rows
                    c = 1
                    r = 0
                    For c = 0 To contCols - 1
                        ' The cell is converted to String. A DBNull value becomes an empty
                        ' string.
                        Ecabezado2 = row(columnMap(c).Trim()).ToString()
                        ' A cell reading TOTALES moves the cursor down one row at that column, so
                        ' the label and the columns after it land one line lower. It also sets
                        ' Totales, which stays True for every later row of this export.
                        If Ecabezado2.Trim = "TOTALES" Then
                            i += 1
                            Totales = True
                            .Cells(i, c + 1).font.bold = True
                        End If

                        ' Indexes 5 to 16 are the amount columns set up in SetTableStyle_. They
                        ' are written with VB Format as a grouped two-decimal string, so 1234.5
                        ' becomes "1,234.50".
                        If c > 4 And c < 17 Then
                            ' NETO, at index 16, is bold on every row. Once Totales is set, every
                            ' amount column is bold as well.
                            If (c = 16 And Not Totales) Or Totales Then
                                .Cells(i, c + 1).font.bold = True
                            End If
                            .Cells(i, c + 1).Value = Format(row(columnMap(c).Trim()), "#,##0.00")
                        Else
                            ' The leading apostrophe makes Excel store the value as text, so codes
                            ' such as accounts or card numbers are not turned into numbers.
                            .Cells(i, c + 1).Value = String.Format("'{0}", row(columnMap(c).Trim()))
                        End If

                    Next
                    i += 1
                Next
            End With
            ' Called from inside this Try, so Parte3 is skipped if anything above throws.
            ExportaDataGridToExcelParte3(dgDatos2)
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcelParte2 : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Third export part. After one blank line, it writes the rows of the second table, indented so
    ''' they line up under the main table's last amount columns.
    ''' </summary>
    Sub ExportaDataGridToExcelParte3(ByVal Datos As DataGrid)

        Dim row As DataRow
        Dim Column As DataColumn
        Dim r As Integer = 0
        Dim c As Integer = 0
        Dim gts As DataGridTableStyle
        Dim cs As DataGridColumnStyle
        Dim encabezado(200) As String 'Es el arreglo que contendra los encabezados del DataGrid
        Dim columnMap(200) As String 'Es el arreglo que contendra los nombres de la tabla correspondientes a cada columna
        Dim contCols As Integer = 0
        Dim Ecabezado2 As String
        ' Offset added to the column index. DESCRIPCION (c = 0) goes to sheet column 16, under
        ' DEDUCCIONES, and IMPORTE (c = 1) goes to column 17, under NETO, because Parte2 writes
        ' column index c to sheet column c + 1.
        Dim cont As Integer = 16

        Try
            c = 0
            contCols = 0

            'Obtiene cuantas columnas fueron creadas en el grid
            If Not Datos.TableStyles(0) Is Nothing Then
                gts = Datos.TableStyles(0)
                With gts
                    For Each cs In gts.GridColumnStyles
                        encabezado(contCols) = cs.HeaderText
                        columnMap(contCols) = cs.MappingName
                        contCols = contCols + 1
                    Next
                End With
            End If

            With Excel
                'Recorre el grid agregando columna por columna en el renglon (fila=1, columna = contador)
                i += 1
                For Each row In DirectCast(Datos.DataSource, DataTable).Rows
                    c = 1
                    r = 0
                    For c = 0 To contCols - 1
                        ' Every column after the first is treated as an amount and formatted the
                        ' same way as in Parte2. The description column is written as it is.
                        If c > 0 Then
                            .Cells(i, c + cont).Value = Format(row(columnMap(c).Trim()), "#,##0.00")
                        Else
                            .Cells(i, c + cont).Value = row(columnMap(c).Trim())
                        End If
                    Next
                    i += 1
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcelParte3 : " & ex.Message)
        End Try

    End Sub


End Class
End Namespace
