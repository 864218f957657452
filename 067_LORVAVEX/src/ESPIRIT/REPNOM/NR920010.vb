' Windows form that collects the report parameters and opens NR920011 modally with them: company,
' payroll type, year, branches, worker types, a grouping, active status, cost days, staffing and
' two increase percentages. On load, the companies allowed for the logged-in user are bound. If
' there are any, FiltraPorEmpresa loads every catalog that depends on the company and sets the
' defaults. It runs again whenever the company changes, but only once lContinua is set. The
' per-company DataTables are kept in fields so that the grouping handler can rebind chkAgrupado
' without querying again. On accept, PreparaFiltro turns the selections into parenthesised SQL
' condition fragments, and these are passed with the numeric inputs to the dialog.
Imports Microsoft.VisualBasic
Imports System
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Convert
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CLS_CATALOGOS
Imports LORVAVEX.ESPIRIT.REPNOM.MOD_GLOBAL

Namespace ESPIRIT.REPNOM
Public Class NR920010
    Inherits System.Windows.Forms.Form

    Dim da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Dim dt As DataTable
    Dim row As DataRow

    ''' <summary>
    ''' Catalogs cached per company by FiltraPorEmpresa; departments, cost centres and positions are
    ''' only bound to chkAgrupado when the matching grouping is chosen.
    ''' </summary>
    Dim dtCOMPANIAS As DataTable
    Dim dtCOMPANIAS2 As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Dim dtEJERCICIOS As DataTable
    ''' <summary>
    ''' Holds the trimmed text of the grouping choice, refreshed after every grouping change and
    ''' every company reload.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = ""
    Dim CadenaFiltroOriginal As String

    Dim CadenaFiltro As String
    Dim CadenaFiltro2 As String
    ''' <summary>
    ''' Condition fragments written by PreparaFiltro, each wrapped in parentheses, handed trimmed to
    ''' NR920011 on accept.
    ''' </summary>
    Dim CadenaSucursal, CadenaTipoTrabajador, _
        CadenaAgrupado, CadenaActivo, CadenaNomina As String

    ''' <summary>
    ''' Binding cmbEmpresa in SetCatalogosGenerales_ raises SelectedIndexChanged while this is still
    ''' False, so the handler skips it and FiltraPorEmpresa runs exactly once, explicitly,
    ''' afterwards.
    ''' </summary>
    Dim lContinua As Boolean = False
    Dim NominaCan As String
    Dim _tipreporte As String
    ''' <summary>
    ''' Key of the selected company, set by FiltraPorEmpresa and used for every catalog query and
    ''' passed to the report.
    ''' </summary>
    Dim FiltroEmpresa As String

    Private Sub NR920010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()

    End Sub

    Private Sub SetCatalogosGenerales_()

        dtCOMPANIAS2 = GetCatalogoCompaniasPfl(MOD_GLOBAL.gUSUARIO.Login.Trim)

        ' With no permitted company every input and the accept button are disabled and lContinua
        ' stays False, so company changes are ignored.
        If Not dtCOMPANIAS2 Is Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then


            Me.cmbEmpresa.DataSource = dtCOMPANIAS2
            Me.cmbEmpresa.DisplayMember = "nombre_compania"
            Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            Me.cmbEmpresa.SelectedIndex = 0
            ' Enabling runs before FiltraPorEmpresa so that the grouping logic there has the final
            ' say on btnSeleccion4 and chkAgrupado.
            HabilitaDesa(True)
            FiltraPorEmpresa()
            lContinua = True
        Else
            HabilitaDesa(False)
        End If

    End Sub

    Private Sub NR920010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Enter behaves like Tab and moves focus to the next control.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)

    End Sub

    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim Consulta As NR920011

        Try

            ' The buttons and the form stay disabled while the dialog is open; the Finally block
            ' restores them whether or not an error occurred.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False

            Cursor.Current = Cursors.WaitCursor

            ' PreparaFiltro must run first because it writes the Cadena fields read just below.
            PreparaFiltro()

            Me.Enabled = False
            Consulta = New NR920011()

            Consulta.FiltroEmpresa = FiltroEmpresa.Trim
            Consulta.FiltroNomina = CadenaNomina.Trim
            Consulta.FiltroActivo = CadenaActivo.Trim
            Consulta.FiltroSucursal = CadenaSucursal.Trim
            Consulta.FiltroTipoTrabajador = CadenaTipoTrabajador.Trim
            Consulta.FiltroAgrupado = CadenaAgrupado.Trim


            Consulta.Ejercicio = Me.cmbEjercicio.Text.Trim
            Consulta.DiasCosto = Me.Ndias.Value
            Consulta.Staffing = Me.cmbStaffing.Text.Trim
            ' CDbl on an empty box or on text such as "1.2.3" (the key filter allows repeated
            ' dots) throws, and the Catch shows the message instead of opening the report.
            Consulta.IncSalMin = CDbl(Me.txtIncSalMin.Text.Trim)
            Consulta.IncSueldo = CDbl(Me.txtIncSueldos.Text.Trim)
            Consulta.AplicaStaffing = IIf(Me.chkAplicaStaffing.Checked = True, "SI", "NO")


            Consulta.ShowDialog()


        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click  : " + ex.Message)
        Finally
            Me.Enabled = True
            ' Consulta is still Nothing when the exception happens before it is created, for
            ' example inside PreparaFiltro.
            If Not Consulta Is Nothing Then Consulta.Dispose()
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub


    ''' <summary>
    ''' Rebinds a checked list to a table; replacing DataSource clears every earlier check, so
    ''' callers check the items again afterwards.
    ''' </summary>
    Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)

        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click

        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If

    End Sub

    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)


        ' The first letter of the caption decides the action. A caption starting with "S", or a
        ' list with nothing checked, checks everything and turns each capital "S" into "Des";
        ' otherwise everything is unchecked and "Des" goes back to "S". A caption that already
        ' starts with "Des" has no capital S, so repeated check-all calls leave it unchanged.
        Dim a As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or a = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

    End Sub

    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        With chkList
            For i = 0 To .Items.Count - 1
                ' Both calls set the same checked state for item i.
                .SetItemCheckState(i, CheckState.Checked)
                .SetItemChecked(i, True)
            Next
        End With
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        With chkList
            For i = 0 To .Items.Count - 1
                .SetItemCheckState(i, CheckState.Unchecked)
                .SetItemChecked(i, False)
            Next
        End With
    End Sub

    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged

        ' The list source is chosen by the displayed text, while PreparaFiltro picks the column by
        ' SelectedIndex (0 to 2 use this list, 3 and 4 do not), so the item order of cmbAgrupar
        ' and these texts must stay consistent.
        If Me.cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(Me.chkAgrupado)

            ' Binding left every item checked, so the caption is switched to its deselect form.
            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True

        ElseIf Me.cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(Me.chkAgrupado)

            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True

        ElseIf Me.cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(Me.chkAgrupado)

            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True

        Else
            ' Any other grouping needs no list: the items are cleared and the list and its button
            ' are disabled.
            UnCheckListItems_(chkAgrupado)
            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("Des", "S")
            Me.chkAgrupado.Enabled = False
            Me.btnSeleccion4.Enabled = False

        End If

        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim()

    End Sub

    ''' <summary>
    ''' Builds "in" lists from the checked keys with single quotes doubled. For example, branches
    ''' with keys 01 and O'B give "(t.cve111 in ('01','O''B'))", and with nothing checked the result
    ''' is "(t.cve111 in (''))", which only matches an empty key.
    ''' </summary>
    Private Sub PreparaFiltro()

        Dim CampoFiltro As String = "t.cve111"
        Dim checks As CheckedListBox.CheckedItemCollection = Me.chkSucursales.CheckedItems
        Dim checkedItemValue As String
        Dim I As Integer

        If checks.Count > 0 Then
            CadenaSucursal = "(" & CampoFiltro & " in ("

            For I = 0 To checks.Count - 1
                ' CheckedItems holds the bound DataRowView objects rather than keys, so each one
                ' is made the selected item and its SelectedValue is read; this moves the list
                ' selection as a side effect.
                Me.chkSucursales.SelectedItem = checks(I)
                checkedItemValue = chkSucursales.SelectedValue.ToString.Trim.Replace("'", "''")
                CadenaSucursal += "'" & checkedItemValue & "'"

                If I < checks.Count - 1 Then
                    CadenaSucursal += ","
                End If
            Next

            CadenaSucursal += "))"
        Else
            CadenaSucursal = "(" + CampoFiltro & " in (''))"
        End If

        '--------------------------Tipo Trabajador --------------------------------


        CampoFiltro = "t.cve329"

        checks = Me.chkTipoTrabajador.CheckedItems


        If checks.Count > 0 Then
            CadenaTipoTrabajador = "(" & CampoFiltro & " in ("

            For I = 0 To checks.Count - 1
                Me.chkTipoTrabajador.SelectedItem = checks(I)
                checkedItemValue = chkTipoTrabajador.SelectedValue.ToString.Trim.Replace("'", "''")
                CadenaTipoTrabajador += "'" & checkedItemValue & "'"

                If I < checks.Count - 1 Then
                    CadenaTipoTrabajador += ","
                End If
            Next

            CadenaTipoTrabajador += "))"
        Else
            CadenaTipoTrabajador = "(" + CampoFiltro & " in (''))"
        End If

        ' Maps the grouping index to a column. For any index outside 0 to 4, neither CampoFiltro
        ' nor CadenaAgrupado is updated, so CadenaAgrupado keeps its value from an earlier call.
        If Me.cmbAgrupar.SelectedIndex = 0 Then
            CampoFiltro = "t.cve109"
        ElseIf Me.cmbAgrupar.SelectedIndex = 1 Then
            CampoFiltro = "t.cve342"
        ElseIf Me.cmbAgrupar.SelectedIndex = 2 Then
            CampoFiltro = "t.cve110"
        ElseIf Me.cmbAgrupar.SelectedIndex = 3 Then
            CampoFiltro = "t.cve111"
        ElseIf Me.cmbAgrupar.SelectedIndex = 4 Then
            CampoFiltro = "t.cve340"
        End If

        If (Me.cmbAgrupar.SelectedIndex = 0) Or (Me.cmbAgrupar.SelectedIndex = 1) Or (Me.cmbAgrupar.SelectedIndex = 2) Then
            checks = chkAgrupado.CheckedItems
            If checks.Count > 0 Then
                CadenaAgrupado = "(" & CampoFiltro & " in ("

                For I = 0 To checks.Count - 1
                    chkAgrupado.SelectedItem = checks(I)
                    checkedItemValue = chkAgrupado.SelectedValue.ToString.Trim.Replace("'", "''")
                    CadenaAgrupado += "'" & checkedItemValue & "'"

                    If I < checks.Count - 1 Then
                        CadenaAgrupado += ","
                    End If
                Next

                CadenaAgrupado += "))"
            Else
                CadenaAgrupado = "(" + CampoFiltro & " in (''))"
            End If

        ElseIf Me.cmbAgrupar.SelectedIndex = 3 Then

            ' Indices 3 and 4 do not use the checked list; the condition only requires the column
            ' to be non-empty.
            CadenaAgrupado = "(" + CampoFiltro & " <> '')"

        ElseIf Me.cmbAgrupar.SelectedIndex = 4 Then

            CadenaAgrupado = "(" + CampoFiltro & " <> '')"

        End If


        ' Index 0 keeps rows marked 'SI', index 1 keeps rows marked 'NO', and index 2 keeps any
        ' non-empty value.
        If Me.cmbPersonal.SelectedIndex = 0 Then

            CadenaActivo = "(t.cve343 = 'SI')"

        ElseIf Me.cmbPersonal.SelectedIndex = 1 Then

            CadenaActivo = "(t.cve343 = 'NO')"
        ElseIf Me.cmbPersonal.SelectedIndex = 2 Then

            CadenaActivo = "(t.cve343 <> '')"

        End If

        ' A SelectedValue of "*" means every payroll type and becomes a non-empty test; any other
        ' key becomes an equality with its quotes doubled.
        If Me.cmbNomina.SelectedValue <> "*" Then
            CadenaNomina = "(n.cve116 = '" & Me.cmbNomina.SelectedValue.trim.Replace("'", "''") & "')"
        Else
            CadenaNomina = "(n.cve116 <> '')"
        End If

    End Sub




    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = Me.cmbEmpresa.SelectedValue

        dtEJERCICIOS = GetEjerciciosAcumuladosCostos(FiltroEmpresa.Trim)
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"
        ' Selects the entry whose text equals the current year; if the company has no such year,
        ' FindStringExact returns -1 and the combo is left with no selection.
        cmbEjercicio.SelectedIndex = cmbEjercicio.FindStringExact(Now.Year)

        dtSUCURSALES = GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")


        dtDEPARTAMENTOS = GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)


        dtPUESTO = GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)


        dtCENTROCOSTO = GetCatCentroCosto(FiltroEmpresa.Trim, "")

        ' The first entry of the payroll catalog becomes the default; setting SelectedIndex to 0
        ' on an empty list would throw.
        Me.cmbNomina.DataSource = GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        Me.cmbNomina.DisplayMember = "descripcion"
        Me.cmbNomina.ValueMember = "CLAVE_NOMINA"
        Me.cmbNomina.SelectedIndex = 0

        ' Sets the defaults: any active status, the first grouping, staffing entry 20 (the combo
        ' must hold at least 21 items) and staffing applied.
        Me.cmbPersonal.SelectedIndex = 2
        Me.cmbAgrupar.SelectedIndex = 0

        Me.cmbStaffing.SelectedIndex = 20
        Me.chkAplicaStaffing.Checked = True

        ' The lists were just rebound and have no checks, so each call checks all of its items and
        ' puts its caption into the deselect form.
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)
        CheckListItems_(Me.chkAgrupado)
        Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("S", "Des")

        ' Repeats the grouping handler's logic, because setting cmbAgrupar.SelectedIndex to the
        ' index it already has raises no event on later company changes; both copies must stay in
        ' step.
        If Me.cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(Me.chkAgrupado)

            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True

        ElseIf Me.cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(Me.chkAgrupado)

            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True

        ElseIf Me.cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(Me.chkAgrupado)

            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True

        Else
            UnCheckListItems_(chkAgrupado)
            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("Des", "S")
            Me.chkAgrupado.Enabled = False
            Me.btnSeleccion4.Enabled = False

        End If

        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim()


    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignores the change events that fire while the company list is first bound.
        If lContinua = True Then
            FiltraPorEmpresa()
        End If

    End Sub

    Private Sub Ndias_LostFocus(sender As Object, e As EventArgs) Handles Ndias.LostFocus
        If Ndias.Value > Ndias.Maximum Then Ndias.Value = Ndias.Maximum
    End Sub

    Private Sub txtIncSalMin_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIncSueldos.KeyPress, txtIncSalMin.KeyPress
        ' Shared by both increase boxes: a zero from SoloNumeros marks the key as handled, so it
        ' never reaches the text. Text that is pasted does not pass through this filter.
        Dim ascii As Short = CShort(Asc(e.KeyChar))
        ascii = SoloNumeros(ascii, CType(sender, TextBox).Text)
        If ascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Allows backspace (8), digits and the dot, and returns 0 for anything else, including minus
    ''' and comma. The texto argument is not inspected, so the number of dots is not limited.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, texto As String) As Short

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

    Private Sub chkAplicaStaffing_CheckedChanged(sender As Object, e As EventArgs) Handles chkAplicaStaffing.CheckedChanged
        ' Only the label and the staffing combo follow the checkbox; the combo text is still sent
        ' to NR920011, alongside AplicaStaffing "NO" when the box is unchecked.
        Me.Label7.Enabled = IIf(Me.chkAplicaStaffing.Checked = True, True, False)
        Me.cmbStaffing.Enabled = IIf(Me.chkAplicaStaffing.Checked = True, True, False)

    End Sub


    ''' <summary>
    ''' Toggles the inputs as a group; the checked lists themselves and btnCancelar are not touched
    ''' here, and chkAgrupado is governed by the grouping choice.
    ''' </summary>
    Private Sub HabilitaDesa(Valor As Boolean)
        Me.cmbEmpresa.Enabled = Valor
        Me.cmbNomina.Enabled = Valor
        Me.cmbPersonal.Enabled = Valor

        Me.cmbEjercicio.Enabled = Valor
        Me.txtIncSalMin.Enabled = Valor
        Me.Ndias.Enabled = Valor
        Me.txtIncSueldos.Enabled = Valor
        Me.chkAplicaStaffing.Enabled = Valor
        Me.cmbStaffing.Enabled = Valor

        Me.cmbAgrupar.Enabled = Valor

        Me.btnSeleccion2.Enabled = Valor
        Me.btnSeleccion3.Enabled = Valor
        Me.btnSeleccion4.Enabled = Valor

        Me.btnAceptar.Enabled = Valor

    End Sub


End Class
End Namespace
