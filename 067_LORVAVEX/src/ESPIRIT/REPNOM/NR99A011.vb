' Loads fiscal payroll or settlement receipt detail rows for one company, payroll type, period and
' date range, shows them in a grid with totals, and exports them. The caller sets the public
' properties before the form loads, because Load runs MostrarDetalles, which reads them.
' MostrarDetalles picks one of four catalog queries by Version, stores the rows in dtDETRECIBOS
' and the summary in dtRESUMEN, and chooses between the export and error buttons. Export then
' branches on cmbFormato to one of three paths: Excel, a pipe-delimited text file grouped by
' employee, or a per-branch insert into interface tables in databases found through the
' deserialized project list. The text path reuses the file name and filter that
' cmbFormato_SelectedIndexChanged prepares.
Option Strict Off
Option Explicit On

Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace ESPIRIT.REPNOM

Public Class NR99A011
    Dim da As PROCNASA.DataAccess.DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    ''' <summary>
    ''' Detail rows from the last catalog query. The grid, the search filter and the per-branch
    ''' export all read this same table, so replacing it changes what each of them sees.
    ''' </summary>
    Dim dtDETRECIBOS As DataTable
    ''' <summary>
    ''' Branch catalog for the current user and company. DetallesPorSucursal looks up CLAVE_SUCURSAL
    ''' here to get ID_RECIBONET and DES_SUCURSAL.
    ''' </summary>
    Dim dtSUCURSALESUUID As DataTable
    ''' <summary>
    ''' Set to True at the end of Load. MostrarDetalles catches its own exceptions, so True does not
    ''' mean that rows were loaded.
    ''' </summary>
    Dim lcontinua As Boolean = False

    ''' <summary>
    ''' Company key. MostrarDetalles trims it, so it must be set before the form loads.
    ''' </summary>
    Dim _cveemp As String
    Dim _TipoNomina As String
    Dim _Periodo As String
    ''' <summary>
    ''' Passed to every catalog query version.
    ''' </summary>
    Dim _EstadoFIn As Integer
    ''' <summary>
    ''' Value 0 gives the "Nominas_Fiscales" file prefix and any other value gives
    ''' "Finiquitos_Fiscales". A value of 1 also turns on the check for negative SUBTOTAL.
    ''' </summary>
    Dim _TipoRecibo As Integer
    Dim _fechaIni As Date
    Dim _fechaFin As Date

    ''' <summary>
    ''' Save dialog filter, set together with fileName and _extension each time the format combo
    ''' changes.
    ''' </summary>
    Dim FiltroFiles As String
    ''' <summary>
    ''' Default save path. LeeCarpeta overwrites it with the accepted dialog path, so the next
    ''' dialog starts from the last chosen file.
    ''' </summary>
    Dim fileName As String
    Dim _extension As String
    Dim _version As Integer
    ''' <summary>
    ''' File prefix chosen in MostrarDetalles. It must be set before cmbFormato.SelectedIndex is
    ''' assigned, because the index-changed handler reads it.
    ''' </summary>
    Dim _PrefijoArchivo As String
    ''' <summary>
    ''' Summary table. MostrarDetalles reads TOTAL_EMPLEADOS and TOTAL_PAGADO from its first row and
    ''' checks every row for ERROR='SI'.
    ''' </summary>
    Dim dtRESUMEN As DataTable
    ''' <summary>
    ''' Passed only to the version 0, 1 and 2 queries.
    ''' </summary>
    Private _segmento As Integer
    'Variables de Configuracion
    Dim _ValNeg As String
    Dim _EmpAus As String
    Dim _RegCont As Integer

    ''' <summary>
    ''' Passed only to the version 0 and 1 queries.
    ''' </summary>
    Public Property RegCont As Integer
        Get
            Return _RegCont
        End Get
        Set(value As Integer)
            _RegCont = value
        End Set
    End Property
    ''' <summary>
    ''' Trimmed and passed only to the version 0 and 1 queries, so it must not be Nothing for those
    ''' versions.
    ''' </summary>
    Public Property EmpAus As String
        Get
            Return _EmpAus
        End Get
        Set(value As String)
            _EmpAus = value
        End Set
    End Property
    ''' <summary>
    ''' Trimmed and passed only to the version 0 and 1 queries, so it must not be Nothing for those
    ''' versions.
    ''' </summary>
    Public Property ValNeg As String
        Get
            Return _ValNeg
        End Get
        Set(value As String)
            _ValNeg = value
        End Set
    End Property
    Public Property Segmento As Integer
        Get
            Return _segmento
        End Get
        Set(value As Integer)
            _segmento = value
        End Set
    End Property

    ''' <summary>
    ''' Selects the catalog query: 0, 1, 2 or 3. Any other value runs no query, leaving dtDETRECIBOS
    ''' as it was, which is Nothing on first load. Version 0 also gives the "12" file name suffix
    ''' and every other version gives "11".
    ''' </summary>
    Public Property Version As Integer
        Get
            Return _version
        End Get
        Set(value As Integer)
            _version = value
        End Set
    End Property

    Public Property cveemp() As String
        Get
            Return _cveemp
        End Get
        Set(ByVal value As String)
            _cveemp = value
        End Set
    End Property
    Public Property TipoNomina() As String
        Get
            Return _TipoNomina
        End Get
        Set(ByVal value As String)
            _TipoNomina = value
        End Set
    End Property

    ''' <summary>
    ''' Trimmed before use, so it must be set before the form loads.
    ''' </summary>
    Public Property Periodo() As String
        Get
            Return _Periodo
        End Get
        Set(ByVal value As String)
            _Periodo = value
        End Set
    End Property

    Public Property EstadoFIn() As Integer
        Get
            Return _EstadoFIn
        End Get
        Set(ByVal value As Integer)
            _EstadoFIn = value
        End Set
    End Property

    Public Property TipoRecibo() As Integer
        Get
            Return _TipoRecibo
        End Get
        Set(ByVal value As Integer)
            _TipoRecibo = value
        End Set
    End Property

    Public Property fechaIni() As Date
        Get
            Return _fechaIni
        End Get
        Set(ByVal value As Date)
            _fechaIni = value
        End Set
    End Property

    Public Property fechaFin() As Date
        Get
            Return _fechaFin
        End Get
        Set(ByVal value As Date)
            _fechaFin = value
        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent must run first, because Load and every handler below touch the controls
    ''' it creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' SetCatalogosGenerales_ runs the whole load. Any exception that escapes it is shown with the
    ''' method name as a prefix.
    ''' </summary>
    Private Sub NR99A011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            SetCatalogosGenerales_()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NR99A011_Load  : " & ex.Message)
        End Try
    End Sub
    Private Sub NR99A011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
   Handles MyBase.KeyDown
        ' Enter moves focus forward like Tab, so keyboard users can step through the fields.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub
    Private Sub SetCatalogosGenerales_()
        ' Starts hidden. MostrarDetalles shows it again only when a settlement has negative
        ' subtotals.
        Label9.Visible = False
        MostrarDetalles()
    End Sub
    Private Sub MostrarDetalles()
        Try
            ' Example: TipoRecibo 1 with Version 0 and text format later gives the default path
            ' MyDocuments\Finiquitos_Fiscales12.txt.
            _PrefijoArchivo = IIf(_TipoRecibo = 0, "Nominas_Fiscales", "Finiquitos_Fiscales")
            ' Resets the progress bar and re-enables the buttons before the query runs.
            Deshabilita_barra()
            ' Assigning the index raises SelectedIndexChanged when the index was different, and
            ' that handler builds the default Excel file name from _PrefijoArchivo set just above.
            cmbFormato.SelectedIndex = 0
            ' Loaded here so that it is ready before any per-branch export.
            dtSUCURSALESUUID = CLS_CATALOGOS.GetCatalogoSucursalesUUID(gUSUARIO.Login, _cveemp.Trim)
            ' Versions 0 and 1 take the full argument list. Version 2 drops ValNeg, EmpAus and
            ' RegCont, and version 3 also drops the segment.
            Select Case _version
                Case 0
                    dtDETRECIBOS = CLS_CATALOGOS.GetDetallesRecibosFiscales40(_cveemp.Trim, _TipoRecibo, _TipoNomina.Trim, _Periodo.Trim, _EstadoFIn, _fechaIni, _fechaFin, gUSUARIO.Login.Trim, _segmento, _ValNeg.Trim, _EmpAus.Trim, _RegCont)
                Case 1
                    dtDETRECIBOS = CLS_CATALOGOS.GetDetallesRecibosFiscales12C(_cveemp.Trim, _TipoRecibo, _TipoNomina.Trim, _Periodo.Trim, _EstadoFIn, _fechaIni, _fechaFin, gUSUARIO.Login.Trim, _segmento, _ValNeg.Trim, _EmpAus.Trim, _RegCont)
                Case 2
                    dtDETRECIBOS = CLS_CATALOGOS.GetDetallesRecibosFiscales12A(_cveemp.Trim, _TipoRecibo, _TipoNomina.Trim, _Periodo.Trim, _EstadoFIn, _fechaIni, _fechaFin, gUSUARIO.Login.Trim, _segmento)
                Case 3
                    dtDETRECIBOS = CLS_CATALOGOS.GetDetallesRecibosFiscales11(_cveemp.Trim, _TipoRecibo, _TipoNomina.Trim, _Periodo.Trim, _EstadoFIn, _fechaIni, _fechaFin, gUSUARIO.Login.Trim)
            End Select

            ' Fetched without arguments, after the detail query. The reads of Rows(0) below assume
            ' that it returns at least one row whenever details exist.
            dtRESUMEN = CLS_CATALOGOS.GetResumenFiscales12A()
            ' The empty case covers both a query that returned Nothing and a Version outside 0 to
            ' 3.
            If Not dtDETRECIBOS Is Nothing AndAlso dtDETRECIBOS.Rows.Count > 0 Then
                dgDatos.DataSource = dtDETRECIBOS
                ' Columns keep their own widths instead of being squeezed to fit the grid, so wide
                ' layouts scroll horizontally.
                GridView1.OptionsView.ColumnAutoWidth = False
                btnExportar.Enabled = True
                ' Example: 12345 rows display as "Movimientos : 12,345".
                Label2.Text = "Movimientos : " & Format(dtDETRECIBOS.Rows.Count, "###,##0")
                'Nuevo
                Label6.Text = "Empleados : " & Format(dtRESUMEN.Rows(0)("TOTAL_EMPLEADOS"), "###,##0")
                ' Example: a total of 1234.5 displays as "Total Pagado : 1,234.50".
                Label7.Text = "Total Pagado : " & Format(dtRESUMEN.Rows(0)("TOTAL_PAGADO"), "###,##0.00")
                'Fin Nuevo
                If _TipoRecibo = 1 Then
                    ' Only settlements are checked. The label is shown if at least one detail row
                    ' has a negative SUBTOTAL.
                    Dim rowsNEG() As DataRow = dtDETRECIBOS.Select("SUBTOTAL < 0")
                    Label9.Visible = IIf(rowsNEG.Length > 0, True, False)
                End If

                ' Any summary row marked ERROR='SI' blocks export: the export button is hidden and
                ' the errors button, which opens the error dialog, is shown instead.
                Dim rowsERRORES() As DataRow = dtRESUMEN.Select("ERROR='SI'")
                If rowsERRORES.Length > 0 Then
                    btnExportar.Visible = False
                    BtnErrores.Visible = True
                    MessageBox.Show("Se Presentaron ERRORES al Generar Movimientos de Recibos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    btnExportar.Enabled = True
                    BtnErrores.Visible = False
                    MessageBox.Show("Movimientos de Recibos Generados Correctamente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Else
                ' With no rows the grid is unbound. Later handlers that read dgDatos.DataSource
                ' then get Nothing and report it through their own catch blocks.
                Label2.Text = "Movimientos: 0"
                dgDatos.DataSource = Nothing
                btnExportar.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("MostrarDetalles  : " & ex.Message)
        End Try
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' Habilita_barra disables both buttons for the duration of the export. Finally restores
        ' them even when an export throws.
        Try
            Habilita_barra()
            ' Index 0 is Excel through the shared grid helper, 1 is the pipe-delimited text file,
            ' and 2 is the per-branch interface insert.
            If cmbFormato.SelectedIndex = 0 Then
                MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(dgDatos)
            ElseIf cmbFormato.SelectedIndex = 1 Then
                ' LeeCarpeta fills txtRuta, the path the text export writes to, and returns True
                ' only when the dialog was accepted.
                If LeeCarpeta() Then ExportaDataGridToTexto12(dgDatos)
            ElseIf cmbFormato.SelectedIndex = 2 Then
                ExportaReciboNET()
            End If
        Catch ex As Exception
            MessageBox.Show("btnExportar_Click  : " & ex.Message)
        Finally
            Deshabilita_barra()
        End Try
    End Sub
    ''' <summary>
    ''' The progress range is set here only for the text format. The branch export sets its own
    ''' maximum for each branch.
    ''' </summary>
    Private Sub Habilita_barra()
        If cmbFormato.SelectedIndex = 1 Then
            ' The range is the full table row count, matching the text export, which walks every
            ' row of the table whatever search filter the view has.
            Dim dt As DataTable = dgDatos.DataSource
            Label5.Visible = True
            ProgressBar1.Visible = True
            ProgressBar1.Value = 0
            ProgressBar1.Maximum = dt.Rows.Count
        End If
        btnExportar.Enabled = False
        btnCancelar.Enabled = False
    End Sub
    ''' <summary>
    ''' Value is zeroed before Maximum drops to 0, so it never sits above the maximum.
    ''' </summary>
    Private Sub Deshabilita_barra()
        Label5.Visible = False
        ProgressBar1.Visible = False
        btnExportar.Enabled = True
        btnCancelar.Enabled = True
        ProgressBar1.Value = 0
        ProgressBar1.Maximum = 0
    End Sub
    ''' <summary>
    ''' Writes one block per employee: FE, FD and GT header lines from the employee's first row,
    ''' then DP or DD lines for P or D rows, and a DH line when HORASEXTRA is not zero. The block
    ''' closes with EscribeDI on the employee's last row and then FR. Rows must arrive grouped by
    ''' NUMEMPLEADO, because a change of number starts a new block. An employee whose rows are split
    ''' apart gets two blocks.
    ''' </summary>
    Private Sub ExportaDataGridToTexto11(ByVal Datos As DataGrid)
        ' Opening the writer creates or overwrites the file at txtRuta before the loop starts.
        Dim fso As New System.IO.StreamWriter(txtRuta.Text.Trim)
        Dim row As DataRow
        Dim salida As String
        Dim dtTable As DataTable
        Dim Empleado As String = ""
        Dim PrimerEmpleado As Boolean = True
        Dim con As Integer = 0
        ' Holds the previous row. When the employee number changes it is the last row of the block
        ' being closed, which is where EscribeDI reads the incapacity fields.
        Dim ant As DataRow = Nothing

        dtTable = Datos.DataSource

        Try
        For Each row In dtTable.Rows
            ' The label shows the progress value before this row's increment, so it lags one row
            ' behind.
            Label5.Text = "Exportando ... " & RTrim(row("NUMEMPLEADO").ToString) & " Registro : " & ProgressBar1.Value
            con = con + 1
            ProgressBar1.Value = con
            ' Example: rows for employees A, A, B produce FE/FD/GT(A), A's lines, DI(last A row)
            ' and FR, then FE/FD/GT(B), B's lines, and after the loop DI(B) and FR.
            If RTrim(row("NUMEMPLEADO").ToString) <> Empleado Then
                If Not PrimerEmpleado Then
                    EscribeDI(fso, ant)

                    salida = "FR"
                    fso.WriteLine(salida)
                End If
                PrimerEmpleado = False

                Empleado = RTrim(row("NUMEMPLEADO").ToString)
                salida = "FE|"

                salida = salida & RTrim(row("SERIE").ToString) & "|"
                salida = salida & RTrim(row("SUCURSAL").ToString) & "|"
                salida = salida & RTrim(row("MONEDA").ToString) & "|"
                salida = salida & RTrim(row("TIPODECAMBIO").ToString) & "|"
                salida = salida & RTrim(row("NOCONTROL").ToString) & "|"
                salida = salida & RTrim(row("METODODEPAGO").ToString) & "|"
                salida = salida & RTrim(row("CONDICIONESDEPAGO").ToString) & "|"
                salida = salida & RTrim(row("FORMADEPAGO").ToString) & "|"
                salida = salida & RTrim(row("RFC").ToString) & "|"
                salida = salida & RTrim(row("RAZONSOCIAL").ToString) & "|"
                salida = salida & RTrim(row("CALLE").ToString) & "|"
                salida = salida & RTrim(row("NOEXTERIOR").ToString) & "|"
                salida = salida & RTrim(row("NOINTERIOR").ToString) & "|"
                salida = salida & RTrim(row("REFERENCIA").ToString) & "|"
                salida = salida & RTrim(row("COLONIA").ToString) & "|"
                salida = salida & RTrim(row("LOCALIDAD").ToString) & "|"
                salida = salida & RTrim(row("MUNICIPIO").ToString) & "|"
                salida = salida & RTrim(row("ESTADO").ToString) & "|"
                salida = salida & RTrim(row("PAIS").ToString) & "|"
                salida = salida & RTrim(row("CODIGOPOSTAL").ToString) & "|"
                salida = salida & RTrim(row("EMAIL").ToString) & "|"
                salida = salida & RTrim(row("SUBTOTAL").ToString) & "|"
                salida = salida & RTrim(row("IVAIMPORTE").ToString) & "|"
                salida = salida & RTrim(row("TOTAL").ToString)
                fso.WriteLine(salida)
                salida = "FD|"
                salida = salida & RTrim(row("CONCEPTOPAGO").ToString)
                fso.WriteLine(salida)
                salida = "GT|"
                salida = salida & RTrim(row("REGISTROPATRONAL").ToString) & "|"
                salida = salida & RTrim(row("NUMEMPLEADO").ToString) & "|"
                salida = salida & RTrim(row("CURP").ToString) & "|"
                salida = salida & RTrim(row("TIPOREGIMEN").ToString) & "|"
                salida = salida & RTrim(row("NUMSEGURIDADSOCIAL").ToString) & "|"
                ' Dates are written as yyyy-MM-dd, whatever the culture.
                salida = salida & Format(row("FECHAPAGO"), "yyyy-MM-dd") & "|"
                salida = salida & Format(row("FECHAINICIALPAGO"), "yyyy-MM-dd") & "|"
                salida = salida & Format(row("FECHAFINALPAGO"), "yyyy-MM-dd") & "|"
                salida = salida & RTrim(row("NUMDIASPAGADOS").ToString) & "|"
                salida = salida & RTrim(row("DEPARTAMENTO").ToString) & "|"
                salida = salida & RTrim(row("CLABE").ToString) & "|"
                salida = salida & RTrim(row("BANCO").ToString) & "|"
                salida = salida & Format(row("FECHAINICIORELLABORAL"), "yyyy-MM-dd") & "|"
                salida = salida & RTrim(row("ANTIGUEDAD").ToString) & "|"
                salida = salida & RTrim(row("PUESTO").ToString) & "|"
                salida = salida & RTrim(row("TIPOCONTRATO").ToString) & "|"
                salida = salida & RTrim(row("TIPOJORNADA").ToString) & "|"
                salida = salida & RTrim(row("PERIODICIDADPAGO").ToString) & "|"
                salida = salida & RTrim(row("SALARIOBASECOTAPOR").ToString) & "|"
                salida = salida & RTrim(row("RIESGOPUESTO").ToString) & "|"
                salida = salida & RTrim(row("SALARIODIARIOINTEGRADO").ToString)
                fso.WriteLine(salida)
            End If

            ' Only P and D movements produce a detail line here. Other movement types contribute
            ' only the DH line below.
            If RTrim(row("TIPOMOVIMIENTO").ToString) = "P" Or RTrim(row("TIPOMOVIMIENTO").ToString) = "D" Then
                If RTrim(row("TIPOMOVIMIENTO").ToString) = "P" Then
                    salida = "DP|"
                Else
                    salida = "DD|"
                End If
                salida = salida & RTrim(row("TIPOPERCEPCION_DEDUCCION").ToString) & "|"
                salida = salida & RTrim(row("CLAVE").ToString) & "|"
                salida = salida & RTrim(row("CONCEPTO").ToString) & "|"
                salida = salida & RTrim(row("IMPORTEGRAVADO").ToString) & "|"
                salida = salida & RTrim(row("IMPORTEEXENTO").ToString)
                fso.WriteLine(salida)
            End If
            ' CInt on the text form throws on an empty or non-numeric value. The Finally block
            ' still closes the file, but the file is not opened afterwards.
            If CInt(row("HORASEXTRA").ToString) <> 0 Then
                salida = "DH|"
                salida = salida & RTrim(row("DIASHORASEXTRA").ToString) & "|"
                salida = salida & RTrim(row("TIPOHORASEXTRA").ToString) & "|"
                salida = salida & RTrim(row("HORASEXTRA").ToString) & "|"
                salida = salida & RTrim(row("IMPORTEPAGADOHORASEXTRA").ToString)
                fso.WriteLine(salida)
            End If
            ant = row
        Next

        ' ant stays Nothing only for an empty table. Even then a lone FR is written.
        If Not ant Is Nothing Then EscribeDI(fso, ant)
        salida = "FR"
        fso.WriteLine(salida)
        Finally
            fso.Close()
        End Try
        ' Opens the finished file with the program associated with its extension. This runs only
        ' after the writer is closed.
        System.Diagnostics.Process.Start(txtRuta.Text.Trim)
    End Sub
    ''' <summary>
    ''' DI record of ExportaDataGridToTexto11, taken from an employee's last row. Nothing is
    ''' written when DIASINCAPACIDAD is 0.
    ''' </summary>
    Private Sub EscribeDI(ByVal fso As System.IO.StreamWriter, ByVal ant As DataRow)
        Dim salida As String
        ' The same CInt conversion as the overtime check: a value between -0.5 and 0.5, such as
        ' 0.4, converts to 0, and no DI line is written.
        If CInt(ant("DIASINCAPACIDAD").ToString) <> 0 Then
            salida = "DI|"
            salida = salida & RTrim(ant("DIASINCAPACIDAD").ToString) & "|"
            salida = salida & RTrim(ant("TIPOINCAPACIDAD").ToString) & "|"
            salida = salida & RTrim(ant("DESCUENTOINCAPACIDAD").ToString)
            fso.WriteLine(salida)
        End If
    End Sub
    ''' <summary>
    ''' Writes employee blocks like the version 11 export: FE, FD, GR, EM and RE lines from the
    ''' first row. Each row then adds typed lines: DP, DH, DD, DI, DO, DJ and DS. Each block closes
    ''' with XX, holding the four ESPIRIT_ keys of the employee's last row, and FR. Rows must be
    ''' grouped by NUMEMPLEADO. The loop walks every row of the bound table, not the search-filtered
    ''' view.
    ''' </summary>
    Private Sub ExportaDataGridToTexto12(ByVal Datos As DevExpress.XtraGrid.GridControl)
        ' Creates or overwrites the chosen file before any row is read.
        Dim fso As New System.IO.StreamWriter(txtRuta.Text.Trim)
        Dim row As DataRow
        Dim salida As String
        Dim dtTable As DataTable
        Dim Empleado As String = ""
        Dim PrimerEmpleado As Boolean = True
        Dim con As Integer = 0

        Dim SubMonto As Double
        ' Unassigned until the first row, so an empty table produces "XX||||" then "FR", because
        ' RTrim of Nothing returns an empty string.
        Dim CveEmpresa As String, CveSucursal As String, CvePeriodo As String, CveTipoNomina As String

        dtTable = Datos.DataSource

        Try
        For Each row In dtTable.Rows
            con += 1
            ' Maximum was set to this same row count in Habilita_barra, so the value stays in
            ' range.
            ProgressBar1.Value = con
            Label5.Text = "Empleado : " & RTrim(row("NUMEMPLEADO").ToString) & "   Registro : " & Format(ProgressBar1.Value, "###,##0")

            If RTrim(row("NUMEMPLEADO").ToString) <> Empleado Then
                ' Closes the previous employee's block. The ESPIRIT_ keys still hold that
                ' employee's last row here, because this row's keys are read only after the header
                ' is written.
                If Not PrimerEmpleado Then
                    salida = "XX|"
                    salida = salida & RTrim(CveEmpresa) & "|"
                    salida = salida & RTrim(CveSucursal) & "|"
                    salida = salida & RTrim(CvePeriodo) & "|"
                    salida = salida & RTrim(CveTipoNomina)
                    fso.WriteLine(salida)
                    salida = "FR"
                    fso.WriteLine(salida)
                End If
                PrimerEmpleado = False

                Empleado = RTrim(row("NUMEMPLEADO").ToString)
                salida = "FE|"

                salida = salida & RTrim(row("SERIE").ToString) & "|"
                salida = salida & RTrim(row("SUCURSAL").ToString) & "|"
                salida = salida & RTrim(row("MONEDA").ToString) & "|"
                salida = salida & RTrim(row("TIPODECAMBIO").ToString) & "|"
                salida = salida & RTrim(row("NOCONTROL").ToString) & "|"
                salida = salida & RTrim(row("METODODEPAGO").ToString) & "|"
                salida = salida & RTrim(row("CONDICIONESDEPAGO").ToString) & "|"
                salida = salida & RTrim(row("FORMADEPAGO").ToString) & "|"
                salida = salida & RTrim(row("RFC").ToString) & "|"
                salida = salida & RTrim(row("RAZONSOCIAL").ToString) & "|"
                salida = salida & RTrim(row("CALLE").ToString) & "|"
                salida = salida & RTrim(row("NOEXTERIOR").ToString) & "|"
                salida = salida & RTrim(row("NOINTERIOR").ToString) & "|"
                salida = salida & RTrim(row("REFERENCIA").ToString) & "|"
                salida = salida & RTrim(row("COLONIA").ToString) & "|"
                salida = salida & RTrim(row("LOCALIDAD").ToString) & "|"
                salida = salida & RTrim(row("MUNICIPIO").ToString) & "|"
                salida = salida & RTrim(row("ESTADO").ToString) & "|"
                salida = salida & RTrim(row("PAIS").ToString) & "|"
                salida = salida & RTrim(row("CODIGOPOSTAL").ToString) & "|"
                salida = salida & RTrim(row("EMAIL").ToString) & "|"
                salida = salida & RTrim(row("SUBTOTAL").ToString) & "|"
                salida = salida & RTrim(row("IVAIMPORTE").ToString) & "|"
                salida = salida & RTrim(row("TOTAL").ToString)
                fso.WriteLine(salida)
                salida = "FD|"
                salida = salida & RTrim(row("CONCEPTOPAGO").ToString)
                fso.WriteLine(salida)
                salida = "GR|"
                salida = salida & RTrim(row("TIPONOMINA").ToString) & "|"
                ' Mid keeps only the first ten characters of the date's text form, which follows
                ' the current culture's date pattern.
                salida = salida & Mid(RTrim(row("FECHAPAGO").ToString), 1, 10) & "|"
                salida = salida & Mid(RTrim(row("FECHAINICIALPAGO").ToString), 1, 10) & "|"
                salida = salida & Mid(RTrim(row("FECHAFINALPAGO").ToString), 1, 10) & "|"
                salida = salida & RTrim(row("NUMDIASPAGADOS").ToString)

                fso.WriteLine(salida)

                salida = "EM|"
                salida = salida & RTrim(row("CURP").ToString) & "|"
                salida = salida & RTrim(row("REGISTROPATRONAL").ToString) & "|"
                salida = salida & RTrim(row("RFCPATRONORIGEN").ToString) & "|"
                salida = salida & RTrim(row("ORIGENRECURSO").ToString) & "|"
                salida = salida & RTrim(row("MONTORECURSOPROPIO").ToString)
                fso.WriteLine(salida)

                salida = "RE|"
                salida = salida & RTrim(row("CURP").ToString) & "|"
                salida = salida & RTrim(row("NUMSEGURIDADSOCIAL").ToString) & "|"
                salida = salida & Mid(RTrim(row("FECHAINICIORELLABORAL").ToString), 1, 10) & "|"
                salida = salida & RTrim(row("ANTIGUEDAD").ToString) & "|"
                salida = salida & RTrim(row("TIPOCONTRATO").ToString) & "|"
                salida = salida & RTrim(row("SINDICALIZADO").ToString) & "|"
                salida = salida & RTrim(row("TIPOJORNADA").ToString) & "|"
                salida = salida & RTrim(row("TIPOREGIMEN").ToString) & "|"
                salida = salida & RTrim(row("NUMEMPLEADO").ToString) & "|"
                salida = salida & RTrim(row("DEPARTAMENTO").ToString) & "|"
                salida = salida & RTrim(row("PUESTO").ToString) & "|"
                salida = salida & RTrim(row("RIESGOPUESTO").ToString) & "|"
                salida = salida & RTrim(row("PERIODICIDADPAGO").ToString) & "|"
                salida = salida & RTrim(row("BANCO").ToString) & "|"
                salida = salida & RTrim(row("CUENTABANCARIA").ToString) & "|"
                salida = salida & RTrim(row("SALARIOBASECOTAPOR").ToString) & "|"
                salida = salida & RTrim(row("SALARIODIARIOINTEGRADO").ToString) & "|"
                salida = salida & RTrim(row("CLAVEENTFED").ToString) & "|"
                salida = salida & RTrim(row("SUBRFCLABORA").ToString) & "|"
                salida = salida & RTrim(row("SUBPORCENTAJETIEMPO").ToString)
                fso.WriteLine(salida)
            End If
            ' Refreshed on every row, so the XX line always carries the keys of the last row
            ' written before it.
            CveEmpresa = row("ESPIRIT_EMPRESA").ToString
            CveSucursal = row("ESPIRIT_SUCURSAL").ToString
            CvePeriodo = row("ESPIRIT_PERIODO").ToString
            CveTipoNomina = row("ESPIRIT_TIPONOMINA").ToString
            ' S passes this test, but none of the three inner branches matches it. An S row
            ' therefore adds only the lines from the independent checks further down.
            If (RTrim(row("TIPOMOVIMIENTO").ToString) = "P" Or RTrim(row("TIPOMOVIMIENTO").ToString) = "D" Or RTrim(row("TIPOMOVIMIENTO").ToString) = "H" Or RTrim(row("TIPOMOVIMIENTO").ToString) = "S") Then
                ' P rows with overtime hours are skipped here. Overtime is expected on H rows.
                If RTrim(row("TIPOMOVIMIENTO").ToString) = "P" And CInt(row("HORASEXTRA").ToString) = 0 Then
                    salida = "DP|"
                    salida = salida & RTrim(row("TIPOPERCEPCION_DEDUCCION").ToString) & "|"
                    salida = salida & RTrim(row("CLAVE").ToString) & "|"
                    salida = salida & RTrim(row("CONCEPTO").ToString) & "|"
                    salida = salida & RTrim(row("IMPORTEGRAVADO").ToString) & "|"
                    salida = salida & RTrim(row("IMPORTEEXENTO").ToString) & "|"
                    salida = salida & RTrim(row("ACCIONVALORMERCADO").ToString) & "|"
                    salida = salida & RTrim(row("ACCIONPRECIOALOTORGARSE").ToString) & "|"
                    ' Seven values are followed by eighteen empty separators. DH, DI and DS pad
                    ' with twenty instead, so their trailing values land at a shared position.
                    salida = salida & "|" 'TIPOINCAPACIDAD
                    salida = salida & "|" 'DESCUENTOINCAPACIDAD
                    salida = salida & "|" 'TIPOHORASEXTRA
                    salida = salida & "|" 'HORASEXTRA
                    salida = salida & "|" 'IMPORTEPAGADOHORASEXTRA
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"

                    fso.WriteLine(salida)

                End If

                ' The same seven leading values as DP, then twenty empty separators, then the four
                ' overtime values at the end of the line.
                If RTrim(row("TIPOMOVIMIENTO").ToString) = "H" And CInt(row("HORASEXTRA").ToString) <> 0 Then
                    salida = "DH|"
                    salida = salida & RTrim(row("TIPOPERCEPCION_DEDUCCION").ToString) & "|"
                    salida = salida & RTrim(row("CLAVE").ToString) & "|"
                    salida = salida & RTrim(row("CONCEPTO").ToString) & "|"
                    salida = salida & RTrim(row("IMPORTEGRAVADO").ToString) & "|"
                    salida = salida & RTrim(row("IMPORTEEXENTO").ToString) & "|"
                    salida = salida & RTrim(row("ACCIONVALORMERCADO").ToString) & "|"
                    salida = salida & RTrim(row("ACCIONPRECIOALOTORGARSE").ToString) & "|"
                    salida = salida & "|" 'TIPOINCAPACIDAD
                    salida = salida & "|" 'DESCUENTOINCAPACIDAD
                    salida = salida & "|" 'TIPOHORASEXTRA
                    salida = salida & "|" 'HORASEXTRA
                    salida = salida & "|" 'IMPORTEPAGADOHORASEXTRA
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"
                    salida = salida & "|"

                    salida = salida & RTrim(row("DIASHORASEXTRA").ToString) & "|"
                    salida = salida & RTrim(row("TIPOHORASEXTRA").ToString) & "|"
                    salida = salida & RTrim(row("HORASEXTRA").ToString) & "|"
                    salida = salida & RTrim(row("IMPORTEPAGADOHORASEXTRA").ToString)
                    fso.WriteLine(salida)

                End If

                If RTrim(row("TIPOMOVIMIENTO").ToString) = "D" Then
                    ' Gravado and exento are added and written as one amount, for example 150.5 +
                    ' 49.5 gives 200. The two parts are not written separately.
                    SubMonto = row("IMPORTEGRAVADO") + row("IMPORTEEXENTO")
                    salida = "DD|"
                    salida = salida & RTrim(row("TIPOPERCEPCION_DEDUCCION").ToString) & "|"
                    salida = salida & RTrim(row("CLAVE").ToString) & "|"
                    salida = salida & RTrim(row("CONCEPTO").ToString) & "|"
                    salida = salida & RTrim(SubMonto.ToString)
                    fso.WriteLine(salida)
                End If
            End If
            ' Written for every row with incapacity days, unlike the version 11 export, which
            ' writes one DI per employee from the last row. CInt rounds, so 0.4 counts as zero.
            If CInt(row("DIASINCAPACIDAD").ToString) <> 0 Then
                salida = "DI|"
                salida = salida & RTrim(row("TIPOPERCEPCION_DEDUCCION").ToString) & "|"
                salida = salida & RTrim(row("CLAVE").ToString) & "|"
                salida = salida & RTrim(row("CONCEPTO").ToString) & "|"
                salida = salida & RTrim(row("IMPORTEGRAVADO").ToString) & "|"
                salida = salida & RTrim(row("IMPORTEEXENTO").ToString) & "|"
                salida = salida & RTrim(row("ACCIONVALORMERCADO").ToString) & "|"
                salida = salida & RTrim(row("ACCIONPRECIOALOTORGARSE").ToString) & "|"
                salida = salida & "|" 'TIPOINCAPACIDAD
                salida = salida & "|" 'DESCUENTOINCAPACIDAD
                salida = salida & "|" 'TIPOHORASEXTRA
                salida = salida & "|" 'HORASEXTRA
                salida = salida & "|" 'IMPORTEPAGADOHORASEXTRA
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                ' The three incapacity values follow the twenty empty separators, at the same
                ' position DH uses for its overtime values.
                salida = salida & RTrim(row("DIASINCAPACIDAD").ToString) & "|"
                salida = salida & RTrim(row("TIPOINCAPACIDAD").ToString) & "|"
                salida = salida & RTrim(row("DESCUENTOINCAPACIDAD").ToString)
                fso.WriteLine(salida)
            End If
            ' Both CInt and the check on the text form require TIPOOTROPAGO to be numeric. An
            ' empty value throws and stops the export.
            If CInt(row("TIPOOTROPAGO").ToString) <> 0 Then
                salida = "DO|"
                salida = salida & RTrim(row("TIPOOTROPAGO").ToString) & "|"
                salida = salida & RTrim(row("OTROPAGOCLAVE").ToString) & "|"
                salida = salida & RTrim(row("OTROPAGOCONCEPTO").ToString) & "|"
                salida = salida & RTrim(row("OTROPAGOIMPORTE").ToString) & "|"
                salida = salida & RTrim(row("OTROPAGOSUBSIDIOCAUSADO").ToString) & "|"
                salida = salida & RTrim(row("COMPENSACIONSALDOAFAVOR").ToString) & "|"
                salida = salida & RTrim(row("COMPENSACIONANIO").ToString) & "|"
                salida = salida & RTrim(row("COMPENSASIONREMANENTESALFAV").ToString)
                fso.WriteLine(salida)
            End If
            ' The DJ line is written if any of the five amounts rounds to a non-zero integer.
            ' Example: 0.4 in every field rounds to 0, and no line is written.
            If CInt(row("JUBTOTALPAGADO").ToString) <> 0 Or CInt(row("JUBTOTALPARCIALIDAD").ToString) <> 0 Or CInt(row("JUBMONTODIARIO").ToString) <> 0 Or CInt(row("JUBINGRESOACUMULABLE").ToString) <> 0 Or CInt(row("JUBINGRESONOACUMULABLE").ToString) <> 0 Then
                salida = "DJ|"
                salida = salida & RTrim(row("JUBTOTALPAGADO").ToString) & "|"
                salida = salida & RTrim(row("JUBTOTALPARCIALIDAD").ToString) & "|"
                salida = salida & RTrim(row("JUBMONTODIARIO").ToString) & "|"
                salida = salida & RTrim(row("JUBINGRESOACUMULABLE").ToString) & "|"
                salida = salida & RTrim(row("JUBINGRESONOACUMULABLE").ToString)
                fso.WriteLine(salida)
            End If
            ' DS reuses the movement key fields, writes zero for both share fields, and then,
            ' after twenty empty separators, writes the severance values.
            If CInt(row("SEPTOTALPAGADO").ToString) <> 0 Then
                salida = "DS|"
                salida = salida & RTrim(row("TIPOPERCEPCION_DEDUCCION").ToString) & "|"
                salida = salida & RTrim(row("CLAVE").ToString) & "|"
                salida = salida & RTrim(row("CONCEPTO").ToString) & "|"
                salida = salida & RTrim(row("IMPORTEGRAVADO").ToString) & "|"
                salida = salida & RTrim(row("IMPORTEEXENTO").ToString) & "|"
                salida = salida & "0|"
                salida = salida & "0|"
                salida = salida & "|" 'TIPOINCAPACIDAD
                salida = salida & "|" 'DESCUENTOINCAPACIDAD
                salida = salida & "|" 'TIPOHORASEXTRA
                salida = salida & "|" 'HORASEXTRA
                salida = salida & "|" 'IMPORTEPAGADOHORASEXTRA
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & "|"
                salida = salida & RTrim(row("SEPTOTALPAGADO").ToString) & "|"
                salida = salida & RTrim(row("SEPNUMANIOSSERVICIO").ToString) & "|"
                salida = salida & RTrim(row("SEPULTIMOSUELDOMENSORD").ToString) & "|"
                ' SEPTOTALPAGADO appears a second time as the last value, followed by a fixed 0.
                salida = salida & RTrim(row("SEPTOTALPAGADO").ToString) & "|0"
                fso.WriteLine(salida)
            End If
        Next
        ' Closes the final employee block, which the loop itself never closes.
        salida = "XX|"
        salida = salida & RTrim(CveEmpresa) & "|"
        salida = salida & RTrim(CveSucursal) & "|"
        salida = salida & RTrim(CvePeriodo) & "|"
        salida = salida & RTrim(CveTipoNomina)
        fso.WriteLine(salida)
        salida = "FR"
        fso.WriteLine(salida)
        Finally
            fso.Close()
        End Try
        ' Opens the file with the program associated with .txt, after the writer has been closed.
        System.Diagnostics.Process.Start(txtRuta.Text.Trim)
    End Sub
    'Se Incluye para Exportación DT
    Private Sub ExportaDataGridToTextoAlterno(ByVal Datos As DataGrid)
        ' Writes one header line and then one line per table row, with no grouping by employee.
        ' Each field, including the last, is followed by a pipe.
        Dim fso As New System.IO.StreamWriter(txtRuta.Text.Trim)
        Dim row As DataRow
        Dim salida As String
        Dim dtTable As DataTable

        Dim con As Integer = 0
        Dim NumCampos As Integer = 0
        ' Fixed at 501 slots. A table style with more columns throws inside the loop below.
        Dim Campos(500) As String
        Dim Mape(500) As String
        Dim I As Integer

        Dim tablaective As DataGridTableStyle
        Dim colectioneria As DataGridColumnStyle
        Dim Fecha As Date

        Try
        ' Header names come from the first table style of the grid. Indexes below count every
        ' style column, including the ESPIRIT_ ones that are skipped in the output.
        If Not Datos.TableStyles(0) Is Nothing Then
            tablaective = Datos.TableStyles(0)

            For Each colectioneria In tablaective.GridColumnStyles
                Campos(NumCampos) = colectioneria.HeaderText
                Mape(NumCampos) = colectioneria.MappingName
                NumCampos = NumCampos + 1
            Next colectioneria
        End If

        salida = ""
        For I = 0 To NumCampos - 1

            If Mid(Campos(I).Trim, 1, 8) <> "ESPIRIT_" Then
                ' These style column positions get a "$_" prefix on their header. Reordering the
                ' style columns moves the prefix to other headers.
                If (I = 5 Or I = 28 Or I = 29 Or I = 32 Or I = 34 Or I = 35 Or I = 41 Or I = 42 Or I = 43 _
                    Or I = 49 Or I = 50 Or I = 52 Or I = 57 Or I = 58 Or I = 65 Or I = 68 Or I = 81 Or I = 82) Then
                    salida = salida & "$_" & Campos(I).Trim & "|"
                Else
                    salida = salida & Campos(I).Trim & "|"
                End If
            End If
        Next I
        ' The data lines below use a fixed column list that does not depend on the style read
        ' above, so the header and the data must be changed together.
        fso.WriteLine(salida)

        dtTable = Datos.DataSource
        For Each row In dtTable.Rows

            con = con + 1
            ProgressBar1.Value = con
            Label5.Text = "Empleado : " & RTrim(row("NUMEMPLEADO").ToString) & "   Registro : " & Format(ProgressBar1.Value, "###,##0")
            salida = ""

            salida = salida & RTrim(row("SERIE").ToString) & "|"
            salida = salida & RTrim(row("SUCURSAL").ToString) & "|"
            salida = salida & RTrim(row("MONEDA").ToString) & "|"
            salida = salida & RTrim(row("TIPODECAMBIO").ToString) & "|"
            salida = salida & RTrim(row("NOCONTROL").ToString) & "|"
            salida = salida & RTrim(row("METODODEPAGO").ToString) & "|"
            salida = salida & RTrim(row("CONDICIONESDEPAGO").ToString) & "|"
            salida = salida & RTrim(row("FORMADEPAGO").ToString) & "|"
            salida = salida & RTrim(row("EMISORCURP").ToString) & "|"
            salida = salida & RTrim(row("RFC").ToString) & "|"
            salida = salida & RTrim(row("RAZONSOCIAL").ToString) & "|"
            salida = salida & RTrim(row("CALLE").ToString) & "|"
            salida = salida & RTrim(row("NOEXTERIOR").ToString) & "|"
            salida = salida & RTrim(row("NOINTERIOR").ToString) & "|"
            salida = salida & RTrim(row("REFERENCIA").ToString) & "|"
            salida = salida & RTrim(row("COLONIA").ToString) & "|"
            salida = salida & RTrim(row("LOCALIDAD").ToString) & "|"
            salida = salida & RTrim(row("MUNICIPIO").ToString) & "|"
            salida = salida & RTrim(row("CLAVEENTFED").ToString) & "|"
            salida = salida & RTrim(row("ESTADO").ToString) & "|"
            salida = salida & RTrim(row("PAIS").ToString) & "|"
            salida = salida & RTrim(row("CODIGOPOSTAL").ToString) & "|"
            salida = salida & RTrim(row("EMAIL").ToString) & "|"
            salida = salida & RTrim(row("SUBTOTAL").ToString) & "|"
            salida = salida & RTrim(row("IVAIMPORTE").ToString) & "|"
            salida = salida & RTrim(row("TOTAL").ToString) & "|"
            salida = salida & RTrim(row("CONCEPTOPAGO").ToString) & "|"
            salida = salida & RTrim(row("TipoNomina").ToString) & "|"
            salida = salida & RTrim(row("REGISTROPATRONAL").ToString) & "|"
            salida = salida & RTrim(row("RFCPATRONORIGEN").ToString) & "|"
            salida = salida & RTrim(row("ORIGENRECURSO").ToString) & "|"
            salida = salida & RTrim(row("MONTORECURSOPROPIO").ToString) & "|"
            salida = salida & RTrim(row("NUMEMPLEADO").ToString) & "|"
            salida = salida & RTrim(row("CURP").ToString) & "|"
            salida = salida & RTrim(row("TIPOREGIMEN").ToString) & "|"
            salida = salida & RTrim(row("NUMSEGURIDADSOCIAL").ToString) & "|"
            ' Assigning to a Date throws if the column holds DBNull or a non-date value.
            Fecha = row("FECHAPAGO")
            salida = salida & Fecha.ToString("yyyy-MM-dd") & "|"
            Fecha = row("FECHAINICIALPAGO")
            salida = salida & Fecha.ToString("yyyy-MM-dd") & "|"

            Fecha = row("FECHAFINALPAGO")
            salida = salida & Fecha.ToString("yyyy-MM-dd") & "|"
            salida = salida & RTrim(row("NUMDIASPAGADOS").ToString) & "|"
            salida = salida & RTrim(row("DEPARTAMENTO").ToString) & "|"
            salida = salida & RTrim(row("CUENTABANCARIA").ToString) & "|"
            salida = salida & RTrim(row("CLABE").ToString) & "|"
            salida = salida & RTrim(row("BANCO").ToString) & "|"
            Fecha = row("FECHAINICIORELLABORAL")
            salida = salida & Fecha.ToString("yyyy-MM-dd") & "|"
            salida = salida & RTrim(row("ANTIGUEDAD").ToString) & "|"
            salida = salida & RTrim(row("PUESTO").ToString) & "|"
            salida = salida & RTrim(row("TIPOCONTRATO").ToString) & "|"
            salida = salida & RTrim(row("SINDICALIZADO").ToString) & "|"
            salida = salida & RTrim(row("TIPOJORNADA").ToString) & "|"
            salida = salida & RTrim(row("PERIODICIDADPAGO").ToString) & "|"
            salida = salida & RTrim(row("SALARIOBASECOTAPOR").ToString) & "|"
            salida = salida & RTrim(row("RIESGOPUESTO").ToString) & "|"
            salida = salida & RTrim(row("SALARIODIARIOINTEGRADO").ToString) & "|"
            salida = salida & RTrim(row("SUBRFCLABORA").ToString) & "|"
            salida = salida & RTrim(row("SUBPORCENTAJETIEMPO").ToString) & "|"
            salida = salida & RTrim(row("TIPOMOVIMIENTO").ToString) & "|"
            salida = salida & RTrim(row("TIPOPERCEPCION_DEDUCCION").ToString) & "|"
            salida = salida & RTrim(row("CLAVE").ToString) & "|"
            salida = salida & RTrim(row("CONCEPTO").ToString) & "|"
            salida = salida & RTrim(row("IMPORTEGRAVADO").ToString) & "|"
            salida = salida & RTrim(row("IMPORTEEXENTO").ToString) & "|"
            salida = salida & RTrim(row("ACCIONVALORMERCADO").ToString) & "|"
            salida = salida & RTrim(row("ACCIONPRECIOALOTORGARSE").ToString) & "|"
            salida = salida & RTrim(row("DIASINCAPACIDAD").ToString) & "|"
            salida = salida & RTrim(row("TIPOINCAPACIDAD").ToString) & "|"
            salida = salida & RTrim(row("DESCUENTOINCAPACIDAD").ToString) & "|"
            salida = salida & RTrim(row("DIASHORASEXTRA").ToString) & "|"
            salida = salida & RTrim(row("TIPOHORASEXTRA").ToString) & "|"
            salida = salida & RTrim(row("HORASEXTRA").ToString) & "|"
            salida = salida & RTrim(row("IMPORTEPAGADOHORASEXTRA").ToString) & "|"
            salida = salida & RTrim(row("JUBTOTALPAGADO").ToString) & "|"
            salida = salida & RTrim(row("JUBTOTALPARCIALIDAD").ToString) & "|"
            salida = salida & RTrim(row("JUBMONTODIARIO").ToString) & "|"
            salida = salida & RTrim(row("JUBINGRESOACUMULABLE").ToString) & "|"
            salida = salida & RTrim(row("JUBINGRESONOACUMULABLE").ToString) & "|"
            salida = salida & RTrim(row("SEPTOTALPAGADO").ToString) & "|"
            salida = salida & RTrim(row("SEPNUMANIOSSERVICIO").ToString) & "|"
            salida = salida & RTrim(row("SEPULTIMOSUELDOMENSORD").ToString) & "|"
            salida = salida & RTrim(row("SEPINGRESOACUMULABLE").ToString) & "|"
            salida = salida & RTrim(row("SEPINGRESONOACUMULABLE").ToString) & "|"
            salida = salida & RTrim(row("TIPOOTROPAGO").ToString) & "|"
            salida = salida & RTrim(row("OTROPAGOCLAVE").ToString) & "|"
            salida = salida & RTrim(row("OTROPAGOCONCEPTO").ToString) & "|"
            salida = salida & RTrim(row("OTROPAGOIMPORTE").ToString) & "|"
            salida = salida & RTrim(row("OTROPAGOSUBSIDIOCAUSADO").ToString) & "|"
            salida = salida & RTrim(row("COMPENSACIONSALDOAFAVOR").ToString) & "|"
            salida = salida & RTrim(row("COMPENSACIONANIO").ToString) & "|"
            salida = salida & RTrim(row("COMPENSASIONREMANENTESALFAV").ToString) & "|"
            fso.WriteLine(salida)
        Next

        Finally
            fso.Close()
        End Try
        System.Diagnostics.Process.Start(txtRuta.Text.Trim)
    End Sub

    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub
    ''' <summary>
    ''' Shows the save dialog, starting from the default name built in
    ''' cmbFormato_SelectedIndexChanged. Returns True only when the dialog was accepted.
    ''' </summary>
    Private Function LeeCarpeta() As Boolean
        'Se obtienen las propiedades del archivo que se va a exportar 
        Try
            ' Starts the dialog from the default path built for the current format, or from the
            ' last accepted path.
            SaveFileDialog1.FileName = fileName.Trim
            SaveFileDialog1.Filter = FiltroFiles
            SaveFileDialog1.FilterIndex = 1
            SaveFileDialog1.RestoreDirectory = True

            ' If the dialog is cancelled, fileName keeps its prior value and the function returns
            ' its default value, False.
            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                fileName = SaveFileDialog1.FileName
                LeeCarpeta = True
            End If
            ' txtRuta is refreshed on both outcomes, so it always shows the path the text export
            ' would use.
            txtRuta.Text = fileName.Trim
        Catch ex As Exception
            MessageBox.Show("LeeCarpeta  : " & ex.Message)
        End Try
    End Function

    Private Sub cmbFormato_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFormato.SelectedIndexChanged
        Try
            ' Version 0 gives the suffix "12" and every other version gives "11". The leading
            ' backslash joins the prefix to the documents folder path.
            Dim Prefijo As String = IIf(_version = 0, "\" & _PrefijoArchivo.Trim & "12", "\" & _PrefijoArchivo.Trim & "11")
            ' Index 0 gives the Excel filter and extension. Indexes 1 and 2 both get the text
            ' filter and extension.
            FiltroFiles = IIf(cmbFormato.SelectedIndex = 0, "xls Files (*.xls)|*.xls", "txt Files (*.txt)|*.txt")
            _extension = IIf(cmbFormato.SelectedIndex = 0, ".xls", ".txt")
            fileName = My.Computer.FileSystem.SpecialDirectories.MyDocuments & Prefijo & _extension
            txtRuta.Text = fileName.Trim
        Catch ex As Exception
            MessageBox.Show("cmbFormato_SelectedIndexChanged  : " & ex.Message)
        End Try
    End Sub
    Private Sub BtnErrores_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnErrores.Click
        ' The error detail form is shown modally and disposed once it closes.
        Dim _frm As New LORVAVEX.ESPIRIT.REPNOM.NR990012
        _frm.ShowDialog()
        _frm.Dispose()
    End Sub

    Private Sub txtBuscar_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBuscar.TextChanged
        Try
            Dim dt As DataTable = dgDatos.DataSource
            ' Doubling single quotes keeps the text valid inside the quoted LIKE pattern, for
            ' example O'Brien becomes O''Brien.
            Dim textoBuscar As String = txtBuscar.Text.Trim.Replace("'", "''")
            ' Only the DefaultView is filtered. The exports iterate the table rows and so still
            ' write every row.
            dt.DefaultView.RowFilter = "(NUMEMPLEADO LIKE '%" & textoBuscar & "%') OR (RAZONSOCIAL LIKE '%" & textoBuscar & "%')"
            Dim rowcount As Integer = dt.DefaultView.Count
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        End Try
    End Sub
    Private Sub ExportaReciboNET()
        DetallesPorSucursal()
    End Sub
    ''' <summary>
    ''' Collects the distinct SUCURSAL keys, then handles one branch at a time. For each branch it
    ''' looks up its ID in dtSUCURSALESUUID, finds the project with that Id, gets its connection,
    ''' creates the interface table, and sends each of the branch's rows through CLS_PERIODO. A
    ''' branch without a matching project or connection is reported and skipped. Any other exception
    ''' ends the whole run.
    ''' </summary>
    Private Sub DetallesPorSucursal()
        Dim drDatos As DataRow
        Dim cveSucursal As String
        Dim drDatosDV As DataRow
        Dim dtSucursales As DataTable
        Dim dtDatosSucursal As DataTable
        Dim drTrabSuc As DataRow
        Dim idRecibo_Net As Integer
        Dim drSucursal As DataRow()
        Dim desSucursal As String
        Dim clsProject As LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project = New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project()
        ' The project list is loaded once and searched by Id for each branch.
        Dim projects As List(Of CLS_ProjectInfo) = clsProject.DeserializeProjects()
        Dim project As CLS_ProjectInfo
        Dim con99 As CLS_Config99
        Dim bnExisteRN As Boolean = False
        ' Clone copies only the schema, so ImportRow below keeps every column while the table
        ' starts empty.
        dtDatosSucursal = dtDETRECIBOS.Clone()

        Dim clsPeriodo As CLS_PERIODO
        Dim idTrab As Integer
        ' Holds the number of the field step being set. The final message shows it, for example
        ' "(35)" when assigning CURP fails.
        Dim msgError As String = ""
        Try
            clsPeriodo = New CLS_PERIODO()
            msgError = ""
            Label5.Visible = True
            ProgressBar1.Visible = True
            dtSucursales = New DataTable()
            dtSucursales.Columns.Add("clave")
            For Each drDatos In dtDETRECIBOS.Rows
                ' Filtering the accumulating key table keeps only the first occurrence of each
                ' branch, in order of appearance.
                drSucursal = dtSucursales.Select("clave = '" & drDatos("SUCURSAL").Trim & "'")
                If drSucursal.Length <= 0 Then
                    drDatosDV = dtSucursales.NewRow()
                    drDatosDV("clave") = drDatos("SUCURSAL").Trim
                    dtSucursales.Rows.Add(drDatosDV)
                End If
            Next drDatos
            For Each drDatosDV In dtSucursales.Rows
                bnExisteRN = False
                cveSucursal = drDatosDV("clave").Trim
                desSucursal = ""
                idRecibo_Net = 0

                'Obtienen el ID de ReciboNET cuando existe la clave de sucursal en RN
                drSucursal = dtSUCURSALESUUID.Select("CLAVE_SUCURSAL='" + cveSucursal.Trim + "'")
                ' Only the first catalog match is used. Without a match, the ID stays 0 and the
                ' description stays empty.
                If drSucursal.Length > 0 Then
                    idRecibo_Net = drSucursal(0)("ID_RECIBONET")
                    desSucursal = drSucursal(0)("DES_SUCURSAL")
                End If

                Label5.Text = "Sucursal : " & cveSucursal.Trim & " - " & desSucursal.Trim
                ' A zero ID is only reported. The search below then looks for a project whose Id
                ' is 0.
                If idRecibo_Net = 0 Then
                    MessageBox.Show("El ID ReciboNet de la sucursal [" + cveSucursal.Trim + "] no pueder ser 0.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                'Obtenemos el Connection para conectar con RN
                For Each project In projects
                    ' Exit For stops at the first project with this Id. If getting its connection
                    ' throws, bnExisteRN stays False and the branch falls to the not-found
                    ' message.
                    If project.Id = idRecibo_Net Then
                        Try 'Nota: Se Presenta ERROR cuando NO Existe en RN (GetConnectionStrings) o en Lista de Proyectos 
                            con99 = clsProject.GetConnectionStringsObject(project)
                            bnExisteRN = True
                        Catch ex As Exception
                            MessageBox.Show("ERROR en GetConnectionStrings o no Existe en Lista de Proyectos. ", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                        Exit For
                    End If
                Next
                If bnExisteRN Then
                    ' Se crea Tabla de Interface de ReciboNET 
                    CLS_PERIODO.CreaTablaInterfaceReciboNet_(con99)

                    For Each drTrabSuc In dtDETRECIBOS.Rows
                        If drTrabSuc("SUCURSAL").Trim = cveSucursal.Trim Then
                            dtDatosSucursal.ImportRow(drTrabSuc)
                        End If
                    Next
                    ' The progress range is reset for each branch to that branch's row count.
                    ProgressBar1.Maximum = dtDatosSucursal.Rows.Count
                    idTrab = 0
                    ProgressBar1.Value = idTrab
                    For Each drTrabSuc In dtDatosSucursal.Rows
                        idTrab = idTrab + 1
                        ProgressBar1.Value = idTrab
                        With clsPeriodo
                            Label5.Text = "Trab: " & drTrabSuc("NUMEMPLEADO").trim & "-" & drTrabSuc("CLAVE").trim & ", Sucursal : " & cveSucursal.Trim & " - " & desSucursal.Trim
                            ' Lets the label and progress bar repaint during the long loop. The
                            ' export buttons stay disabled while it runs.
                            Application.DoEvents()

                            msgError = "1"
                            ' Each DBNull field is replaced by an empty string or 0 before
                            ' assignment. Each msgError step number is set just before its
                            ' assignment.
                            .SERIE = IIf(Not IsDBNull(drTrabSuc("SERIE")), drTrabSuc("SERIE"), "")
                            msgError = "2"
                            .SUCURSAL = IIf(Not IsDBNull(drTrabSuc("SUCURSAL")), drTrabSuc("SUCURSAL"), "")
                            msgError = "3"
                            .MONEDA = IIf(Not IsDBNull(drTrabSuc("MONEDA")), drTrabSuc("MONEDA"), "")
                            msgError = "4"
                            .TIPODECAMBIO = IIf(Not IsDBNull(drTrabSuc("TIPODECAMBIO")), drTrabSuc("TIPODECAMBIO"), 0)
                            msgError = "5"
                            .NOCONTROL = IIf(Not IsDBNull(drTrabSuc("NOCONTROL")), drTrabSuc("NOCONTROL"), "")
                            msgError = "6"
                            .METODODEPAGO = IIf(Not IsDBNull(drTrabSuc("METODODEPAGO")), drTrabSuc("METODODEPAGO"), "")
                            msgError = "7"
                            .CONDICIONESDEPAGO = IIf(Not IsDBNull(drTrabSuc("CONDICIONESDEPAGO")), drTrabSuc("CONDICIONESDEPAGO"), "")

                            msgError = "8"
                            .FORMADEPAGO = IIf(Not IsDBNull(drTrabSuc("FORMADEPAGO")), drTrabSuc("FORMADEPAGO"), "")
                            msgError = "9"
                            .EMISORCURP = IIf(Not IsDBNull(drTrabSuc("EMISORCURP")), drTrabSuc("EMISORCURP"), "")
                            msgError = "10"
                            .EMISORRFC = IIf(Not IsDBNull(drTrabSuc("EMISORRFC")), drTrabSuc("EMISORRFC"), "")
                            msgError = "11"
                            .RFC = IIf(Not IsDBNull(drTrabSuc("RFC")), drTrabSuc("RFC"), "")
                            msgError = "12"
                            .RAZONSOCIAL = IIf(Not IsDBNull(drTrabSuc("RAZONSOCIAL")), drTrabSuc("RAZONSOCIAL"), "")
                            msgError = "13"
                            .CALLE = IIf(Not IsDBNull(drTrabSuc("CALLE")), drTrabSuc("CALLE"), "")
                            msgError = "14"
                            .NOEXTERIOR = IIf(Not IsDBNull(drTrabSuc("NOEXTERIOR")), drTrabSuc("NOEXTERIOR"), "")
                            msgError = "15"
                            .NOINTERIOR = IIf(Not IsDBNull(drTrabSuc("NOINTERIOR")), drTrabSuc("NOINTERIOR"), "")
                            msgError = "16"
                            .REFERENCIA = IIf(Not IsDBNull(drTrabSuc("REFERENCIA")), drTrabSuc("REFERENCIA"), "")
                            msgError = "17"
                            .COLONIA = IIf(Not IsDBNull(drTrabSuc("COLONIA")), drTrabSuc("COLONIA"), "")
                            msgError = "18"
                            .LOCALIDAD = IIf(Not IsDBNull(drTrabSuc("LOCALIDAD")), drTrabSuc("LOCALIDAD"), "")
                            msgError = "19"
                            .MUNICIPIO = IIf(Not IsDBNull(drTrabSuc("MUNICIPIO")), drTrabSuc("MUNICIPIO"), "")
                            msgError = "20"
                            .CLAVEENTFED = IIf(Not IsDBNull(drTrabSuc("CLAVEENTFED")), drTrabSuc("CLAVEENTFED"), "")
                            msgError = "21"
                            .ESTADO = IIf(Not IsDBNull(drTrabSuc("ESTADO")), drTrabSuc("ESTADO"), "")
                            msgError = "22"
                            .PAIS = IIf(Not IsDBNull(drTrabSuc("PAIS")), drTrabSuc("PAIS"), "")
                            msgError = "23"
                            .CODIGOPOSTAL = IIf(Not IsDBNull(drTrabSuc("CODIGOPOSTAL")), drTrabSuc("CODIGOPOSTAL"), "")
                            msgError = "24"
                            .EMAIL = IIf(Not IsDBNull(drTrabSuc("EMAIL")), drTrabSuc("EMAIL"), "")
                            msgError = "25"
                            .SUBTOTAL = IIf(Not IsDBNull(drTrabSuc("SUBTOTAL")), drTrabSuc("SUBTOTAL"), 0)
                            msgError = "26"
                            .IVAIMPORTE = IIf(Not IsDBNull(drTrabSuc("IVAIMPORTE")), drTrabSuc("IVAIMPORTE"), 0)
                            msgError = "27"
                            .TOTAL = IIf(Not IsDBNull(drTrabSuc("TOTAL")), drTrabSuc("TOTAL"), 0)
                            msgError = "28"
                            .CONCEPTOPAGO = IIf(Not IsDBNull(drTrabSuc("CONCEPTOPAGO")), drTrabSuc("CONCEPTOPAGO"), "")
                            msgError = "29"
                            .TIPONOMINARN = IIf(Not IsDBNull(drTrabSuc("TipoNomina")), drTrabSuc("TipoNomina"), "")
                            msgError = "30"
                            .REGISTROPATRONAL = IIf(Not IsDBNull(drTrabSuc("REGISTROPATRONAL")), drTrabSuc("REGISTROPATRONAL"), "")
                            msgError = "31"
                            .RFCPATRONORIGEN = IIf(Not IsDBNull(drTrabSuc("RFCPATRONORIGEN")), drTrabSuc("RFCPATRONORIGEN"), "")
                            msgError = "32"
                            .ORIGENRECURSO = IIf(Not IsDBNull(drTrabSuc("ORIGENRECURSO")), drTrabSuc("ORIGENRECURSO"), "")
                            msgError = "33"
                            .MONTORECURSOPROPIO = IIf(Not IsDBNull(drTrabSuc("MONTORECURSOPROPIO")), drTrabSuc("MONTORECURSOPROPIO"), 0)
                            msgError = "34"
                            .NUMEMPLEADO = IIf(Not IsDBNull(drTrabSuc("NUMEMPLEADO")), drTrabSuc("NUMEMPLEADO"), "")
                            msgError = "35"
                            .CURP = IIf(Not IsDBNull(drTrabSuc("CURP")), drTrabSuc("CURP"), "")
                            msgError = "36"
                            .TIPOREGIMEN = IIf(Not IsDBNull(drTrabSuc("TIPOREGIMEN")), drTrabSuc("TIPOREGIMEN"), "")
                            msgError = "37"
                            .NUMSEGURIDADSOCIAL = IIf(Not IsDBNull(drTrabSuc("NUMSEGURIDADSOCIAL")), drTrabSuc("NUMSEGURIDADSOCIAL"), "")
                            msgError = "38"
                            .FECHAPAGO = IIf(Not IsDBNull(drTrabSuc("FECHAPAGO")), drTrabSuc("FECHAPAGO"), "")
                            msgError = "39"
                            .FECHAINICIALPAGO = IIf(Not IsDBNull(drTrabSuc("FECHAINICIALPAGO")), drTrabSuc("FECHAINICIALPAGO"), "")
                            msgError = "40"
                            .FECHAFINALPAGO = IIf(Not IsDBNull(drTrabSuc("FECHAFINALPAGO")), drTrabSuc("FECHAFINALPAGO"), "")
                            msgError = "41"
                            .NUMDIASPAGADOS = IIf(Not IsDBNull(drTrabSuc("NUMDIASPAGADOS")), drTrabSuc("NUMDIASPAGADOS"), 0)
                            msgError = "42"
                            .DEPARTAMENTO = IIf(Not IsDBNull(drTrabSuc("DEPARTAMENTO")), drTrabSuc("DEPARTAMENTO"), "")
                            msgError = "43"
                            .CUENTABANCARIA = IIf(Not IsDBNull(drTrabSuc("CUENTABANCARIA")), drTrabSuc("CUENTABANCARIA"), "")
                            msgError = "44"
                            .CLABE = IIf(Not IsDBNull(drTrabSuc("CLABE")), drTrabSuc("CLABE"), "")
                            msgError = "45"
                            .BANCO = IIf(Not IsDBNull(drTrabSuc("BANCO")), drTrabSuc("BANCO"), "")
                            msgError = "46"
                            .FECHAINICIORELLABORAL = IIf(Not IsDBNull(drTrabSuc("FECHAINICIORELLABORAL")), drTrabSuc("FECHAINICIORELLABORAL"), "")
                            msgError = "47"
                            .ANTIGUEDAD = IIf(Not IsDBNull(drTrabSuc("ANTIGUEDAD")), drTrabSuc("ANTIGUEDAD"), "")
                            msgError = "48"
                            .PUESTO = IIf(Not IsDBNull(drTrabSuc("PUESTO")), drTrabSuc("PUESTO"), "")
                            msgError = "49"
                            .TIPOCONTRATO = IIf(Not IsDBNull(drTrabSuc("TIPOCONTRATO")), drTrabSuc("TIPOCONTRATO"), "")
                            msgError = "50"
                            .SINDICALIZADO = IIf(Not IsDBNull(drTrabSuc("SINDICALIZADO")), drTrabSuc("SINDICALIZADO"), "")
                            msgError = "51"
                            .TIPOJORNADA = IIf(Not IsDBNull(drTrabSuc("TIPOJORNADA")), drTrabSuc("TIPOJORNADA"), "")
                            msgError = "52"
                            .PERIODICIDADPAGO = IIf(Not IsDBNull(drTrabSuc("PERIODICIDADPAGO")), drTrabSuc("PERIODICIDADPAGO"), "")
                            msgError = "53"
                            .SALARIOBASECOTAPOR = IIf(Not IsDBNull(drTrabSuc("SALARIOBASECOTAPOR")), drTrabSuc("SALARIOBASECOTAPOR"), 0)
                            msgError = "54"
                            .RIESGOPUESTO = IIf(Not IsDBNull(drTrabSuc("RIESGOPUESTO")), drTrabSuc("RIESGOPUESTO"), 0)
                            msgError = "55"
                            .SALARIODIARIOINTEGRADO = IIf(Not IsDBNull(drTrabSuc("SALARIODIARIOINTEGRADO")), drTrabSuc("SALARIODIARIOINTEGRADO"), 0)
                            msgError = "56"
                            .SUBRFCLABORA = IIf(Not IsDBNull(drTrabSuc("SUBRFCLABORA")), drTrabSuc("SUBRFCLABORA"), "")
                            msgError = "57"
                            .SUBPORCENTAJETIEMPO = IIf(Not IsDBNull(drTrabSuc("SUBPORCENTAJETIEMPO")), drTrabSuc("SUBPORCENTAJETIEMPO"), 0)
                            msgError = "58"
                            .TIPOMOVIMIENTO = IIf(Not IsDBNull(drTrabSuc("TIPOMOVIMIENTO")), drTrabSuc("TIPOMOVIMIENTO"), "")
                            msgError = "59"
                            .TIPOPERCEPCION_DEDUCCION = IIf(Not IsDBNull(drTrabSuc("TIPOPERCEPCION_DEDUCCION")), drTrabSuc("TIPOPERCEPCION_DEDUCCION"), "")
                            msgError = "60"
                            .CLAVERN = IIf(Not IsDBNull(drTrabSuc("CLAVE")), drTrabSuc("CLAVE"), "")
                            msgError = "61"
                            .CONCEPTO = IIf(Not IsDBNull(drTrabSuc("CONCEPTO")), drTrabSuc("CONCEPTO"), "")
                            msgError = "62"
                            .IMPORTEGRAVADO = IIf(Not IsDBNull(drTrabSuc("IMPORTEGRAVADO")), drTrabSuc("IMPORTEGRAVADO"), 0)
                            msgError = "63"
                            .IMPORTEEXENTO = IIf(Not IsDBNull(drTrabSuc("IMPORTEEXENTO")), drTrabSuc("IMPORTEEXENTO"), 0)
                            msgError = "64"
                            .ACCIONVALORMERCADO = IIf(Not IsDBNull(drTrabSuc("ACCIONVALORMERCADO")), drTrabSuc("ACCIONVALORMERCADO"), 0)
                            msgError = "65"
                            .ACCIONPRECIOALOTORGARSE = IIf(Not IsDBNull(drTrabSuc("ACCIONPRECIOALOTORGARSE")), drTrabSuc("ACCIONPRECIOALOTORGARSE"), 0)
                            msgError = "66"
                            .DIASINCAPACIDAD = IIf(Not IsDBNull(drTrabSuc("DIASINCAPACIDAD")), drTrabSuc("DIASINCAPACIDAD"), 0)
                            msgError = "67"
                            .TIPOINCAPACIDAD = IIf(Not IsDBNull(drTrabSuc("TIPOINCAPACIDAD")), drTrabSuc("TIPOINCAPACIDAD"), "")
                            msgError = "68"
                            .DESCUENTOINCAPACIDAD = IIf(Not IsDBNull(drTrabSuc("DESCUENTOINCAPACIDAD")), drTrabSuc("DESCUENTOINCAPACIDAD"), 0)
                            msgError = "69"
                            .DIASHORASEXTRA = IIf(Not IsDBNull(drTrabSuc("DIASHORASEXTRA")), drTrabSuc("DIASHORASEXTRA"), 0)
                            msgError = "70"
                            .TIPOHORASEXTRA = IIf(Not IsDBNull(drTrabSuc("TIPOHORASEXTRA")), drTrabSuc("TIPOHORASEXTRA"), "")
                            msgError = "71"
                            .HORASEXTRA = IIf(Not IsDBNull(drTrabSuc("HORASEXTRA")), drTrabSuc("HORASEXTRA"), 0)
                            msgError = "72"
                            .IMPORTEPAGADOHORASEXTRA = IIf(Not IsDBNull(drTrabSuc("IMPORTEPAGADOHORASEXTRA")), drTrabSuc("IMPORTEPAGADOHORASEXTRA"), 0)
                            msgError = "73"
                            .JUBTOTALPAGADO = IIf(Not IsDBNull(drTrabSuc("JUBTOTALPAGADO")), drTrabSuc("JUBTOTALPAGADO"), 0)
                            msgError = "74"
                            .JUBTOTALPARCIALIDAD = IIf(Not IsDBNull(drTrabSuc("JUBTOTALPARCIALIDAD")), drTrabSuc("JUBTOTALPARCIALIDAD"), 0)
                            msgError = "75"
                            .JUBMONTODIARIO = IIf(Not IsDBNull(drTrabSuc("JUBMONTODIARIO")), drTrabSuc("JUBMONTODIARIO"), 0)
                            msgError = "76"
                            .JUBINGRESOACUMULABLE = IIf(Not IsDBNull(drTrabSuc("JUBINGRESOACUMULABLE")), drTrabSuc("JUBINGRESOACUMULABLE"), 0)
                            msgError = "77"
                            .JUBINGRESONOACUMULABLE = IIf(Not IsDBNull(drTrabSuc("JUBINGRESONOACUMULABLE")), drTrabSuc("JUBINGRESONOACUMULABLE"), 0)
                            msgError = "78"
                            .SEPTOTALPAGADO = IIf(Not IsDBNull(drTrabSuc("SEPTOTALPAGADO")), drTrabSuc("SEPTOTALPAGADO"), 0)
                            msgError = "79"
                            .SEPNUMANIOSSERVICIO = IIf(Not IsDBNull(drTrabSuc("SEPNUMANIOSSERVICIO")), drTrabSuc("SEPNUMANIOSSERVICIO"), 0)
                            msgError = "80"
                            .SEPULTIMOSUELDOMENSORD = IIf(Not IsDBNull(drTrabSuc("SEPULTIMOSUELDOMENSORD")), drTrabSuc("SEPULTIMOSUELDOMENSORD"), 0)

                            msgError = "81"
                            .SEPINGRESOACUMULABLE = IIf(Not IsDBNull(drTrabSuc("SEPINGRESOACUMULABLE")), drTrabSuc("SEPINGRESOACUMULABLE"), 0)
                            msgError = "82"
                            .SEPINGRESONOACUMULABLE = IIf(Not IsDBNull(drTrabSuc("SEPINGRESONOACUMULABLE")), drTrabSuc("SEPINGRESONOACUMULABLE"), 0)
                            msgError = "83"
                            .TIPOOTROPAGO = IIf(Not IsDBNull(drTrabSuc("TIPOOTROPAGO")), drTrabSuc("TIPOOTROPAGO"), "")
                            msgError = "84"
                            .OTROPAGOCLAVE = IIf(Not IsDBNull(drTrabSuc("OTROPAGOCLAVE")), drTrabSuc("OTROPAGOCLAVE"), "")
                            msgError = "85"
                            .OTROPAGOCONCEPTO = IIf(Not IsDBNull(drTrabSuc("OTROPAGOCONCEPTO")), drTrabSuc("OTROPAGOCONCEPTO"), "")
                            msgError = "86"
                            .OTROPAGOIMPORTE = IIf(Not IsDBNull(drTrabSuc("OTROPAGOIMPORTE")), drTrabSuc("OTROPAGOIMPORTE"), 0)
                            msgError = "87"
                            .OTROPAGOSUBSIDIOCAUSADO = IIf(Not IsDBNull(drTrabSuc("OTROPAGOSUBSIDIOCAUSADO")), drTrabSuc("OTROPAGOSUBSIDIOCAUSADO"), 0)
                            msgError = "88"
                            .COMPENSACIONSALDOAFAVOR = IIf(Not IsDBNull(drTrabSuc("COMPENSACIONSALDOAFAVOR")), drTrabSuc("COMPENSACIONSALDOAFAVOR"), 0)
                            msgError = "89"
                            .COMPENSACIONANIO = IIf(Not IsDBNull(drTrabSuc("COMPENSACIONANIO")), drTrabSuc("COMPENSACIONANIO"), 0)
                            msgError = "90"
                            .COMPENSASIONREMANENTESALFAV = IIf(Not IsDBNull(drTrabSuc("COMPENSASIONREMANENTESALFAV")), drTrabSuc("COMPENSASIONREMANENTESALFAV"), 0)
                            msgError = "91"
                            .TIPORELACION = IIf(Not IsDBNull(drTrabSuc("TIPORELACION")), drTrabSuc("TIPORELACION"), "")
                            msgError = "92"
                            .UUID = IIf(Not IsDBNull(drTrabSuc("UUID")), drTrabSuc("UUID"), "")
                            msgError = "93"

                            .ESPIRIT_EMPRESA = IIf(Not IsDBNull(drTrabSuc("ESPIRIT_EMPRESA")), drTrabSuc("ESPIRIT_EMPRESA"), "")
                            msgError = "94"
                            .ESPIRIT_SUCURSAL = IIf(Not IsDBNull(drTrabSuc("ESPIRIT_SUCURSAL")), drTrabSuc("ESPIRIT_SUCURSAL"), "")
                            msgError = "95"
                            .ESPIRIT_PERIODO = IIf(Not IsDBNull(drTrabSuc("ESPIRIT_PERIODO")), drTrabSuc("ESPIRIT_PERIODO"), "")
                            msgError = "96"
                            .ESPIRIT_TIPONOMINA = IIf(Not IsDBNull(drTrabSuc("ESPIRIT_TIPONOMINA")), drTrabSuc("ESPIRIT_TIPONOMINA"), "")
                            msgError = "97"
                            ' msgError stays "97" for both this assignment and the insert call, so
                            ' a failure in either reports (97).
                            .SUELDO_DIARIO = IIf(Not IsDBNull(drTrabSuc("SUELDO_DIARIO")), drTrabSuc("SUELDO_DIARIO"), 0)
                            ' Sends the fields just assigned for one row, using the connection of
                            ' the current branch.
                            .AfectaTablaInterfaceReciboNet(con99)
                        End With
                    Next
                    ' Empties the clone so the next branch does not resend this branch's rows.
                    dtDatosSucursal.Clear()
                Else
                    MessageBox.Show("ERROR en sucursal " + cveSucursal.Trim + " - ID de proyecto no Existe en Lista de Proyectos. ", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Next
            ' Shown after every branch has been visited, including branches skipped with an error
            ' message.
            MessageBox.Show("Interface ReciboNET Terminada.", "Interface ReciboNET", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch eR99 As Exception
            ' Any failure outside the connection lookup stops all remaining branches. The step
            ' number in parentheses shows which field was being set.
            MessageBox.Show("ExportaReciboNET : (" + msgError.Trim + ") " & eR99.Message)
        End Try

    End Sub
End Class
End Namespace
