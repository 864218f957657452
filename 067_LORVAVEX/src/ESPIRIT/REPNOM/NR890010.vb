' Builds an accumulated-payroll report for a chosen set of workers. Company, payroll type, year,
' period, branch, worker type, grouping, concept (at most 12) and active-status choices become SQL
' predicate strings in FiltraTrabajadores, which queries GetTrabajadoresByAcumuladoABM. Every
' match starts in the dtgTrab2 grid, and an empty clone of the result backs dtgTrab1. The user
' moves rows between the two grids. On accept, the worker keys in dtgTrab2 are written for the
' current login through sp_rpt_CreaTrabAcumuladoABM_, and NR890010_R is shown with the same filter
' strings. The lContinua flag keeps change events from querying until the first company's catalogs
' are loaded.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CLS_CATALOGOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Namespace ESPIRIT.REPNOM
''' <summary>
''' Every SelectedIndexChanged and LostFocus handler below reruns the whole worker query, and each
''' run rebuilds both grids from scratch.
''' </summary>
Public Class NR890010
    Inherits System.Windows.Forms.Form



    Dim da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    ''' <summary>
    ''' Company-dependent catalogs are kept after FiltraPorEmpresa loads them, so cmbAgrupar can
    ''' rebind chkAgrupado without a new query.
    ''' </summary>
    Dim dt, dtEJERCICIOS, dtCOMPANIAS, dtCOMPANIAS2, dtSUCURSALES As DataTable
    Dim dtTIPOTRABAJADOR, dtDEPARTAMENTOS, dtCENTROCOSTO, dtPUESTO, dtCONCEPTOS As DataTable
    Dim row As DataRow
    Public cmbOpcionSeleccionada As String = ""
    ''' <summary>
    ''' Each Cadena field holds a parenthesised predicate such as "(T.cve111 in ('01','03'))", built
    ''' by FiltraTrabajadores and reused unchanged by btnAceptar_Click, so the report and the grids
    ''' always share the last filter.
    ''' </summary>
    Dim CadenaFiltroOriginal, CadenaFiltro, CadenaFiltro2, CadenaSucursal, CadenaTipoTrabajador As String
    Dim CadenaAgrupado, CadenaConceptos, CadenaActivo As String
    Dim CadenaNomina As String
    ''' <summary>
    ''' Stays False while the form loads, and stays False for good if the user has no companies, so
    ''' the change handlers skip FiltraTrabajadores during programmatic index changes.
    ''' </summary>
    Dim lContinua As Boolean = False
    ''' <summary>
    ''' Company key read from cmbEmpresa in FiltraPorEmpresa; every catalog and query is scoped by
    ''' it.
    ''' </summary>
    Dim FiltroEmpresa As String
    Private NominaCan As String
    Dim _tipreporte As String
    ''' <summary>
    ''' Set once in ValidaEsNorberia; it decides whether cmbOperacion is shown and which index it
    ''' starts on.
    ''' </summary>
    Dim OPERACION As Boolean
#Region "INICIALIZACION DE VARIABLES"
#End Region
#Region "INICIALIZACION DE FORMULARIO"
    ''' <summary>
    ''' Operation visibility is set before the catalogs load, while lContinua is still False, so the
    ''' cmbOperacion index change it causes triggers no query.
    ''' </summary>
    Private Sub NR890010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim mensajeCopyright As String = My.Application.Info.Copyright.ToString.Trim
        Dim verFecha = "19.11.27.1852"

        sbpMensaje.Text = verFecha.Trim

        ValidaEsNorberia()

        Dim cmb As New ComboBox
        SetCatalogosGenerales_()
    End Sub
    ''' <summary>
    ''' Setting cmbAcumulado to index 0 fills cmbSelAcumulado with months before any query needs its
    ''' text. Concepts are loaded once here, because they do not depend on the company.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        Me.cmbAcumulado.SelectedIndex = 0
        SetTableStyle1_()
        SetTableStyle2_()
        dtCONCEPTOS = GetCatalogoConceptosPDC("1", "", "")
        chkConceptos.DataSource = dtCONCEPTOS
        chkConceptos.DisplayMember = "clave_nombre"
        chkConceptos.ValueMember = "CLAVE_CONCEPTO"

        dtCOMPANIAS2 = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        ' With no company for this login, the controls stay disabled and lContinua stays False, so
        ' no handler ever queries.
        If dtCOMPANIAS2 IsNot Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS2
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"

            ' The change event raised here is ignored because lContinua is still False.
            ' FiltraPorEmpresa is therefore called directly, and only afterwards is lContinua set,
            ' so the index changes inside it do not each rerun the query.
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraPorEmpresa()
            lContinua = True
        Else
            HabilitaDesa(False)
        End If
    End Sub
    Private Sub NR890010_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)        'Pasarse al campo de la derecha...
        End If
    End Sub
#End Region
#Region "LOGICA DE FORMULARIO"


#End Region
#Region "Evento Control"

    Private Sub btnAceptar_Click_1(sender As Object, e As EventArgs) Handles btnAceptar.Click


        Try

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            ' The SQL work uses its own connection, closed by Using before the report is built.
            ' Only the report's own logon, done in the viewer, touches the database after that.
            Using Conn2 As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Dim oCommand2 As SqlCommand
            Dim retval2 As Integer

            '---BORRA semana acumulado 
            Conn2.Open()
            ' The single 'C' call with an empty worker key runs before any 'I' call, so this
            ' login's rows are reset before the current selection is written.
            oCommand2 = New SqlCommand
            With oCommand2
                .Connection = Conn2
                ' The timeout is in seconds, so each procedure call may run for a long time before
                ' failing.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_rpt_CreaTrabAcumuladoABM_"
                .Parameters.Add("@operacion", "C")
                .Parameters.Add("@clave_trabajador", "")
                .Parameters.Add("@usuario", gUSUARIO.Login.Trim)
                retval2 = .ExecuteNonQuery
                ' Clearing is required because the same command is reused in the loop; adding
                ' @operacion again without it would give duplicate parameter names.
                .Parameters.Clear()
            End With

            Dim clave_trabajador As String
            ' Only the right-hand grid (dtgTrab2) counts as the selection. There is one
            ' ExecuteNonQuery per worker, and no transaction wraps the calls, so an exception
            ' partway through leaves the rows inserted so far.
            For Each row As DataRow In CType(dtgTrab2.DataSource, DataTable).Rows
                clave_trabajador = row("CLAVE_TRABAJADOR")

                With oCommand2
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_rpt_CreaTrabAcumuladoABM_"
                    .Parameters.Add("@operacion", "I")
                    .Parameters.Add("@clave_trabajador", clave_trabajador)
                    .Parameters.Add("@usuario", gUSUARIO.Login.Trim)
                    retval2 = .ExecuteNonQuery
                    .Parameters.Clear()
                End With
            Next

            oCommand2.Dispose()
            End Using
            Dim rptFiscales As LORVAVEX.NR890010_R
            rptFiscales = New NR890010_R
            ' Every filter string is the one from the last FiltraTrabajadores run, not recomputed,
            ' so changing a control without triggering a refresh would not reach the report.
            rptFiscales.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            rptFiscales.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)
            rptFiscales.SetParameterValue("@TIPONOMINA", CadenaNomina.Trim)
            ' CInt on the year text throws if the year list is empty; the Catch below reports it.
            rptFiscales.SetParameterValue("@EJERCICIO", CInt(cmbEjercicio.Text.Trim))
            rptFiscales.SetParameterValue("@ACUMULADO", cmbAcumulado.Text.Trim)
            rptFiscales.SetParameterValue("@SELACUMULADO", cmbSelAcumulado.Text.Trim)
            rptFiscales.SetParameterValue("@FILTRO_CONCEPTO", CadenaConceptos.Trim)
            ' Index 0 is "Norberia" and 1 is "Normal".
            rptFiscales.SetParameterValue("@Operacion", cmbOperacion.SelectedIndex)
            rptFiscales.SetParameterValue("@FILTRO_SUCURSAL", CadenaSucursal.Trim)
            rptFiscales.SetParameterValue("@FILTRO_AGRUPADO", CadenaAgrupado.Trim)
            rptFiscales.SetParameterValue("@FILTRO_TIPOTRAB", CadenaTipoTrabajador.Trim)
            rptFiscales.SetParameterValue("@FILTRO_ACTIVO", CadenaActivo.Trim)
            rptFiscales.SetParameterValue("@usuario", gUSUARIO.Login.Trim)

            ' ShowDialog blocks until the viewer closes, and only then are the viewer and report
            ' disposed.
            Dim visor3 As New CR_VISOR      'declara el visor
            visor3.ReporteLogon(rptFiscales)       'ejecuta el procedimiento de logon en el visor
            visor3.crvVisor.ReportSource = rptFiscales       'manda el reporte al visor
            visor3.ShowDialog()
            visor3.Dispose()
            rptFiscales.Dispose()


        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click  : " & ex.Message)
        Finally

            ' The buttons are re-enabled whatever happened, even if dtgTrab2 has been emptied
            ' since the last filter.
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True

        End Try

    End Sub
    ''' <summary>
    ''' Binds any CheckedListBox, not only concepts, to a table by display and value column. It
    ''' returns no value, and every caller ignores the result.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, display As String, value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function
    ''' <summary>
    ''' One handler for the four select/deselect buttons. After toggling, the filters are rebuilt at
    ''' once, because the checked sets changed without a LostFocus.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click,
        btnSeleccion4.Click, btnSeleccion5.Click
        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        ElseIf sender Is btnSeleccion5 Then
            selecdeselec(chkConceptos, btnSeleccion5, 1)
        End If
        FiltraTrabajadores()
    End Sub
    ''' <summary>
    ''' Toggles a whole list using the button caption as state. If nothing is checked, or the
    ''' caption starts with "S", every item is checked and each "S" in the caption becomes "Des";
    ''' otherwise every item is unchecked and "Des" goes back to "S". Example: a caption "Sel"
    ''' becomes "Desel", and "Desel" becomes "Sel" again.
    ''' </summary>
    Private Sub selecdeselec(chkList As CheckedListBox, boton As Button, opcion As Integer)

        If chkList.CheckedItems.Count = 0 Or Mid(boton.Text, 1, 1) = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
    ''' <summary>
    ''' Sets each item to Checked; an empty list leaves the loop without running.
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
    ''' <summary>
    ''' Rebinds chkAgrupado to the catalog that matches the chosen text and checks all of its items.
    ''' This handler does not query; the new grouping reaches CadenaAgrupado on the next filter
    ''' event.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAgrupar.SelectedIndexChanged
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            ' Cost centres come from GetCatCentroCosto, whose display and key columns are txt1 and
            ' cve1, unlike the other catalogs.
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
    End Sub
    ''' <summary>
    ''' Adds a single read-only worker-key column to the first table style of dtgTrab1. It expects a
    ''' style to exist at index 0; if none does, the exception is shown rather than raised.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Try
            Dim oDataTableStyle As DataGridTableStyle = dtgTrab1.TableStyles(0)
            Dim oDatatableColum1 As New DataGridTextBoxColumn
            oDatatableColum1.MappingName = "CLAVE_TRABAJADOR"
            oDatatableColum1.HeaderText = "Trabajador"
            oDatatableColum1.Alignment = HorizontalAlignment.Left
            oDatatableColum1.Width = 92
            oDatatableColum1.NullText = ""
            oDataTableStyle.GridColumnStyles.Add(oDatatableColum1)

            oDataTableStyle.ReadOnly = True
            oDataTableStyle.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' dtgTrab2 gets the same single column as dtgTrab1, because rows move between the two grids
    ''' and must display alike.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Try
            Dim oDataTableStyle As DataGridTableStyle = dtgTrab2.TableStyles(0)
            Dim oDatatableColum1 As New DataGridTextBoxColumn
            oDatatableColum1.MappingName = "CLAVE_TRABAJADOR"
            oDatatableColum1.HeaderText = "Trabajador"
            oDatatableColum1.Alignment = HorizontalAlignment.Left
            oDatatableColum1.Width = 92
            oDatatableColum1.NullText = ""
            oDataTableStyle.GridColumnStyles.Add(oDatatableColum1)

            oDataTableStyle.ReadOnly = True
            oDataTableStyle.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns each checked list into an IN predicate and queries the workers. Example: branches 01
    ''' and 03 checked give "(T.cve111 in ('01','03'))". An empty list gives "in ('')", which lets
    ''' through only rows whose key is empty. All matches then replace both grids, so any earlier
    ''' manual moves are discarded.
    ''' </summary>
    Private Sub FiltraTrabajadores()
        Dim dtInfo As DataTable
        Dim Cadena, Valor As String

        Dim i As Integer

        '-----------SUCURSAL--------------------
        Cadena = "T.cve111"
        Dim myCollSuc As System.Windows.Forms.CheckedListBox.CheckedItemCollection = chkSucursales.CheckedItems
        If myCollSuc.Count > 0 Then
            CadenaSucursal = "(" & Cadena & " in ("
            For i = 0 To myCollSuc.Count - 1
                ' The value is read by making each checked item the selected one, so after the
                ' loop the list's selection rests on the last checked item.
                chkSucursales.SelectedItem = myCollSuc(i)
                Valor = chkSucursales.SelectedValue.ToString.Trim
                CadenaSucursal &= "'" & Valor & "'"
                If i < myCollSuc.Count - 1 Then
                    CadenaSucursal &= ","
                End If
            Next
            CadenaSucursal &= "))"
        Else
            CadenaSucursal = "(" & Cadena & " in (''))"
        End If

        '----------TIPO TRABAJADOR-------------------
        Cadena = "T.cve329"
        Dim myCollTT As System.Windows.Forms.CheckedListBox.CheckedItemCollection = chkTipoTrabajador.CheckedItems
        If myCollTT.Count > 0 Then
            CadenaTipoTrabajador = "(" & Cadena & " in ("
            For i = 0 To myCollTT.Count - 1
                chkTipoTrabajador.SelectedItem = myCollTT(i)
                Valor = chkTipoTrabajador.SelectedValue.ToString.Trim
                CadenaTipoTrabajador &= "'" & Valor & "'"
                If i < myCollTT.Count - 1 Then
                    CadenaTipoTrabajador &= ","
                End If
            Next
            CadenaTipoTrabajador &= "))"
        Else
            CadenaTipoTrabajador = "(" & Cadena & " in (''))"
        End If


        '----------conceptos-------------------
        Cadena = "A.clave_concepto"
        Dim myCollTT2 As System.Windows.Forms.CheckedListBox.CheckedItemCollection = chkConceptos.CheckedItems
        ' With more than 12 concepts a warning is shown, but the query still runs with the empty
        ' IN list. Example: 13 checked gives "(A.clave_concepto in (''))".
        If myCollTT2.Count > 12 Then
            CadenaConceptos = "(" & Cadena & " in (''))"
            MessageBox.Show("Has seleccionado mas de 12 conceptos ... selecionar solo un maximo de 12")
        ElseIf myCollTT2.Count >= 1 And myCollTT2.Count <= 12 Then
            CadenaConceptos = "(" & Cadena & " in ("
            For i = 0 To myCollTT2.Count - 1
                chkConceptos.SelectedItem = myCollTT2(i)
                Valor = chkConceptos.SelectedValue.ToString.Trim
                CadenaConceptos &= "'" & Valor & "'"
                If i < myCollTT2.Count - 1 Then
                    CadenaConceptos &= ","
                End If
            Next
            CadenaConceptos &= "))"
        Else
            CadenaConceptos = "(" & Cadena & " in (''))"
        End If

        '----------AGRUPADO------------------
        If cmbAgrupar.SelectedIndex = 0 Then
            Cadena = "T.cve109"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            Cadena = "T.cve342"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            Cadena = "T.cve110"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            Cadena = "T.cve111"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            Cadena = "T.cve340"
        End If

        ' Only indices 0 to 2 filter by the checked grouping list; indices 3 and 4 require just a
        ' non-empty column.
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then
            Dim myCollAgrupado As System.Windows.Forms.CheckedListBox.CheckedItemCollection = chkAgrupado.CheckedItems
            If myCollAgrupado.Count > 0 Then
                CadenaAgrupado = "(" & Cadena & " in ("
                For i = 0 To myCollAgrupado.Count - 1
                    chkAgrupado.SelectedItem = myCollAgrupado(i)
                    Valor = chkAgrupado.SelectedValue.ToString.Trim
                    CadenaAgrupado &= "'" & Valor & "'"
                    If i < myCollAgrupado.Count - 1 Then
                        CadenaAgrupado &= ","
                    End If
                Next
                CadenaAgrupado &= "))"
            Else
                CadenaAgrupado = "(" & Cadena & " in (''))"
            End If
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            CadenaAgrupado = "(" & Cadena & " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            CadenaAgrupado = "(" & Cadena & " <> '')"
        End If



        '----------ACTIVO------------------
        If cmbPersonal.SelectedIndex = 0 Then  'ACTIVO
            CadenaActivo = "(T.cve343 = 'SI')"
        ElseIf cmbPersonal.SelectedIndex = 1 Then  'NO ACTIVO
            CadenaActivo = "(T.cve343 = 'NO') "
        ElseIf cmbPersonal.SelectedIndex = 2 Then  'AMBOS
            ' "Both" is a single space, which .Trim turns into an empty predicate before the
            ' query. An index outside 0 to 2 leaves the previous value.
            CadenaActivo = " "
        End If

        CadenaNomina = cmbNomina.SelectedValue

        ' Every Cadena field must already hold a string, because .Trim is called on each one.
        ' FiltraPorEmpresa sets cmbAgrupar and cmbPersonal before its call so that the branches
        ' above assign them.
        dtInfo = GetTrabajadoresByAcumuladoABM(FiltroEmpresa.Trim, CadenaNomina.Trim, CInt(cmbEjercicio.Text.Trim),
        cmbAcumulado.Text.Trim, cmbSelAcumulado.Text.Trim, CadenaSucursal.Trim, CadenaAgrupado.Trim,
        CadenaTipoTrabajador.Trim, CadenaConceptos.Trim, CadenaActivo.Trim, cmbOperacion.SelectedIndex)
        ' Sorting by key and forbidding new rows keeps the grids ordered and without an empty
        ' append row.
        dtInfo.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtInfo.DefaultView.AllowNew = False

        Dim dtSel As DataTable
        ' Clone copies only the schema, so the available grid (dtgTrab1) starts empty and every
        ' match starts as selected.
        dtSel = dtInfo.Clone
        dtSel.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtSel.DefaultView.AllowNew = False
        dtgTrab1.DataSource = dtSel
        dtgTrab2.DataSource = dtInfo
        Label11.Text = "Empleados: " & dtInfo.Rows.Count
        ' Accept is enabled only when at least one worker matched.
        btnAceptar.Enabled = IIf(dtInfo.Rows.Count = 0, False, True)
    End Sub

    ''' <summary>
    ''' Moves every row of dtgTrab1 into dtgTrab2. The iteration count is fixed at the starting row
    ''' count, and each pass moves whichever row the binding manager reports as current. ImportRow
    ''' copies the values, and Remove then drops the original.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCargaTodos.Click

        Dim dtSel, dtInfo As DataTable
        Dim row As DataRow
        Dim CurrencyManager As BindingManagerBase
        Dim i As Integer
        Try

            dtSel = dtgTrab1.DataSource
            dtInfo = dtgTrab2.DataSource

            For i = 1 To dtSel.Rows.Count
                If dtSel IsNot Nothing AndAlso dtSel.Rows.Count > 0 Then
                    CurrencyManager = Me.dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    row = CType(CurrencyManager.Current, DataRowView).Row
                    dtInfo.ImportRow(row)
                    dtSel.Rows.Remove(row)
                    ' Clearing the row filter after each move means a prefix typed in txtClave
                    ' stops limiting the rest of the batch after the first row.
                    dtSel.DefaultView.RowFilter = ""
                End If
            Next

            Label11.Text = "Empleados: " & dtInfo.Rows.Count


        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Moves only the current row of dtgTrab1 into dtgTrab2, if dtgTrab1 has any rows.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCargaUno.Click

        Dim dtSel, dtInfo As DataTable
        Dim row As DataRow
        Dim CurrencyManager As BindingManagerBase
        Try

            dtSel = dtgTrab1.DataSource
            dtInfo = dtgTrab2.DataSource
            If dtSel IsNot Nothing AndAlso dtSel.Rows.Count > 0 Then
                CurrencyManager = Me.dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                row = CType(CurrencyManager.Current, DataRowView).Row
                dtInfo.ImportRow(row)
                dtSel.Rows.Remove(row)
                dtSel.DefaultView.RowFilter = ""
            End If
            ' Emptying txtClave raises its TextChanged, which replaces the filter with "like '%'",
            ' so the available list shows all keys again.
            txtClave.Text = ""
            Label11.Text = "Empleados: " & dtInfo.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current row of dtgTrab2 back to dtgTrab1. The binding manager is looked up with
    ''' dtgTrab2's source and DataMember, so Current is dtgTrab2's position.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnQuitaUno.Click
        Try
            Dim dtSel As DataTable = dtgTrab1.DataSource
            Dim dtInfo As DataTable = dtgTrab2.DataSource
            If dtInfo IsNot Nothing AndAlso dtInfo.Rows.Count > 0 Then
                Dim CurrencyManager As BindingManagerBase
                CurrencyManager = Me.dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                Dim row As DataRow = CType(CurrencyManager.Current, DataRowView).Row
                dtSel.ImportRow(row)
                dtInfo.Rows.Remove(row)
            End If
            ' The label always counts dtgTrab2, the side the report will use.
            Label11.Text = "Empleados: " & dtInfo.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnQuitaUno_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves every row of dtgTrab2 back to dtgTrab1, one current row per pass, using the starting
    ''' row count. Unlike btnCargaTodos_Click, it leaves the row filters as they are.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnQuitaTodos.Click
        Try
            Dim dtSel As DataTable = dtgTrab1.DataSource
            Dim dtInfo As DataTable = dtgTrab2.DataSource
            Dim i As Integer
            For i = 1 To dtInfo.Rows.Count
                If dtInfo IsNot Nothing AndAlso dtInfo.Rows.Count > 0 Then
                    Dim CurrencyManager As BindingManagerBase
                    CurrencyManager = Me.dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                    Dim row As DataRow = CType(CurrencyManager.Current, DataRowView).Row
                    dtSel.ImportRow(row)
                    dtInfo.Rows.Remove(row)
                End If
            Next

            Label11.Text = "Empleados: " & dtInfo.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Filters the available grid by key prefix. Example: "12" gives "CLAVE_TRABAJADOR like '12%'".
    ''' Quotes are doubled so that a ' typed by the user cannot end the literal early.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtClave.TextChanged
        Try
            Dim dtSel As DataTable
            Dim Actual As Integer
            dtSel = dtgTrab1.DataSource
            dtSel.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text.Replace("'", "''") & "%'"
            Actual = dtSel.DefaultView.Count
            If Actual > 0 Then
                ' Highlights the first row of the filtered view when there is one.
                dtgTrab1.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reloads every company-scoped catalog, resets the defaults and queries once. The year list
    ''' must be bound first, because FiltraTrabajadores converts cmbEjercicio.Text with CInt. Each
    ''' SelectedIndex = 0 here expects its catalog to return at least one row.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtEJERCICIOS = GetEjerciciosAcumuladosEmpresa(FiltroEmpresa.Trim)
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"
        cmbEjercicio.SelectedIndex = 0

        dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
        dtTIPOTRABAJADOR = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
        dtDEPARTAMENTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtPUESTO = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = GetCatCentroCosto(FiltroEmpresa.Trim, "")

        cmbNomina.DataSource = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        ' Index 2 means both active and inactive workers, so the first query does not filter on
        ' status.
        cmbPersonal.SelectedIndex = 2


        cmbAgrupar.SelectedIndex = 0


        ' Each list was just rebound, so nothing is checked and each call checks every item. The
        ' button captions flip as selecdeselec describes.
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)




        '----------AGRUPADO------------------


        CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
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
        ' This is the one query for a company change; the handlers fired above skipped it only
        ' during initial loading, when lContinua was still False.
        FiltraTrabajadores()

    End Sub

    ''' <summary>
    ''' Ignores the change raised when cmbEmpresa is first bound; lContinua is still False then.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Fills the period list for the chosen kind: index 0 gives 12 months, index 1 gives 6
    ''' two-month periods and index 2 gives a single annual entry.
    ''' </summary>
    Private Sub cmbAcumulado_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAcumulado.SelectedIndexChanged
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

        ' Clearing and then selecting index 0 each raise cmbSelAcumulado's change event, so once
        ' lContinua is True the query can run more than once for one change.
        cmbSelAcumulado.SelectedIndex = 0
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' The check lists requery only when they lose focus, so several check changes cost one query
    ''' instead of one each.
    ''' </summary>
    Private Sub chkSucursales_LostFocus(sender As Object, e As EventArgs) Handles chkSucursales.LostFocus
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub chkAgrupado_LostFocus(sender As Object, e As EventArgs) Handles chkAgrupado.LostFocus
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub chkConceptos_LostFocus(sender As Object, e As EventArgs) Handles chkConceptos.LostFocus
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub
    Private Sub chkTipoTrabajador_LostFocus(sender As Object, e As EventArgs) Handles chkTipoTrabajador.LostFocus
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub
    Private Sub cmbNomina_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbPersonal_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPersonal.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbEjercicio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEjercicio.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbSelAcumulado_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSelAcumulado.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables all inputs together; the check lists themselves are not included.
    ''' </summary>
    Private Sub HabilitaDesa(Valor As Boolean)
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
        btnSeleccion5.Enabled = Valor
        btnCargaTodos.Enabled = Valor
        btnCargaUno.Enabled = Valor
        btnQuitaUno.Enabled = Valor
        btnQuitaTodos.Enabled = Valor
        btnAceptar.Enabled = Valor

    End Sub
    ''' <summary>
    ''' When CLS_PARAMETROS returns False, the operation combo and its label are hidden and forced
    ''' to index 1, so the query and the report always receive 1.
    ''' </summary>
    Private Sub ValidaEsNorberia()

        OPERACION = CLS_PARAMETROS.GetEsNorberia()


        Label39.Visible = OPERACION
        cmbOperacion.Visible = OPERACION
        cmbOperacion.SelectedIndex = IIf(OPERACION, 0, 1)


    End Sub
#End Region

    ''' <summary>
    ''' Like the other selectors, this requeries only after loading, so the index set in
    ''' ValidaEsNorberia causes no query.
    ''' </summary>
    Private Sub cmbOperacion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOperacion.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub
End Class
End Namespace
