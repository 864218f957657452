' Runs a monthly reconciliation query for a chosen company, year, month and nomina type, and shows
' the three resulting tables (reconciliation summary, nomina detail, finiquito detail) in
' read-only tabbed grids. Load sets up the operation selector, grid column styles and cascading
' catalogs while _continuar is False, so change events do not fire early. btnAceptar_Click passes
' the combo values to CLS_PERIODO and stores the results in the dt fields, which RegTotales and
' the grids share. btnExcel_Click sends the grid on the visible tab to Excel, using the column
' styles as the column list.
Namespace ZALBENO.REPNOM
Public Class NR960010
    Inherits System.Windows.Forms.Form

    Dim dtCOMPANIAS As DataTable
    Dim dtEJERCICIOS As DataTable
    Dim dtTIPONOMINA As DataTable
    Dim dtCONCILIACION As DataTable
    Dim dtNOMINAS As DataTable
    Dim dtFINIQUITOS As DataTable
    ''' <summary>
    ''' Company key taken from cmbEmpresa. It stays Nothing when the company catalog comes back
    ''' empty, and btnAceptar_Click checks for that before querying.
    ''' </summary>
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' Stays False through Load so the SelectedIndexChanged events raised while combos and tabs are
    ''' bound do not run FiltraPorEmpresa or RegTotales early. Load sets it True as its last step.
    ''' </summary>
    Dim _continuar As Boolean = False
    ''' <summary>
    ''' Result of CLS_PARAMETROS.GetEsNorberia. It decides whether the operation selector is shown
    ''' and which index it starts on.
    ''' </summary>
    Dim OPERACION As Boolean

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

    Private Sub NR960010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strVersion As String = My.Application.Info.Copyright.ToString.Trim
        Dim strRevision As String = "19.11.26.1840"

        ' This must run before the first query, because it fixes cmbOperacion.SelectedIndex, which
        ' is passed straight to GeneraConciliacionMensual. Index 0 is "Norberia" and 1 is "Normal",
        ' so the item order in the designer is part of that contract.
        ValidaEsNorberia()

        ' The status bar shows the fixed revision string.
        sbpMensaje.Text = strRevision.Trim

        ' Column styles are added to table style 0 of each grid before any data is bound. These
        ' styles also decide which columns ExportaDataGridToExcel writes.
        SetTableStyleConciliacion()
        SetTableStyleNomina()
        SetTableStyleFiniquitos()

        ' Fills the company catalog, which cascades to nomina types and years through an explicit
        ' FiltraPorEmpresa call, because the change handler is still gated off.
        SetCatalogosGenerales_()

        ' The first month is preselected, so a query run without touching this combo uses month
        ' number 1.
        cmbMes.SelectedIndex = 0

        ' Export stays off until a reconciliation query returns rows.
        btnExcel.Enabled = False
        Label6.Visible = False

        chbDiferencias.Checked = True

        _continuar = True

    End Sub

    Private Sub NR960010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter acts as Tab and moves focus forward in tab order.
            ProcessTabKey(True)
        End If
    End Sub

#Region "Catalogos Generales"

    ''' <summary>
    ''' Loads only the companies tied to the logged-in user's login. With none, the combos stay
    ''' unbound and FiltroEmpresa stays Nothing, which blocks btnAceptar_Click.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not IsNothing(dtCOMPANIAS) AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            FiltraPorEmpresa()
        End If

    End Sub

    ''' <summary>
    ''' Rebinds the nomina-type and year combos for the selected company, both keyed by the trimmed
    ''' company key. Each combo selects its first row only if it has one, so an empty year list
    ''' leaves SelectedIndex at -1 and btnAceptar_Click refuses to run.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)

        dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DataSource = dtTIPONOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        If cmbNomina.Items.Count > 0 Then cmbNomina.SelectedIndex = 0

        dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosAcumuladosEmpresa(FiltroEmpresa.Trim)
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"
        If cmbEjercicio.Items.Count > 0 Then cmbEjercicio.SelectedIndex = 0

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If _continuar Then
            FiltraPorEmpresa()
        End If
    End Sub

#End Region

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' Both guards stop the query before CInt on the year text or Trim on the company key can
        ' fail.
        If IsNothing(FiltroEmpresa) OrElse cmbEjercicio.SelectedIndex < 0 Then Exit Sub
        Conciliacion()
    End Sub

    Private Sub Conciliacion()

        ' Grids are unbound first so a table that comes back empty does not leave the previous
        ' query's rows on screen. DoEvents lets the cleared grids repaint before the call that may
        ' take long.
        dgConcilia.DataSource = Nothing
        dgNomina.DataSource = Nothing
        dgFiniquitos.DataSource = Nothing

        btnExcel.Enabled = False

        Application.DoEvents()

        ' The checkbox becomes the literal "SI" or "NO" that the generator receives.
        Dim soloDiferencias As String = CStr(IIf(chbDiferencias.Checked, "SI", "NO"))

        ' The month goes in twice: as the upper-cased combo text and as a 1-based number (the
        ' third item gives SelectedIndex 2 and month 3). The year is parsed from the combo text,
        ' and cmbOperacion.SelectedIndex is passed as is.
        dtCONCILIACION = CLS_PERIODO.GeneraConciliacionMensual(FiltroEmpresa.Trim, CInt(cmbEjercicio.Text.Trim), cmbMes.Text.ToUpper, cmbMes.SelectedIndex + 1, CStr(cmbNomina.SelectedValue), soloDiferencias.Trim, cmbOperacion.SelectedIndex)
        ' The two detail tables are fetched after generation and take only a one-letter selector,
        ' with no filter from this form.
        dtNOMINAS = CLS_PERIODO.GetConciliacionMensual("N")
        dtFINIQUITOS = CLS_PERIODO.GetConciliacionMensual("F")

        ' Only the summary table decides whether export is enabled. The detail grids are bound
        ' independently and stay empty if their table is Nothing or has no rows.
        If Not IsNothing(dtCONCILIACION) AndAlso dtCONCILIACION.Rows.Count > 0 Then
            dgConcilia.DataSource = dtCONCILIACION
            dgConcilia.Select(0)
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If

        If Not IsNothing(dtNOMINAS) AndAlso dtNOMINAS.Rows.Count > 0 Then
            dgNomina.DataSource = dtNOMINAS
            dgNomina.Select(0)
        End If

        If Not IsNothing(dtFINIQUITOS) AndAlso dtFINIQUITOS.Rows.Count > 0 Then
            dgFiniquitos.DataSource = dtFINIQUITOS
            dgFiniquitos.Select(0)
        End If

        ' If the tab was already 0, SelectedIndexChanged does not fire, so RegTotales is called
        ' directly to refresh the counter.
        TabControl1.SelectedIndex = 0
        RegTotales()

        MessageBox.Show("Consulta Terminada", "", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Adds nine text columns to the grid's first table style, which must already exist; otherwise
    ''' the exception is shown in a message box. Each MappingName must match a column of the summary
    ''' table, since export reads rows by these names. Amount columns use "##,##0.00", so 1234.5
    ''' shows as 1,234.50.
    ''' </summary>
    Private Sub SetTableStyleConciliacion()

        Try

            dgConcilia.AllowNavigation = True

            Dim TS As DataGridTableStyle
            Dim ColTS As DataGridTextBoxColumn
            TS = dgConcilia.TableStyles.Item(0)

            'Clave
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "CLAVE_TRABAJADOR"
                .HeaderText = "Clave"
                .Alignment = HorizontalAlignment.Left
                .Width = 60
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Nombre
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "NOMBRE"
                .HeaderText = "Nombre"
                .Alignment = HorizontalAlignment.Left
                .Width = 200
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Concepto
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "CLAVE_CONCEPTO"
                .HeaderText = "Concepto"
                .Alignment = HorizontalAlignment.Left
                .Width = 60
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Descripcion
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "DESCRIPCION"
                .HeaderText = "Descripcion"
                .Alignment = HorizontalAlignment.Left
                .Width = 195
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Nomina
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "NOMINA"
                .HeaderText = "Nomina"
                .Alignment = HorizontalAlignment.Right
                .Width = 70
                .Format = "##,##0.00"
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Finiquito
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "FINIQUITO"
                .HeaderText = "Finiquito"
                .Alignment = HorizontalAlignment.Right
                .Width = 70
                .Format = "##,##0.00"
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Suma
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "SUMA"
                .HeaderText = "Suma"
                .Alignment = HorizontalAlignment.Right
                .Width = 70
                .Format = "##,##0.00"
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Acumulado
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "ACUMULADO"
                .HeaderText = "Acumulado"
                .Alignment = HorizontalAlignment.Right
                .Width = 70
                .Format = "##,##0.00"
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Diferencia
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "DIFERENCIA"
                .HeaderText = "Diferencia"
                .Alignment = HorizontalAlignment.Right
                .Width = 70
                .Format = "##,##0.00"
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            ' A read-only style makes the grid view-only.
            TS.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyleConciliacion : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern for the nomina detail grid, with a PERIODO column and a single IMPORTE amount
    ''' column.
    ''' </summary>
    Private Sub SetTableStyleNomina()

        Try

            dgNomina.AllowNavigation = True

            Dim TS As DataGridTableStyle
            Dim ColTS As DataGridTextBoxColumn
            TS = dgNomina.TableStyles.Item(0)

            'Clave
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "CLAVE_TRABAJADOR"
                .HeaderText = "Clave"
                .Alignment = HorizontalAlignment.Left
                .Width = 60
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Nombre
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "NOMBRE"
                .HeaderText = "Nombre"
                .Alignment = HorizontalAlignment.Left
                .Width = 200
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Periodo
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "PERIODO"
                .HeaderText = "Periodo"
                .Alignment = HorizontalAlignment.Left
                .Width = 60
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Concepto
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "CLAVE_CONCEPTO"
                .HeaderText = "Concepto"
                .Alignment = HorizontalAlignment.Left
                .Width = 60
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Descripcion
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "DESCRIPCION"
                .HeaderText = "Descripcion"
                .Alignment = HorizontalAlignment.Left
                .Width = 195
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Importe
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "IMPORTE"
                .HeaderText = "Importe"
                .Alignment = HorizontalAlignment.Right
                .Width = 70
                .Format = "##,##0.00"
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            TS.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyleNomina : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern for the finiquito detail grid, where the ID column is headed Finiquito.
    ''' </summary>
    Private Sub SetTableStyleFiniquitos()

        Try

            dgFiniquitos.AllowNavigation = True

            Dim TS As DataGridTableStyle
            Dim ColTS As DataGridTextBoxColumn
            TS = dgFiniquitos.TableStyles.Item(0)

            'Clave
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "CLAVE_TRABAJADOR"
                .HeaderText = "Clave"
                .Alignment = HorizontalAlignment.Left
                .Width = 60
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Nombre
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "NOMBRE"
                .HeaderText = "Nombre"
                .Alignment = HorizontalAlignment.Left
                .Width = 200
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Finiquito
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "ID"
                .HeaderText = "Finiquito"
                .Alignment = HorizontalAlignment.Left
                .Width = 60
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Concepto
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "CLAVE_CONCEPTO"
                .HeaderText = "Concepto"
                .Alignment = HorizontalAlignment.Left
                .Width = 60
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Descripcion
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "DESCRIPCION"
                .HeaderText = "Descripcion"
                .Alignment = HorizontalAlignment.Left
                .Width = 195
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            'Importe
            ColTS = New DataGridTextBoxColumn
            With ColTS
                .MappingName = "IMPORTE"
                .HeaderText = "Importe"
                .Alignment = HorizontalAlignment.Right
                .Width = 70
                .Format = "##,##0.00"
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColTS)

            TS.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyleNomina : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Exports the grid of the tab in view, not always the summary. Both buttons are off during the
    ''' run so no second query or export starts. They are re-enabled afterwards even on failure,
    ''' because ExportaDataGridToExcel catches its own exceptions.
    ''' </summary>
    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click

        Label6.Visible = True
        btnAceptar.Enabled = False
        btnExcel.Enabled = False

        If TabControl1.SelectedIndex = 0 Then
            ExportaDataGridToExcel(dgConcilia)
        ElseIf TabControl1.SelectedIndex = 1 Then
            ExportaDataGridToExcel(dgNomina)
        ElseIf TabControl1.SelectedIndex = 2 Then
            ExportaDataGridToExcel(dgFiniquitos)
        End If

        Label6.Visible = False
        btnAceptar.Enabled = True
        btnExcel.Enabled = True

    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        If _continuar Then
            RegTotales()
        End If
    End Sub

    ''' <summary>
    ''' Shows the row count of the table behind the selected tab; 1234 rows gives "Registros :
    ''' 1,234" under en-US. A Nothing table leaves the label unchanged.
    ''' </summary>
    Private Sub RegTotales()

        If TabControl1.SelectedIndex = 0 Then
            If Not IsNothing(dtCONCILIACION) Then Label7.Text = "Registros : " & Format(dtCONCILIACION.Rows.Count, "#,##0")
        ElseIf TabControl1.SelectedIndex = 1 Then
            If Not IsNothing(dtNOMINAS) Then Label7.Text = "Registros : " & Format(dtNOMINAS.Rows.Count, "#,##0")
        ElseIf TabControl1.SelectedIndex = 2 Then
            If Not IsNothing(dtFINIQUITOS) Then Label7.Text = "Registros : " & Format(dtFINIQUITOS.Rows.Count, "#,##0")
        End If

    End Sub

    ''' <summary>
    ''' Writes the grid's data into a new Excel workbook through late-bound COM automation. Only
    ''' styled columns are exported, in style order and with their header texts. Headers fill row 1,
    ''' and each row of the DataSource, which must be a DataTable, fills one row below.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)
        Dim I As Integer, J As Integer, P As Integer, k As Integer
        Dim XL As Object = Nothing
        Dim dr As DataRow
        Dim dc As DataColumn
        ' Room for 100 column styles. A style beyond that raises an exception that the Catch
        ' reports.
        Dim Titulos(99) As String, Campos(99) As String
        Dim dgt As DataGridTableStyle
        Dim dgc As DataGridColumnStyle

        Try
            If IsNothing(Datos.DataSource) Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            I = 1 : P = 0 : k = 0

            If Not Datos.TableStyles(0) Is Nothing Then
                dgt = Datos.TableStyles(0)
                For Each dgc In dgt.GridColumnStyles
                    Titulos(k) = dgc.HeaderText : Campos(k) = dgc.MappingName : k += 1
                Next
            End If

            XL = CreateObject("Excel.Application")
            ' The thread culture is switched to en-US before the workbook calls and is not
            ' restored, so later formatting on this thread, such as in RegTotales, uses en-US
            ' separators.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

            With XL
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                ' Excel cells are 1-based, hence P + 1. With three styles, headers go to A1:C1 and
                ' the first data row to A2:C2.
                For P = 0 To k - 1
                    .Cells(I, P + 1).Value = Titulos(P)
                Next P
                I += 1
                For Each dr In CType(Datos.DataSource, DataTable).Rows
                    P = 1 : J = 0
                    For P = 0 To k - 1
                        ' Each value is read by the style's MappingName. A name missing from the
                        ' table throws and ends the export through the Catch.
                        .Cells(I, P + 1).Value = dr.Item(Campos(P))
                    Next P
                    I += 1
                Next dr
                ' Excel becomes visible only after all cells are written and is left open for the
                ' user.
                .Visible = True
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            ' On failure, the half-filled instance is closed without prompts, and any error while
            ' closing is ignored.
            If Not IsNothing(XL) Then
                Try
                    XL.DisplayAlerts = False
                    XL.Quit()
                Catch
                End Try
            End If
        Finally
            If Not IsNothing(XL) Then
                ' The COM reference is released in every case. On success this only drops the
                ' reference, and the visible Excel window stays open.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(XL)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The flag both shows or hides the selector and its label and fixes its index, so with the
    ''' flag off the hidden combo still supplies index 1 to the query.
    ''' </summary>
    Private Sub ValidaEsNorberia()
        OPERACION = CLS_PARAMETROS.GetEsNorberia
        Label39.Visible = OPERACION
        cmbOperacion.Visible = OPERACION
        cmbOperacion.SelectedIndex = CInt(IIf(OPERACION, 0, 1))
    End Sub

End Class
End Namespace
