' A Windows form that selects workers for a report. The user picks a company, then narrows that
' company's workers by branch, worker type, a grouping catalog, active status and payroll.
' Matching workers can be moved between a left grid (dtgTrab1, not chosen) and a right grid
' (dtgTrab2, chosen). Load styles the grids and loads the companies, FiltraPorEmpresa reloads the
' catalogs for the chosen company, and FiltraTrabajadores rebuilds both grids from the filters. On
' accept, each worker key in the right grid is written through a stored procedure, and a report is
' shown for the company and status. The flag lContinua keeps the change handlers idle until the
' first company has loaded.
Imports System.Data.SqlClient
Imports System.Math
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Runtime.InteropServices
Imports LORVAVEX.ESPIRIT
Imports System.Security.Cryptography
Imports System.Globalization.CultureInfo
Imports System.DateTime
Imports LORVAVEX.ESPIRIT.CLS_CATALOGOS

Namespace ESPIRIT.REPRH

Public Class NR8F0012
    Private da As DataHelper
    Private dt As DataTable
    Private row As DataRow

    ''' <summary>
    ''' Holds the trimmed text of the grouping combo. It is written by the grouping handler and by
    ''' FiltraPorEmpresa, and it is public so code outside the form can read which grouping was
    ''' chosen.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = ""

    ''' <summary>
    ''' Receives the branch, worker-type and grouping fragments joined with " AND " each time
    ''' FiltraTrabajadores runs.
    ''' </summary>
    Dim CadenaFiltro As String
    ''' <summary>
    ''' Stays False until the first company is loaded, and nothing sets it back. While it is False,
    ''' the combo and list handlers return early, so the SelectedIndex assignments made during setup
    ''' do not filter against catalogs that are still being bound.
    ''' </summary>
    Dim lContinua As Boolean = False
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' Per-company catalogs, reloaded by FiltraPorEmpresa. Departments, cost centres and positions
    ''' are kept in fields so the grouping combo can swap the list's source without querying again.
    ''' </summary>
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES, dtTIPOTRABAJADOR, dtDEPARTAMENTOS, dtCENTROCOSTO, dtPUESTO, dtAUSENTISMO As DataTable
    Dim CadenaCvesAusentismos As String

	Public Sub New()
		MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

#Region " ControlFormas.vb "
    Private Sub NR8F0012_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim combobox1 As ComboBox
        combobox1 = New ComboBox
        SetCatalogosGenerales_()
    End Sub

    ''' <summary>
    ''' Styles both grids, then loads the companies allowed for the user's login. If there are none,
    ''' every input is disabled and lContinua stays False, so no filtering handler ever runs.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        SetTableStyle1_()
        SetTableStyle2_()

        dtCOMPANIAS = GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Setting the index here raises cmbEmpresa_SelectedIndexChanged. That handler exits
            ' because lContinua is still False, which is why FiltraPorEmpresa is called explicitly
            ' below.
            cmbEmpresa.SelectedIndex = 0
            cmbNomina.Enabled = True
            cmbPersonal.Enabled = True
            cmbAgrupar.Enabled = True
            txtClave.Enabled = True
            btnCargaTodos.Enabled = True
            btnCargaUno.Enabled = True
            btnQuitaUno.Enabled = True
            btnQuitaTodos.Enabled = True
            btnSeleccion2.Enabled = True
            btnSeleccion3.Enabled = True
            btnSeleccion4.Enabled = True
            btnAceptar.Enabled = True

            FiltraPorEmpresa()
            ' Set only after the first full load, so every later combo or list change refilters
            ' the grids.
            lContinua = True
        Else
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            cmbPersonal.Enabled = False
            cmbAgrupar.Enabled = False
            txtClave.Enabled = False
            btnCargaTodos.Enabled = False
            btnCargaUno.Enabled = False
            btnQuitaUno.Enabled = False
            btnQuitaTodos.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion3.Enabled = False
            btnSeleccion4.Enabled = False
            btnAceptar.Enabled = False

            Exit Sub
        End If
        
    End Sub

    ''' <summary>
    ''' Pressing Enter anywhere on the form moves focus forward in tab order, the same as Tab.
    ''' </summary>
    Private Sub NR8F0012_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)   ' keydown for all form
        End If
    End Sub

    ''' <summary>
    ''' Sends the right grid's workers to the database, then shows the report. The stored procedure
    ''' is called once with operation "C" and an empty key, then once with "I" for every chosen
    ''' worker. The report is then opened with the company key and the status index.
    ''' </summary>
    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim conn As SqlConnection
        Dim cmd As SqlCommand
        Dim filas As Int32
        Dim Cadena As String = ""
        Dim icontador, i As Integer
        Dim tipo As String

        Try
            ' Both buttons are disabled for the whole run so a second click cannot start an
            ' overlapping insert. The Finally block re-enables them.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False

            Cursor.Current = Cursors.WaitCursor

            Cadena = ""
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            'Llena tabla temporal con la nueva tabla cuando se selecciona el boton aceptar
            cmd = New SqlCommand
            cmd.Connection = conn
            ' The timeout is in seconds, so a single call may run for a long time before it fails.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_RH_HistLaboralCreaP0_"
            ' The parameters are added by name and value. They are cleared after each call because
            ' the same command object is reused, and each call must carry exactly one @operacion
            ' and one @clave_trabajador.
            cmd.Parameters.Add("@operacion", "C")
            cmd.Parameters.Add("@clave_trabajador", "")
            filas = cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            'Inserta los trabajadores en la tabla temporal
            Dim dr As DataRow
            Dim clave_trab As String
            ' Walks every row of the table behind the right grid (the chosen workers). Reading
            ' Rows rather than DefaultView means a view filter on that table would not reduce the
            ' set.
            For Each dr In CType(dtgTrab2.DataSource, DataTable).Rows
                clave_trab = dr("CLAVE_TRABAJADOR")
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_RH_HistLaboralCreaP0_"
                cmd.Parameters.Add("@operacion", "I")
                cmd.Parameters.Add("@clave_trabajador", clave_trab)
                filas = cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            Dim rptReport As LORVAVEX.NR8F0011_R
            rptReport = New NR8F0011_R
            rptReport.SetParameterValue("@cveempresa", FiltroEmpresa.Trim)
            ' Sends the status combo's index rather than its text: 0 means active, 1 not active
            ' and 2 both, matching the conditions built in FiltraTrabajadores.
            rptReport.SetParameterValue("@personal", cmbPersonal.SelectedIndex)
            Dim crViewer As New CR_VISOR
            crViewer.ReporteLogon(rptReport)
            crViewer.crvVisor.ReportSource = rptReport
            crViewer.ShowDialog()
            crViewer.Dispose()
            rptReport.Close()
            rptReport.Dispose()
        Catch
            Dim ex As Exception = Err.GetException
            MessageBox.Show("btnAceptar  : " & ex.Message)

        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            If Not conn Is Nothing Then conn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            If Not conn Is Nothing Then conn.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Binds a checked list box to a catalog table, showing one column and keeping another as each
    ''' item's value. FiltraTrabajadores later reads that value through SelectedValue.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    ''' <summary>
    ''' Shared by the three toggle buttons. The sender picks which list flips between all checked
    ''' and none checked, and the grids are then refiltered with the new checks.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click
        If sender Is btnSeleccion2 Then 'sucursales
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then 'tipo trabajador
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then 'agrupacion
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If
        FiltraTrabajadores()
    End Sub
    ''' <summary>
    ''' Decides the toggle direction from the first letter of the button caption. If nothing is
    ''' checked, or the caption starts with "S", it checks every item and turns "S" into "Des" (for
    ''' example "Select" becomes "Deselect"). Otherwise it unchecks everything and turns "Des" back
    ''' into "S".
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim estado As String

        estado = Mid(boton.Text, 1, 1)

        ' An empty check set always leads to checking all items, whatever the caption currently
        ' says.
        If chkList.CheckedItems.Count = 0 Or estado = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
    ''' <summary>
    ''' Loops over every item, so an empty list is left unchanged. UnCheckListItems_ below is the
    ''' same loop with the opposite state.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim icontador As Integer

        For icontador = 0 To chkList.Items.Count - 1
            Call chkList.SetItemCheckState(icontador, CheckState.Checked)
            Call chkList.SetItemChecked(icontador, True)

        Next

    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim icontador As Integer

        For icontador = 0 To chkList.Items.Count - 1
            Call chkList.SetItemCheckState(icontador, CheckState.Unchecked)
            Call chkList.SetItemChecked(icontador, False)
        Next

    End Sub

    ''' <summary>
    ''' For "Departamento", "Centro Costo" or "Puesto", rebinds the grouping list to that catalog
    ''' with every item checked. For any other choice, it empties the checks and disables the list
    ''' and its button. The texts must match the combo items exactly.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged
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
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
        ' During setup FiltraPorEmpresa calls FiltraTrabajadores itself, so the handler stops
        ' here.
        If lContinua = False Then Exit Sub

        FiltraTrabajadores()
    End Sub

    Private Sub SetTableStyle1_()
        Dim ts As DataGridTableStyle
        Dim tcs As DataGridTextBoxColumn

        ' Expects the grid to already hold a table style at index 0. If it does not, the indexing
        ' throws and the message box reports it. The column's MappingName must equal the key
        ' column returned by the worker query.
        Try
            'Creando un objeto DataGridTableStyle.
            ts = dtgTrab1.TableStyles(0)
            ''Creando un DataGridColumnStyle.
            tcs = New DataGridTextBoxColumn()
            tcs.MappingName = "CLAVE_TRABAJADOR"
            tcs.HeaderText = "Trabajador"
            tcs.Alignment = HorizontalAlignment.Left
            tcs.Width = 92
            tcs.NullText = ""
            'Agregar con DataGridColumnStyle .
            ts.GridColumnStyles.Add(tcs)
            'No editar
            ts.ReadOnly = True
            'no visualizar la cabecera
            ts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Same column setup as SetTableStyle1_, applied to the right grid.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Dim ts As DataGridTableStyle
        Dim tcs As DataGridTextBoxColumn

        Try
            'Creando un objeto DataGridTableStyle.
            ts = dtgTrab2.TableStyles(0)
            ''Creando un DataGridColumnStyle.
            tcs = New DataGridTextBoxColumn()
            tcs.MappingName = "CLAVE_TRABAJADOR"
            tcs.HeaderText = "Trabajador"
            tcs.Alignment = HorizontalAlignment.Left
            tcs.Width = 92
            tcs.NullText = ""
            'Agregar con DataGridColumnStyle .
            ts.GridColumnStyles.Add(tcs)
            'No editar
            ts.ReadOnly = True
            'no visualizar la cabecera
            ts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Builds SQL condition fragments from the form's selections and reloads both grids from the
    ''' worker query.
    ''' </summary>
    Private Sub FiltraTrabajadores()
        Dim Cadena As String
        Dim Campo As String
        Dim Valor As String
        Dim icontador As Integer
        Dim CadenaSucursales, CadenaTipoTrab, CadenaAgrupar As String
        Dim CadenaNomina, CadenaPersonal As String

        ' Each checked list becomes an IN list of its checked item values. Single quotes are
        ' doubled. For example, checked values A1 and B'2 give (T.cve111 in ('A1','B''2')).
        Campo = "T.cve111" 'Sucursales
        With chkSucursales.CheckedItems

            If .Count > 0 Then
                CadenaSucursales = "(" & Campo & " in ("
                For icontador = 0 To .Count - 1
                    ' CheckedItems returns the bound row objects, so each one is made the selected
                    ' item in order to read its value column through SelectedValue. This moves the
                    ' list's selection as a side effect.
                    chkSucursales.SelectedItem = .Item(icontador)
                    Valor = chkSucursales.SelectedValue.ToString.Trim.Replace("'", "''")
                    CadenaSucursales = CadenaSucursales & "'" & Valor & "'"
                    If icontador < .Count - 1 Then CadenaSucursales = CadenaSucursales & ","
                Next
                CadenaSucursales = CadenaSucursales & "))"
            Else
                ' With nothing checked, the condition still stays in the query but only matches an
                ' empty-string value, so it narrows rather than disappears.
                CadenaSucursales = "(" & Campo & " in (''))"
            End If
        End With
        Campo = "T.cve329" 'Tipo Trabajador
        With chkTipoTrabajador.CheckedItems

            If .Count > 0 Then
                CadenaTipoTrab = "(" & Campo & " in ("
                For icontador = 0 To .Count - 1
                    chkTipoTrabajador.SelectedItem = .Item(icontador)
                    Valor = chkTipoTrabajador.SelectedValue.ToString.Trim.Replace("'", "''")
                    CadenaTipoTrab = CadenaTipoTrab & "'" & Valor & "'"
                    If icontador < .Count - 1 Then CadenaTipoTrab = CadenaTipoTrab & ","
                Next
                CadenaTipoTrab = CadenaTipoTrab & "))"
            Else
                CadenaTipoTrab = "(" & Campo & " in (''))"
            End If
        End With
        ' The column depends on the grouping combo's position, so the item order in that combo
        ' must stay 0 department, 1 cost centre, 2 position, 3 branch, 4 general.
        If cmbAgrupar.SelectedIndex = 0 Then 'DEPARTAMENTO
            Campo = "T.cve109"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then 'CENTRO COSTO
            Campo = "T.cve342"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then 'PUESTO
            Campo = "T.cve110"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then 'SUCURSAL
            Campo = "T.cve111"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then 'GENERAL
            Campo = "T.cve340"
        End If
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then
            With chkAgrupado.CheckedItems
                If .Count > 0 Then
                    CadenaAgrupar = "(" & Campo & " in ("
                    For icontador = 0 To .Count - 1
                        chkAgrupado.SelectedItem = .Item(icontador)
                        Valor = chkAgrupado.SelectedValue.ToString.Trim.Replace("'", "''")
                        CadenaAgrupar = CadenaAgrupar & "'" & Valor & "'"
                        If icontador < .Count - 1 Then CadenaAgrupar = CadenaAgrupar & ","
                    Next
                    CadenaAgrupar = CadenaAgrupar & "))"
                Else
                    CadenaAgrupar = "(" & Campo & " in (''))"
                End If

            End With
        ElseIf cmbAgrupar.SelectedIndex = 3 Then 'SUCURSAL
            ' Branch and general grouping use the list-free test <> '', which passes every row
            ' whose column is non-empty.
            CadenaAgrupar = "(" & Campo & " <> '')"

        ElseIf cmbAgrupar.SelectedIndex = 4 Then 'GENERAL
            CadenaAgrupar = "(" & Campo & " <> '')"
        End If

        CadenaFiltro = CadenaSucursales & " AND " & CadenaTipoTrab & " AND " & CadenaAgrupar

        ' Index 0 keeps rows marked 'SI', 1 keeps 'NO', and 2 keeps any non-empty value.
        If cmbPersonal.SelectedIndex = 0 Then 'ACTIVO
            CadenaPersonal = "(T.cve343 = 'SI')"
        ElseIf cmbPersonal.SelectedIndex = 1 Then 'NO ACTIVO
            CadenaPersonal = "(T.cve343 = 'NO')"
        ElseIf cmbPersonal.SelectedIndex = 2 Then 'AMBOS
            CadenaPersonal = "(T.cve343 <> '')"
        End If

        If cmbNomina.Text.ToUpper.Trim = "TODOS" Then
            CadenaNomina = "(N.cve116 <> '" & CStr(cmbNomina.SelectedValue & "").Replace("'", "''") & "')"
        Else
            CadenaNomina = "(N.cve116 = '" & CStr(cmbNomina.SelectedValue & "").Replace("'", "''") & "')"
        End If


        Dim dt As DataTable
        ' The fragments are passed separately along with the trimmed company key. The returned
        ' table holds every worker who matches all of them.
        dt = CLS_CATALOGOS.GetRHClaveTrabajadores(FiltroEmpresa.Trim, CadenaSucursales.Trim, CadenaTipoTrab.Trim, CadenaAgrupar.Trim, CadenaPersonal.Trim, CadenaNomina.Trim)
        dt.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dt.DefaultView.AllowNew = False 'PARA QUE NO SE PUEDA AGREGAR NUEVOS REGISTROS

        Dim dt1 As DataTable
        ' Clone copies only the schema, so the left grid starts empty and every matching worker
        ' starts on the right as already chosen. The sort and AllowNew settings are set again
        ' because the clone has its own default view.
        dt1 = dt.Clone
        dt1.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dt1.DefaultView.AllowNew = False 'PARA QUE NO SE PUEDA AGREGAR NUEVOS REGISTROS

        ' Rebinding both grids here discards any manual moves between them. This happens every
        ' time a filter control changes.
        dtgTrab1.DataSource = dt1
        dtgTrab2.DataSource = dt

        ' The label always counts the right grid's rows, meaning the chosen workers.
        Label11.Text = "Empleados: " & dt.Rows.Count

    End Sub


    ''' <summary>
    ''' Moves every left-grid row to the right, one at a time, each time taking the left grid's
    ''' current row. Each row is copied into the right table before it is removed from the left.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Dim dt1 As DataTable
        Dim dt2 As DataTable
        Dim drFila As DataRow
        Dim dr As DataRowView
        Dim cmbb As BindingManagerBase
        Dim columnaid, icontador As Integer
        Try
            dt1 = CType(dtgTrab1.DataSource, DataTable)
            dt2 = CType(dtgTrab2.DataSource, DataTable)
            ' The loop bound is read once, at the start. For example, with 5 rows on the left and
            ' only 2 visible under a key filter, the first pass moves the current visible row.
            ' Clearing the filter then exposes the other 4, and the remaining passes move them.
            For icontador = 1 To dt1.Rows.Count
                If Not dt1 Is Nothing AndAlso dt1.Rows.Count > 0 Then
                    cmbb = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    dr = CType(cmbb.Current, DataRowView)
                    drFila = dr.Row
                    dt2.ImportRow(drFila)
                    dt1.Rows.Remove(drFila)
                    ' Clearing the row filter lets the current position reach rows that the key
                    ' search had hidden.
                    dt1.DefaultView.RowFilter = ""
                End If
            Next

            Label11.Text = "Empleados: " & dt2.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Moves only the left grid's current row, which after a key search is the first match selected
    ''' by txtClave_TextChanged.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click
        Dim dt1 As DataTable
        Dim dt2 As DataTable
        Dim drFila As DataRow
        Dim dr As DataRowView
        Dim cmbb As BindingManagerBase
        Dim columnaid As Integer

        Try
            dt1 = CType(dtgTrab1.DataSource, DataTable)
            dt2 = CType(dtgTrab2.DataSource, DataTable)
            If Not dt1 Is Nothing AndAlso dt1.Rows.Count > 0 Then
                cmbb = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                dr = CType(cmbb.Current, DataRowView)
                drFila = dr.Row
                dt2.ImportRow(drFila)
                dt1.Rows.Remove(drFila)
                dt1.DefaultView.RowFilter = ""
            End If

            ' Emptying the search box raises TextChanged again, which resets the left grid's
            ' filter to match every key.
            txtClave.Text = ""
            Label11.Text = "Empleados: " & dt2.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Moves the right grid's current row back to the left grid.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click
        Dim dt1 As DataTable
        Dim dt2 As DataTable
        Dim drFila As DataRow
        Dim dr As DataRowView
        Dim cmbb As BindingManagerBase
        Try
            dt1 = CType(dtgTrab1.DataSource, DataTable)
            dt2 = CType(dtgTrab2.DataSource, DataTable)
            If Not dt2 Is Nothing AndAlso dt2.Rows.Count > 0 Then
                ' The manager is looked up by the right grid's source and member. Controls share
                ' the form's binding context unless one is given its own, so this returns the
                ' manager behind dtgTrab2.
                cmbb = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                dr = CType(cmbb.Current, DataRowView)
                drFila = dr.Row

                dt1.ImportRow(drFila)
                dt2.Rows.Remove(drFila)
            End If

            Label11.Text = "Empleados: " & dt2.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnQuitaUno_Click : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Same move-one-at-a-time loop as btnCargaTodos_Click, in the other direction. No row filter
    ''' is set on the right table, so every row is reached.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Dim dt1 As DataTable
        Dim dt2 As DataTable
        Dim drFila As DataRow
        Dim dr As DataRowView
        Dim cmbb As BindingManagerBase
        Dim columnaid, icontador As Integer
        Try
            dt1 = CType(dtgTrab1.DataSource, DataTable) '/// DEL GRID DE LA IZQUIERDA
            dt2 = CType(dtgTrab2.DataSource, DataTable) '/// DE GRID DE LA DERECHA
            ' The bound is fixed at the starting row count, which gives exactly one pass per row
            ' to move.
            For icontador = 1 To dt2.Rows.Count
                If Not dt2 Is Nothing AndAlso dt2.Rows.Count > 0 Then
                    cmbb = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)


                    dr = CType(cmbb.Current, DataRowView)
                    drFila = dr.Row
                    dt1.ImportRow(drFila)
                    dt2.Rows.Remove(drFila)

                End If
            Next

            Label11.Text = "Empleados: " & dt2.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Narrows the left grid to keys starting with the typed text. For example, typing 12 shows
    ''' only keys beginning with 12.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Try

            Dim dt As DataTable
            dt = CType(dtgTrab1.DataSource, DataTable)
            ' Quotes are doubled so the text stays inside the LIKE literal. Wildcard characters
            ' typed by the user still act as wildcards.
            dt.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text.Replace("'", "''") & "%'"
            Dim contadorRows As Integer
            contadorRows = dt.DefaultView.Count
            ' Selects the first visible row so that btnCargaUno_Click moves the first match.
            If contadorRows > 0 Then dtgTrab1.Select(0)

        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Loads every per-company catalog for the selected company and user login, sets the default
    ''' filters, and finally filters the workers.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtSUCURSALES = GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtPUESTO = GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)

        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")

        ' The payroll combo is rebound for each company, and its first entry becomes the selected
        ' payroll.
        cmbNomina.DataSource = GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        ' Defaults to both active and inactive workers, grouped by department.
        cmbPersonal.SelectedIndex = 2
        cmbAgrupar.SelectedIndex = 0

        ' Each list here has nothing checked, or its caption starts with "S", so each call checks
        ' every item.
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)
        CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")

        ' Repeats the grouping handler's branch. Assigning index 0 raises SelectedIndexChanged
        ' only when the index actually changes, and during setup the handler may not run at all.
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
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim

        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' After startup, a company change reloads all catalogs and resets every filter to its default.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua = False Then Exit Sub

        FiltraPorEmpresa()
    End Sub

    ''' <summary>
    ''' Leaving any of the three lists applies its check changes. Like the two combo handlers below,
    ''' it rebuilds both grids, so workers moved by hand are put back in the right grid.
    ''' </summary>
    Private Sub chkSucursales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSucursales.LostFocus, chkTipoTrabajador.LostFocus, chkAgrupado.LostFocus
        If lContinua = False Then Exit Sub

        FiltraTrabajadores()
    End Sub

    Private Sub cmbPersonal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPersonal.SelectedIndexChanged
        If lContinua = False Then Exit Sub

        FiltraTrabajadores()
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua = False Then Exit Sub

        FiltraTrabajadores()
    End Sub
#End Region


End Class

End Namespace
