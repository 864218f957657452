' Builds an accounting policy for a chosen company, payroll type and period, shows its movements
' in a grid, and can export them to Excel or open an error report. On load, cascading combos are
' filled: the company list drives the payroll types, which drive the periods. The lcontinua flag
' keeps the change handlers quiet until loading finishes. The accept button checks the period,
' fetches the policy rows and shows charge, credit and difference totals. It allows export only
' when the difference is zero and no errors are reported, and each of its three outcomes is
' written to the user log through CreaBitacora.
Namespace ESPIRIT.LAYOUTS
Public Class NL720010
    Inherits System.Windows.Forms.Form

    Dim dtPERIODOS As DataTable
    Dim dtEMPRESAS As DataTable
    Dim dtTIPONOMINAS As DataTable
    Dim dtPOLIZA As DataTable
    Dim dtERRORES As DataTable
    ''' <summary>
    ''' False while the form loads, so the SelectedIndexChanged handlers skip refiltering when
    ''' DataSource assignments fire them; Load sets it True as its last step.
    ''' </summary>
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' _filtroempresa and _filtrotiponomina hold the selected company and payroll keys;
    ''' FiltraTipoNomina and FiltraPeriodos set them, and the accept button reuses them for the
    ''' query and the log text.
    ''' </summary>
    Dim _filtroempresa As String
    Dim _filtrotiponomina As String

    'CONTROLA LA BITACORA
    Dim _descripcionBITA As String

#Region " Código generado por el Diseñador de Windows Forms "
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Order matters here: the grid style is built first, then defaults are set, then the catalog
    ''' cascade runs while lcontinua is still False.
    ''' </summary>
    Private Sub NL720010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'ESTILO TABLEAS DATA GRID
        SetTableStyle_()

        ' Index 0 is the policy type that needs the existing-calculation check in btnAceptar_Click
        ' and keeps pnlFiniquitos hidden; setting it here also raises
        ' cmbTipoPoliza_SelectedIndexChanged.
        cmbTipoPoliza.SelectedIndex = 0
        dtpDel.Value = Now.Date
        dtpAl.Value = Now.Date
        ' The error label and button stay hidden until a generated policy reports errors.
        Label4.Visible = False
        btnErrores.Visible = False


        'LLENAMOS COMBOS
        SetCatalogosGenerales()

        ' Export stays disabled until a policy with rows and a zero difference is loaded.
        btnExcel.Enabled = False

        lcontinua = True

    End Sub

    ''' <summary>
    ''' Loads the companies allowed for the logged-in user and starts the cascade; a missing or
    ''' empty result disables all three combos and stops there.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        'llena combo de empresa
        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())
        If Not dtEMPRESAS Is Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtEMPRESAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' The handler fired by this selection does nothing during Load, so FiltraTipoNomina is
            ' called directly below.
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)

            FiltraTipoNomina()
        Else
            HabilitaDesa(False)
        End If

    End Sub

    Private Sub FiltraTipoNomina()

        ' Reads the company key through ValueMember CLAVE_COMPANIA; the catalog query gets the
        ' trimmed value, but the untrimmed one is kept for the later queries.
        _filtroempresa = cmbEmpresa.SelectedValue
        'filtramos la nomina por la empresa seleccionada
        dtTIPONOMINAS = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim(), _filtroempresa.Trim)
        If Not dtTIPONOMINAS Is Nothing AndAlso dtTIPONOMINAS.Rows.Count > 0 Then
            cmbNomina.DataSource = dtTIPONOMINAS
            cmbNomina.DisplayMember = "descripcion"
            cmbNomina.ValueMember = "CLAVE_NOMINA"
            cmbNomina.SelectedIndex = 0
            HabilitaDesa(True)

            FiltraPeriodos()
        Else
            HabilitaDesa(False)
        End If

    End Sub

    ''' <summary>
    ''' Periods have no ValueMember, so the displayed Periodo text is what the accept button sends
    ''' as the period key.
    ''' </summary>
    Private Sub FiltraPeriodos()

        _filtrotiponomina = cmbNomina.SelectedValue
        'filtramos por la empresa y nomina
        dtPERIODOS = CLS_PERIODO.GetFrecuenciasPeriodosTodos(_filtroempresa, _filtrotiponomina)
        If Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then
            cmbPeriodos.DataSource = dtPERIODOS
            cmbPeriodos.DisplayMember = "Periodo"
            cmbPeriodos.SelectedIndex = 0
            HabilitaDesa(True)
        Else
            HabilitaDesa(False)
        End If

    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control the same way Tab does.
    ''' </summary>
    Private Sub NL720010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        'Aqui controlamos que cuando oprimen la tecla ENTER
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If


    End Sub

    Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalir.Click

        ' Disposing the form closes it.
        Dispose(True)

    End Sub

    ''' <summary>
    ''' Enables or disables the company, payroll and period combos together; each catalog load calls
    ''' it with whether its query returned rows.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)

        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbPeriodos.Enabled = Valor

    End Sub

    ''' <summary>
    ''' After load, a company change reloads the payroll types, which in turn reloads the periods.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then FiltraTipoNomina()
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lcontinua Then FiltraPeriodos()
    End Sub

    ''' <summary>
    ''' For policy type index 0 the period must already have a calculation; otherwise the attempt is
    ''' logged and the method stops before any query.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        If cmbTipoPoliza.SelectedIndex = 0 Then
            If CLS_LAYOUTS.ValidaExistePeriodoPolizaContpaq(cmbPeriodos.Text.Trim()) = False Then
                'bitacora
                _descripcionBITA = ""
                _descripcionBITA = "POLIZA CONTABLE CONTPAQ"
                _descripcionBITA += ", Empresa: " & Trim(_filtroempresa)
                _descripcionBITA += ", Nomina: " & Trim(_filtrotiponomina)
                _descripcionBITA += ", Periodo : " & cmbPeriodos.Text.Trim()
                _descripcionBITA += ", No Existe calculo en periodo seleccionado"
                CreaBitacora()

                Label3.Text = "Movimientos : 0"
                MessageBox.Show("No existe calculo del periodo seleccionado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        ' The policy type code is the first character of the trimmed combo text, so an item text
        ' of "Abc" sends "A"; both picked dates are sent as they are.
        dtPOLIZA = CLS_LAYOUTS.GetPolizaContPaq(_filtroempresa, _filtrotiponomina, cmbPeriodos.Text.Trim(), Mid(cmbTipoPoliza.Text.Trim(), 1, 1),
                                                dtpDel.Value, dtpAl.Value)
        If Not dtPOLIZA Is Nothing AndAlso dtPOLIZA.Rows.Count > 0 Then

            dgDatos.DataSource = dtPOLIZA
            btnExcel.Enabled = True

            ' Row count with thousands separators, so 1234 rows shows "Movimientos : 1,234".
            Label3.Text = "Movimientos : " & Format(dtPOLIZA.Rows.Count, "#,##0")
            ' The totals are read from the first row only, so the query has to put SUMA_CARGO,
            ' SUMA_CREDITO and DIFERENCIA there.
            Dim row As DataRow = dtPOLIZA.Rows(0)
            Dim _sumacargo As Double = row("SUMA_CARGO")
            Dim _sumacredito As Double = row("SUMA_CREDITO")
            Dim _diferencia As Double = row("DIFERENCIA")
            Label5.Text = "Cargo: " & Format(_sumacargo, "#,##0.00")
            Label6.Text = "Credito: " & Format(_sumacredito, "#,##0.00")
            Label8.Text = "Diferencia: " & Format(_diferencia, "#,##0.00")
            ' An unbalanced policy blocks export: cargo 1500.00 and credito 1499.50 give
            ' "Diferencia: 0.50", and export is disabled.
            If _diferencia <> 0 Then
                Label8.Visible = True
                btnExcel.Enabled = False
            End If

            MessageBox.Show("Poliza Generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Error detection runs after the policy is generated and also disables export;
            ' _conerror records SI or NO for the log.
            Dim _conerror As String = "NO"

            'Aqui validamos si existen errores
            If CLS_LAYOUTS.ValidaExistenErroresContpaq() Then
                Label4.Visible = True
                btnErrores.Visible = True
                btnExcel.Enabled = False
                _conerror = "SI"
                MessageBox.Show("Se presentaron errores", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            'bitacora
            _descripcionBITA = ""
            _descripcionBITA = "POLIZA CONTABLE CONTPAQ"
            _descripcionBITA += ", Empresa: " & Trim(_filtroempresa)
            _descripcionBITA += ", Nomina: " & Trim(_filtrotiponomina)
            _descripcionBITA += ", Periodo : " & cmbPeriodos.Text.Trim()
            _descripcionBITA += ", Tipo Poliza : " & cmbTipoPoliza.Text.Trim()
            _descripcionBITA += ", Del : " & dtpDel.Value.ToShortDateString()
            _descripcionBITA += ", Al : " & dtpAl.Value.ToShortDateString()
            _descripcionBITA += ", Cargos : " & Format(_sumacargo, "#,##0.00")
            _descripcionBITA += ", Creditos : " & Format(_sumacredito, "#,##0.00")
            _descripcionBITA += ", Diferencia : " & Format(_diferencia, "#,##0.00")
            _descripcionBITA += ", Con Error : " & _conerror.Trim()
            CreaBitacora()

        Else

            'bitacora
            _descripcionBITA = ""
            _descripcionBITA = "POLIZA CONTABLE CONTPAQ"
            _descripcionBITA += ", Empresa: " & Trim(_filtroempresa)
            _descripcionBITA += ", Nomina: " & Trim(_filtrotiponomina)
            _descripcionBITA += ", Periodo : " & cmbPeriodos.Text.Trim()
            _descripcionBITA += ", Tipo Poliza : " & cmbTipoPoliza.Text.Trim()
            _descripcionBITA += ", Del : " & dtpDel.Value.ToShortDateString()
            _descripcionBITA += ", Al : " & dtpAl.Value.ToShortDateString()
            _descripcionBITA += ", Existe el periodo SIN MOVIMIENTOS"
            CreaBitacora()

            ' A period that exists but returns no rows clears the grid, and the empty result has
            ' already been logged.
            dgDatos.DataSource = Nothing
            btnExcel.Enabled = False
            Label3.Text = "Movimientos : 0"
            MessageBox.Show("No existen movimientos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub btnExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' All three buttons are disabled during the export and re-enabled afterwards;
        ' ExportaDataGridToExcel catches its own exceptions, so the re-enabling lines run even
        ' when the export fails.
        btnAceptar.Enabled = False
        btnExcel.Enabled = False
        btnSalir.Enabled = False
        ExportaDataGridToExcel(dgDatos)
        btnAceptar.Enabled = True
        btnExcel.Enabled = True
        btnSalir.Enabled = True
    End Sub

    ''' <summary>
    ''' Exporta datos del DataGrid a EXCEL
    ''' </summary>
    ''' <param name="Datos"></param>
    ''' <remarks></remarks>
    Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim Excel As Object = Nothing
        Dim Fila As DataRow
        Dim Columna As DataColumn
        Dim Row As Integer
        Dim Col As Integer
        Dim TColumn As Integer
        ' Headers and mapping names from the first table style go here, with room for 100 columns;
        ' the style built by SetTableStyle_ has five.
        Dim Encabezado(99) As String
        Dim Field(99) As String
        Dim Cuenta As Integer
        Dim DGTableStyle As DataGridTableStyle
        Dim DGColumnStyle As DataGridColumnStyle

        Try
            ' A null DataSource means no accept has produced rows, so a message is shown and Excel
            ' is never started.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            Row = 1
            Col = 0
            Cuenta = 0
            ' Column order and headers come from the grid's table style, not from the DataTable,
            ' so only the styled columns are exported, in grid order.
            If Not Datos.TableStyles(0) Is Nothing Then
                DGTableStyle = Datos.TableStyles(0)
                'RECORRE COLUMNAS
                For Each DGColumnStyle In DGTableStyle.GridColumnStyles
                    Encabezado(Cuenta) = DGColumnStyle.HeaderText
                    Field(Cuenta) = DGColumnStyle.MappingName
                    Cuenta += 1
                Next
            End If

            'CREA APLICACION EXCEL
            Excel = CreateObject("Excel.Application")

            ' The thread culture is switched to en-US before the late-bound Excel calls and is not
            ' restored in this method, so later formatting on this thread also uses en-US.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")


            'Add a new workbook.
            With Excel
                ' One sheet per new workbook, so Worksheets(1) is the only sheet.
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                'GRABA ENCABEZADOS
                For Col = 0 To Cuenta - 1
                    ' Excel cells are 1-based, so array index Col writes to column Col + 1;
                    ' headers go on row 1 and data starts on row 2.
                    .Cells(Row, Col + 1).Value = Encabezado(Col)
                Next Col

                Row += 1
                'GRABA DATOS
                For Each Fila In CType(Datos.DataSource, DataTable).Rows
                    Col = 1
                    TColumn = 0
                    For Col = 0 To Cuenta - 1
                        ' Each value is looked up by mapping name, so every styled column must
                        ' exist in the DataTable; otherwise the lookup throws and the catch shows
                        ' the message.
                        .Cells(Row, Col + 1).value = Fila(Field(Col))
                    Next Col
                    Row += 1
                Next

                'MUESTRA EXCEL
                Excel.Visible = True
            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)

        Finally
            ' Releases the COM reference held by this method, also after a failure.
            If Not Excel Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(Excel)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Adds five columns to the grid's first table style, which must already exist; their mapping
    ''' names are the column names the policy query has to return.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim ColumnWidth As DataGridTextBoxColumn

        Try

            dgDatos.AllowNavigation = True
            Dim GridStyle As DataGridTableStyle = dgDatos.TableStyles(0)

            ColumnWidth = New DataGridTextBoxColumn
            ColumnWidth.MappingName = "CUENTA"
            ColumnWidth.HeaderText = "Cuenta"
            ColumnWidth.Alignment = HorizontalAlignment.Left
            ColumnWidth.Width = 82
            GridStyle.GridColumnStyles.Add(ColumnWidth)

            ColumnWidth = New DataGridTextBoxColumn
            ColumnWidth.MappingName = "CARGO"
            ColumnWidth.HeaderText = "Cargo"
            ColumnWidth.Alignment = HorizontalAlignment.Right
            ColumnWidth.Width = 81
            ColumnWidth.NullText = ""
            ' Format "##,###0.00" shows 12345.6 as 12,345.60, and the empty NullText shows nulls
            ' as blank cells.
            ColumnWidth.Format = "##,###0.00"
            GridStyle.GridColumnStyles.Add(ColumnWidth)


            ColumnWidth = New DataGridTextBoxColumn
            ColumnWidth.MappingName = "CREDITO"
            ColumnWidth.HeaderText = "Credito"
            ColumnWidth.Alignment = HorizontalAlignment.Right
            ColumnWidth.Width = 81
            ColumnWidth.NullText = ""
            ColumnWidth.Format = "##,###0.00"
            GridStyle.GridColumnStyles.Add(ColumnWidth)


            ColumnWidth = New DataGridTextBoxColumn
            ColumnWidth.MappingName = "DEPARTAMENTO"
            ColumnWidth.HeaderText = "Departamento"
            ColumnWidth.Alignment = HorizontalAlignment.Left
            ColumnWidth.Width = 200
            ColumnWidth.NullText = ""
            GridStyle.GridColumnStyles.Add(ColumnWidth)

            ColumnWidth = New DataGridTextBoxColumn
            ColumnWidth.MappingName = "CONCEPTO"
            ColumnWidth.HeaderText = "Concepto"
            ColumnWidth.Alignment = HorizontalAlignment.Left
            ColumnWidth.Width = 200
            ColumnWidth.NullText = ""
            GridStyle.GridColumnStyles.Add(ColumnWidth)

            ' The grid is display-only.
            GridStyle.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)
        End Try
    End Sub

    Private Sub btnErrores_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnErrores.Click
        Try
            ' Logs the report on through the viewer's ReporteLogon before assigning it as the
            ' source, then shows the viewer modally.
            Dim rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument = New NL720010_R
            Dim Oficio As New CR_VISOR
            Oficio.ReporteLogon(rpt)
            Oficio.crvVisor.ReportSource = rpt
            Oficio.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("btnErrores_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes _descripcionBITA to the user log with the login, the executable path plus form name,
    ''' and the machine name. Mid keeps at most 2000 characters, so a 2500-character text keeps its
    ''' first 2000. Errors are shown rather than thrown, so the caller continues.
    ''' </summary>
    Private Sub CreaBitacora()

        Try

            'Creamos objeto
            Dim BITACORA As New CLS_PARAMETROS

            'Recortamos la cadena a 2000 caracteres
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            'Creamos Bitacora
            With BITACORA
                .Bita_Fecha = Now.Date
                ' The time is stored separately in 24-hour form, for example 14:05:09.
                .Bita_Hora = Format(System.DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try

    End Sub

    Private Sub cmbTipoPoliza_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoPoliza.SelectedIndexChanged
        ' Index 0 hides pnlFiniquitos; any other policy type shows it.
        pnlFiniquitos.Visible = IIf(cmbTipoPoliza.SelectedIndex = 0, False, True)
    End Sub
End Class
End Namespace
