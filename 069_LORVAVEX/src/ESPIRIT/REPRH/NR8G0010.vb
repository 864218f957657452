' Builds a filter form: it loads the logged-in user's catalogs for the chosen company, lets the
' user tick courses, branches, worker types and grouping keys, and turns those choices into SQL
' condition fragments that are passed to a new NR8G0011 form. Load calls SetCatalogosGenerales_,
' which fills the company combo and, when at least one company comes back, calls FiltraPorEmpresa
' to bind the company-dependent lists and tick their items. Changing company repeats
' FiltraPorEmpresa only after lContinua is set. Aceptar runs PreparaFiltro to rebuild every Cadena
' field from the current controls before copying them to the dialog.
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.REPRH
Public Class NR8G0010

    Inherits System.Windows.Forms.Form

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''VARIABLES
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private da As DataHelper
    Private dt As DataTable
    Private row As DataRow

    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtTIPOTRABAJADOR As DataTable
    Private dtDEPARTAMENTOS As DataTable
    Private dtCENTROCOSTO As DataTable
    Private dtPUESTO As DataTable
    Private dtCURSOS As DataTable
    ''' <summary>
    ''' Holds the trimmed caption of cmbAgrupar, updated on every grouping change and at the end of
    ''' FiltraPorEmpresa.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = ""
    Private CadenaFiltro As String
    ''' <summary>
    ''' Stays False until the first company load finishes, so the SelectedIndexChanged events raised
    ''' while cmbEmpresa is being bound do not trigger FiltraPorEmpresa.
    ''' </summary>
    Private lContinua As Boolean = False
    ''' <summary>
    ''' Company key taken from cmbEmpresa.SelectedValue; every company-scoped catalog query and the
    ''' dialog's cveemp use it.
    ''' </summary>
    Private FiltroEmpresa As String
    ''' <summary>
    ''' SQL condition fragments rebuilt by PreparaFiltro on each Aceptar click. They hold no valid
    ''' state before that first call.
    ''' </summary>
    Private CadenaCursos, CadenaSucursal, CadenaTipoTrabajador, CadenaAgrupado, CadenaTipoNomina, CadenaActivo, CadenaAprobados As String
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
#Region " Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
#End Region
    Private Sub NR8G0010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ''''''''''''''''''''''''VARIABLES Y CONEXIONES
        Dim objCombo As New System.Windows.Forms.ComboBox
        SetCatalogosGenerales_()


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


    End Sub
    ''' <summary>
    ''' Loads the companies allowed for the current login. With no rows, the inputs and Aceptar are
    ''' disabled, so PreparaFiltro can never run against unbound lists.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        dtCOMPANIAS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If (Not dtCOMPANIAS Is Nothing) AndAlso dtCOMPANIAS.Rows.Count > 0 Then

            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' This raises cmbEmpresa_SelectedIndexChanged, but lContinua is still False, so the
            ' explicit FiltraPorEmpresa call below does the single load.
            cmbEmpresa.SelectedIndex = 0

            cmbNomina.Enabled = True

            dtpInicio.Enabled = True
            dtpFinal.Enabled = True
            cmbPersonal.Enabled = True
            chkNOAprobados.Enabled = True


            cmbAgrupar.Enabled = True

            btnSeleccion2.Enabled = True
            btnSeleccion3.Enabled = True
            btnSeleccion4.Enabled = True
            btnAceptar.Enabled = True

            FiltraPorEmpresa()
            ' Setting the start date first can push dtpFinal forward through
            ' dtpInicio_ValueChanged. The second assignment then makes both dates equal to today.
            dtpInicio.Value = Now.Date
            dtpFinal.Value = Now.Date
            ' Enables the company-change handler only after the first full load has completed.
            lContinua = True
        Else
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False

            dtpInicio.Enabled = False
            dtpFinal.Enabled = False
            cmbPersonal.Enabled = False
            chkNOAprobados.Enabled = False


            cmbAgrupar.Enabled = False

            btnSeleccion2.Enabled = False
            btnSeleccion3.Enabled = False
            btnSeleccion4.Enabled = False
            btnAceptar.Enabled = False

        End If

    End Sub
    Private Sub NR8G0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control in tab order, the same as Tab.
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' Must run first: it clears and rebuilds every Cadena field that is read below.
        PreparaFiltro()

        With New NR8G0011
            .cveemp = FiltroEmpresa.Trim
            .filtroNomina = CadenaTipoNomina.Trim
            .fechai = dtpInicio.Value
            .fechaf = dtpFinal.Value
            .filtroActivo = CadenaActivo.Trim
            .filtroSucursal = CadenaSucursal.Trim
            .filtroTipoTrab = CadenaTipoTrabajador.Trim
            .filtroAgrupado = CadenaAgrupado.Trim
            .filtroAprobado = CadenaAprobados.Trim
            .filtroCurso = CadenaCursos.Trim

            ' Shown modally and disposed as soon as it closes. Nothing is read back from it.
            .ShowDialog()
            .Dispose()
        End With

    End Sub

    ''' <summary>
    ''' Binds a table to a checked list box. DataSource is assigned before DisplayMember and
    ''' ValueMember, and SelectedValue later returns the ValueMember column.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As System.Windows.Forms.CheckedListBox, ByVal dt As System.Data.DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function

    ''' <summary>
    ''' One handler serves all four select buttons and picks the list by comparing sender with each
    ''' button.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click, btnSeleccion1.Click
        If sender Is btnSeleccion1 Then
            selecdeselec(chkCursos, btnSeleccion1, 1)

        ElseIf sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)

        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)

        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)

        End If
    End Sub
    ''' <summary>
    ''' The button caption doubles as the toggle state. If the list has no checked items, or the
    ''' caption starts with uppercase "S", every item is checked and each "S" in the caption becomes
    ''' "Des". Otherwise every item is unchecked and each "Des" goes back to "S". Example: with
    ''' nothing checked, a click always checks all, whatever the caption says.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As System.Windows.Forms.CheckedListBox, _
                              ByVal boton As System.Windows.Forms.Button, ByVal opcion As Integer)
        Dim p As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or p = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If



    End Sub

    Public Sub CheckListItems_(ByVal chkList As System.Windows.Forms.CheckedListBox)
        Dim i As Integer
        ' Sets both the CheckState and the Checked flag for each index. An empty list does
        ' nothing.
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next i
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As System.Windows.Forms.CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next i
    End Sub
    ''' <summary>
    ''' Rebinds chkAgrupado to the catalog matching the grouping caption and checks every item. Any
    ''' other caption clears and disables the list. This code chooses by caption while PreparaFiltro
    ''' chooses by index, so the combo's item order and captions must agree.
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
    End Sub
    ''' <summary>
    ''' Resets all fragments, then derives each one from the current controls. Lists produce IN
    ''' clauses of quoted ValueMember values, each value trimmed and joined with commas.
    ''' </summary>
    Private Sub PreparaFiltro()
        Dim tmp As String
        Dim checkedItems As CheckedListBox.CheckedItemCollection
        CadenaSucursal = ""
        CadenaTipoTrabajador = ""
        CadenaAgrupado = ""
        CadenaTipoNomina = ""
        CadenaActivo = ""
        CadenaAprobados = ""
        CadenaCursos = ""

        ' With the box ticked, both approved and failed statuses are accepted. Otherwise only
        ' approved ones are.
        If chkNOAprobados.Checked = True Then
            CadenaAprobados = "(UPPER(d.estatus) = 'APROBADO') or (UPPER(d.estatus) = 'REPROBADO')"
        Else
            CadenaAprobados = "(UPPER(d.estatus) = 'APROBADO')"
        End If


        Dim cvecamp10 As String = ""
        checkedItems = Me.chkCursos.CheckedItems
        Dim limit1 As Integer
        Dim x As Integer
        Dim limit As Integer
        Dim limit2 As Integer
        ' Example: checked course values A1 and B2 give ('A1','B2'). With nothing checked the
        ' result is (''), an empty list that carries no column name.
        If checkedItems.Count > 0 Then
            CadenaCursos = "("

            limit1 = checkedItems.Count - 1
            For x = 0 To limit1
                ' Selecting each checked item in turn makes SelectedValue return that item's
                ' ValueMember. As a side effect, the list's selection ends on the last checked
                ' item.
                chkCursos.SelectedItem = checkedItems.Item(x)
                tmp = chkCursos.SelectedValue.ToString.Trim

                CadenaCursos += "'" + tmp + "'"
                If x < checkedItems.Count - 1 Then
                    CadenaCursos += ","
                End If
            Next
            CadenaCursos += ")"
        Else
            CadenaCursos = "('')"
        End If

        cvecamp10 = "t.cve111"
        checkedItems = Me.chkSucursales.CheckedItems
        ' Example: branches 01 and 02 give (t.cve111 in ('01','02')). With nothing checked the
        ' clause matches only an empty branch key.
        If checkedItems.Count > 0 Then
            CadenaSucursal = "(" + cvecamp10 + " in ("

            limit1 = checkedItems.Count - 1
            For x = 0 To limit1
                chkSucursales.SelectedItem = checkedItems.Item(x)
                tmp = chkSucursales.SelectedValue.ToString.Trim

                CadenaSucursal += "'" + tmp + "'"
                If x < checkedItems.Count - 1 Then
                    CadenaSucursal += ","
                End If
            Next
            CadenaSucursal += "))"
        Else
            CadenaSucursal = "(" + cvecamp10 + " in (''))"
        End If

        cvecamp10 = "t.cve329"
        checkedItems = Me.chkTipoTrabajador.CheckedItems
        ' Unlike the branch filter, an empty worker-type selection leaves the fragment blank, so
        ' no condition is added.
        If checkedItems.Count > 0 Then
            CadenaTipoTrabajador = "(" + cvecamp10 + " in ("

            limit = checkedItems.Count - 1
            For x = 0 To limit
                chkTipoTrabajador.SelectedItem = checkedItems.Item(x)
                tmp = chkTipoTrabajador.SelectedValue.ToString.Trim

                CadenaTipoTrabajador += "'" + tmp + "'"
                If x < checkedItems.Count - 1 Then
                    CadenaTipoTrabajador += ","
                End If
            Next
            CadenaTipoTrabajador += "))"
        Else
            CadenaTipoTrabajador = ""
        End If

        ' The grouping combo's index picks the column. With no selection (index -1), cvecamp10
        ' keeps the previous value and CadenaAgrupado stays blank.
        If cmbAgrupar.SelectedIndex = 0 Then
            cvecamp10 = "t.cve109"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            cvecamp10 = "t.cve342"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            cvecamp10 = "t.cve110"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            cvecamp10 = "t.cve111"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            cvecamp10 = "t.cve340"
        End If

        ' Indexes 0 to 2 filter by the keys ticked in chkAgrupado, and no ticks means no
        ' condition. Indexes 3 and 4 only require the column to be non-empty.
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then
            checkedItems = Me.chkAgrupado.CheckedItems
            If checkedItems.Count > 0 Then
                CadenaAgrupado = "(" + cvecamp10 + " in ("

                limit2 = checkedItems.Count - 1
                For x = 0 To limit2
                    chkAgrupado.SelectedItem = checkedItems.Item(x)
                    tmp = chkAgrupado.SelectedValue.ToString.Trim

                    CadenaAgrupado += "'" + tmp + "'"
                    If x < checkedItems.Count - 1 Then
                        CadenaAgrupado += ","
                    End If
                Next
                CadenaAgrupado += "))"
            Else
                CadenaAgrupado = ""
            End If
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            CadenaAgrupado = "(" + cvecamp10 + " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            CadenaAgrupado = "(" + cvecamp10 + " <> '')"
        End If

        ''''''''''''''''''''' patrones campo cve343: SI ,NO
        If cmbPersonal.SelectedIndex = 0 Then
            ' Index 0 keeps SI rows, index 1 keeps NO rows, and index 2 (the default set in
            ' FiltraPorEmpresa) accepts any non-empty value. The leading space is removed by Trim
            ' in btnAceptar_Click_1.
            CadenaActivo = " (t.cve343 = 'SI')"
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaActivo = " (t.cve343 = 'NO')"
        ElseIf (cmbPersonal.SelectedIndex = 2) Then
            CadenaActivo = " (t.cve343 <> '')"
        End If

        If cmbNomina.Text.ToUpper.Trim = "TODOS" Then
            CadenaTipoNomina += " (n.cve116 <> '')"
        Else
            CadenaTipoNomina &= " (n.cve116 = '" & cmbNomina.SelectedValue.Trim & "')"
        End If

    End Sub
    ''' <summary>
    ''' Reloads every company-scoped catalog for the current login and company, rebinds the lists,
    ''' resets the combos to their defaults and ticks all lists. It runs once at load and again on
    ''' each company change.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        ' Must be read first: every query below is scoped by this key.
        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        dtCURSOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCursosByEmpresa(FiltroEmpresa.Trim)
        infoLstconceptos(chkCursos, dtCURSOS, "nombre_curso", "CLAVE_CURSO")

        ' Departments, positions and cost centres are only stored here. They are bound to
        ' chkAgrupado later, according to the grouping choice.
        dtDEPARTAMENTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)

        dtPUESTO = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)

        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")

        ''''''''''''''''Catalogo Nominas
        cmbNomina.DataSource = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"

        ' The first payroll entry, personnel option 2 and the first grouping become the defaults.
        ' Changing the grouping index fires cmbAgrupar_SelectedIndexChanged.
        cmbNomina.SelectedIndex = 0
        cmbPersonal.SelectedIndex = 2
        cmbAgrupar.SelectedIndex = 0

        ' Each call checks the whole list when nothing is checked or the caption starts with "S",
        ' and unchecks it otherwise.
        selecdeselec(chkCursos, btnSeleccion1, 1)
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)
        ' The lines below repeat the grouping handler's logic, because assigning the same
        ' SelectedIndex raises no event. This keeps chkAgrupado bound to the current company's
        ' catalog after a company change.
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
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Skipped during the initial binding, while lContinua is still False.
        If lContinua = True Then
            FiltraPorEmpresa()
        End If
    End Sub
    Private Sub dtpInicio_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpInicio.ValueChanged

        ' Keeps the range ordered by moving the end date up to the start date. The resulting
        ' dtpFinal_ValueChanged finds the dates equal and changes nothing, so the two handlers do
        ' not loop.
        If dtpInicio.Value > dtpFinal.Value Then
            dtpFinal.Value = dtpInicio.Value

        End If
    End Sub

    Private Sub dtpFinal_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFinal.ValueChanged

        ' Mirrors dtpInicio_ValueChanged: an end date earlier than the start date pulls the start
        ' date back to it.
        If dtpFinal.Value < dtpInicio.Value Then
            dtpInicio.Value = dtpFinal.Value
        End If
    End Sub
End Class
End Namespace
