' Builds a savings-fund reconciliation report for a set of workers and opens it in a second form.
' Picking a company in cmbEmpresa loads every catalog the form uses (company, branches, worker
' types, grouping lists, payroll types and periods). The checked catalog values become a SQL-style
' filter string that fetches the worker list into two grids. The user moves workers between those
' grids, and the workers in dtgTrab2 are what btnAceptar sends. btnAceptar clears a worker table
' through a stored procedure, inserts each selected worker, runs the report procedure with the
' filter and options, and then shows NR940011. The flag lContinua stays False until the first
' company load ends, so control events fired during setup do not refilter.
Imports System.Math
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.REPNOM
Partial Public Class NR940010
    Inherits System.Windows.Forms.Form

#Region " Deffinitions "

    Private da As DataHelper
    Private dt As DataTable
    Private row As DataRow


    'Lo que se carga cdo se pone el Panel
    Private dtPERIODOS As System.Data.DataTable
    ''' <summary>
    ''' Companies bound to chkEmpresa, reloaded for the company picked in cmbEmpresa.
    ''' </summary>
    Private dtCOMPANIAS As System.Data.DataTable
    ''' <summary>
    ''' Companies allowed for the logged-in user; fills cmbEmpresa. If it is empty, the whole form
    ''' stays disabled.
    ''' </summary>
    Private dtCOMPANIAS2 As System.Data.DataTable
    Private dtSUCURSALES As System.Data.DataTable
    Private dtTIPOTRABAJADOR As System.Data.DataTable
    Private dtDEPARTAMENTOS As System.Data.DataTable
    Private dtCENTROCOSTO As System.Data.DataTable
    Private dtPUESTO As System.Data.DataTable

    Public cmbOpcionSeleccionada As String = ""
    ''' <summary>
    ''' Filter string as FiltraTrabajadores built it, with its T.* column names. btnAceptar starts
    ''' each run from this copy, so its name replacements are never applied twice.
    ''' </summary>
    Private CadenaFiltroOriginal As String
    Private CadenaFiltro As String
    Private CadenaFiltro2 As String
    ''' <summary>
    ''' Set to True only after the first successful company load. Until then, the change handlers
    ''' skip refiltering, so FiltraPorEmpresa can set up the controls without firing partial
    ''' queries.
    ''' </summary>
    Private lContinua As Boolean = False
    Private NominaCan As String

    'Manejo para finiquitos
    Private _Operacion_Origen As String
    Private _tipreporte As String
    ''' <summary>
    ''' Key of the company picked in cmbEmpresa; every catalog, period and worker query is scoped by
    ''' it.
    ''' </summary>
    Private FiltroEmpresa As String
    ''' <summary>
    ''' True when the last worker query returned no rows; ValidaCalculo then keeps btnAceptar
    ''' disabled.
    ''' </summary>
    Private _vacio As Boolean


#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Origin flag. "N" takes the payroll path, and any other value shows pnlFiniquitos and reports
    ''' as "FINIQUITO".
    ''' </summary>
    Public Property Operacion_Origen() As String
        Get
            Return _Operacion_Origen
        End Get
        Set(ByVal Value As String)
            _Operacion_Origen = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ''' <summary>
    ''' Load sets the origin to "N" before the catalogs are loaded, so the payroll branch of
    ''' SetCatalogosGenerales_ runs here whatever value the property held before.
    ''' </summary>
    Private Sub NR940010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me._Operacion_Origen = "N"
        Dim CmbTmp As New ComboBox

        chkEmpresa.Enabled = False
        btnSeleccion1.Enabled = False
        Call SetCatalogosGenerales_()

    End Sub

    ''' <summary>
    ''' Picks the report type from the origin, adds the grid column styles, then loads the user's
    ''' companies. Selecting the first company runs the full catalog load through FiltraPorEmpresa
    ''' before lContinua is switched on.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        If _Operacion_Origen = "N" Then
            Me.pnlFiniquitos.Visible = False
            _tipreporte = "NOMINA"
            Me.Label3.Text = "CONCILIAR FONDO DE AHORRO"
        Else
            Me.pnlFiniquitos.Visible = True
            _tipreporte = "FINIQUITO"
            Me.Label3.Text = "CONCILIAR FONDO DE AHORRO"
        End If

        Call SetTableStyle1_()
        Call SetTableStyle2_()

        dtCOMPANIAS2 = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS2 Is Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
            Me.cmbEmpresa.DataSource = dtCOMPANIAS2
            Me.cmbEmpresa.DisplayMember = "nombre_compania"
            Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            Me.cmbEmpresa.SelectedIndex = 0
            ' HabilitaDesa(True) also re-enables btnSeleccion1, which Load had just disabled.
            Call HabilitaDesa(True)
            Call FiltraPorEmpresa()
            lContinua = True
        Else
            Call HabilitaDesa(False)
        End If
    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control, as Tab does.
    ''' </summary>
    Private Sub NR940010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Runs the report in three stored-procedure steps on one connection. Operation "C" with an
    ''' empty worker key comes first, then one "I" call per worker row in dtgTrab2, then
    ''' sp_rpt_ConciliaFondoAhorroP1_ with the period, options and filter, and finally the NR940011
    ''' dialog. The buttons are disabled while it runs and re-enabled in Finally. Any exception,
    ''' including a dtgTrab2 with no table bound, is shown in a message box.
    ''' </summary>
    Private Sub btnAceptar_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Dim ReporteCierreFondoAhorro As NR940011

        Dim sClaveTrabajador As String = ""
        Dim _i_n As Integer
        Dim conn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim ActualizaDatos As Integer

        Dim sCompania As String
        Dim sRangoTrabajador As String
        Dim CveEmpre As System.Windows.Forms.CheckedListBox.CheckedItemCollection

        Dim ClaveTrabajador As String
        Dim drFila As System.Data.DataRow


        Try

            Me.btnAceptar.Enabled = False
            Me.btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            sClaveTrabajador = ""

            ' The stored filter uses the T.* names from the worker query, and these lines rewrite
            ' them to the report's column names. For example, "(T.cve340 in ('01'))" becomes
            ' "(CLAVE_COMPANIA in ('01'))". T.cve110 and T.cve343 are not in this list, so they
            ' pass through unchanged.
            CadenaFiltro = CadenaFiltroOriginal
            CadenaFiltro = CadenaFiltro.Replace("T.cve340", "CLAVE_COMPANIA")
            CadenaFiltro = CadenaFiltro.Replace("T.cve111", "CLAVE_SUCURSAL")
            CadenaFiltro = CadenaFiltro.Replace("T.cve329", "CLAVE_FACTOR")
            CadenaFiltro = CadenaFiltro.Replace("T.cve109", "CLAVE_DEPTO")
            CadenaFiltro = CadenaFiltro.Replace("T.cve342", "CLAVE_CENTRO")
            CadenaFiltro = CadenaFiltro.Replace("N.cve118", "/")

            ' The command timeout is in seconds, so 30000 allows more than eight hours per call.
            conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_ConciliaFondoAhorroP0_"
            ' Parameters are cleared after every call, so each execution carries only its own
            ' parameters while the same command object is reused.
            cmd.Parameters.Add("@operacion", "C")
            cmd.Parameters.Add("@clave_trabajador", "")
            ActualizaDatos = cmd.ExecuteNonQuery
            cmd.Parameters.Clear()

            ' Each row in the right-hand grid's table, including rows moved in with btnCargaUno or
            ' btnCargaTodos, is inserted by its CLAVE_TRABAJADOR.
            For Each drFila In CType(dtgTrab2.DataSource, DataTable).Rows

                ClaveTrabajador = drFila("CLAVE_TRABAJADOR")
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_rpt_ConciliaFondoAhorroP0_"
                cmd.Parameters.Add("@operacion", "I")
                cmd.Parameters.Add("@clave_trabajador", ClaveTrabajador)
                ActualizaDatos = cmd.ExecuteNonQuery
                cmd.Parameters.Clear()

            Next

            ' The period goes as the combo's display text. @FIN_ACTIVO receives cmbEstadoFin's
            ' index, not its text, and the dates go as full DateTime values.
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_ConciliaFondoAhorroP1_"
            cmd.Parameters.Add("@periodo", Me.cmbPeriodos.Text.Trim)
            cmd.Parameters.Add("@TIPREPORTE", _tipreporte.Trim)
            cmd.Parameters.Add("@AGRUPACION", cmbOpcionSeleccionada.Trim)
            cmd.Parameters.Add("@OPERACION_ORIGEN", _Operacion_Origen)
            cmd.Parameters.Add("@FIN_ACTIVO", Me.cmbEstadoFin.SelectedIndex)
            cmd.Parameters.Add("@FECHA_I", Me.dtpFechaIni.Value)
            cmd.Parameters.Add("@FECHA_F", Me.dtpFechaFin.Value)
            cmd.Parameters.Add("@FILTRORT", CadenaFiltro.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)
            cmd.Parameters.Add("@TIPONOMINA", Me.cmbNomina.SelectedValue)

            ActualizaDatos = cmd.ExecuteNonQuery
            cmd.Parameters.Clear()

            ' The report form is shown modally and disposed right after it closes, before the
            ' connection is released in Finally.
            ReporteCierreFondoAhorro = New NR940011
            ReporteCierreFondoAhorro.ShowDialog()
            ReporteCierreFondoAhorro.Dispose()
        Catch Excep As Exception
            MessageBox.Show("btnAceptar_Click  : " & Excep.Message)
        Finally
            Cursor.Current = Cursors.Default
            Me.btnAceptar.Enabled = True
            Me.btnCancelar.Enabled = True
            ' conn and cmd start as Nothing, so these checks skip cleanup when the failure came
            ' before they were created.
            If Not conn Is Nothing Then conn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            If Not conn Is Nothing Then conn.Dispose()
        End Try
    End Sub

    Private Sub FiltraPeriodos()

        ' Periods depend on the payroll type and the company, so this must run after cmbNomina is
        ' bound and FiltroEmpresa is set, as FiltraPorEmpresa does.
        dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNominaEmpresaUltimo(Me.cmbNomina.SelectedValue, FiltroEmpresa.Trim)

        Me.cmbPeriodos.DataSource = dtPERIODOS
        Me.cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        ' The first period is selected only when there is at least one period row. The period's
        ' display text is what later calls pass on.
        If Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then
            Me.cmbPeriodos.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Binds a checked list to a table with the given display and value columns; the checked states
    ''' of the new items follow from the new binding.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As Data.DataTable, ByVal display As String, ByVal value As String) As Object
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    ''' <summary>
    ''' A payroll-type change reloads the periods. Selecting a period then fires
    ''' cmbPeriodos_SelectedIndexChanged, which refilters the workers.
    ''' </summary>
    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged

        If lContinua Then
            Call FiltraPeriodos()
        End If

    End Sub

    ''' <summary>
    ''' Any of the four select buttons toggles its own list, then rebuilds the worker list from the
    ''' new checks.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click, btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click
        If sender Is btnSeleccion1 Then
            selecdeselec(Me.chkEmpresa, btnSeleccion1, 1)
        ElseIf sender Is btnSeleccion2 Then
            selecdeselec(Me.chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(Me.chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(Me.chkAgrupado, btnSeleccion4, 1)
        End If
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Toggles all items from the button's caption. If nothing is checked or the caption starts
    ''' with "S", every item is checked and each "S" in the caption becomes "Des" (e.g. "Sel" →
    ''' "Desel"). Otherwise all are unchecked and "Des" goes back to "S".
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim seleccion As String
        seleccion = Mid(boton.Text, 1, 1)
        ' An empty selection always leads to check-all, even when the caption already reads
        ' "Des...".
        If (chkList.CheckedItems.Count = 0) Or (seleccion = "S") Then
            Call CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            Call UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Sets both the tri-state value and the checked flag for every item, index 0 to Count - 1.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged
        If Me.cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Call CheckListItems_(Me.chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf Me.cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            Call CheckListItems_(Me.chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf Me.cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Call CheckListItems_(Me.chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            Call UnCheckListItems_(Me.chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        Me.cmbOpcionSeleccionada = Me.cmbAgrupar.Text.Trim
    End Sub

    ''' <summary>
    ''' Adds a single read-only "Trabajador" column to the grid's first table style. Item(0) needs
    ''' the grid to hold a style already, and any failure is only shown in a message box.
    ''' </summary>
    Private Sub SetTableStyle1_()

        Dim ColumnaDataGrid As DataGridTextBoxColumn
        Dim dtgTableStyle1_ As DataGridTableStyle

        Try
            dtgTableStyle1_ = Me.dtgTrab1.TableStyles.Item(0)
            ColumnaDataGrid = New DataGridTextBoxColumn
            ColumnaDataGrid.MappingName = "CLAVE_TRABAJADOR"
            ColumnaDataGrid.HeaderText = "Trabajador"
            ColumnaDataGrid.Alignment = HorizontalAlignment.Left
            ColumnaDataGrid.Width = 92
            ColumnaDataGrid.NullText = ""
            dtgTableStyle1_.GridColumnStyles.Add(ColumnaDataGrid)
            dtgTableStyle1_.ReadOnly = True
            dtgTableStyle1_.RowHeadersVisible = False
        Catch Exc As Exception
            MessageBox.Show("SetTableStyle1_ : " & Exc.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same single-column style as SetTableStyle1_, applied to dtgTrab2.
    ''' </summary>
    Private Sub SetTableStyle2_()

        Dim ColumnaDataGrid As DataGridTextBoxColumn
        Dim dtgTableStyle2_ As DataGridTableStyle

        Try
            dtgTableStyle2_ = Me.dtgTrab2.TableStyles.Item(0)
            ColumnaDataGrid = New DataGridTextBoxColumn
            ColumnaDataGrid.MappingName = "CLAVE_TRABAJADOR"
            ColumnaDataGrid.HeaderText = "Trabajador"
            ColumnaDataGrid.Alignment = HorizontalAlignment.Left
            ColumnaDataGrid.Width = 92
            ColumnaDataGrid.NullText = ""
            dtgTableStyle2_.GridColumnStyles.Add(ColumnaDataGrid)
            dtgTableStyle2_.ReadOnly = True
            dtgTableStyle2_.RowHeadersVisible = False
        Catch Exc As Exception
            MessageBox.Show("SetTableStyle2_ : " & Exc.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the worker filter as an AND of IN lists, one per checked list. Two companies with
    ''' values 01 and 02 give "(T.cve340 in ('01','02'))". An empty list gives "in ('')", which
    ''' matches no ordinary key instead of all keys.
    ''' </summary>
    Private Sub FiltraTrabajadores()

        Dim DtTemp As DataTable
        Dim dt2 As DataTable

        Dim SEmpresa As String
        Dim SSucursal As String
        Dim STipoTrabajador As String
        Dim SAgrupado As String

        Dim strField As String = "T.cve340"
        Dim CveEmpre As System.Windows.Forms.CheckedListBox.CheckedItemCollection = Me.chkEmpresa.CheckedItems
        Dim iRadio As String
        Dim i As Integer

        If CveEmpre.Count > 0 Then
            SEmpresa = "(" & strField & " in ("
            For i = 0 To CveEmpre.Count - 1
                ' Each checked item is selected in turn to read its ValueMember through
                ' SelectedValue, so the last checked item is left selected in the list.
                chkEmpresa.SelectedItem = CveEmpre.Item(i)
                iRadio = chkEmpresa.SelectedValue.ToString.Trim
                SEmpresa = SEmpresa + "'" & iRadio & "'"
                If i < CveEmpre.Count - 1 Then
                    SEmpresa = SEmpresa + ","
                End If
            Next
            SEmpresa = SEmpresa + "))"
        Else
            SEmpresa = "(" & strField & " in (''))"
        End If

        strField = "T.cve111"
        CveEmpre = Me.chkSucursales.CheckedItems
        If CveEmpre.Count > 0 Then
            SSucursal = "(" & strField & " in ("
            For i = 0 To CveEmpre.Count - 1
                chkSucursales.SelectedItem = CveEmpre.Item(i)
                iRadio = chkSucursales.SelectedValue.ToString.Trim
                SSucursal = SSucursal + "'" & iRadio & "'"
                If i < CveEmpre.Count - 1 Then
                    SSucursal = SSucursal + ","
                End If
            Next
            SSucursal = SSucursal + "))"
        Else
            SSucursal = "(" & strField & " in (''))"
        End If

        strField = "T.cve329"
        CveEmpre = Me.chkTipoTrabajador.CheckedItems
        If CveEmpre.Count > 0 Then
            STipoTrabajador = "(" & strField & " in ("
            For i = 0 To CveEmpre.Count - 1
                chkTipoTrabajador.SelectedItem = CveEmpre.Item(i)
                iRadio = chkTipoTrabajador.SelectedValue.ToString.Trim
                STipoTrabajador = STipoTrabajador + "'" & iRadio & "'"
                If i < CveEmpre.Count - 1 Then
                    STipoTrabajador = STipoTrabajador + ","
                End If
            Next
            STipoTrabajador = STipoTrabajador + "))"
        Else
            STipoTrabajador = "(" & strField & " in (''))"
        End If

        ' Maps the grouping index to a column: 0→cve109, 1→cve342, 2→cve110, 3→cve111, 4→cve340.
        If Me.cmbAgrupar.SelectedIndex = 0 Then
            strField = "T.cve109"
        ElseIf Me.cmbAgrupar.SelectedIndex = 1 Then
            strField = "T.cve342"
        ElseIf Me.cmbAgrupar.SelectedIndex = 2 Then
            strField = "T.cve110"
        ElseIf Me.cmbAgrupar.SelectedIndex = 3 Then
            strField = "T.cve111"
        ElseIf Me.cmbAgrupar.SelectedIndex = 4 Then
            strField = "T.cve340"
        End If

        ' For the first three groupings, the checked chkAgrupado values limit the column. For
        ' indices 3 and 4, only a non-empty column is required, since branch and company are
        ' already limited above.
        If (cmbAgrupar.SelectedIndex = 0) Or (cmbAgrupar.SelectedIndex = 1) Or (cmbAgrupar.SelectedIndex = 2) Then
            CveEmpre = Me.chkAgrupado.CheckedItems
            If CveEmpre.Count > 0 Then
                SAgrupado = "(" & strField & " in ("
                For i = 0 To CveEmpre.Count - 1
                    chkAgrupado.SelectedItem = CveEmpre.Item(i)
                    iRadio = chkAgrupado.SelectedValue.ToString.Trim
                    SAgrupado = SAgrupado + "'" & iRadio & "'"
                    If i < CveEmpre.Count - 1 Then
                        SAgrupado = SAgrupado + ","
                    End If
                Next
                SAgrupado = SAgrupado + "))"
            Else
                SAgrupado = "(" & strField & " in (''))"
            End If
        ElseIf (cmbAgrupar.SelectedIndex = 3) Then
            SAgrupado = "(" & strField & " <> '')"
        ElseIf (cmbAgrupar.SelectedIndex = 4) Then
            SAgrupado = "(" & strField & " <> '')"
        End If

        ' cmbPersonal index 0 adds cve343 = 'SI', 1 adds 'NO', and 2 adds no condition.
        CadenaFiltro = SEmpresa & " AND " & SSucursal & " AND " & STipoTrabajador & " AND " & SAgrupado
        If cmbPersonal.SelectedIndex = 0 Then
            CadenaFiltro += " AND (T.cve343 = 'SI') "
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaFiltro += " AND (T.cve343 = 'NO') "
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            CadenaFiltro += " "
        End If

        ' Saved before btnAceptar rewrites CadenaFiltro, so each report run starts again from the
        ' T.* names.
        CadenaFiltroOriginal = CadenaFiltro

        CadenaFiltro2 = " (importe <> 0) or (importe = 0)"

        ' The query also depends on the period text, origin, cmbEstadoFin index, date range and
        ' company. Changing any of these triggers this method again through the handlers below.
        DtTemp = CLS_CATALOGOS.GetTrabajadoresByPeriodoCFA(Me.cmbPeriodos.Text.Trim, CadenaFiltro, Me._Operacion_Origen, Me.cmbEstadoFin.SelectedIndex, Me.dtpFechaIni.Value, Me.dtpFechaFin.Value, FiltroEmpresa.Trim)
        _vacio = True

        If Not DtTemp Is Nothing AndAlso DtTemp.Rows.Count > 0 Then
            DtTemp.DefaultView.Sort = "CLAVE_TRABAJADOR"
            DtTemp.DefaultView.AllowNew = False

            ' The left grid gets an empty clone with the same columns, and the right grid gets
            ' every fetched worker. So all workers start as selected, and the move buttons shuttle
            ' rows between the two tables.
            dt2 = DtTemp.Clone
            dt2.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dt2.DefaultView.AllowNew = False

            dtgTrab1.DataSource = dt2
            dtgTrab2.DataSource = DtTemp
            Label11.Text = "Empleados: " & DtTemp.Rows.Count
            _vacio = False
            ' ValidaCalculo runs on both paths, so btnAceptar's state always follows the newest
            ' query.
            ValidaCalculo()
        Else
            dtgTrab1.DataSource = Nothing
            dtgTrab2.DataSource = Nothing
            Label11.Text = "Empleados: 0"
            ValidaCalculo()
        End If

    End Sub

    ''' <summary>
    ''' Both period and staff-type changes refilter, but only after setup has finished.
    ''' </summary>
    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged, cmbPersonal.SelectedIndexChanged
        If lContinua Then
            Call FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' The checked lists refilter when they lose focus, not on each check, so several boxes can be
    ''' changed before one query runs.
    ''' </summary>
    Private Sub chkEmpresa_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEmpresa.LostFocus, chkSucursales.LostFocus, chkTipoTrabajador.LostFocus, chkAgrupado.LostFocus
        If lContinua Then
            Call FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Moves the left grid's current row to the right table once for each row counted at loop
    ''' start, since a For bound is evaluated once. Each removal makes another row current, so the
    ''' loop moves rows until the count is used up.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Dim dt1 As DataTable
        Dim dt2 As DataTable
        Dim drFila As DataRow
        Dim j As Integer
        Dim iRow As System.Windows.Forms.BindingManagerBase
        Try

            dt1 = CType(Me.dtgTrab1.DataSource, DataTable)
            dt2 = CType(Me.dtgTrab2.DataSource, DataTable)
            For j = 1 To dt1.Rows.Count

                If Not dt1 Is Nothing AndAlso dt1.Rows.Count > 0 Then
                    ' The currency manager gives the row under the grid cursor, and the view is
                    ' sorted by CLAVE_TRABAJADOR.
                    iRow = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    drFila = CType(iRow.Current, DataRowView).Row
                    dt2.ImportRow(drFila)
                    dt1.Rows.Remove(drFila)
                    ' Clearing the row filter brings back any rows hidden by a txtClave search.
                    dt1.DefaultView.RowFilter = ""
                End If
            Next
            Label11.Text = "Empleados: " & dt2.Rows.Count

        Catch Excep As Exception
            MessageBox.Show("btnCargaUno_Click : " & Excep.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves only the left grid's current row to the right table. Clearing txtClave then refires
    ''' its filter handler with an empty prefix.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click
        Dim dt1 As DataTable
        Dim dt2 As DataTable
        Dim drFila As DataRow
        Dim j As Integer
        Dim iRow As System.Windows.Forms.BindingManagerBase
        Try

            dt1 = CType(Me.dtgTrab1.DataSource, DataTable)
            dt2 = CType(Me.dtgTrab2.DataSource, DataTable)
            If Not dt1 Is Nothing AndAlso dt1.Rows.Count > 0 Then
                iRow = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                drFila = CType(iRow.Current, DataRowView).Row
                dt2.ImportRow(drFila)
                dt1.Rows.Remove(drFila)
                dt1.DefaultView.RowFilter = ""
            End If
            txtClave.Text = ""

            Label11.Text = "Empleados: " & dt2.Rows.Count
        Catch Excep As Exception
            MessageBox.Show("btnCargaUno_Click : " & Excep.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The binding manager is looked up for dtgTrab2's data source, so the current row of the right
    ''' grid moves back to the left table.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click
        Try

            Dim dt1 As DataTable
            Dim dt2 As DataTable
            Dim iRow As System.Windows.Forms.BindingManagerBase
            Dim drFila As DataRow
            dt1 = CType(Me.dtgTrab1.DataSource, DataTable)
            dt2 = CType(Me.dtgTrab2.DataSource, DataTable)
            If Not dt2 Is Nothing AndAlso dt2.Rows.Count > 0 Then
                iRow = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                drFila = CType(iRow.Current, DataRowView).Row
                dt1.ImportRow(drFila)
                dt2.Rows.Remove(drFila)
            End If
            Label11.Text = "Empleados: " & dt2.Rows.Count
        Catch Excep As Exception
            MessageBox.Show("btnQuitaUno_Click : " & Excep.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the right grid's current row back to the left table, repeated once per row counted
    ''' when the loop starts.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Try

            Dim dt1 As DataTable
            Dim dt2 As DataTable
            Dim j As Integer
            Dim iRow As System.Windows.Forms.BindingManagerBase
            Dim drFila As DataRow
            dt1 = CType(Me.dtgTrab1.DataSource, DataTable)
            dt2 = CType(Me.dtgTrab2.DataSource, DataTable)
            For j = 1 To dt2.Rows.Count

                If Not dt2 Is Nothing AndAlso dt2.Rows.Count > 0 Then
                    iRow = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                    drFila = CType(iRow.Current, DataRowView).Row
                    dt1.ImportRow(drFila)
                    dt2.Rows.Remove(drFila)
                End If

            Next
            Label11.Text = "Empleados: " & dt2.Rows.Count

        Catch Excep As Exception
            MessageBox.Show("btnQuitaTodos_Click : " & Excep.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Filters the left grid by key prefix. Typing 12 gives "CLAVE_TRABAJADOR like '12%'", and the
    ''' first match is selected.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim dtTrab As DataTable
        Dim TrabActual As Integer
        Try
            dtTrab = CType(Me.dtgTrab1.DataSource, DataTable)
            ' Doubling single quotes keeps a typed apostrophe inside the filter literal, so the
            ' expression still parses.
            dtTrab.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text.Replace("'", "''") & "%'"
            TrabActual = dtTrab.DefaultView.Count
            If TrabActual > 0 Then dtgTrab1.Select(0)
        Catch Excep As Exception
            MessageBox.Show("txtClave_TextChanged : " & Excep.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only the payroll origin "N" is checked. If the catalog call reports pending calculations,
    ''' btnAceptar is disabled and an error is shown. Otherwise the button follows _vacio. For other
    ''' origins, the button's state is left as it was.
    ''' </summary>
    Private Sub ValidaCalculo()

        If _Operacion_Origen = "N" Then
            If Not CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbNomina.SelectedValue, Me.cmbPeriodos.Text.Trim, Me.FiltroEmpresa.Trim) Then
                Me.btnAceptar.Enabled = False
                MessageBox.Show("En este periodo existen conceptos sin calcular" & vbNewLine & "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                If Me._vacio Then
                    Me.btnAceptar.Enabled = False
                Else
                    Me.btnAceptar.Enabled = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' A change of finiquito status refilters, because its index is passed to the worker query.
    ''' </summary>
    Private Sub cmbEstadoFin_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEstadoFin.SelectedIndexChanged
        If lContinua Then
            Call FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Keeps start ≤ end by moving the end date up. Setting dtpFechaFin raises its own
    ''' ValueChanged, so one edit can refilter twice.
    ''' </summary>
    Private Sub dtpFechaIni_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaIni.ValueChanged
        If lContinua Then
            If dtpFechaIni.Value > dtpFechaFin.Value Then
                dtpFechaFin.Value = dtpFechaIni.Value
            End If
            Call FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Mirror rule: an end date before the start pulls the start date back.
    ''' </summary>
    Private Sub dtpFechaFin_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaFin.ValueChanged
        If lContinua Then
            If dtpFechaFin.Value < dtpFechaIni.Value Then
                dtpFechaIni.Value = dtpFechaFin.Value
            End If
            Call FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Reloads every company-scoped catalog and resets the options: finiquito status index 1, today
    ''' for both dates, the first payroll type, staff option 2 (no filter) and grouping 0. After
    ''' setup these assignments fire their handlers, so FiltraPeriodos and FiltraTrabajadores may
    ''' run more than once. The explicit calls at the end ensure they run at least once, including
    ''' on the first load, when lContinua is still False.
    ''' </summary>
    Private Sub FiltraPorEmpresa()


        ' SelectedValue is the company's CLAVE_COMPANIA from dtCOMPANIAS2.
        FiltroEmpresa = Me.cmbEmpresa.SelectedValue
        cmbEstadoFin.SelectedIndex = 1

        dtpFechaIni.Value = Now.Date
        dtpFechaFin.Value = Now.Date

        dtCOMPANIAS = CLS_CATALOGOS.GetCatEmpresas(FiltroEmpresa.Trim)
        infoLstconceptos(Me.chkEmpresa, dtCOMPANIAS, "txt204", "cve153")

        dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(Me.chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(Me.chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)

        dtPUESTO = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)

        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")

        ' Payroll types must be bound before FiltraPeriodos, which reads cmbNomina.SelectedValue.
        Me.cmbNomina.DataSource = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa)
        Me.cmbNomina.DisplayMember = "descripcion"
        Me.cmbNomina.ValueMember = "CLAVE_NOMINA"
        Me.cmbNomina.SelectedIndex = 0

        Me.cmbPersonal.SelectedIndex = 2

        Me.cmbAgrupar.SelectedIndex = 0
        ' With fresh bindings, each list toggles to all checked. chkAgrupado is then checked again
        ' explicitly and its caption set to "Des".
        selecdeselec(Me.chkEmpresa, btnSeleccion1, 1)
        selecdeselec(Me.chkSucursales, btnSeleccion2, 1)
        selecdeselec(Me.chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(Me.chkAgrupado, btnSeleccion4, 1)
        Call CheckListItems_(Me.chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")

        ' Applies the same grouping-to-catalog mapping as cmbAgrupar_SelectedIndexChanged
        ' directly, so chkAgrupado is loaded even when that handler does not run.
        If Me.cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Call CheckListItems_(Me.chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf Me.cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            Call CheckListItems_(Me.chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf Me.cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Call CheckListItems_(Me.chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            Call UnCheckListItems_(Me.chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        Me.cmbOpcionSeleccionada = Me.cmbAgrupar.Text.Trim

        ' Periods are loaded first, because FiltraTrabajadores and ValidaCalculo read the selected
        ' period's text.
        Call FiltraPeriodos()
        Call FiltraTrabajadores()
        Call ValidaCalculo()

    End Sub

    ''' <summary>
    ''' After setup, choosing another company reloads all catalogs and the worker list for it.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            Call FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Turns the form's controls and move buttons on or off together. False is used when the user
    ''' has no companies.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)

        Me.cmbEmpresa.Enabled = Valor
        Me.cmbNomina.Enabled = Valor
        Me.cmbPeriodos.Enabled = Valor
        Me.cmbPersonal.Enabled = Valor
        Me.txtClave.Enabled = Valor
        Me.cmbAgrupar.Enabled = Valor
        btnSeleccion1.Enabled = Valor
        btnSeleccion2.Enabled = Valor
        btnSeleccion3.Enabled = Valor
        btnSeleccion4.Enabled = Valor
        btnCargaTodos.Enabled = Valor
        btnCargaUno.Enabled = Valor
        btnQuitaUno.Enabled = Valor
        btnQuitaTodos.Enabled = Valor
        btnAceptar.Enabled = Valor

    End Sub

End Class
End Namespace
