' Windows Forms screen where the user picks a company, fiscal year, payroll, branches, worker
' types and a grouping, sees the matching workers, chooses which of them to keep, and then prints
' a report for those workers. On load it sets the operation mode and loads the user's companies.
' FiltraPorEmpresa then reloads every catalog that depends on the company and ends in
' FiltraTrabajadores, which builds IN-list filter strings and fills the right grid with the
' matching workers; the left grid starts as an empty copy of the same table. The four move buttons
' shift rows between those two DataTables. The accept button rebuilds the report data through a
' stored procedure for each worker still in the right grid, then opens one of two reports.
' lContinua stays False until the first load finishes, so selection-change events raised during
' setup do not run queries.
Imports LORVAVEX.PROCNASA.DataAccess
Imports MinetraLogic.v5.BusinessLogic
Imports LORVAVEX.ZALBENO.CLS_CATALOGOS
Imports System.Data.SqlClient

Namespace ZALBENO.REPNOM
Public Class NR980010

    Private da As DataHelper
    Private dt As DataTable
    Private row As DataRow

    ''' <summary>
    ''' Catalogs for the selected company, kept in fields so cmbAgrupar_SelectedIndexChanged can
    ''' rebind chkAgrupado to departments, cost centers or positions without querying again.
    ''' </summary>
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtTIPOTRABAJADOR As DataTable
    Private dtDEPARTAMENTOS As DataTable
    Private dtCENTROCOSTO As DataTable
    Private dtPUESTO As DataTable
    Private dtEJERCICIOS As DataTable

    Private CadenaFiltroOriginal As String
    Private CadenaFiltro As String
    Private CadenaFiltro2 As String

    ''' <summary>
    ''' Gate for the selection-change handlers. It is set True only after the first successful
    ''' company load, so binding and index changes during setup do not call FiltraTrabajadores.
    ''' </summary>
    Private lContinua As Boolean = False
    Private NominaCan As String
    Private _tipreporte As String
    Private FiltroEmpresa As String
    ''' <summary>
    ''' Upper-cased first letter of cmbMeses text, set on accept. "M" chooses NR980012_R; any other
    ''' letter chooses NR98A012_R.
    ''' </summary>
    Private _TabAcum As String

    ''' <summary>
    ''' Result of GetEsNorberia. It controls whether the operation combo is visible and which index
    ''' that combo starts on.
    ''' </summary>
    Private OPERACION As Boolean

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Private Sub NR980010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lcCopyr As String = My.Application.Info.Copyright.ToString.Trim
        Dim lcVersion As String = "20.1.6.1638"

        ' Shows the fixed version string in the status bar; lcCopyr is read but not displayed.
        sbpMensaje.Text = lcVersion.Trim

        ' Runs before the catalogs are loaded so cmbOperacion already has its index when
        ' FiltraTrabajadores passes it to the worker query.
        ValidaEsNorberia()

        SetCatalogosGenerales_()

    End Sub

    Private Sub SetCatalogosGenerales_()
        ' The month combo gets an index before any query, because _TabAcum and the report choice
        ' read its text.
        cmbMeses.SelectedIndex = 0
        ' Grid column styles are added before any DataSource is assigned to the grids.
        SetTableStyle1_()
        SetTableStyle2_()
        ' Obtener las Companias
        dtCOMPANIAS = GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not (dtCOMPANIAS Is Nothing) AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            ' Asignar Origenes de Datos para los diferentes objetos
            ' Colocar el Origen de Datos y el Nombre de Campos a Visualizar y Clave

            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' This raises cmbEmpresa_SelectedIndexChanged, but lContinua is still False, so the
            ' explicit FiltraPorEmpresa call below does the first load.
            cmbEmpresa.SelectedIndex = 0

            HabilitaDesa(True)


            ' Filtra el catalogo de Sucursales, Tipo Trabajador, Departamentos,Puestos, centro costo y Ejercicios por la empresa
            FiltraPorEmpresa()
            ' Permite Cargar los Datos No Importa si es Vacio o Lleno
            lContinua = True
        Else
            ' With no companies for the user, every filter and action control stays disabled and
            ' lContinua stays False, so nothing queries.
            HabilitaDesa(False)
        End If


    End Sub

    Private Sub NR980010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control, the same as Tab.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False

            Cursor.Current = Cursors.WaitCursor

            ' Only the first character matters. A month text of " mx" trims and upper-cases to
            ' "MX" and yields "M".
            _TabAcum = Mid(cmbMeses.Text.ToUpper.Trim, 1, 1)

            Dim cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            Dim cm As New SqlCommand
            cm.Connection = cn
            ' CommandTimeout is in seconds, so the stored procedure calls may run for a long time
            ' before they fail.
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_rpt_CreaDatosAcumGral_"


            ' The "C" call with an empty worker key runs once before the per-worker "I" calls. The
            ' procedure receives that order: one "C" call, then one "I" call per worker.
            cm.Parameters.Add("@operacion", "C")
            cm.Parameters.Add("@clave_trabajador", "")

            Dim res As Integer = cm.ExecuteNonQuery
            ' Clearing the parameters lets the same command object be reused in the loop with new
            ' @operacion and @clave_trabajador values.
            cm.Parameters.Clear()


            Dim dat As DataTable = dtgTrab2.DataSource
            Dim row As DataRow
            Dim clave_empleado As String


            ' Only the rows in the right grid reach the procedure. If that table is empty, only
            ' the "C" call runs.
            For Each row In dat.Rows

                clave_empleado = row("CLAVE_TRABAJADOR")

                cm.CommandType = CommandType.StoredProcedure
                cm.CommandText = "sp_rpt_CreaDatosAcumGral_"

                cm.Parameters.Add("@operacion", "I")
                cm.Parameters.Add("@clave_trabajador", clave_empleado)

                res = cm.ExecuteNonQuery
                cm.Parameters.Clear()

            Next


            cn.Close()
            cm.Dispose()
            cn.Dispose()

            ' Both branches set the same five parameters and differ only in the report class. The
            ' year is converted with CInt, so an empty or non-numeric cmbEjercicio text throws and
            ' ends in the catch.
            If _TabAcum = "M" Then

                Dim rp980012 As New NR980012_R

                rp980012.SetParameterValue("@agrupado", cmbAgrupar.Text.Trim)
                rp980012.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)
                rp980012.SetParameterValue("@TABACUM", _TabAcum.Trim)
                rp980012.SetParameterValue("@EJERCICIO", CInt(cmbEjercicio.Text.Trim))

                ' The operation combo index (0 or 1) is passed as @Operacion, the same value given
                ' to the worker query.
                rp980012.SetParameterValue("@Operacion", CInt(cmbOperacion.SelectedIndex))

                Dim objRpt As New CR_VISOR
                objRpt.ReporteLogon(rp980012)
                objRpt.crvVisor.ReportSource = rp980012
                objRpt.ShowDialog()
                objRpt.Dispose()
                rp980012.Close()
                rp980012.Dispose()

            Else

                Dim rp980012 As New NR98A012_R

                rp980012.SetParameterValue("@agrupado", cmbAgrupar.Text.Trim)
                rp980012.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)
                rp980012.SetParameterValue("@TABACUM", _TabAcum.Trim)
                rp980012.SetParameterValue("@EJERCICIO", CInt(cmbEjercicio.Text.Trim))

                rp980012.SetParameterValue("@Operacion", CInt(cmbOperacion.SelectedIndex))

                Dim objRpt As New CR_VISOR
                objRpt.ReporteLogon(rp980012)
                objRpt.crvVisor.ReportSource = rp980012
                objRpt.ShowDialog()
                objRpt.Dispose()
                rp980012.Close()
                rp980012.Dispose()

            End If


        Catch ex As Exception
            ' Any failure, including in the database calls, is reported with a message box. The
            ' Finally block below always restores the cursor and re-enables both buttons.
            MessageBox.Show("btnAceptar_Click  : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Binds a checked list to a catalog table with its display and key columns. The key column is
    ''' what FiltraTrabajadores later reads through SelectedValue.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As System.Windows.Forms.CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    ''' <summary>
    ''' One handler serves the three select/deselect buttons, each paired with its own list. The
    ''' worker grids are rebuilt after every toggle.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click
        If sender Is btnSeleccion2 Then
            Call selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            Call selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            Call selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If
        FiltraTrabajadores()
    End Sub

    Private Sub selecdeselec(ByVal chkList As System.Windows.Forms.CheckedListBox, ByVal boton As System.Windows.Forms.Button, ByVal opcion As Integer)

        ' The button text works as a toggle state. A text starting with "S" means the next press
        ' checks everything.
        Dim valor As String = Mid(boton.Text, 1, 1)

        ' A list with nothing checked is always filled, whatever the button says. After filling,
        ' every capital "S" in the caption becomes "Des"; the reverse branch turns "Des" back into
        ' "S". The replacement is case-sensitive.
        If chkList.CheckedItems.Count = 0 Or valor = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

    End Sub

    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim Index As Integer
        For Index = 0 To chkList.Items.Count - 1
            ' Both the check state and the checked flag are set for each index, so CheckedItems
            ' lists every row afterward.
            chkList.SetItemCheckState(Index, CheckState.Checked)
            chkList.SetItemChecked(Index, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim Index As Integer
        For Index = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(Index, CheckState.Unchecked)
            chkList.SetItemChecked(Index, False)
        Next
    End Sub

    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged
        ' Branches compare the visible text, while FiltraTrabajadores picks its key column by
        ' SelectedIndex (0 department, 1 cost center, 2 position). The item order in the combo
        ' must stay aligned with these texts.
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            ' The cost center catalog exposes its key and text as cve1 and txt1, unlike the other
            ' catalogs.
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            ' For any other grouping the list is cleared and locked, because FiltraTrabajadores
            ' then filters the grouping column with <> '' instead of an IN list.
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
    End Sub

    Private Sub SetTableStyle1_()
        ' Lee tabla de columnas a agregar
        Try
            Dim grdColumn As DataGridTextBoxColumn
            Dim ts As DataGridTableStyle

            ' Needs the grid to already have at least one table style. Otherwise Item(0) throws
            ' and the catch shows a message. A single read-only column for the worker key is
            ' added.
            ts = dtgTrab1.TableStyles.Item(0)

            ' Agrega Estilos a Columna
            grdColumn = New DataGridTextBoxColumn
            grdColumn.MappingName = "CLAVE_TRABAJADOR"
            grdColumn.HeaderText = "Trabajador"
            grdColumn.Alignment = HorizontalAlignment.Left
            grdColumn.Width = 92
            grdColumn.NullText = ""
            ts.GridColumnStyles.Add(grdColumn)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        Finally

        End Try
    End Sub

    Private Sub SetTableStyle2_()
        ' Lee tabla de columnas a agregar
        Try
            Dim grdColumn As DataGridTextBoxColumn
            Dim ts As DataGridTableStyle

            ' The same single-column style as the left grid, so rows moved between the two tables
            ' look the same.
            ts = dtgTrab2.TableStyles.Item(0)

            ' Agrega Estilos a Columna
            grdColumn = New DataGridTextBoxColumn
            grdColumn.MappingName = "CLAVE_TRABAJADOR"
            grdColumn.HeaderText = "Trabajador"
            grdColumn.Alignment = HorizontalAlignment.Left
            grdColumn.Width = 92
            grdColumn.NullText = ""
            ts.GridColumnStyles.Add(grdColumn)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Each checked list becomes an IN clause of quoted keys, for example "(CLAVE_SUCURSAL in
    ''' ('01','02'))" for two checked branches 01 and 02. An empty list becomes "in ('')", which
    ''' matches only empty keys, so clearing a list empties the result.
    ''' </summary>
    Private Sub FiltraTrabajadores()

        Dim newtab1 As DataTable
        Dim newtab2 As DataTable

        ' This local shadows the field of the same name, so the field is left unchanged here.
        Dim CadenaFiltro As String
        Dim varcondicion As String
        Dim i As Integer
        Dim valor As String
        Dim campoclave As String = "CLAVE_SUCURSAL"
        Dim coleccion As System.Windows.Forms.CheckedListBox.CheckedItemCollection = Me.chkSucursales.CheckedItems
        If coleccion.Count > 0 Then
            CadenaFiltro = "(" & campoclave & " in ("
            For i = 0 To coleccion.Count - 1
                ' The key of a checked item is read by selecting it and then reading
                ' SelectedValue. As a side effect, the list's selection ends on the last checked
                ' item.
                Me.chkSucursales.SelectedItem = coleccion(i)
                valor = Me.chkSucursales.SelectedValue.ToString.Trim
                CadenaFiltro = CadenaFiltro & ("'" + valor + "'")
                If i < coleccion.Count - 1 Then
                    CadenaFiltro &= ","
                End If
            Next
            CadenaFiltro &= "))"
        Else
            CadenaFiltro = "(" & campoclave & " in (''))"
        End If

        campoclave = "CLAVE_FACTOR"
        coleccion = Me.chkTipoTrabajador.CheckedItems
        If coleccion.Count > 0 Then
            varcondicion = "(" & campoclave & " in ("
            For i = 0 To coleccion.Count - 1
                Me.chkTipoTrabajador.SelectedItem = coleccion(i)
                valor = Me.chkTipoTrabajador.SelectedValue.ToString.Trim
                varcondicion = varcondicion & ("'" + valor + "'")
                If i < coleccion.Count - 1 Then
                    varcondicion &= ","
                End If
            Next
            varcondicion &= "))"
        Else
            varcondicion = "(" & campoclave & " in (''))"
        End If

        If cmbAgrupar.SelectedIndex = 0 Then
            campoclave = "CLAVE_DEPARTAMENTO"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            campoclave = "CLAVE_CENTRO"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            campoclave = "CLAVE_PUESTO"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            campoclave = "CLAVE_SUCURSAL"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            campoclave = "CLAVE_EMPRESA"
        End If

        Dim agrupador As String
        ' Only the grouping modes bound to chkAgrupado use an IN list. Modes 3 and 4 accept any
        ' non-empty branch or company key.
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then

            coleccion = Me.chkAgrupado.CheckedItems
            If coleccion.Count > 0 Then
                agrupador = "(" & campoclave & " in ("
                For i = 0 To coleccion.Count - 1
                    Me.chkAgrupado.SelectedItem = coleccion(i)
                    valor = Me.chkAgrupado.SelectedValue.ToString.Trim
                    agrupador = agrupador & ("'" + valor + "'")
                    If i < coleccion.Count - 1 Then
                        agrupador &= ","
                    End If
                Next
                agrupador &= "))"
            Else
                agrupador = "(" & campoclave & " in (''))"
            End If
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            ' sucursal
            agrupador = "(" & campoclave & " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            ' empresa 
            agrupador = "(" & campoclave & " <> '')"
        End If

        ' A payroll value of "*" means every payroll. Any other value is trimmed and compared for
        ' equality.
        Dim nomina As String = IIf(cmbNomina.SelectedValue = "*", "(CLAVE_NOMINA <> '')", "(CLAVE_NOMINA = '" & cmbNomina.SelectedValue.TRIM & "')")


        ' The year text goes through CInt, so an empty year list throws here. The result goes
        ' wholly to the right grid as the default selection.
        newtab2 = GetTrabajadoresAcumGralByTrabajador(FiltroEmpresa.Trim, CInt(cmbEjercicio.Text.Trim), CadenaFiltro.Trim, varcondicion.Trim, (agrupador.Trim), nomina.Trim, CInt(cmbOperacion.SelectedIndex))
        newtab2.DefaultView.Sort = "CLAVE_TRABAJADOR"
        newtab2.DefaultView.AllowNew = False

        ' Clone copies only the schema, so the left grid starts empty but can accept ImportRow
        ' from the right table and give rows back.
        newtab1 = newtab2.Clone()
        newtab1.DefaultView.Sort = "CLAVE_TRABAJADOR"
        newtab1.DefaultView.AllowNew = False

        dtgTrab1.DataSource = newtab1

        dtgTrab2.DataSource = newtab2
        ' The counter always shows the number of rows in the right grid, which is the set the
        ' report will use.
        Label11.Text = "Empleados: " & newtab2.Rows.Count

    End Sub

    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Try
            ' Rutina para cargar todos los registros

            Dim tab1 As DataTable
            Dim tab2 As DataTable
            tab1 = dtgTrab1.DataSource
            tab2 = dtgTrab2.DataSource

            Dim row As DataRow
            Dim bm As BindingManagerBase
            ' The upper bound is read once when the loop starts. Each pass moves the left grid's
            ' current row, and removing it moves the current position to another row.
            For i As Integer = 1 To tab1.Rows.Count

                If Not tab1 Is Nothing AndAlso tab1.Rows.Count > 0 Then
                    bm = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    row = CType(bm.Current, DataRowView).Row
                    tab2.ImportRow(row)
                    tab1.Rows.Remove(row)
                    ' Clearing the text filter after each move makes rows hidden by txtClave
                    ' visible again. Later passes can therefore move those rows too.
                    tab1.DefaultView.RowFilter = ""
                End If

            Next
            Label11.Text = "Empleados: " & tab2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try
    End Sub


    Private Sub btnCargaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click
        Try
            Dim tab1 As DataTable, tab2 As DataTable
            Dim row As DataRow
            Dim bm As BindingManagerBase

            tab1 = dtgTrab1.DataSource
            tab2 = dtgTrab2.DataSource
            ' Moves only the row under the left grid's cursor. Clearing txtClave afterward resets
            ' the prefix filter through txtClave_TextChanged.
            If Not tab1 Is Nothing AndAlso tab1.Rows.Count > 0 Then
                bm = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                row = CType(bm.Current, DataRowView).Row
                tab2.ImportRow(row)
                tab1.Rows.Remove(row)
                tab1.DefaultView.RowFilter = ""
            End If
            txtClave.Text = ""
            Label11.Text = "Empleados: " & tab2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click
        Try
            Dim tab1 As DataTable
            Dim tab2 As DataTable
            Dim row As DataRow
            Dim bm As BindingManagerBase

            tab1 = dtgTrab1.DataSource
            tab2 = dtgTrab2.DataSource

            If Not tab2 Is Nothing AndAlso tab2.Rows.Count > 0 Then
                ' The binding manager is looked up for the right grid's table, so the row taken is
                ' the right grid's current row.
                bm = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                row = CType(bm.Current, DataRowView).Row
                tab1.ImportRow(row)
                tab2.Rows.Remove(row)
            End If
            Label11.Text = "Empleados: " & tab2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnQuitaUno_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Try
            Dim tab1 As DataTable = dtgTrab1.DataSource, tab2 As DataTable = dtgTrab2.DataSource
            Dim row As DataRow, bm As BindingManagerBase

            ' Like loading all rows, the bound is read once and each pass returns the right grid's
            ' current row to the left table.
            For i As Integer = 1 To tab2.Rows.Count

                If Not tab2 Is Nothing AndAlso tab2.Rows.Count > 0 Then
                    bm = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                    row = CType(bm.Current, DataRowView).Row
                    tab1.ImportRow(row)
                    tab2.Rows.Remove(row)
                End If
            Next
            Label11.Text = "Empleados: " & tab2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " & ex.Message)
        End Try
    End Sub


    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Try
            'Cambia el Filtro Según la clave ingresada
            Dim tab1 As DataTable
            tab1 = dtgTrab1.DataSource
            ' Single quotes are doubled so the typed key cannot break the filter expression.
            ' Typing 12 gives "CLAVE_TRABAJADOR like '12%'", a prefix match.
            tab1.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text.Replace("'", "''") & "%'"
            Dim leng As Integer = tab1.DefaultView.Count
            If leng > 0 Then
                ' Highlights the first remaining match in the left grid.
                dtgTrab1.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        End Try
    End Sub

    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = cmbEmpresa.SelectedValue

        ' The catalogs are reloaded in this order, and each one is restricted to the user's login
        ' where the call takes it. On a company change lContinua is already True, so these
        ' bindings can fire handlers that call FiltraTrabajadores before the lists below are
        ' rebuilt. The final call at the end leaves the grids matching the new company.
        dtEJERCICIOS = GetEjerciciosAcumuladosEmpresa(FiltroEmpresa.Trim)
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"

        ' Solo Sucursales Permitidas del Usuario

        dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        ' Solo Catálogo de Tipo de Trabajadores
        dtTIPOTRABAJADOR = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtPUESTO = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = GetCatCentroCosto(FiltroEmpresa.Trim, "")

        cmbNomina.DataSource = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        ' Agrupa por

        cmbAgrupar.SelectedIndex = 0
        ' Each toggle either checks all items or, if the caption says "Des" and something is
        ' checked, unchecks them. The result depends on the captions left by the previous company.
        Call selecdeselec(chkSucursales, btnSeleccion2, 1)
        Call selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        Call selecdeselec(chkAgrupado, btnSeleccion4, 1)

        CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")

        ' en la posicion actual
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If

        ' POR ULTIMO
        '+ RealizarBusquedaFiltrando
        FiltraTrabajadores()

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' The first company binding happens before lContinua is set, and SetCatalogosGenerales
        ' calls FiltraPorEmpresa itself for that case.
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        ' cmbEjercicio, cmbMeses, cmbOperacion and the three checked lists are not toggled here.
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        txtClave.Enabled = Valor

        cmbAgrupar.Enabled = Valor
        btnSeleccion2.Enabled = Valor
        btnSeleccion3.Enabled = Valor
        btnSeleccion4.Enabled = Valor
        btnCargaTodos.Enabled = Valor
        btnCargaUno.Enabled = Valor
        btnQuitaUno.Enabled = Valor
        btnQuitaTodos.Enabled = Valor
        btnAceptar.Enabled = Valor

    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Check changes in the three lists are applied when focus leaves the list, not on every click.
    ''' </summary>
    Private Sub chkSucursales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSucursales.LostFocus, chkTipoTrabajador.LostFocus, chkAgrupado.LostFocus
        FiltraTrabajadores()
    End Sub

    Private Sub ValidaEsNorberia()

        ' Run once at load. The combo is hidden when the flag is False, so the user cannot change
        ' the index set below.
        OPERACION = GetEsNorberia()
        Label39.Visible = OPERACION
        cmbOperacion.Visible = OPERACION
        ' Index 0 is "Norberia" and 1 is "Normal". When not Norberia, the combo is hidden and stays on
        ' 1. The same 0/1 goes to the employee query and to the report's @Operacion.
        cmbOperacion.SelectedIndex = IIf(OPERACION = True, 0, 1)

    End Sub

    ''' <summary>
    ''' A change to the operation, month or year rebuilds both grids once loading is complete. This
    ''' discards any rows moved by hand.
    ''' </summary>
    Private Sub cmbOperacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged, cmbMeses.SelectedIndexChanged, cmbEjercicio.SelectedIndexChanged
        If lContinua Then FiltraTrabajadores()
    End Sub


End Class
End Namespace
