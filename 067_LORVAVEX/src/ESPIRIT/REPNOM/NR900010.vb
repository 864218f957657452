' A Windows Forms dialog that chooses the workers for a fiscal accumulated payroll report and then
' shows that report in a Crystal Reports viewer. On load it reads a parameter that shows or hides
' the operation choice. It then loads the companies allowed for the logged-in user and, for the
' selected company, fills the year, branch, worker type, grouping and payroll catalogs. Selector
' changes rerun FiltraTrabajadores, which builds SQL IN-clause strings, fetches the matching
' workers and puts them all in dtgTrab2 (the report list) with an empty dtgTrab1 beside it; the
' move buttons and a key prefix filter shift rows between the two grids. Accept sends each
' dtgTrab2 key to a stored procedure under the user's login and passes the same filter strings and
' combo values to the report. The lContinua flag, set only after the first full load, keeps change
' handlers from querying before the catalogs are bound.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Enumeraciones
Imports LORVAVEX.PROCNASA.ExceptionHandler
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.TABLAS
Imports LORVAVEX.ESPIRIT.CLS_PARAMETROS
Imports LORVAVEX.ESPIRIT.CLS_CATALOGOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.REPNOM
Namespace ESPIRIT.REPNOM
Public Class NR900010
    Private da As DataHelper
    Private dt As DataTable
    Private row As DataRow

    Dim dtEJERCICIOS As DataTable
    Dim dtCOMPANIAS As DataTable
    Dim dtCOMPANIAS2 As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable

    Dim dtCONCEPTOS As DataTable
    Public cmbOpcionSeleccionada As String = ""
    Dim CadenaFiltroOriginal, CadenaFiltro, CadenaFiltro2 As String
    ''' <summary>
    ''' SQL condition fragments over T.* columns plus the payroll key, rebuilt by FiltraTrabajadores
    ''' and reused as report parameters, so the report gets exactly the filters of the last worker
    ''' query.
    ''' </summary>
    Dim CadenaSucursal, CadenaTipoTrabajador, CadenaAgrupado, CadenaActivo, CadenaNomina As String
    ''' <summary>
    ''' Stays False until SetCatalogosGenerales_ has bound a company and run the first query; every
    ''' change handler that refilters checks it first, so the combos filled during load do not fire
    ''' queries against half-bound catalogs.
    ''' </summary>
    Dim lContinua As Boolean = False
    Dim NominaCan As String
    Dim _tipreporte As String
    ''' <summary>
    ''' Key of the company chosen in cmbEmpresa, set by FiltraPorEmpresa and used by every catalog,
    ''' worker and report call.
    ''' </summary>
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' Result of CLS_PARAMETROS.GetEsNorberia, which decides whether cmbOperacion is shown and
    ''' which index it starts on.
    ''' </summary>
    Dim OPERACION As Boolean

    ''' <summary>
    ''' Shows the version string in the status bar, then sets cmbOperacion before the catalogs load,
    ''' because FiltraTrabajadores passes cmbOperacion.SelectedIndex to the worker query.
    ''' </summary>
    Private Sub NR900010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Autor As String = My.Application.Info.Copyright.ToString.Trim
        Dim Version = "19.11.28.1611"
        Me.sbpMensaje.Text = Version.Trim
        ValidaEsNorberia()
        Dim cmb As New ComboBox
        SetCatalogosGenerales_()
    End Sub

    Private Sub SetCatalogosGenerales_()
        ' When the index changes, this raises cmbAcumulado_SelectedIndexChanged, which fills
        ' cmbSelAcumulado. That has to happen before the first FiltraTrabajadores, which reads
        ' cmbSelAcumulado.Text.
        cmbAcumulado.SelectedIndex = 0
        SetTableStyle1_()
        SetTableStyle2_()

        dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        ' If the user has no companies (null or empty table), every input is disabled and
        ' lContinua stays False, so no handler ever queries.
        If dtCOMPANIAS2 IsNot Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS2
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' lContinua is still False here, so cmbEmpresa's change handler does nothing and
            ' FiltraPorEmpresa is called explicitly on the next line.
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraPorEmpresa()
            lContinua = True
        Else
            HabilitaDesa(False)
        End If

    End Sub
    ''' <summary>
    ''' Enter moves focus to the next control in tab order, as Tab would.
    ''' </summary>
    Private Sub NR900010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub
    ''' <summary>
    ''' Runs the stored procedure once with operation "C" and an empty key, then once with "I" per
    ''' row of dtgTrab2's table, all on one open connection. It then opens the report with the
    ''' current filters. Buttons are disabled during the work and re-enabled in Finally, even on
    ''' error.
    ''' </summary>
    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim cnn As SqlConnection = Nothing
        Try
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            Dim cmd As New SqlCommand

            cmd.Connection = cnn
            ' CommandTimeout is in seconds, so each call may run up to 30000 s (over eight hours)
            ' before timing out.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_CreaTrabAcumuladoFiscal_"
            ' The "C" call goes first with an empty worker key; the per-worker "I" calls below
            ' follow it under the same @usuario.
            cmd.Parameters.Add("@operacion", "C")
            cmd.Parameters.Add("@clave_trabajador", "")
            cmd.Parameters.Add("@usuario", gUSUARIO.Login.Trim)
            Dim afectados As Integer = cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            Dim row As DataRow
            Dim clave_trabajador As String
            ' Iterates Rows, not DefaultView, so a row filter on this table does not shorten the
            ' list sent to the procedure.
            For Each row In CType(dtgTrab2.DataSource, DataTable).Rows
                clave_trabajador = CType(row("CLAVE_TRABAJADOR"), String)

                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_rpt_CreaTrabAcumuladoFiscal_"
                cmd.Parameters.Add("@operacion", "I")
                cmd.Parameters.Add("@clave_trabajador", clave_trabajador)
                cmd.Parameters.Add("@usuario", gUSUARIO.Login.Trim)
                afectados = cmd.ExecuteNonQuery()
                ' Clearing is required because the same SqlCommand is reused; without it each loop
                ' would add a second set of parameters with the same names.
                cmd.Parameters.Clear()

            Next

            cnn.Close()
            cmd.Dispose()

            ' The report gets its values only through parameters; the worker list itself was just
            ' stored through the procedure for this login.
            Dim doc As New NR900010_R()
            doc.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            doc.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)
            doc.SetParameterValue("@TIPONOMINA", CadenaNomina.Trim)
            doc.SetParameterValue("@EJERCICIO", CInt(Me.cmbEjercicio.Text.Trim))
            ' Combo texts, not indexes, go to the report, e.g. "Bimestral" with "Mar - Abr", so
            ' renaming items changes those values. @Operacion below gets the index of cmbOperacion
            ' (0 Norberia, 1 Normal).
            doc.SetParameterValue("@ACUMULADO", cmbAcumulado.Text.Trim)
            doc.SetParameterValue("@SELACUMULADO", cmbSelAcumulado.Text.Trim)

            ' These strings are the ones built by the last FiltraTrabajadores run, so report and
            ' grid always use the same conditions.
            doc.SetParameterValue("@FILTRO_SUCURSAL", CadenaSucursal.Trim)
            doc.SetParameterValue("@FILTRO_AGRUPADO", CadenaAgrupado.Trim)
            doc.SetParameterValue("@FILTRO_TIPOTRAB", CadenaTipoTrabajador.Trim)
            doc.SetParameterValue("@FILTRO_ACTIVO", CadenaActivo.Trim)
            doc.SetParameterValue("@usuario", gUSUARIO.Login.Trim)
            doc.SetParameterValue("@Operacion", cmbOperacion.SelectedIndex)
            Dim v As New CR_VISOR
            v.ReporteLogon(doc)
            v.crvVisor.ReportSource = doc
            ' ShowDialog blocks until the viewer closes, so the viewer and the report document are
            ' disposed only after the user is done with them.
            v.ShowDialog()
            v.Dispose()
            doc.Dispose()
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click  : " & ex.Message)
        Finally
            ' Disposes the connection even if an exception struck before cnn.Close.
            If cnn IsNot Nothing Then cnn.Dispose()
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True

        End Try

    End Sub

    ''' <summary>
    ''' Binds a CheckedListBox to a table, with display and value columns. DataSource is set first
    ''' and the member names after, so SelectedValue later returns the value column.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function


    ''' <summary>
    ''' Toggles the matching list through selecdeselec. It refilters at once and, unlike the other
    ''' handlers, does not check lContinua.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click
        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If
        FiltraTrabajadores()
    End Sub
    ''' <summary>
    ''' Uses the first letter of the caption as the toggle state: if nothing is checked or the
    ''' caption starts with "S", it checks all items and turns "S" into "Des"; otherwise it unchecks
    ''' all and turns "Des" back into "S". Replace acts on every uppercase S, so a caption must hold
    ''' no other one.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim Op As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or Op = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
    ''' <summary>
    ''' Sets both the check state and the checked flag for each index; an empty list leaves the loop
    ''' without iterations.
    ''' </summary>
    Sub CheckListItems_(ByVal chkList As CheckedListBox)
        For i As Integer = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub
    Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        For i As Integer = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub
    ''' <summary>
    ''' Picks the catalog for chkAgrupado by the item text, while FiltraTrabajadores picks the
    ''' column by SelectedIndex, so the order and texts of cmbAgrupar's items must agree with both.
    ''' The handler does not refilter, so the grid updates on the next refresh, for example when
    ''' chkAgrupado loses focus.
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
            ' For any other grouping the list is emptied and disabled; FiltraTrabajadores then
            ' uses a not-empty test for indexes 3 and 4 instead of checked items.
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
    End Sub
    ''' <summary>
    ''' Adds one read-only CLAVE_TRABAJADOR column to the grid's first table style; if the grid has
    ''' no table style, TableStyles(0) throws and the message box reports it.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Try
            Dim oTaBla As DataGridTableStyle = Me.dtgTrab1.TableStyles(0)
            Dim oColumna As DataGridTextBoxColumn

            oColumna = New DataGridTextBoxColumn()
            oColumna.MappingName = "CLAVE_TRABAJADOR"
            oColumna.HeaderText = "Trabajador"
            oColumna.Alignment = HorizontalAlignment.Left
            oColumna.Width = 92
            oColumna.NullText = ""
            oTaBla.GridColumnStyles.Add(oColumna)
            oTaBla.ReadOnly = True
            oTaBla.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same column setup as SetTableStyle1_, for the report list grid dtgTrab2.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Try
            Dim oTaBla As DataGridTableStyle = Me.dtgTrab2.TableStyles(0)
            Dim oColumna As DataGridTextBoxColumn

            oColumna = New DataGridTextBoxColumn()
            oColumna.MappingName = "CLAVE_TRABAJADOR"
            oColumna.HeaderText = "Trabajador"
            oColumna.Alignment = HorizontalAlignment.Left
            oColumna.Width = 92
            oColumna.NullText = ""
            oTaBla.GridColumnStyles.Add(oColumna)
            oTaBla.ReadOnly = True
            oTaBla.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one "column in (...)" clause per filter from the checked items, asks CLS_CATALOGOS
    ''' for the matching workers and resets both grids. Any rows moved by hand before this are
    ''' discarded.
    ''' </summary>
    Private Sub FiltraTrabajadores()
        Dim Campo As String = "T.cve111"

        Dim dtTRABAJADORES As DataTable

        Dim ListaSeleccionada As CheckedListBox.CheckedItemCollection
        Dim x As Integer
        Dim Casilla As String

        ListaSeleccionada = chkSucursales.CheckedItems
        If ListaSeleccionada.Count > 0 Then
            CadenaSucursal = "(" & Campo & " in ("
            For x = 0 To ListaSeleccionada.Count - 1
                ' Selecting each checked item is how its value-member key is read through
                ' SelectedValue; as a side effect, the list's highlight ends on the last checked
                ' item.
                chkSucursales.SelectedItem = ListaSeleccionada.Item(x)
                Casilla = chkSucursales.SelectedValue.ToString.Trim
                ' Quotes are doubled, so checked keys "01" and "O'B" give "(T.cve111 in
                ' ('01','O''B'))".
                CadenaSucursal += "'" + Casilla.Replace("'", "''") + "'"
                If x < ListaSeleccionada.Count - 1 Then CadenaSucursal += ","
            Next
            CadenaSucursal += "))"
        Else
            ' With nothing checked the clause becomes in (''), which keeps only rows whose column
            ' is an empty string instead of dropping the filter.
            CadenaSucursal = "(" + Campo + " in (''))"
        End If

        Campo = "T.cve329"
        ListaSeleccionada = chkTipoTrabajador.CheckedItems
        If ListaSeleccionada.Count > 0 Then
            CadenaTipoTrabajador = "(" + Campo + " in ("
            For x = 0 To ListaSeleccionada.Count - 1
                chkTipoTrabajador.SelectedItem = ListaSeleccionada.Item(x)
                Casilla = chkTipoTrabajador.SelectedValue.ToString.Trim
                CadenaTipoTrabajador += "'" + Casilla.Replace("'", "''") + "'"
                If x < ListaSeleccionada.Count - 1 Then CadenaTipoTrabajador += ","
            Next
            CadenaTipoTrabajador += "))"
        Else
            CadenaTipoTrabajador = "(" + Campo + " in (''))"
        End If

        ' Maps the grouping index to its column; for an index outside 0 to 4, Campo stays T.cve329
        ' and CadenaAgrupado below keeps its previous value.
        If cmbAgrupar.SelectedIndex = 0 Then
            Campo = "T.cve109"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            Campo = "T.cve342"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            Campo = "T.cve110"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            Campo = "T.cve111"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            Campo = "T.cve340"
        End If

        ' Only the first three groupings filter by checked items; these indexes must match the
        ' texts that cmbAgrupar_SelectedIndexChanged binds into chkAgrupado.
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then
            ListaSeleccionada = chkAgrupado.CheckedItems
            If ListaSeleccionada.Count > 0 Then
                CadenaAgrupado = "(" + Campo + " in ("
                For x = 0 To ListaSeleccionada.Count - 1
                    chkAgrupado.SelectedItem = ListaSeleccionada.Item(x)
                    Casilla = chkAgrupado.SelectedValue.ToString.Trim
                    CadenaAgrupado += "'" + Casilla.Replace("'", "''") + "'"
                    If x < ListaSeleccionada.Count - 1 Then CadenaAgrupado += ","
                Next
                CadenaAgrupado += "))"
            Else
                CadenaAgrupado = "(" + Campo + " in (''))"
            End If
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            ' Indexes 3 and 4 filter only by a non-empty column, without using chkAgrupado.
            CadenaAgrupado = "(" + Campo + " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            CadenaAgrupado = "(" + Campo + " <> '')"
        End If

        ' Index 0 keeps 'SI', 1 keeps 'NO', and 2 gives a blank string that becomes empty after
        ' Trim, so there is no active filter; any other index keeps the previous value.
        If cmbPersonal.SelectedIndex = 0 Then
            CadenaActivo = "(T.cve343 = 'SI')"
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaActivo = "(T.cve343 = 'NO') "
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            CadenaActivo = " "

        End If

        CadenaNomina = cmbNomina.SelectedValue
        ' Year is CInt of the combo text, and cmbAcumulado and cmbSelAcumulado go by text, the
        ' same values btnAceptar later sends to the report.
        dtTRABAJADORES = CLS_CATALOGOS.GetTrabajadoresByAcumuladoFiscal(FiltroEmpresa.Trim, CadenaNomina.Trim, CInt(Me.cmbEjercicio.Text.Trim), cmbAcumulado.Text.Trim, cmbSelAcumulado.Text.Trim, CadenaSucursal.Trim, CadenaAgrupado.Trim, CadenaTipoTrabajador.Trim, CadenaActivo.Trim, cmbOperacion.SelectedIndex)
        dtTRABAJADORES.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtTRABAJADORES.DefaultView.AllowNew = False

        ' Clone copies the columns but no rows, so the left grid starts empty with a schema that
        ' lets ImportRow move rows between the two tables.
        Dim table2 As DataTable = dtTRABAJADORES.Clone
        table2.DefaultView.Sort = "CLAVE_TRABAJADOR"
        table2.DefaultView.AllowNew = False

        dtgTrab1.DataSource = table2
        dtgTrab2.DataSource = dtTRABAJADORES
        Me.Label11.Text = "Empleados: " & dtTRABAJADORES.Rows.Count
        ' Accept is usable only when the query returned workers; moving rows afterwards does not
        ' change this flag.
        btnAceptar.Enabled = IIf(dtTRABAJADORES.Rows.Count = 0, False, True)
    End Sub

    ''' <summary>
    ''' Moves every row of the left table into the report list by repeatedly taking the grid's
    ''' current row.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Try
            Dim DT1 As DataTable = CType(dtgTrab1.DataSource, DataTable)
            Dim DT2 As DataTable = CType(dtgTrab2.DataSource, DataTable)

            ' The upper bound is read once, so with 3 rows the body runs 3 times, and each Remove
            ' makes another row current.
            For j As Integer = 1 To DT1.Rows.Count
                If (DT1 IsNot Nothing) AndAlso (DT1.Rows.Count > 0) Then
                    Dim mangr As BindingManagerBase = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    Dim row2Move As DataRow = CType(mangr.Current, DataRowView).Row
                    DT2.ImportRow(row2Move)
                    DT1.Rows.Remove(row2Move)
                    ' Clearing the filter after the first move exposes rows hidden by a txtClave
                    ' prefix, so they are moved too.
                    DT1.DefaultView.RowFilter = ""
                End If
            Next
            Me.Label11.Text = "Empleados: " & DT2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Moves the left grid's current row into the report list, then clears the search box.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click
        Try
            Dim DT1 As DataTable = CType(dtgTrab1.DataSource, DataTable)
            Dim DT2 As DataTable = CType(dtgTrab2.DataSource, DataTable)

            If (DT1 IsNot Nothing) AndAlso (DT1.Rows.Count > 0) Then
                Dim mangr As BindingManagerBase = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                Dim row2Move As DataRow = CType(mangr.Current, DataRowView).Row
                DT2.ImportRow(row2Move)
                DT1.Rows.Remove(row2Move)
                DT1.DefaultView.RowFilter = ""
            End If
            ' Clearing the text raises txtClave_TextChanged, which resets the filter to "like '%'"
            ' and shows every remaining row.
            Me.txtClave.Text = ""
            Me.Label11.Text = "Empleados: " & DT2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Moves the current row of the report list back to the left table.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click
        Try
            Dim DT1 As DataTable = CType(dtgTrab1.DataSource, DataTable)
            Dim DT2 As DataTable = CType(dtgTrab2.DataSource, DataTable)

            If (DT2 IsNot Nothing) AndAlso (DT2.Rows.Count > 0) Then
                ' Gets the manager for dtgTrab2's table through dtgTrab1's BindingContext, which
                ' gives the same manager when both grids use the form's context.
                Dim mangr As BindingManagerBase = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                Dim row2Move As DataRow = CType(mangr.Current, DataRowView).Row
                DT1.ImportRow(row2Move)
                DT2.Rows.Remove(row2Move)
            End If
            Me.Label11.Text = "Empleados: " & DT2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnQuitaUno_Click : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Moves every row of the report list back to the left table, one current row per pass, as
    ''' btnCargaTodos does the other way.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Try
            Dim DT1 As DataTable = CType(dtgTrab1.DataSource, DataTable)
            Dim DT2 As DataTable = CType(dtgTrab2.DataSource, DataTable)

            For j As Integer = 1 To DT2.Rows.Count
                If (DT2 IsNot Nothing) AndAlso (DT2.Rows.Count > 0) Then
                    Dim mangr As BindingManagerBase = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                    Dim row2Move As DataRow = CType(mangr.Current, DataRowView).Row
                    DT1.ImportRow(row2Move)
                    DT2.Rows.Remove(row2Move)
                End If

            Next
            Me.Label11.Text = "Empleados: " & DT2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " & ex.Message)
        End Try
    End Sub
    Private Sub txtClave_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        'Filtra el valor en un DataTable (dtgTrab1)
        Try
            Dim dt1 As DataTable = CType(dtgTrab1.DataSource, DataTable)
            ' Typing "12" gives "CLAVE_TRABAJADOR like '12%'", a prefix match on the left grid's
            ' view; doubled quotes keep a typed apostrophe from breaking the expression.
            dt1.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text.Replace("'", "''") & "%'"
            'Actualiza el Control con el DataTable filtrado
            Dim N As Integer = dt1.DefaultView.Count
            If N > 0 Then
                ' Highlights the first visible row when the filter leaves any.
                Me.dtgTrab1.Select(0)

            End If

        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reloads every catalog that depends on the company and resets the filter controls, then runs
    ''' the worker query.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        ' SelectedValue is the CLAVE_COMPANIA column set as ValueMember in SetCatalogosGenerales_.
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosAcumuladosEmpresa(FiltroEmpresa.Trim)
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"
        cmbEjercicio.SelectedIndex = 0


        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")


        ' The payroll combo feeds CadenaNomina through its CLAVE_NOMINA value.
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        ' Index 2 is the choice that leaves out the active filter in FiltraTrabajadores.
        cmbPersonal.SelectedIndex = 2

        cmbAgrupar.SelectedIndex = 0
        ' Right after rebinding, nothing is checked in these lists, so each call checks all items
        ' and turns the caption to "Des".
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)

        CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")

        ' This repeats cmbAgrupar_SelectedIndexChanged because setting SelectedIndex to 0 raises
        ' no event when the index is already 0, for example on a second company change; without it
        ' chkAgrupado would keep the previous company's catalog.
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
        ' Runs last so the query sees every control already set for the new company.
        FiltraTrabajadores()
    End Sub


    ''' <summary>
    ''' Ignores the bind-time change during load; later company picks reload everything.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub
    ''' <summary>
    ''' Fills the period combo: index 0 gives 12 months, 1 gives 6 two-month pairs, 2 gives the
    ''' single annual entry. These texts are what the query and report receive.
    ''' </summary>
    Private Sub cmbAcumulado_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAcumulado.SelectedIndexChanged
        If cmbAcumulado.SelectedIndex = 0 Then
            cmbSelAcumulado.Items.Clear()
            cmbSelAcumulado.Items.Add("Enero")
            cmbSelAcumulado.Items.Add("Febrero")
            cmbSelAcumulado.Items.Add("Marzo")
            cmbSelAcumulado.Items.Add("Abril")
            cmbSelAcumulado.Items.Add("Mayo")
            cmbSelAcumulado.Items.Add("Junio")
            cmbSelAcumulado.Items.Add("Julio")
            cmbSelAcumulado.Items.Add("Agosto")
            cmbSelAcumulado.Items.Add("Septiembre")
            cmbSelAcumulado.Items.Add("Octubre")
            cmbSelAcumulado.Items.Add("Noviembre")
            cmbSelAcumulado.Items.Add("Diciembre")
        End If

        If cmbAcumulado.SelectedIndex = 1 Then
            cmbSelAcumulado.Items.Clear()
            cmbSelAcumulado.Items.Add("Ene - Feb")
            cmbSelAcumulado.Items.Add("Mar - Abr")
            cmbSelAcumulado.Items.Add("May - Jun")
            cmbSelAcumulado.Items.Add("Jul - Ago")
            cmbSelAcumulado.Items.Add("Sep - Oct")
            cmbSelAcumulado.Items.Add("Nov - Dic")
        End If

        If cmbAcumulado.SelectedIndex = 2 Then
            cmbSelAcumulado.Items.Clear()
            cmbSelAcumulado.Items.Add("Anual")
        End If

        ' Items.Clear leaves no selection, so setting 0 raises
        ' cmbSelAcumulado_SelectedIndexChanged, which refilters on its own when lContinua is set,
        ' before the call below.
        cmbSelAcumulado.SelectedIndex = 0
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Refilters when the user leaves the list, not on each checkbox click.
    ''' </summary>
    Private Sub chkSucursales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSucursales.LostFocus
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub
    Private Sub chkAgrupado_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAgrupado.LostFocus
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub
    Private Sub chkTipoTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTipoTrabajador.LostFocus
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub
    ''' <summary>
    ''' Like the other selector handlers, refilters only after load has set lContinua.
    ''' </summary>
    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If

    End Sub

    Private Sub cmbPersonal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPersonal.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If

    End Sub

    Private Sub cmbEjercicio_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEjercicio.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If

    End Sub

    Private Sub cmbSelAcumulado_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSelAcumulado.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If

    End Sub
    ''' <summary>
    ''' Turns all selectors, list buttons, move buttons and Accept on or off together; False is used
    ''' when the user has no companies.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbPersonal.Enabled = Valor
        cmbEjercicio.Enabled = Valor
        cmbAcumulado.Enabled = Valor
        cmbSelAcumulado.Enabled = Valor
        cmbAgrupar.Enabled = Valor
        txtClave.Enabled = Valor

        btnSeleccion2.Enabled = Valor
        btnSeleccion3.Enabled = Valor
        btnSeleccion4.Enabled = Valor

        btnCargaTodos.Enabled = Valor
        btnCargaUno.Enabled = Valor
        btnQuitaUno.Enabled = Valor
        btnQuitaTodos.Enabled = Valor
        btnAceptar.Enabled = Valor
    End Sub
    ''' <summary>
    ''' Shows Label39 and cmbOperacion only when the parameter is true; when hidden, index 1 is
    ''' still set so the query and report get a defined operation value.
    ''' </summary>
    Private Sub ValidaEsNorberia()
        OPERACION = CLS_PARAMETROS.GetEsNorberia()
        Me.Label39.Visible = OPERACION
        Me.cmbOperacion.Visible = OPERACION
        Me.cmbOperacion.SelectedIndex = IIf(OPERACION, 0, 1)
    End Sub

    ''' <summary>
    ''' Runs during load before lContinua is set, so ValidaEsNorberia's index change does not query.
    ''' </summary>
    Private Sub cmbOperacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub
End Class
End Namespace
