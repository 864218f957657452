' Windows form where the user picks a company, the current, projected and accumulated fiscal
' years, and a set of branches, worker types and grouping values. From these it lists the matching
' workers in one grid and lets the user move workers into a second grid. Each filter change
' rebuilds `IN (...)` filter fragments and reloads the available workers through CLS_CATALOGOS,
' and the selected grid restarts empty each time. On accept, the selected worker keys are written
' one by one through a stored procedure for the current login. The filters are then rebuilt with a
' "t." prefix and passed, with the chosen years, to an NR920013 form shown modally. The flag
' lContinua keeps the company and year combo events idle until the first company load has
' finished.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ESPIRIT.PROCESOS.PlanillaDeNomina.CNP401002
Imports System
Imports System.Data

Namespace ESPIRIT.REPNOM
Public Class NR920012
    Inherits System.Windows.Forms.Form
    Private da As DataHelper
    Private dt, dtCOMPANIAS, dtCOMPANIAS2, dtSUCURSALES, dtTIPOTRABAJADOR, dtDEPARTAMENTOS, dtCENTROCOSTO As DataTable
    Private dtPUESTO, dtEJERCICIO_ACTUAL, dtEJERCICIO_PROYECTA, dtEJERCICIOS As DataTable
    Private row As DataRow

    ''' <summary>
    ''' Public copy of the grouping combo's trimmed text, refreshed whenever chkAgrupado is rebound
    ''' for a grouping option.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = ""
    ''' <summary>
    ''' CadenaFiltro receives the last filter built by FiltraTrabajadores (branch AND worker type
    ''' AND grouping), and CadenaFiltroOriginal keeps an identical copy of it.
    ''' </summary>
    Private CadenaFiltroOriginal, CadenaFiltro, CadenaFiltro2 As String
    ''' <summary>
    ''' CadenaSucursal, CadenaTipoTrabajador and CadenaAgrupado carry the "t."-prefixed fragments
    ''' built by PreparaFiltro right before they are handed to NR920013.
    ''' </summary>
    Private CadenaSucursal, CadenaTipoTrabajador, CadenaAgrupado, CadenaActivo, CadenaNomina As String
    ''' <summary>
    ''' Stays False until SetCatalogosGenerales_ has bound the first company, so
    ''' SelectedIndexChanged events raised while combos are being bound do not start reloads against
    ''' half-built state.
    ''' </summary>
    Private lContinua As Boolean = False
    Private NominaCan As String

    Private _tipreporte As String

    ''' <summary>
    ''' Key of the selected company taken from cmbEmpresa.SelectedValue; it stays Nothing when no
    ''' company could be loaded, and SetCatalogosGenerales_ checks for that before filtering
    ''' workers.
    ''' </summary>
    Private FiltroEmpresa As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Column styles must exist on both grids before catalogs are loaded, because loading the
    ''' catalogs ends with worker rows being bound to those grids.
    ''' </summary>
    Private Sub NR920012_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle1_()
        SetTableStyle2_()
        SetCatalogosGenerales_()

    End Sub

    ''' <summary>
    ''' Loads the companies allowed for the current login; with at least one company, the form is
    ''' enabled and filled for the first one, otherwise its main controls stay disabled.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        dtCOMPANIAS2 = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS2 Is Nothing Then
            If dtCOMPANIAS2.Rows.Count > 0 Then
                ' Setting DataSource and SelectedIndex raises cmbEmpresa_SelectedIndexChanged,
                ' which does nothing yet because lContinua is still False; FiltraPorEmpresa is
                ' called explicitly instead.
                Me.cmbEmpresa.DataSource = dtCOMPANIAS2
                Me.cmbEmpresa.DisplayMember = "nombre_compania"
                Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                Me.cmbEmpresa.SelectedIndex = 0
                HabilitaDesa(True)
                FiltraPorEmpresa()
                ' Only from here on do company and current-year changes reload dependent data.
                lContinua = True
            Else
                HabilitaDesa(False)
            End If
        Else
            HabilitaDesa(False)
        End If
        ' FiltroEmpresa is only set by FiltraPorEmpresa, so workers are listed only when a company
        ' was actually loaded.
        If Not FiltroEmpresa Is Nothing Then FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control as Tab would.
    ''' </summary>
    Private Sub NR920012_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the per-user worker list on the server from the selected grid, then opens NR920013
    ''' with the current filters. Any failure is shown in a message box, and the Finally block
    ''' always re-enables the form and buttons.
    ''' </summary>
    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Dim Frm As NR920013
        Dim conn As SqlClient.SqlConnection
        Try
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            ' A fresh connection per click; the Finally block disposes it even when a procedure
            ' call throws.
            conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            Dim cmd As New SqlCommand
            cmd.Connection = conn
            ' CommandTimeout is in seconds, so long-running procedure calls are tolerated.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            'LIMPIA LA TABLA DE TRABAJADORES
            cmd.CommandText = "sp_PROY_CreaTrabajadores_"
            ' Operation "C" with an empty worker key clears this login's previously stored workers
            ' before the new set is inserted.
            cmd.Parameters.Add("@operacion", "C")
            cmd.Parameters.Add("@clave_trabajador", "")
            cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            Dim retValue As Integer = cmd.ExecuteNonQuery()
            Dim li_valor_regreso_ As Integer
            ' Parameters must be cleared after each call because the same parameter names are
            ' added again for every row below.
            cmd.Parameters.Clear()

            ' Each row in dtgTrab2's table is sent with operation "I"; with no selected rows, only
            ' the clear runs.
            For Each row As DataRow In CType(dtgTrab2.DataSource, DataTable).Rows
                Dim ls_clave_trabajador_ As String
                ls_clave_trabajador_ = row("CLAVE_TRABAJADOR")
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_PROY_CreaTrabajadores_"
                cmd.Parameters.Add("@operacion", "I")
                cmd.Parameters.Add("@clave_trabajador", ls_clave_trabajador_)
                cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)


                li_valor_regreso_ = cmd.ExecuteNonQuery()


                cmd.Parameters.Clear()
            Next

            ' Refreshes the "t."-prefixed fragments from the checklists' current state so NR920013
            ' receives filters matching what is on screen.
            PreparaFiltro()

            ' The form is disabled while the modal report form is open and re-enabled in Finally.
            Me.Enabled = False
            Frm = New NR920013

            Frm.FiltroEmpresa = Me.FiltroEmpresa.Trim
            Frm.FiltroSucursal = Me.CadenaSucursal.Trim
            Frm.FiltroTipoTrabajador = Me.CadenaTipoTrabajador.Trim
            Frm.FiltroAgrupado = Me.CadenaAgrupado.Trim
            ' CInt throws if a year combo is empty or not numeric; the Catch shows the message and
            ' the report form is not opened.
            Frm.EjercicioActual = CInt(Me.cmbEjercicioActual.Text.Trim)
            Frm.EjercicioProyecta = CInt(Me.cmbEjercicioProyecta.Text.Trim)
            Frm.EjercicioAcumulado = CInt(Me.cmbEjercicioAcum.Text.Trim)
            ' The accumulated option is passed as its index, not its text.
            Frm.Acumulado = Me.cmbAcumulado.SelectedIndex

            Frm.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click  : " & ex.Message)
        Finally
            If Not conn Is Nothing Then
                conn.Dispose()
            End If
            Me.Enabled = True
            If Not Frm Is Nothing Then
                Frm.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Binds a checklist to a table with the given display and value columns; it returns no value,
    ''' and callers ignore the result.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    ''' <summary>
    ''' Shared handler for the three select-all buttons: toggles the matching checklist, then
    ''' reloads the available workers with the new checks.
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
    ''' Toggles all items of a checklist and flips the button caption. The decision uses the
    ''' caption's first letter: a caption starting with "S" (or an empty checked set) checks
    ''' everything and turns "S" into "Des", e.g. "Sel..." becomes "Desel..."; any other caption
    ''' unchecks everything and turns "Des" back into "S". The opcion argument does not affect the
    ''' result.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim letra As String
        letra = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or letra = "S" Then
            CheckListItems_(chkList)
            ' String.Replace is case-sensitive, so only capital "S" characters in the caption are
            ' swapped.
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Checks every item by index; an empty list leaves the loop without iterations.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim counter As Integer

        For counter = 0 To chkList.Items.Count - 1

            chkList.SetItemCheckState(counter, CheckState.Checked)
            chkList.SetItemChecked(counter, True)

        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim counter As Integer

        For counter = 0 To chkList.Items.Count - 1

            chkList.SetItemCheckState(counter, CheckState.Unchecked)
            chkList.SetItemChecked(counter, False)

        Next
    End Sub

    ''' <summary>
    ''' Rebinds chkAgrupado to the catalog that matches the grouping option, with all items checked
    ''' and the toggle button showing its deselect caption; options without a catalog clear and
    ''' disable the list.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(Me.chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(Me.chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(Me.chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            Me.chkAgrupado.Enabled = False
            Me.btnSeleccion4.Enabled = False
        End If
        ' Stored before refiltering so the public field matches the list just bound.
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Builds the "t."-prefixed filter fragments handed to NR920013, using the same rules as
    ''' FiltraTrabajadores. For example, checked branch values A and O'B give "(t.cve111 in
    ''' ('A','O''B'))", with single quotes doubled.
    ''' </summary>
    Private Sub PreparaFiltro()
        Dim i, x As Integer
        Dim lvalor As String
        Dim lvalor2, lvalor1 As String
        Dim fila As DataRow
        Dim dta, dTi As DataTable
        Dim Cadena As String

        lvalor1 = "t.cve111"
        Dim chkSC As CheckedListBox.CheckedItemCollection
        chkSC = Me.chkSucursales.CheckedItems
        If chkSC.Count > 0 Then
            CadenaSucursal = "(" & lvalor1 & " in ("
            For i = 0 To chkSC.Count - 1
                ' The value of a checked item is read by making it the selected item and then
                ' reading SelectedValue, so this loop also moves the list's selection.
                Me.chkSucursales.SelectedItem = chkSC.Item(i)
                lvalor2 = Me.chkSucursales.SelectedValue.ToString.Trim.Replace("'", "''")
                CadenaSucursal = CadenaSucursal & "'" & lvalor2 & "'"
                If i < chkSC.Count - 1 Then
                    CadenaSucursal = CadenaSucursal & ","
                End If
            Next i
            CadenaSucursal = CadenaSucursal & "))"
        Else
            ' With nothing checked, the fragment becomes "in ('')", which only matches an empty
            ' column value.
            CadenaSucursal = "(" & lvalor1 & " in ('')" & ")"
        End If
        lvalor1 = "t.cve329"
        Dim chkTT As CheckedListBox.CheckedItemCollection
        chkTT = Me.chkTipoTrabajador.CheckedItems
        If chkTT.Count > 0 Then
            CadenaTipoTrabajador = "(" & lvalor1 & " in ("
            For i = 0 To chkTT.Count - 1
                Me.chkTipoTrabajador.SelectedItem = chkTT.Item(i)
                lvalor2 = Me.chkTipoTrabajador.SelectedValue.ToString.Trim.Replace("'", "''")
                CadenaTipoTrabajador = CadenaTipoTrabajador & "'" & lvalor2 & "'"
                If i < chkTT.Count - 1 Then
                    CadenaTipoTrabajador = CadenaTipoTrabajador & ","
                End If
            Next i
            CadenaTipoTrabajador = CadenaTipoTrabajador & "))"
        Else
            CadenaTipoTrabajador = "(" & lvalor1 & " in ('')" & ")"
        End If

        ' Picks the column for the grouping fragment by combo index 0 to 4; for any other index,
        ' lvalor1 keeps the "t.cve329" set above.
        If Me.cmbAgrupar.SelectedIndex = 0 Then
            lvalor1 = "t.cve109"
        ElseIf Me.cmbAgrupar.SelectedIndex = 1 Then
            lvalor1 = "t.cve342"
        ElseIf Me.cmbAgrupar.SelectedIndex = 2 Then
            lvalor1 = "t.cve110"
        ElseIf Me.cmbAgrupar.SelectedIndex = 3 Then
            lvalor1 = "t.cve111"
        ElseIf Me.cmbAgrupar.SelectedIndex = 4 Then
            lvalor1 = "t.cve340"
        End If

        ' Indexes 0 to 2 filter on the checked grouping values, and indexes 3 and 4 only require a
        ' non-empty column; any other index leaves CadenaAgrupado as it was from an earlier call.
        If Me.cmbAgrupar.SelectedIndex = 0 Or Me.cmbAgrupar.SelectedIndex = 1 Or _
                Me.cmbAgrupar.SelectedIndex = 2 Then
            Dim chkAG As CheckedListBox.CheckedItemCollection
            chkAG = Me.chkAgrupado.CheckedItems
            If chkAG.Count > 0 Then
                CadenaAgrupado = "(" & lvalor1 & " in ("
                For i = 0 To chkAG.Count - 1
                    Me.chkAgrupado.SelectedItem = chkAG.Item(i)
                    lvalor2 = Me.chkAgrupado.SelectedValue.ToString.Trim.Replace("'", "''")
                    CadenaAgrupado = CadenaAgrupado & "'" & lvalor2 & "'"
                    If i < chkAG.Count - 1 Then
                        CadenaAgrupado = CadenaAgrupado & ","
                    End If
                Next i
                CadenaAgrupado = CadenaAgrupado & "))"
            Else
                CadenaAgrupado = "(" & lvalor1 & " in ('')" & ")"
            End If
        ElseIf Me.cmbAgrupar.SelectedIndex = 3 Then
            CadenaAgrupado = "(" & lvalor1 & " <> '')"
        ElseIf Me.cmbAgrupar.SelectedIndex = 4 Then
            CadenaAgrupado = "(" & lvalor1 & " <> '')"
        End If

    End Sub
    ''' <summary>
    ''' Reloads everything that depends on the selected company: the accumulated, current and
    ''' projected year lists, the branch, worker type, department, position and cost-center
    ''' catalogs, and the default check state of the three checklists.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = cmbEmpresa.SelectedValue
        Me.cmbAcumulado.SelectedIndex = 0
        ' SelectedIndex = 0 on the bound combo assumes the company has at least one accumulated
        ' year.
        dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosAcumuladosEmpresa(FiltroEmpresa.Trim)
        cmbEjercicioAcum.DataSource = dtEJERCICIOS
        cmbEjercicioAcum.DisplayMember = "ejercicio"
        cmbEjercicioAcum.ValueMember = "ejercicio"
        cmbEjercicioAcum.SelectedIndex = 0

        ' Current years come from the "T" parameter query with year 0; projected years are loaded
        ' afterwards by FiltraEjercicioProyecta from the chosen current year.
        dtEJERCICIO_ACTUAL = CLS_PARAMETROS.GetEjercicioParamsProy("T", 0)
        cmbEjercicioActual.DataSource = dtEJERCICIO_ACTUAL
        cmbEjercicioActual.DisplayMember = "ejercicio"
        cmbEjercicioActual.ValueMember = "ejercicio"
        ' FindStringExact returns -1 when the current calendar year is not listed, leaving no
        ' current year selected.
        cmbEjercicioActual.SelectedIndex = cmbEjercicioActual.FindStringExact(Now.Year)

        ' Called explicitly because cmbEjercicioActual_SelectedIndexChanged only reloads once
        ' lContinua is True.
        FiltraEjercicioProyecta()

        dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(ESPIRIT.MOD_GLOBAL.gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(Me.chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(ESPIRIT.MOD_GLOBAL.gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(Me.chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(ESPIRIT.MOD_GLOBAL.gUSUARIO.Login, FiltroEmpresa)
        dtPUESTO = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosPfl(ESPIRIT.MOD_GLOBAL.gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")
        ' Setting index 0 raises cmbAgrupar_SelectedIndexChanged, but only when the index actually
        ' changes; the explicit rebinding below covers the case where it was already 0.
        Me.cmbAgrupar.SelectedIndex = 0

        ' Branches and worker types end up fully checked when they were empty or their buttons
        ' showed the select caption; this happens right after rebinding to the new company's
        ' catalogs.
        selecdeselec(Me.chkSucursales, btnSeleccion2, 0)
        selecdeselec(Me.chkTipoTrabajador, btnSeleccion3, 0)
        selecdeselec(Me.chkAgrupado, btnSeleccion4, 0)
        ' Forces all grouping items checked and resets the button caption to the select form
        ' before the grouping list is rebound below.
        CheckListItems_(Me.chkAgrupado)
        Me.btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")

        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(Me.chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(Me.chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(Me.chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = False
            Me.btnSeleccion4.Enabled = False
        End If
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
    End Sub

    ''' <summary>
    ''' After the first load, a company change reloads all dependent catalogs and then the worker
    ''' lists.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Key filter for numeric text: returns the key code for backspace (8), digits and ".", and 0
    ''' for anything else, so a KeyPress handler can discard the key.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short

        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Exit Function
        End If
        If InStr("1234567890.", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If

    End Function

    ''' <summary>
    ''' Enables or disables the company, current year and grouping combos, the three select buttons
    ''' and the accept button together.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        Me.cmbEmpresa.Enabled = Valor
        Me.cmbEjercicioActual.Enabled = Valor
        Me.cmbAgrupar.Enabled = Valor
        Me.btnSeleccion2.Enabled = Valor
        Me.btnSeleccion3.Enabled = Valor
        Me.btnSeleccion4.Enabled = Valor
        Me.btnAceptar.Enabled = Valor
    End Sub
    ''' <summary>
    ''' Loads the projected years ("P") for the selected current year and selects the first one; an
    ''' unselected current year yields Nothing, which converts to 0 here.
    ''' </summary>
    Private Sub FiltraEjercicioProyecta()
        Dim Ejercicio As Integer
        Ejercicio = Me.cmbEjercicioActual.SelectedValue

        dtEJERCICIO_PROYECTA = CLS_PARAMETROS.GetEjercicioParamsProy("P", Ejercicio)
        cmbEjercicioProyecta.DataSource = dtEJERCICIO_PROYECTA
        cmbEjercicioProyecta.DisplayMember = "ejercicio"
        cmbEjercicioProyecta.ValueMember = "ejercicio"
        cmbEjercicioProyecta.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Ignored until the first company load completes, since binding the combo raises this event
    ''' early.
    ''' </summary>
    Private Sub cmbEjercicioActual_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEjercicioActual.SelectedIndexChanged
        If lContinua Then
            FiltraEjercicioProyecta()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the unprefixed branch, worker type and grouping filters, reloads available workers
    ''' into dtgTrab1, and resets dtgTrab2 to an empty table with the same columns.
    ''' </summary>
    Private Sub FiltraTrabajadores()
        Dim IndRep As Integer
        Dim cs As Integer
        Dim lvalor As String
        Dim lvalor2, lvalor1, lvalor5 As String
        Dim Cadena As String
        Dim lCadenaSucursal, lCadenaTipoTrabajador, lCadenaAgrupado As String
        Dim dtTrabajadores, dtTrabajadoresClone As DataTable

        'FILTRO SUCURSAL
        lvalor1 = "cve111"
        Dim chkSC As CheckedListBox.CheckedItemCollection
        chkSC = Me.chkSucursales.CheckedItems
        ' Same rule as PreparaFiltro: checked values form an IN list with quotes doubled, and no
        ' checks give "in ('')", which only matches empty values.
        If chkSC.Count > 0 Then
            Cadena = "(" & lvalor1 & " in ("
            For cs = 0 To chkSC.Count - 1
                Me.chkSucursales.SelectedItem = chkSC.Item(cs)
                lvalor2 = Me.chkSucursales.SelectedValue.ToString.Trim.Replace("'", "''")
                Cadena = Cadena & "'" & lvalor2 & "'"
                If cs < chkSC.Count - 1 Then
                    Cadena = Cadena & ","
                End If
            Next cs
            Cadena = Cadena & "))"
        Else
            Cadena = "(" & lvalor1 & " in ('')" & ")"
        End If
        lCadenaSucursal = Cadena

        lvalor1 = "cve329"
        Dim chkTT As CheckedListBox.CheckedItemCollection
        chkTT = Me.chkTipoTrabajador.CheckedItems
        If chkTT.Count > 0 Then
            Cadena = "(" & lvalor1 & " in ("
            For cs = 0 To chkTT.Count - 1
                Me.chkTipoTrabajador.SelectedItem = chkTT.Item(cs)
                lvalor2 = Me.chkTipoTrabajador.SelectedValue.ToString.Trim.Replace("'", "''")
                Cadena = Cadena & "'" & lvalor2 & "'"
                If cs < chkTT.Count - 1 Then
                    Cadena = Cadena & ","
                End If
            Next cs
            Cadena = Cadena & "))"
        Else
            Cadena = "(" & lvalor1 & " in ('')" & ")"
        End If
        lCadenaTipoTrabajador = Cadena

        ' Indexes 0 to 4 choose the grouping column; for indexes 5 and 6, lvalor1 still holds
        ' "cve329" from the worker-type step.
        If Me.cmbAgrupar.SelectedIndex = 0 Then
            lvalor1 = "cve109"
        ElseIf Me.cmbAgrupar.SelectedIndex = 1 Then
            lvalor1 = "cve342"
        ElseIf Me.cmbAgrupar.SelectedIndex = 2 Then
            lvalor1 = "cve110"
        ElseIf Me.cmbAgrupar.SelectedIndex = 3 Then
            lvalor1 = "cve111"
        ElseIf Me.cmbAgrupar.SelectedIndex = 4 Then
            lvalor1 = "cve340"
        End If

        ' Checked grouping values are used for indexes 0, 1, 2 and 6, and a non-empty test for
        ' indexes 3, 4 and 5; for any other index (such as -1), lCadenaAgrupado stays Nothing and
        ' ".Trim" below throws.
        If Me.cmbAgrupar.SelectedIndex = 0 Or Me.cmbAgrupar.SelectedIndex = 1 Or _
            Me.cmbAgrupar.SelectedIndex = 2 Or Me.cmbAgrupar.SelectedIndex = 6 Then
            Dim chkAG As CheckedListBox.CheckedItemCollection
            chkAG = Me.chkAgrupado.CheckedItems
            If chkAG.Count > 0 Then
                lCadenaAgrupado = "(" & lvalor1 & " in ("
                For cs = 0 To chkAG.Count - 1
                    Me.chkAgrupado.SelectedItem = chkAG.Item(cs)
                    lvalor2 = Me.chkAgrupado.SelectedValue.ToString.Trim.Replace("'", "''")
                    lCadenaAgrupado = lCadenaAgrupado & "'" & lvalor2 & "'"
                    If cs < chkAG.Count - 1 Then
                        lCadenaAgrupado = lCadenaAgrupado & ","
                    End If
                Next cs
                lCadenaAgrupado = lCadenaAgrupado & "))"
            Else
                lCadenaAgrupado = "(" & lvalor1 & " in ('')" & ")"
            End If
        ElseIf Me.cmbAgrupar.SelectedIndex = 3 Or Me.cmbAgrupar.SelectedIndex = 4 Then
            lCadenaAgrupado = "(" & lvalor1 & " <> '')"
        ElseIf Me.cmbAgrupar.SelectedIndex = 5 Then
            lCadenaAgrupado = "(" & lvalor1 & " <> '')"
        End If

        ' E.g. "(cve111 in ('A')) AND (cve329 in ('X')) AND (cve109 in ('D1','D2'))".
        CadenaFiltro = lCadenaSucursal & " AND " & lCadenaTipoTrabajador & " AND " & lCadenaAgrupado
        CadenaFiltroOriginal = CadenaFiltro

        ' Both grids and the counter are cleared first, so they stay empty if no workers are
        ' returned.
        dtgTrab1.DataSource = Nothing
        dtgTrab2.DataSource = Nothing
        Me.Label11.Text = "Empleados: 0"

        dtTrabajadores = CLS_CATALOGOS.GetTrabajadoresProyeccion(FiltroEmpresa.Trim, lCadenaSucursal.Trim, _
                                                                 lCadenaTipoTrabajador.Trim, lCadenaAgrupado.Trim)

        ' Sorting by key keeps both grids ordered the same way as rows move between them.
        dtTrabajadores.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtTrabajadores.DefaultView.AllowNew = False

        If dtTrabajadores IsNot Nothing Then
            If dtTrabajadores.Rows.Count > 0 Then
                ' DataTable.Clone copies only the columns, so the selected grid starts with zero
                ' rows and the counter reads "Empleados: 0" until workers are moved in.
                dtTrabajadoresClone = dtTrabajadores.Clone
                dtTrabajadoresClone.DefaultView.Sort = "CLAVE_TRABAJADOR"
                dtTrabajadoresClone.DefaultView.AllowNew = False
                dtgTrab1.DataSource = dtTrabajadores
                dtgTrab2.DataSource = dtTrabajadoresClone

                Me.Label11.Text = "Empleados: " & Format(dtTrabajadoresClone.Rows.Count, "#,##0")
                ' Accept is enabled when workers were found, even though none have been selected
                ' yet.
                Me.btnAceptar.Enabled = True
            Else
                Me.btnAceptar.Enabled = False
            End If
        Else
            Me.btnAceptar.Enabled = False
        End If
    End Sub
#Region " Carga Trabajadores "
    ''' <summary>
    ''' Adds a read-only worker-key column to the first table style that dtgTrab1 already carries;
    ''' if that style is missing, Item(0) throws and the message is shown.
    ''' </summary>
    Private Sub SetTableStyle1_()

        Try
            Dim tsl As DataGridTableStyle
            Dim csl As DataGridTextBoxColumn

            With dtgTrab1.TableStyles.Item(0)

                csl = New DataGridTextBoxColumn
                csl.MappingName = "CLAVE_TRABAJADOR"
                csl.HeaderText = "Trabajador"
                csl.Alignment = HorizontalAlignment.Left
                csl.Width = 88
                csl.NullText = ""
                .GridColumnStyles.Add(csl)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same column setup for dtgTrab2, so both grids show the key column identically.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Try
            Dim tsl As DataGridTableStyle
            Dim csl As DataGridTextBoxColumn

            With dtgTrab2.TableStyles.Item(0)

                csl = New DataGridTextBoxColumn
                csl.MappingName = "CLAVE_TRABAJADOR"
                csl.HeaderText = "Trabajador"
                csl.Alignment = HorizontalAlignment.Left
                csl.Width = 88
                csl.NullText = ""
                .GridColumnStyles.Add(csl)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Moves every row from the available table to the selected table. The loop count is fixed at
    ''' the starting row count, and each pass moves whatever row is current in dtgTrab1; removing it
    ''' makes the next row current.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click

        Try
            Dim dt, dt2 As DataTable
            Dim row As DataRow
            Dim bmClientes As BindingManagerBase
            Dim esta, final, i As Integer
            dt = CType(dtgTrab1.DataSource, DataTable)
            dt2 = CType(dtgTrab2.DataSource, DataTable)

            For i = 1 To dt.Rows.Count
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    bmClientes = Me.dtgTrab1.BindingContext(Me.dtgTrab1.DataSource, Me.dtgTrab1.DataMember)
                    row = CType(bmClientes.Current, DataRowView).Row

                    ' ImportRow copies the row into dt2 before it is removed from dt, so the copy
                    ' stays valid after the removal.
                    dt2.ImportRow(row)
                    dt.Rows.Remove(row)
                    ' Clearing the prefix filter after the first move makes the remaining passes
                    ' reach every row, not only those matching txtClave.
                    dt.DefaultView.RowFilter = ""
                End If
            Next
            Me.Label11.Text = "Empleados: " & Format(dt2.Rows.Count, "#,##0")
            ' Button states follow the row counts: moving in is possible while dt has rows, and
            ' removing or accepting while dt2 has rows.
            Me.btnAceptar.Enabled = IIf(dt2.Rows.Count > 0, True, False)
            Me.btnCargaUno.Enabled = IIf(dt.Rows.Count > 0, True, False)
            Me.btnCargaTodos.Enabled = IIf(dt.Rows.Count > 0, True, False)
            Me.btnQuitaUno.Enabled = IIf(dt2.Rows.Count > 0, True, False)
            Me.btnQuitaTodos.Enabled = IIf(dt2.Rows.Count > 0, True, False)
        Catch ex As Exception
            MessageBox.Show("btnCargaTodos : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Moves only the row current in dtgTrab1 (the first match after typing in txtClave) into the
    ''' selected table.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click

        Try
            Dim dt, dt2 As DataTable
            Dim row As DataRow
            Dim bmClientes As BindingManagerBase
            Dim esta, final, i As Integer

            dt = CType(dtgTrab1.DataSource, DataTable)
            dt2 = CType(dtgTrab2.DataSource, DataTable)

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                bmClientes = Me.dtgTrab1.BindingContext(Me.dtgTrab1.DataSource, Me.dtgTrab1.DataMember)
                row = CType(bmClientes.Current, DataRowView).Row
                dt2.ImportRow(row)
                dt.Rows.Remove(row)
                dt.DefaultView.RowFilter = ""
            End If
            ' Clearing the key box raises txtClave_TextChanged, which reapplies an empty prefix so
            ' the full available list is shown again.
            Me.txtClave.Text = ""
            Me.Label11.Text = "Empleados: " & Format(dt2.Rows.Count, "#,##0")
            Me.btnAceptar.Enabled = IIf(dt2.Rows.Count > 0, True, False)
            Me.btnCargaUno.Enabled = IIf(dt.Rows.Count > 0, True, False)
            Me.btnCargaTodos.Enabled = IIf(dt.Rows.Count > 0, True, False)
            Me.btnQuitaUno.Enabled = IIf(dt2.Rows.Count > 0, True, False)
            Me.btnQuitaTodos.Enabled = IIf(dt2.Rows.Count > 0, True, False)
        Catch ex As Exception
            MessageBox.Show("btnCargaUno : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current row of the selected grid back to the available table; the available
    ''' table's filter is left unchanged.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click

        Try
            Dim dt, dt2 As DataTable
            Dim row As DataRow
            Dim bmClientes As BindingManagerBase
            Dim esta, final, i As Integer
            dt = CType(dtgTrab1.DataSource, DataTable)
            dt2 = CType(dtgTrab2.DataSource, DataTable)

            If Not dt2 Is Nothing AndAlso dt2.Rows.Count > 0 Then
                ' The binding manager is looked up with dtgTrab2's source, so Current is the row
                ' selected in the selected grid.
                bmClientes = Me.dtgTrab1.BindingContext(Me.dtgTrab2.DataSource, Me.dtgTrab2.DataMember)
                row = CType(bmClientes.Current, DataRowView).Row
                dt.ImportRow(row)
                dt2.Rows.Remove(row)
            End If
            Me.Label11.Text = "Empleados: " & Format(dt2.Rows.Count, "#,##0")
            Me.btnAceptar.Enabled = IIf(dt2.Rows.Count > 0, True, False)
            Me.btnQuitaUno.Enabled = IIf(dt2.Rows.Count > 0, True, False)
            Me.btnQuitaTodos.Enabled = IIf(dt2.Rows.Count > 0, True, False)
            Me.btnCargaUno.Enabled = IIf(dt.Rows.Count > 0, True, False)
            Me.btnCargaTodos.Enabled = IIf(dt.Rows.Count > 0, True, False)
        Catch ex As Exception
            MessageBox.Show("btnQuitaUno : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves all selected rows back, one current row per pass, using the count of dt2 taken when
    ''' the loop starts.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click

        Try
            Dim dt, dt2 As DataTable
            Dim row As DataRow
            Dim bmClientes As BindingManagerBase
            Dim esta, final, i As Integer
            dt = CType(dtgTrab1.DataSource, DataTable)
            dt2 = CType(dtgTrab2.DataSource, DataTable)

            For i = 1 To dt2.Rows.Count
                If Not dt2 Is Nothing AndAlso dt2.Rows.Count > 0 Then
                    bmClientes = Me.dtgTrab1.BindingContext(Me.dtgTrab2.DataSource, Me.dtgTrab2.DataMember)
                    row = CType(bmClientes.Current, DataRowView).Row
                    dt.ImportRow(row)
                    dt2.Rows.Remove(row)
                End If
            Next
            Me.Label11.Text = "Empleados: " & Format(dt2.Rows.Count, "#,##0")
            Me.btnAceptar.Enabled = IIf(dt2.Rows.Count > 0, True, False)
            Me.btnQuitaUno.Enabled = IIf(dt2.Rows.Count > 0, True, False)
            Me.btnQuitaTodos.Enabled = IIf(dt2.Rows.Count > 0, True, False)
            Me.btnCargaUno.Enabled = IIf(dt.Rows.Count > 0, True, False)
            Me.btnCargaTodos.Enabled = IIf(dt.Rows.Count > 0, True, False)
        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Filters the available grid by key prefix as the user types and selects the first match, so
    ''' btnCargaUno moves that worker.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged

        Dim dt As DataTable
        Dim repetidos As Integer
        Try

            dt = CType(dtgTrab1.DataSource, DataTable)
            ' E.g. typing 12 gives "CLAVE_TRABAJADOR like '12%'"; quotes in the text are doubled
            ' so they cannot break the filter expression.
            dt.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & Me.txtClave.Text.Replace("'", "''") & "%'"
            repetidos = dt.DefaultView.Count
            If repetidos > 0 Then
                dtgTrab1.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Check changes in any of the three lists are applied when the list loses focus, not on every
    ''' click.
    ''' </summary>
    Private Sub chkSucursales_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTipoTrabajador.LostFocus, chkSucursales.LostFocus, chkAgrupado.LostFocus
        FiltraTrabajadores()
    End Sub

End Class


End Namespace
