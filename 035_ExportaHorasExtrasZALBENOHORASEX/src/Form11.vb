' Loads a weekly overtime spreadsheet, checks it row by row, shows per-worker rows and summary
' totals, and then posts the accepted rows for the chosen company, payroll type and period. On
' load the company and payroll combos are filled, which sets FiltroEmpresa and the period labels.
' The file button picks a path, and Aceptar reads the sheet into dtExcel. Aceptar first runs
' CargaTemporal, which sends each row as an insert statement to a validation call; only if that
' passes does it run llenaTablaExcel, which splits rows between the grid table dt and the error
' table dtE and builds totals shown in Form3. Exportar then posts the grid rows and logs each one
' through CreaBitacora, and since the DataTables are form fields each step reads what the previous
' one filled.
Imports LORVAVEX.ZALBENO
Imports LORVAVEX.PROCNASA.BusinessLayer.clsDB
Imports LORVAVEX.PROCNASA.BusinessLayer
Public Class Form11
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Grid source: one row per spreadsheet row whose worker is active and whose week cell is
    ''' filled. Its table name is what TableStyle1 maps to, so renaming it would drop the grid
    ''' styling.
    ''' </summary>
    Dim dt As New DataTable("Resultado")
    ''' <summary>
    ''' Error rows (key, week, message) for spreadsheet rows that fail the worker or week checks;
    ''' any row here keeps btnexportar disabled after Aceptar.
    ''' </summary>
    Dim dtE As New DataTable("ResultadoE")
    ''' <summary>
    ''' Single-row table of summed amounts for active workers, handed to Form3 as dtT.
    ''' </summary>
    Dim dtTotales As New DataTable("Totales")
    ''' <summary>
    ''' Single-row table of summed amounts for workers found as inactive (cve343 = 'NO'), handed to
    ''' Form3 as dtE.
    ''' </summary>
    Dim dtTotalesError As New DataTable("TotalesError")
    ''' <summary>
    ''' Distinct worker keys from the sheet, rebuilt by GroupByTrabajadores on each load.
    ''' </summary>
    Dim dtTrabajadores As New DataTable("Trabajadores")
    ''' <summary>
    ''' Distinct keys taken from dtE; Exporta skips every grid row whose key appears here.
    ''' </summary>
    Dim dtTrabajadoresError As New DataTable("TrabajadoresError")
    ''' <summary>
    ''' Distinct week values from the sheet; the totals loops visit each worker once per week listed
    ''' here.
    ''' </summary>
    Dim dtSemanas As New DataTable("Semanas")
    ''' <summary>
    ''' Per-key sums over all weeks for error keys that are not found as inactive in the catalog.
    ''' </summary>
    Dim dtTotalesTrabNoExisten As New DataTable("TrabNoExisten")
    Dim TableStyle1 As New DataGridTableStyle
    Dim dtCOMPANIAS As DataTable
    Dim dtTIPOSNOMINA As DataTable
    ''' <summary>
    ''' Worker catalog for the selected company and payroll type, filtered in llenaTablaExcel by
    ''' cve107 (key), cve343 ('SI' or 'NO') and cve329.
    ''' </summary>
    Dim dtdbENC77 As DataTable
    ''' <summary>
    ''' Company key taken from cmbEmpresa; set in FiltraporEmpresa and used by every catalog, period
    ''' and lock lookup.
    ''' </summary>
    Dim FiltroEmpresa As String
    Dim dtExcel As DataTable
    Dim _OpenFile As Boolean
    Dim mPERIODO As CLS_PERIODO
    Dim sql As String
    ''' <summary>
    ''' Stays False while Load fills the combos, so their SelectedIndexChanged handlers, raised by
    ''' the DataSource and SelectedIndex assignments, do not re-run the filters before Load
    ''' finishes.
    ''' </summary>
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' Shared text buffer: callers set it and then call CreaBitacora, which truncates and logs it.
    ''' </summary>
    Dim _descripcion As String


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub


#End Region

    ''' <summary>
    ''' Builds the schemas of all working tables and the grid style, then fills the company combo.
    ''' Me.Show runs first so the form is on screen while the catalog queries run. If the user has
    ''' no companies, every filter and the file button stay disabled and lcontinua stays False, so
    ''' the combo handlers do nothing.
    ''' </summary>
    Private Sub frmPrincipal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Show()

        dt.Columns.Add("Clave", GetType(System.String))
        dt.Columns.Add("Nombre", GetType(System.String))
        dt.Columns.Add("Semana", GetType(System.Int32))
        dt.Columns.Add("TiempoExtra", GetType(System.Double))
        dt.Columns.Add("Descansos", GetType(System.Double))
        dt.Columns.Add("Festivos", GetType(System.Double))
        dt.Columns.Add("ExtFijas", GetType(System.Double))

        dtE.Columns.Add("Clave", GetType(System.String))
        dtE.Columns.Add("Semana", GetType(System.String))
        dtE.Columns.Add("Error", GetType(System.String))

        dtTotalesError.Columns.Add("HorasDobles", GetType(System.Double))
        dtTotalesError.Columns.Add("HorasTriples", GetType(System.Double))
        dtTotalesError.Columns.Add("Descansos", GetType(System.Double))
        dtTotalesError.Columns.Add("Festivos", GetType(System.Double))
        dtTotalesError.Columns.Add("TurnosDobles", GetType(System.Double))
        dtTotalesError.Columns.Add("ExtFijas", GetType(System.Double))

        dtTotales.Columns.Add("HorasDobles", GetType(System.Double))
        dtTotales.Columns.Add("HorasTriples", GetType(System.Double))
        dtTotales.Columns.Add("Descansos", GetType(System.Double))
        dtTotales.Columns.Add("Festivos", GetType(System.Double))
        dtTotales.Columns.Add("TurnosDobles", GetType(System.Double))
        dtTotales.Columns.Add("ExtFijas", GetType(System.Double))

        dtTrabajadores.Columns.Add("Clave", GetType(System.String))
        dtTrabajadoresError.Columns.Add("Clave", GetType(System.String))
        dtSemanas.Columns.Add("Semana", GetType(System.String))

        dtTotalesTrabNoExisten.Columns.Add("Clave", GetType(System.String))
        dtTotalesTrabNoExisten.Columns.Add("TiempoExtra", GetType(System.Double))
        dtTotalesTrabNoExisten.Columns.Add("Descansos", GetType(System.Double))
        dtTotalesTrabNoExisten.Columns.Add("Festivos", GetType(System.Double))
        dtTotalesTrabNoExisten.Columns.Add("ExtFijas", GetType(System.Double))

        ' MappingName must equal dt.TableName ("Resultado") for the grid to apply this style when
        ' dt is bound.
        TableStyle1.MappingName = dt.TableName
        TableStyle1.AlternatingBackColor = Color.GhostWhite
        TableStyle1.BackColor = Color.GhostWhite
        TableStyle1.ForeColor = Color.MidnightBlue
        TableStyle1.GridLineColor = Color.RoyalBlue
        TableStyle1.HeaderBackColor = Color.MidnightBlue
        TableStyle1.HeaderFont = New Font("Tahoma", 8, FontStyle.Bold)
        TableStyle1.HeaderForeColor = Color.Lavender
        TableStyle1.LinkColor = Color.Teal

        TableStyle1.SelectionBackColor = Color.MediumSlateBlue
        TableStyle1.SelectionForeColor = Color.White
        TableStyle1.RowHeadersVisible = False
        Dim TextCol1 As New DataGridTextBoxColumn
        With TextCol1
            .HeaderText = "Clave"
            .NullText = "XXXX"
            .Width = 60
            .MappingName = "Clave"
        End With
        TableStyle1.GridColumnStyles.Add(TextCol1)

        Dim TextCol2 As New DataGridTextBoxColumn
        With TextCol2
            .HeaderText = "Nombre Empleado"
            .NullText = "XXXX"
            .Width = 180
            .MappingName = "Nombre"
        End With
        TableStyle1.GridColumnStyles.Add(TextCol2)

        Dim TextCol3 As New DataGridTextBoxColumn
        With TextCol3
            .HeaderText = "Semana"
            .NullText = "XXXX"
            .Width = 55
            .MappingName = "Semana"
            .Alignment = HorizontalAlignment.Center
        End With
        TableStyle1.GridColumnStyles.Add(TextCol3)

        Dim TextCol4 As New DataGridTextBoxColumn
        With TextCol4
            .HeaderText = "Horas Extra"
            .NullText = "0"
            .Width = 60
            .MappingName = "TiempoExtra"
            .Alignment = HorizontalAlignment.Center
        End With
        TableStyle1.GridColumnStyles.Add(TextCol4)

        Dim TextCol5 As New DataGridTextBoxColumn
        With TextCol5
            .HeaderText = "Descansos"
            .NullText = "0"
            .Width = 67
            .MappingName = "Descansos"
            .Alignment = HorizontalAlignment.Center
        End With
        TableStyle1.GridColumnStyles.Add(TextCol5)

        Dim TextCol6 As New DataGridTextBoxColumn
        With TextCol6
            .HeaderText = "Festivos"
            .NullText = "0"
            .Width = 60
            .MappingName = "Festivos"
            .Alignment = HorizontalAlignment.Center
        End With
        TableStyle1.GridColumnStyles.Add(TextCol6)

        Dim TextCol7 As New DataGridTextBoxColumn
        With TextCol7
            .HeaderText = "ExtFijas"
            .NullText = "0"
            .Width = 60
            .MappingName = "ExtFijas"
            .Alignment = HorizontalAlignment.Center
        End With
        TableStyle1.GridColumnStyles.Add(TextCol7)

        DataGrid1.TableStyles.Add(TableStyle1)
        ' Aceptar and Exportar start disabled; btnbuscar enables Aceptar once a path is chosen,
        ' and a clean validation enables Exportar.
        btnAceptar.Enabled = False
        btnexportar.Enabled = False

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Selecting index 0 picks the first company, and FiltraporEmpresa then loads its
            ' payroll types, period and lock state; lcontinua is set only afterwards.
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraporEmpresa()
            lcontinua = True
        Else
            HabilitaDesa(False)
        End If
    End Sub

    Private Sub btnbuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnbuscar.Click
        ' If the dialog is cancelled, FileName keeps its previous value, so an earlier path (or an
        ' empty one) is copied back and decides whether Aceptar is enabled.
        oFile.AddExtension = True
        oFile.DefaultExt = "xls"
        oFile.Filter = "Archivo Excel (*.xls)|*.xls"
        oFile.ShowDialog()
        txtarchivo.Text = oFile.FileName
        btnAceptar.Enabled = IIf(txtarchivo.Text.Trim <> String.Empty, True, False)
    End Sub


    ''' <summary>
    ''' Reads the first sheet into dtExcel, validates it through CargaTemporal and, only on success,
    ''' builds the grid and totals. Exportar is then enabled only if llenaTablaExcel recorded no
    ''' error rows, overriding the value CargaTemporal set. Any exception while opening the workbook
    ''' is shown and leaves _OpenFile False.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            If txtarchivo.Text.Trim <> "" Then
                Dim Data As Data.DataSet = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                ' Only the first table of the returned DataSet is used; any other sheet is
                ' ignored.
                dtExcel = Data.Tables(0)
                _OpenFile = True
                If CargaTemporal() Then
                    llenaTablaExcel()
                    btnexportar.Enabled = IIf(dtE.Rows.Count > 0, False, True)
                End If
            End If
        Catch ex As Exception
            _OpenFile = False
            MessageBox.Show("Error al abrir archivo Excel: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds dt, dtE and the totals tables from dtExcel. The sheet is read by position (0 key, 1
    ''' week, 2 to 5 amounts) and, in the grouping and Select calls, by the column names Clave and
    ''' Semana, so the file must satisfy both. The accumulators ending in _SI are locals, so each
    ''' call starts from zero.
    ''' </summary>
    Private Sub llenaTablaExcel()
        Try
            lblcargando.Visible = True
            pbar.Visible = True
            Application.DoEvents()
            Dim dr, r As DataRow
            dt.Clear()
            dtE.Clear()
            dtTotales.Clear()
            dtTotalesError.Clear()
            dtTrabajadores.Clear()
            dtTrabajadoresError.Clear()
            dtSemanas.Clear()
            dtTotalesTrabNoExisten.Clear()
            Dim rows() As DataRow
            Dim dHorasDobles_SI, dHorasTriples_SI, dTurnosDobles_SI, dDescansos_SI, dFestivos_SI, dExtfijas_SI As Double
            ' These must run before the loops below, which iterate dtTrabajadores and dtSemanas;
            ' the Clear calls above keep keys from a previous file out.
            GroupByTrabajadores(dtExcel)
            GroupBySemanas(dtExcel)
            ' Worker catalog for the current company and payroll type; every lookup below filters
            ' it by cve107, so a key missing here ends up as "No existe el Trabajador".
            dtdbENC77 = CLS_CATALOGOS.GetCatalogoTrabajadoresMPD("T", FiltroEmpresa.Trim, cmbNomina.SelectedValue)
            pbar.Value = 0
            pbar.Maximum = dtExcel.Rows.Count
            lblcargando.Text = "Cargando..."
            Dim no_existeT As Boolean = False
            For Each dr In dtExcel.Rows 'Validamos que exista el Trabajador
                ' Rows with a blank key are skipped entirely and count toward neither errors nor
                ' totals.
                If dr(0).ToString.Trim <> String.Empty Then
                    rows = dtdbENC77.Select("cve107 = '" & dr(0) & "' AND (cve343 = 'SI')")
                    If rows.Length > 0 Then
                        ' Loads worker-specific parameters into the shared gPARAMS02 before the
                        ' row is built.
                        gPARAMS02.LoadParametrosByTrabajador(dr(0).ToString.Trim, FiltroEmpresa.Trim)
                        r = dt.NewRow
                        r("Clave") = rows(0).Item("cve107")
                        r("Nombre") = rows(0).Item("txt93").trim & " " & rows(0).Item("txt91").trim & " " & rows(0).Item("txt92")
                        r("Semana") = dr(1)
                        ' Empty amount cells become 0 so the Double columns never hold DBNull.
                        r("TiempoExtra") = IIf(IsDBNull(dr(2)), 0, dr(2))
                        r("Descansos") = IIf(IsDBNull(dr(3)), 0, dr(3))
                        r("Festivos") = IIf(IsDBNull(dr(4)), 0, dr(4))
                        r("ExtFijas") = IIf(IsDBNull(dr(5)), 0, dr(5))
                        no_existeT = False
                        ' An active worker with an empty week cell is still an error: r is
                        ' replaced by an error row, and no_existeT keeps the half-built grid row
                        ' out of dt.
                        If IsDBNull(dr(1)) Then
                            no_existeT = True
                            '003 No existe Semana
                            r = dtE.NewRow
                            r("Clave") = dr(0)
                            r("Semana") = dr(1)
                            r("Error") = "No existe la semana"
                            dtE.Rows.Add(r)
                        End If
                    Else
                        '002 No esta Activo
                        rows = dtdbENC77.Select("cve107 = '" & dr(0) & "' AND (cve343 = 'NO')")
                        ' The second lookup with cve343 = 'NO' only chooses the message: a hit
                        ' means the worker exists but is inactive, no hit means the key is
                        ' unknown.
                        no_existeT = True
                        r = dtE.NewRow
                        r("Clave") = dr(0)
                        r("Semana") = dr(1)
                        If rows.Length > 0 Then
                            r("Error") = "El trabajador no está activo"
                        Else
                            '001 No existe
                            r("Error") = "No existe el Trabajador"
                        End If
                        dtE.Rows.Add(r)
                    End If
                    ' Only rows that passed both checks reach the grid; in that case r still holds
                    ' the dt row built above.
                    If no_existeT = False Then
                        dt.Rows.Add(r)
                    End If
                    Application.DoEvents()
                    pbar.PerformStep()
                End If
            Next

            ' Second pass: totals for active workers, per worker and per week, summing all sheet
            ' rows that share both values. Per week, hours in column 2 up to 9 count as double
            ' hours, and the part above 9 is routed by cve329. Example: 13 hours in one week add 9
            ' to dHorasDobles_SI and 4 to triples or double shifts; 7 hours add 7 to
            ' dHorasDobles_SI only.
            For Each dr In dtTrabajadores.Rows
                rows = dtdbENC77.Select("cve107 = '" & dr(0) & "' AND (cve343 = 'SI')")
                If rows.Length > 0 Then
                    gPARAMS02.LoadParametrosByTrabajador(dr(0).ToString.Trim, FiltroEmpresa.Trim)
                    For Each r In dtSemanas.Rows
                        Dim rowsEx As DataRow() = dtExcel.Select("clave ='" & dr("Clave") & "' AND semana = '" & r("Semana") & "'")
                        Dim dHorasDobles As Double = 0
                        Dim dTiempoExtra As Double = 0
                        Dim dDescansos As Double = 0
                        Dim dFestivos As Double = 0
                        ' The four sums read columns 2 to 5, treating empty cells as 0.
                        For Each rr In rowsEx
                            dHorasDobles += IIf(IsDBNull(rr.Item(2)), 0, rr.Item(2))
                            dTiempoExtra += IIf(IsDBNull(rr.Item(3)), 0, rr.Item(3))
                            dDescansos += IIf(IsDBNull(rr.Item(4)), 0, rr.Item(4))
                            dFestivos += IIf(IsDBNull(rr.Item(5)), 0, rr.Item(5))
                        Next
                        ' gPARAMS02 is reloaded for each worker above, so ClaveFormulario is the
                        ' value LoadParametrosByTrabajador loaded for this worker, and it picks
                        ' the branch for this worker.
                        If gPARAMS02.ClaveFormulario.ToUpper.Trim = "GFX" Then 'GFX
                            ' GFX rule: the excess above 9 goes to triple hours whenever cve329
                            ' has any value; with cve329 empty the excess is not counted anywhere.
                            If dHorasDobles > 9 Then
                                dHorasDobles_SI += 9
                                If Not IsDBNull(rows(0).Item("cve329")) Then
                                    dHorasTriples_SI += dHorasDobles - 9
                                End If
                            Else
                                dHorasDobles_SI += dHorasDobles
                            End If
                            ' The local names are offset from the columns: dTiempoExtra holds
                            ' column 3 and feeds the Descansos total, dDescansos holds column 4
                            ' for Festivos, and dFestivos holds column 5 for ExtFijas, matching
                            ' the grid's mapping of those columns.
                            dDescansos_SI += dTiempoExtra
                            dFestivos_SI += dDescansos
                            dExtfijas_SI += dFestivos
                        Else
                            ' Other forms: cve329 'SA' sends the excess to triple hours, any other
                            ' non-empty cve329 sends it to double shifts, and an empty one drops
                            ' it.
                            If dHorasDobles > 9 Then
                                dHorasDobles_SI += 9
                                If Not IsDBNull(rows(0).Item("cve329")) AndAlso rows(0).Item("cve329").Trim = "SA" Then
                                    dHorasTriples_SI += dHorasDobles - 9
                                ElseIf Not IsDBNull(rows(0).Item("cve329")) Then
                                    dTurnosDobles_SI += dHorasDobles - 9
                                End If
                            Else
                                dHorasDobles_SI += dHorasDobles
                            End If
                            dDescansos_SI += dTiempoExtra
                            dFestivos_SI += dDescansos
                            dExtfijas_SI += dFestivos
                        End If
                    Next
                End If
            Next
            ' One totals row covering all active workers and weeks.
            r = dtTotales.NewRow
            r("HorasDobles") = dHorasDobles_SI
            r("HorasTriples") = dHorasTriples_SI
            r("Descansos") = dDescansos_SI
            r("Festivos") = dFestivos_SI
            r("TurnosDobles") = dTurnosDobles_SI
            r("ExtFijas") = dExtfijas_SI
            dtTotales.Rows.Add(r)

            ' The same accumulators are reused for the inactive-worker totals, so they are reset
            ' here.
            dHorasDobles_SI = 0
            dHorasTriples_SI = 0
            dTurnosDobles_SI = 0
            dDescansos_SI = 0
            dFestivos_SI = 0
            dExtfijas_SI = 0
            ' Distinct keys from every error row, whatever the reason, including active workers
            ' with an empty week.
            GroupByTrabajadoresConError(dtE)
            For Each dr In dtTrabajadoresError.Rows
                ' Inactive workers get the same per-week split as the non-GFX rule, without
                ' reloading gPARAMS02.
                rows = dtdbENC77.Select("cve107 = '" & dr(0) & "' AND cve343 = 'NO'")
                If rows.Length > 0 Then
                    For Each r In dtSemanas.Rows
                        Dim rowsEx As DataRow() = dtExcel.Select("clave ='" & dr("Clave") & "' AND semana = '" & r("Semana") & "'")
                        Dim dHorasDobles As Double = 0
                        Dim dTiempoExtra As Double = 0
                        Dim dDescansos As Double = 0
                        Dim dFestivos As Double = 0
                        For Each rr In rowsEx
                            dHorasDobles += IIf(IsDBNull(rr.Item(2)), 0, rr.Item(2))
                            dTiempoExtra += IIf(IsDBNull(rr.Item(3)), 0, rr.Item(3))
                            dDescansos += IIf(IsDBNull(rr.Item(4)), 0, rr.Item(4))
                            dFestivos += IIf(IsDBNull(rr.Item(5)), 0, rr.Item(5))
                        Next
                        If dHorasDobles > 9 Then
                            dHorasDobles_SI += 9
                            If Not IsDBNull(rows(0).Item("cve329")) AndAlso rows(0).Item("cve329").Trim = "SA" Then
                                dHorasTriples_SI += dHorasDobles - 9
                            ElseIf Not IsDBNull(rows(0).Item("cve329")) Then
                                dTurnosDobles_SI += dHorasDobles - 9
                            End If
                        Else
                            dHorasDobles_SI += dHorasDobles
                        End If
                        dDescansos_SI += dTiempoExtra
                        dFestivos_SI += dDescansos
                        dExtfijas_SI += dFestivos
                    Next
                Else
                    ' Keys not found as inactive (unknown workers, or active workers with an empty
                    ' week) are summed over all their sheet rows without the 9-hour split. Column
                    ' 2 lands in TiempoExtra, 3 in Descansos, 4 in Festivos and 5 in ExtFijas.
                    Dim rowsEx As DataRow() = dtExcel.Select("clave ='" & dr("Clave") & "'")
                    Dim dHorasDobles As Double = 0 : Dim dTiempoExtra As Double = 0
                    Dim dDescansos As Double = 0 : Dim dFestivos As Double = 0
                    For Each rr In rowsEx
                        dHorasDobles += IIf(IsDBNull(rr.Item(2)), 0, rr.Item(2))
                        dTiempoExtra += IIf(IsDBNull(rr.Item(3)), 0, rr.Item(3))
                        dDescansos += IIf(IsDBNull(rr.Item(4)), 0, rr.Item(4))
                        dFestivos += IIf(IsDBNull(rr.Item(5)), 0, rr.Item(5))
                    Next
                    r = dtTotalesTrabNoExisten.NewRow
                    r("Clave") = dr("Clave")
                    r("TiempoExtra") = dHorasDobles
                    r("Descansos") = dTiempoExtra
                    r("Festivos") = dDescansos
                    r("ExtFijas") = dFestivos
                    dtTotalesTrabNoExisten.Rows.Add(r)
                End If
            Next
            ' One totals row for the inactive workers only.
            r = dtTotalesError.NewRow
            r("HorasDobles") = dHorasDobles_SI
            r("HorasTriples") = dHorasTriples_SI
            r("Descansos") = dDescansos_SI
            r("Festivos") = dFestivos_SI
            r("TurnosDobles") = dTurnosDobles_SI
            r("ExtFijas") = dExtfijas_SI
            dtTotalesError.Rows.Add(r)
            ' The grid is bound before Form3 opens modally with both totals rows and the full
            ' error list; llenaTablaExcel resumes only after it closes, and then hides the
            ' progress UI.
            DataGrid1.DataSource = dt
            Dim frm As New Form3
            frm.dtT = dtTotales
            frm.dtE = dtTotalesError
            frm.dtEGeneral = dtE
            frm.ShowDialog()
            frm.Dispose()
            lblcargando.Visible = False
            pbar.Visible = False
        Catch ex As Exception
            MessageBox.Show("Error en el archivo de Excel: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Dispose closes the form and releases its controls.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' When error rows exist the user must confirm before exporting; even then Exporta skips keys
    ''' listed in dtTrabajadoresError.
    ''' </summary>
    Private Sub btnexportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexportar.Click
        If dtE.Rows.Count > 0 Then
            If MessageBox.Show("Existen errores en la captura ¿Desea continuar?", "Aviso", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                Exporta()
            End If
            Exit Sub
        Else
            Exporta()
        End If
    End Sub

    ''' <summary>
    ''' Posts each grid row through AfectaCargaIHE using the company, period and fiscal year
    ''' currently shown, and logs a start entry, one entry per row and an end entry. It reads rows
    ''' from the grid's bound table, so it depends on llenaTablaExcel having set
    ''' DataGrid1.DataSource. After success the grid, button and path are cleared, so the same file
    ''' must be reloaded to export again.
    ''' </summary>
    Private Sub Exporta()
        Dim num_doc As Integer
        Try
            lblcargando.Visible = True
            pbar.Visible = True
            Application.DoEvents()
            Dim dtExporta As DataTable = CType(DataGrid1.DataSource, DataTable)
            pbar.Value = 0
            pbar.Maximum = dtTrabajadores.Rows.Count
            lblcargando.Text = "Exportando..."
            _descripcion = "MIGRACION TIEMPO EXTRA ** INICIO **  Archivo : " & txtarchivo.Text.Trim
            CreaBitacora()
            For Each r As DataRow In dtExporta.Rows
                ' A key with any error row in the file is left out of the posting, even for its
                ' valid weeks.
                Dim rows() As DataRow = dtTrabajadoresError.Select("Clave = '" & r("Clave") & "'")
                If rows.Length = 0 Then
                    ' Positional arguments: company, worker key, period, week, fiscal year, then
                    ' the four amounts in grid order.
                    CLS_CATALOGOS.AfectaCargaIHE(cmbEmpresa.SelectedValue.ToString.Trim, r("Clave").Trim, lblperiodo.Text.Trim, r("Semana"), lblEjercicio.Text.Trim, r("TiempoExtra"), r("Descansos"), r("Festivos"), r("ExtFijas"))
                End If

                ' The log entry is written for every grid row, skipped or not. _descripcion is
                ' rebuilt for each row, and CreaBitacora cuts it to 2000 characters.
                _descripcion = "Empresa : " & cmbEmpresa.SelectedValue.ToString.Trim
                _descripcion &= ", Trabajador : " & r("Clave").Trim
                _descripcion &= ", NUM_DOC : " & num_doc
                _descripcion &= ", Periodo : " & lblperiodo.Text.Trim
                _descripcion &= ", Semana : " & r("Semana")
                _descripcion &= ", Ejercicio : " & lblEjercicio.Text.Trim
                _descripcion &= ", Tiempos Extras : " & r("TiempoExtra")
                _descripcion &= ", Descansos : " & r("Descansos")
                _descripcion &= ", Festivos : " & r("Festivos")
                _descripcion &= ", HorasNoc : " & r("ExtFijas")
                CreaBitacora()
            Next

            ' The end entry is written only if every posting succeeded; an exception skips it and
            ' the clearing steps below.
            _descripcion = "MIGRACION TIEMPO EXTRA ** TERMINO **"
            CreaBitacora()

            DataGrid1.DataSource = Nothing
            btnexportar.Enabled = False
            txtarchivo.Text = ""
            MessageBox.Show("Exportación Finalizada", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        ' Runs after the Try, so the progress UI is hidden on success and on failure.
        lblcargando.Visible = False
        pbar.Visible = False
    End Sub

    ''' <summary>
    ''' Validates the sheet through the database row by row and returns True only when nothing
    ''' failed. ValidaTmpCargaIHE is first called with mode "I" and an empty statement, and if that
    ''' fails no row is checked. Each non-blank row then becomes an INSERT into dtCargaTemporal
    ''' passed with mode "V", and a False result marks that worker as invalid. Each bad row shows
    ''' its own message box.
    ''' </summary>
    Private Function CargaTemporal() As Boolean
        Dim Errores As Boolean = False
        Try
            lblcargando.Visible = True
            lblcargando.Text = "Validando..."
            pbar.Visible = True
            Application.DoEvents()
            Dim dr As DataRow
            dt.Clear()
            dtE.Clear()
            dtTotales.Clear()
            dtTotalesError.Clear()
            If CLS_CATALOGOS.ValidaTmpCargaIHE("", "I") Then
                Dim id As Int32 = 0
                pbar.Value = 0
                pbar.Maximum = dtExcel.Rows.Count
                Dim cTrabajador As String
                Dim sKardex As String
                For Each dr In dtExcel.Rows 'Validamos que exista el Trabajador
                    If dr(0).ToString <> String.Empty Then
                        cTrabajador = CType(dr(0), String)
                        ' id numbers the non-blank rows from 1 and becomes the ID value of each
                        ' insert.
                        id += 1
                        ' The week must be present and numeric because it is written unquoted into
                        ' the statement.
                        If IsDBNull(dr(1)) OrElse Not IsNumeric(dr(1)) Then
                            Errores = True
                            MessageBox.Show("Valores incorrectos en el trabajador : " & cTrabajador, "Validacion Archivo - ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Else
                            ' Example: key A01, week 12, amounts 3.5, empty, 0, 2 and period label
                            ' 15 give VALUES (1,15,'A01',12,3.5,0,0,2). Single quotes in the key
                            ' are doubled so the key stays one string literal.
                            sKardex = "INSERT INTO dtCargaTemporal (ID, PERIODO, CLAVE_TRABAJADOR, SEMANA, TIEMPO, DESCANSO, FESTIVO, HORASNOC) " &
                                      "VALUES (" & id & "," & lblperiodo.Text.Trim & ",'" & cTrabajador.Replace("'", "''") & "'," & LiteralNumerico(dr(1)) & ","

                            ' An empty cell counts as 0. CDbl throws on a non-numeric cell. The
                            ' Catch then ends the function, which returns the Boolean default False.
                            If Not IsDBNull(dr(2)) AndAlso CDbl(dr(2)) <> 0 Then
                                sKardex &= LiteralNumerico(dr(2)) & ","
                            Else
                                sKardex &= "0,"
                            End If

                            If Not IsDBNull(dr(3)) AndAlso CDbl(dr(3)) <> 0 Then
                                sKardex &= LiteralNumerico(dr(3)) & ","
                            Else
                                sKardex &= "0,"
                            End If

                            If Not IsDBNull(dr(4)) AndAlso CDbl(dr(4)) <> 0 Then
                                sKardex &= LiteralNumerico(dr(4)) & ","
                            Else
                                sKardex &= "0,"
                            End If

                            If Not IsDBNull(dr(5)) AndAlso CDbl(dr(5)) <> 0 Then
                                sKardex &= LiteralNumerico(dr(5)) & ")"
                            Else
                                sKardex &= "0)"
                            End If

                            If Not CLS_CATALOGOS.ValidaTmpCargaIHE(sKardex.Trim, "V") Then
                                Errores = True
                                MessageBox.Show("Valores incorrectos en el trabajador : " & cTrabajador, "Validacion Archivo - ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If
                        End If

                        pbar.PerformStep()
                    End If
                Next
            Else
                Errores = True
                MessageBox.Show("Error al Inicializar", "Validacion Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            If Not Errores Then
                MessageBox.Show("Validacion OK", "Validacion Archivo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Se presentaron errores, revice el archivo e intente mas tarde", "Validacion Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            ' The export button follows the validation result here; btnAceptar_Click may disable
            ' it again after llenaTablaExcel.
            btnexportar.Enabled = Not Errores
            lblcargando.Visible = False
            pbar.Visible = False
            Return Not Errores
        Catch ex As Exception
            MessageBox.Show("CargaTemporal: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Formats with the invariant culture so the decimal separator is always a point; a comma
    ''' separator from a Spanish locale would split one value into two in the comma-separated VALUES
    ''' list. Throws when valor cannot be converted, which ends CargaTemporal through its Catch.
    ''' </summary>
    Private Function LiteralNumerico(ByVal valor As Object) As String
        Return CDbl(valor).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Adds each key once by looking it up before inserting; the lookup quotes the key, so keys are
    ''' compared as text.
    ''' </summary>
    Private Sub GroupByTrabajadores(ByVal Tabla As DataTable)
        For Each r As DataRow In Tabla.Rows
            Dim rows() As DataRow = dtTrabajadores.Select("Clave = '" & r("Clave") & "'")
            If rows.Length = 0 Then
                Dim fila As DataRow = dtTrabajadores.NewRow
                fila("Clave") = r("Clave")
                dtTrabajadores.Rows.Add(fila)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The same distinct step for weeks; values are stored as text in dtSemanas and later quoted in
    ''' the Select on dtExcel.
    ''' </summary>
    Private Sub GroupBySemanas(ByVal Tabla As DataTable)
        For Each r As DataRow In Tabla.Rows
            Dim rows() As DataRow = dtSemanas.Select("Semana = '" & r("Semana") & "'")
            If rows.Length = 0 Then
                Dim fila As DataRow = dtSemanas.NewRow
                fila("Semana") = r("Semana")
                dtSemanas.Rows.Add(fila)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Distinct keys from the error rows; a key with several failing weeks appears once.
    ''' </summary>
    Private Sub GroupByTrabajadoresConError(ByVal Tabla As DataTable)
        For Each r As DataRow In Tabla.Rows
            Dim rows() As DataRow = dtTrabajadoresError.Select("Clave = '" & r("Clave") & "'")
            If rows.Length = 0 Then
                Dim fila As DataRow = dtTrabajadoresError.NewRow
                fila("Clave") = r("Clave")
                dtTrabajadoresError.Rows.Add(fila)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads the current period for the selected payroll type and company, and writes its key,
    ''' fiscal year and date range into the labels that CargaTemporal and Exporta later read.
    ''' </summary>
    Private Sub FiltraPeriodo2()
        mPERIODO = CLS_PERIODO.GetPeriodoActualEmpresaByEspecial(cmbNomina.SelectedValue, FiltroEmpresa.Trim)
        lblperiodo.Text = mPERIODO.Clave.Trim
        lblEjercicio.Text = mPERIODO.Ejercicio.ToString.Trim
        Label6.Text = "(" & mPERIODO.FechaInicial.ToShortDateString.Trim & " al " & mPERIODO.FechaFinal.ToShortDateString.Trim & ")"
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        ' Changing the payroll type disables export, so a file validated for the previous period
        ' cannot be exported for the new one.
        If lcontinua Then
            btnexportar.Enabled = False
            FiltraPeriodo2()
        End If
    End Sub

    ''' <summary>
    ''' Reads the selected company, reloads its payroll types, selects the first one and refreshes
    ''' the period and the lock state. FiltraPeriodo2 is called directly because the cmbNomina
    ''' handler does nothing while lcontinua is False during Load.
    ''' </summary>
    Private Sub FiltraporEmpresa()
        FiltroEmpresa = CType(cmbEmpresa.SelectedValue, String)
        dtTIPOSNOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbNomina.DataSource = dtTIPOSNOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0
        FiltraPeriodo2()
        TomaBloqueos()
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' As with the payroll combo, a company change disables export and reloads everything that
        ' depends on the company.
        If lcontinua Then
            btnexportar.Enabled = False
            FiltraporEmpresa()
        End If
    End Sub

#Region "Seguimiento Bitacora"

    ''' <summary>
    ''' Writes _descripcion to the user log with the date, time, login, executable path plus form
    ''' name, and machine name. The text is cut to 2000 characters first, and errors are shown and
    ''' swallowed, so a failed log entry does not stop an export.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim _Dato As New CLS_PARAMETROS
            _descripcion = Mid(_descripcion, 1, 2000)
            With _Dato
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcion
                ' Environ$ reads the COMPUTERNAME environment variable.
                .Bita_NombrePc = Environ$("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

#End Region

    'Desabilita seleccion de los filtros
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        ' Also clears the period labels; Load calls this with True before FiltraporEmpresa refills
        ' them.
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        txtarchivo.Enabled = Valor
        btnbuscar.Enabled = Valor
        lblperiodo.Text = ""
        lblEjercicio.Text = ""
    End Sub

    Private Sub TomaBloqueos()
        ' Asks whether this screen is locked for the company under the key "FORM11", and if so
        ' disables the payroll, file and period controls. cmbEmpresa stays enabled so another
        ' company can be chosen.
        Dim _bloqueado As Boolean = CLS_CATALOGOS.GetBloqueoByPantalla(FiltroEmpresa.Trim, "FORM11")
        cmbNomina.Enabled = IIf(_bloqueado, False, True)
        txtarchivo.Enabled = IIf(_bloqueado, False, True)
        btnbuscar.Enabled = IIf(_bloqueado, False, True)
        lblperiodo.Enabled = IIf(_bloqueado, False, True)
        lblEjercicio.Enabled = IIf(_bloqueado, False, True)
        If _bloqueado Then
            MessageBox.Show("Pantalla Bloqueada por el Administrador." & "", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
    End Sub

End Class
