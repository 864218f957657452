' Collects report filters (company, payroll type, active status, date range, branches, worker
' types and a grouping field with its keys) and runs a report from them in a modal viewer. On load
' the company combo is filled for the current login, and each company choice reloads every
' dependent catalog into the combos and checked lists. On accept, PreparaFiltro turns the current
' selections into parenthesized condition strings held in class fields, and the click handler
' passes those strings as report parameters. The lContinua flag holds off company-change reloads
' until the first load has finished.
Namespace ESPIRIT.REPNOM
Partial Public Class NR910010
    Dim da As PROCNASA.DataAccess.DataHelper
    ''' <summary>
    ''' Per-company catalogs filled by FiltraPorEmpresa; the department, cost-centre and position
    ''' tables are kept so cmbAgrupar can swap chkAgrupado's source without fetching again.
    ''' </summary>
    Dim dt, dtCOMPANIAS, dtCOMPANIAS2, dtSUCURSALES, dtTIPOTRABAJADOR, dtDEPARTAMENTOS, dtCENTROCOSTO, dtPUESTO As DataTable
    Dim row As DataRow
    Public cmbOpcionSeleccionada As String = ""
    Private CadenaFiltroOriginal, CadenaFiltro, CadenaFiltro2 As String
    ''' <summary>
    ''' Condition fragments rebuilt by PreparaFiltro on every accept, e.g. (CLAVE_SUCURSAL in
    ''' ('01','02')) or (ACTIVO = 'SI').
    ''' </summary>
    Private CadenaSucursal, CadenaTipoTrabajador, CadenaAgrupado, CadenaActivo, CadenaNomina As String
    ''' <summary>
    ''' Stays False until the first company load succeeds, so binding cmbEmpresa during load does
    ''' not trigger FiltraPorEmpresa ahead of the explicit call; it also stays False when no
    ''' companies exist.
    ''' </summary>
    Dim lContinua As Boolean = False
    Dim NominaCan As String
    Private _tipreporte As String
    Dim FiltroEmpresa As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub NR910010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call SetCatalogosGenerales_()
    End Sub

    ''' <summary>
    ''' Resets both dates to today and loads the companies allowed for the login. A null or empty
    ''' result disables the inputs and leaves lContinua False.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        dtpDel.Value = Now.Date
        dtpAl.Value = Now.Date
        dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUsuario.Login.Trim)
        If Not dtCOMPANIAS2 Is Nothing Then
            If dtCOMPANIAS2.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtCOMPANIAS2
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                Call HabilitaDesa(True)
                Call FiltraPorEmpresa()
                lContinua = True
            Else
                Call HabilitaDesa(False)
            End If
        Else
            Call HabilitaDesa(False)
        End If

    End Sub
    ''' <summary>
    ''' Makes Enter move focus like Tab; on a form this only sees child-control keys when KeyPreview
    ''' is on.
    ''' </summary>
    Private Sub NR910010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then Call ProcessTabKey(True)
    End Sub

    ''' <summary>
    ''' Disables both buttons while the report runs, builds the filters, fills the parameters and
    ''' shows the viewer modally. It disposes the viewer and report once the dialog closes; Finally
    ''' restores the cursor and buttons even after an error.
    ''' </summary>
    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            ' Must run before the parameters are set, since they read the fields it fills; with no
            ' payroll type selected CadenaNomina is Nothing, and the Trim call raises an exception
            ' that the Catch shows as a message.
            Call PreparaFiltro()

            Dim rptTrab As New LORVAVEX.NR910010_R

            rptTrab.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            rptTrab.SetParameterValue("@fecha_i", dtpDel.Value)
            rptTrab.SetParameterValue("@fecha_f", dtpAl.Value)
            rptTrab.SetParameterValue("@cveempresa", FiltroEmpresa.Trim)
            rptTrab.SetParameterValue("@cvenomina", CadenaNomina.Trim)
            rptTrab.SetParameterValue("@FiltroActivo", CadenaActivo.Trim)
            rptTrab.SetParameterValue("@FiltroSucursal", CadenaSucursal.Trim)
            rptTrab.SetParameterValue("@FiltroTipoTrabajador", CadenaTipoTrabajador.Trim)
            rptTrab.SetParameterValue("@FiltroAgrupado", CadenaAgrupado.Trim)

            Dim NomRepor As New CR_VISOR
            NomRepor.ReporteLogon(rptTrab)
            NomRepor.crvVisor.ReportSource = rptTrab
            NomRepor.ShowDialog()
            NomRepor.Dispose()
            rptTrab.Close()
            rptTrab.Dispose()

        Catch exc As Exception
            MessageBox.Show("btnAceptar_Click  : " & exc.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Binds a table to a checked list, showing the display column and keying items by the value
    ''' column; it returns nothing.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click
        If sender Is btnSeleccion2 Then
            Call selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            Call selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            Call selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If
    End Sub

    ''' <summary>
    ''' Checks all items when none are checked or the caption starts with "S", otherwise unchecks
    ''' all. The case-sensitive Replace swaps the caption: a caption such as "Seleccionar" becomes
    ''' "Deseleccionar", and back again.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim letra As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or letra = "S" Then
            Call CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            Call UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Sets both the check state and the checked flag for every item; an empty list is left
    ''' unchanged.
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
    ''' Department, cost centre and position rebind chkAgrupado to their cached table and check
    ''' every item. Any other choice unchecks and disables the list, because PreparaFiltro ignores
    ''' it for those groupings.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged

        If cmbAgrupar.Text = "Departamento" Then
            Call infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            Call infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            Call infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            Call UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
    End Sub

    ''' <summary>
    ''' Builds the branch, worker-type, grouping, active-status and payroll filters from the current
    ''' control state; called only from the accept handler.
    ''' </summary>
    Private Sub PreparaFiltro()
        Dim Campo As String
        Dim sCve As String

#Region "FILTRO SUCURSAL"
        Campo = "CLAVE_SUCURSAL"
        Dim count As CheckedListBox.CheckedItemCollection = chkSucursales.CheckedItems

        ' Each checked key is quoted and inner quotes are doubled, e.g. keys 01 and O'K give
        ' (CLAVE_SUCURSAL in ('01','O''K')).
        If count.Count > 0 Then
            CadenaSucursal = "(" & Campo & " in ("
            Dim i As Integer = 0
            For i = 0 To count.Count - 1
                ' Selecting each checked item makes SelectedValue return its key (per
                ' ValueMember); as a side effect this moves the list's selection.
                chkSucursales.SelectedItem = count.Item(i)
                sCve = chkSucursales.SelectedValue.ToString.Trim
                CadenaSucursal += "'" & sCve.Replace("'", "''") & "'"
                If i < count.Count - 1 Then
                    CadenaSucursal += ","
                End If
            Next

            CadenaSucursal += "))"
        Else
            ' With nothing checked the condition becomes in (''), which restricts to an empty key
            ' instead of dropping the condition.
            CadenaSucursal = "(" & Campo & " in (''))"
        End If
#End Region

#Region "FILTRO TIPO DE TRABAJADOR"
        Campo = "CLAVE_FACTOR"
        count = chkTipoTrabajador.CheckedItems

        If count.Count > 0 Then
            CadenaTipoTrabajador = "(" & Campo & " in ("
            Dim i As Integer = 0
            For i = 0 To count.Count - 1
                chkTipoTrabajador.SelectedItem = count.Item(i)
                sCve = chkTipoTrabajador.SelectedValue.ToString.Trim
                CadenaTipoTrabajador += "'" & sCve.Replace("'", "''") & "'"
                If i < count.Count - 1 Then
                    CadenaTipoTrabajador += ","
                End If
            Next

            CadenaTipoTrabajador += "))"
        Else
            CadenaTipoTrabajador = "(" & Campo & " in (''))"
        End If
#End Region

#Region "AGRUPADO"
        ' Index-to-column mapping depends on cmbAgrupar's item order, whose first three entries
        ' must match the texts tested in cmbAgrupar_SelectedIndexChanged. At index -1 Campo keeps
        ' the previous column and CadenaAgrupado keeps its old value.
        If cmbAgrupar.SelectedIndex = 0 Then
            Campo = "CLAVE_DEPTO"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            Campo = "CLAVE_CENTRO"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            Campo = "CLAVE_PUESTO"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            Campo = "CLAVE_SUCURSAL"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            Campo = "CLAVE_COMPANIA"
        End If
        'Agrupando
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then
            count = chkAgrupado.CheckedItems
            If count.Count > 0 Then
                CadenaAgrupado = "(" & Campo & " in ("
                Dim i As Integer = 0
                For i = 0 To count.Count - 1
                    chkAgrupado.SelectedItem = count.Item(i)
                    sCve = chkAgrupado.SelectedValue.ToString.Trim
                    CadenaAgrupado += "'" & sCve.Replace("'", "''") & "'"
                    If i < count.Count - 1 Then
                        CadenaAgrupado += ","
                    End If
                Next

                CadenaAgrupado += "))"
            Else
                CadenaAgrupado = "(" & Campo & " in (''))"
            End If
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            ' Branch or company grouping only requires a non-empty key; branches are already
            ' narrowed by CadenaSucursal.
            CadenaAgrupado = "(" & Campo & " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            CadenaAgrupado = "(" & Campo & " <> '')"
        End If
#End Region

#Region "FILTRO ACTIVOS, NO ACTIVOS Y SUS AMBOS"
        ' Index 2 accepts both values; FiltraPorEmpresa defaults to it.
        If cmbPersonal.SelectedIndex = 0 Then
            CadenaActivo = "(ACTIVO = 'SI')"
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaActivo = "(ACTIVO = 'NO')"
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            CadenaActivo = "(ACTIVO <> '')"
        End If
#End Region

#Region "FILTRO NOMINA"
        ' SelectedValue is the CLAVE_NOMINA key of the chosen row, converted implicitly to String.
        CadenaNomina = cmbNomina.SelectedValue
#End Region
    End Sub

    ''' <summary>
    ''' Reloads every per-company catalog for the login and selected company, then resets the combos
    ''' to defaults and the checked lists to all-checked.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUsuario.Login, FiltroEmpresa)
        Call infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUsuario.Login, FiltroEmpresa)
        Call infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUsuario.Login, FiltroEmpresa)

        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUsuario.Login, FiltroEmpresa)

        ' Cost centres are fetched by company alone, not by login, and are keyed by cve1 and shown
        ' by txt1.
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")

        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUsuario.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' A payroll-type catalog with no rows leaves nothing selected.
        If cmbNomina.Items.Count > 0 Then cmbNomina.SelectedIndex = 0

        ' Setting SelectedIndex raises SelectedIndexChanged only if the index changes, so the
        ' block below repeats the grouping binding for the case where cmbAgrupar was already at 0.
        cmbPersonal.SelectedIndex = 2
        cmbAgrupar.SelectedIndex = 0

        ' The outcome of each call depends on the list's current check count and caption (see
        ' selecdeselec); the next call then forces chkAgrupado fully checked regardless.
        Call selecdeselec(chkSucursales, btnSeleccion2, 1)
        Call selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        Call selecdeselec(chkAgrupado, btnSeleccion4, 1)
        Call CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
        If cmbAgrupar.Text = "Departamento" Then
            Call infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            Call infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            Call infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            Call UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If

        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim

    End Sub

    ''' <summary>
    ''' Ignored until the initial load has set lContinua.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            Call FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Keeps Del no later than Al by pulling Al forward, checked on both losing focus and closing
    ''' the drop-down.
    ''' </summary>
    Private Sub dtpDel_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpDel.LostFocus, dtpDel.CloseUp
        If dtpDel.Value > dtpAl.Value Then
            dtpAl.Value = dtpDel.Value
        End If

    End Sub

    ''' <summary>
    ''' Mirror of the Del rule: an Al earlier than Del pulls Del back to it.
    ''' </summary>
    Private Sub dtpAl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpAl.LostFocus, dtpAl.CloseUp
        If dtpAl.Value < dtpDel.Value Then
            dtpDel.Value = dtpAl.Value
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables every filter input and the accept button together; btnCancelar is left
    ''' alone.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbPersonal.Enabled = Valor
        dtpDel.Enabled = Valor
        dtpAl.Enabled = Valor
        cmbAgrupar.Enabled = Valor

        btnSeleccion2.Enabled = Valor
        btnSeleccion3.Enabled = Valor
        btnSeleccion4.Enabled = Valor
        btnAceptar.Enabled = Valor

    End Sub

End Class
End Namespace
