' A Windows Forms dialog that collects filter choices for a report and then shows that report in a
' viewer form. On load it fetches the companies visible to the logged-in user. FiltraPorEmpresa
' then loads that company's catalogs into the checked lists and combos and sets the defaults. On
' Accept, PreparaFiltro turns the checked items and combo choices into filter-fragment strings
' held in fields, and btnAceptar_Click_1 passes them to NR8I0011_R as parameters. lContinua keeps
' the company-change handler idle until the first catalog load has finished, and the two date
' pickers keep the start date no later than the end date.
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.REPRH
Public Class NR8I0011

    Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    ''' <summary>
    ''' Catalog tables are refilled by FiltraPorEmpresa for the selected company. The department,
    ''' cost-centre and position tables are kept so chkAgrupado can be rebound whenever the grouping
    ''' changes.
    ''' </summary>
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Public cmbOpcionSeleccionada As String = ""
    Dim CadenaFiltro As String
    ''' <summary>
    ''' Stays False until SetCatalogosGenerales_ has loaded at least one company, so that binding
    ''' cmbEmpresa does not trigger a second catalog load.
    ''' </summary>
    Dim lContinua As Boolean = False
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' Filter fragments are rebuilt from scratch on every Accept by PreparaFiltro. Only
    ''' CadenaSucursal lacks a leading " and", so it can stand first and the others can be appended
    ''' after it.
    ''' </summary>
    Dim CadenaSucursal As String
    Dim CadenaTipoTrabajador As String
    Dim CadenaAgrupado As String
    Dim CadenaTipoNomina As String
    Dim CadenaActivo As String

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub NR8I0011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strDerechos As String = My.Application.Info.Copyright.ToString().Trim()
        Dim strVersion As String = "19.9.13.1451"

        sbpMensaje.Text = strVersion.Trim()
        Dim Vergencargivar As New ComboBox
        ' cmbTipo's index, not its text, is what reaches the report as @tipo.
        cmbTipo.SelectedIndex = 0
        SetCatalogosGenerales_()

    End Sub
    Private Sub SetCatalogosGenerales_()

        dtCOMPANIAS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())

        ' If the user has no companies, every filter control and Accept stay disabled and
        ' lContinua stays False, so the form is inert apart from Cancel.
        If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then

            ' Binding the DataSource can raise SelectedIndexChanged, but lContinua is still False
            ' here, so FiltraPorEmpresa runs only once, through the explicit call below.
            Me.cmbEmpresa.DataSource = dtCOMPANIAS
            Me.cmbEmpresa.DisplayMember = "nombre_compania"
            Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            Me.cmbEmpresa.SelectedIndex = 0

            FiltraPorEmpresa()

            Me.cmbOrden.SelectedIndex = 0
            Me.dtpInicio.Value = Now.Date
            Me.dtpFinal.Value = Now.Date

            Me.cmbEmpresa.Enabled = True
            Me.cmbOrden.Enabled = True
            Me.cmbPersonal.Enabled = True
            Me.dtpInicio.Enabled = True
            Me.dtpFinal.Enabled = True
            Me.btnAceptar.Enabled = True
            Me.cmbNomina.Enabled = True
            Me.btnSeleccion2.Enabled = True
            Me.btnSeleccion3.Enabled = True
            Me.btnSeleccion4.Enabled = True
            Me.cmbAgrupar.Enabled = True
            ' Set last, so that only company changes made after this point reload the catalogs.
            lContinua = True

        Else
            Me.cmbEmpresa.Enabled = False
            Me.cmbOrden.Enabled = False
            Me.cmbPersonal.Enabled = False
            Me.dtpInicio.Enabled = False
            Me.dtpFinal.Enabled = False
            Me.btnAceptar.Enabled = False
            Me.cmbNomina.Enabled = False
            Me.btnSeleccion2.Enabled = False
            Me.btnSeleccion3.Enabled = False
            Me.btnSeleccion4.Enabled = False
            Me.cmbAgrupar.Enabled = False
        End If

    End Sub

    Private Sub NR8I0011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Enter moves focus to the next control, as Tab would, instead of acting as a submit key.
        If e.KeyCode = 13 Then ' se usa "13" ya cuando el AcceptButton es igual a nulo 
            Me.ProcessTabKey(True)
        End If

    End Sub

    ''' <summary>
    ''' Builds the filter strings first and then opens the report. Both buttons are disabled while
    ''' the viewer is open and are re-enabled in Finally even if the report fails.
    ''' </summary>
    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        PreparaFiltro()

        Try
            Me.btnAceptar.Enabled = False
            Me.btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            Dim rpt As LORVAVEX.NR8I0011_R = New LORVAVEX.NR8I0011_R
            Dim frm As New CR_VISOR
            frm.ReporteLogon(rpt)

            ' @tipo and @Orden receive combo indexes, while the other parameters receive strings
            ' built by PreparaFiltro or taken from the pickers.
            rpt.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            rpt.SetParameterValue("@cveempresa", FiltroEmpresa.Trim())
            rpt.SetParameterValue("@fecha_i", Me.dtpInicio.Value)
            rpt.SetParameterValue("@fecha_f", Me.dtpFinal.Value)
            rpt.SetParameterValue("@tipo", cmbTipo.SelectedIndex)
            rpt.SetParameterValue("@FiltroNomina", CadenaTipoNomina.Trim())
            rpt.SetParameterValue("@FiltroActivo", CadenaActivo.Trim())
            rpt.SetParameterValue("@FiltroSucursal", CadenaSucursal.Trim())
            rpt.SetParameterValue("@FiltroTipoTrabajador", CadenaTipoTrabajador.Trim())
            rpt.SetParameterValue("@FiltroAgrupado", CadenaAgrupado.Trim())
            rpt.SetParameterValue("@Orden", Me.cmbOrden.SelectedIndex)

            frm.crvVisor.ReportSource = rpt

            ' ShowDialog blocks until the viewer is closed, so the form and report are disposed
            ' only after the user finishes with them.
            frm.ShowDialog()
            frm.Dispose()
            rpt.Close()
            rpt.Dispose()

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            Me.btnAceptar.Enabled = True
            Me.btnCancelar.Enabled = True

        End Try

    End Sub
    ''' <summary>
    ''' Only binds the list's DataSource, DisplayMember and ValueMember. It returns nothing, and the
    ''' check states are handled separately by the callers.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, _
        ByVal value As String)

        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function
    ''' <summary>
    ''' One handler serves all three select/deselect buttons, and each button drives its own checked
    ''' list.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion4.Click, btnSeleccion3.Click, btnSeleccion2.Click

        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If

    End Sub
    ''' <summary>
    ''' Toggles by caption. If nothing is checked, or the caption starts with "S", every item is
    ''' checked and each uppercase S in the caption becomes "Des", so "Seleccionar" turns into
    ''' "Deseleccionar". Otherwise every item is unchecked and "Des" is replaced back with "S".
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim movimiento As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or movimiento = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

    End Sub
    ''' <summary>
    ''' Sets each item by index, so an empty list is left untouched. The unchecking routine below
    ''' mirrors this one.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)

        Dim x As Integer
        For x = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(x, CheckState.Checked)
            chkList.SetItemChecked(x, True)
        Next

    End Sub
    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)

        Dim x As Integer
        For x = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(x, CheckState.Unchecked)
            chkList.SetItemChecked(x, False)
        Next

    End Sub

    ''' <summary>
    ''' The list is rebound and fully checked only for the texts Departamento, Centro Costo and
    ''' Puesto. Any other choice clears and disables chkAgrupado, and PreparaFiltro then adds a
    ''' not-empty condition instead of a list.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged
        If Me.cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(Me.chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            ' Harmless when the caption already reads "Deseleccionar", because that text has no
            ' uppercase S left to replace.
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True

        ElseIf Me.cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(Me.chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True

        ElseIf Me.cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(Me.chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            Me.chkAgrupado.Enabled = False
            Me.btnSeleccion4.Enabled = False
        End If
        cmbOpcionSeleccionada = Me.cmbAgrupar.Text.Trim()
    End Sub
    ''' <summary>
    ''' Example: with branches 01 and 0'2 checked, CadenaSucursal becomes "(CLAVE_SUCURSAL in
    ''' ('01','0''2'))", with quotes doubled as in SQL literals. With no branch checked it becomes
    ''' "(CLAVE_SUCURSAL in (''))", which only matches empty keys. An empty worker-type or grouping
    ''' selection yields "" instead, meaning no restriction.
    ''' </summary>
    Private Sub PreparaFiltro()
        Dim strQuery As String = ""
        Dim campoFiltra As String
        CadenaSucursal = ""
        CadenaTipoTrabajador = ""
        CadenaAgrupado = ""
        CadenaTipoNomina = ""
        CadenaActivo = ""

        Dim valor As String
        Dim x As Integer
        Dim y As Integer
        Dim z As Integer

        'SUCURSALES
        campoFiltra = "CLAVE_SUCURSAL"
        Dim selecFiltro As CheckedListBox.CheckedItemCollection = chkSucursales.CheckedItems
        If selecFiltro.Count > 0 Then
            CadenaSucursal = "(" + campoFiltra + " in ("
            For x = 0 To selecFiltro.Count - 1
                ' SelectedValue only follows SelectedItem, so each checked item is selected in
                ' turn to read its ValueMember key. This leaves the last checked item selected in
                ' the list.
                chkSucursales.SelectedItem = selecFiltro(x)
                valor = chkSucursales.SelectedValue.ToString().Trim().Replace("'", "''")
                CadenaSucursal += "'" + valor + "'"
                If x < selecFiltro.Count - 1 Then
                    CadenaSucursal += ","
                End If
            Next
            CadenaSucursal += "))"
        Else
            CadenaSucursal = "(" + campoFiltra + " in (" + "''" + "))"
        End If

        'TIPO TRABAJADOR
        campoFiltra = "CLAVE_FACTOR"
        selecFiltro = chkTipoTrabajador.CheckedItems
        If selecFiltro.Count > 0 Then
            CadenaTipoTrabajador = " and (" + campoFiltra + " in ("
            For y = 0 To selecFiltro.Count - 1
                chkTipoTrabajador.SelectedItem = selecFiltro(y)
                valor = chkTipoTrabajador.SelectedValue.ToString().Trim().Replace("'", "''")
                CadenaTipoTrabajador += "'" + valor + "'"
                If y < selecFiltro.Count - 1 Then
                    CadenaTipoTrabajador += ","
                End If
            Next
            CadenaTipoTrabajador += "))"
        Else
            CadenaTipoTrabajador = ""
        End If

        'AGRUPADO
        If Me.cmbAgrupar.SelectedIndex = 0 Then
            campoFiltra = "CLAVE_DEPTO"
        ElseIf Me.cmbAgrupar.SelectedIndex = 1 Then
            campoFiltra = "CLAVE_CENTRO"
        ElseIf Me.cmbAgrupar.SelectedIndex = 2 Then
            campoFiltra = "CLAVE_PUESTO"
        ElseIf Me.cmbAgrupar.SelectedIndex = 3 Then
            campoFiltra = "CLAVE_SUCURSAL"
        ElseIf Me.cmbAgrupar.SelectedIndex = 4 Then
            campoFiltra = "CLAVE_COMPANIA"
        End If

        If Me.cmbAgrupar.SelectedIndex = 0 Or Me.cmbAgrupar.SelectedIndex = 1 Or Me.cmbAgrupar.SelectedIndex = 2 Then
            selecFiltro = chkAgrupado.CheckedItems
            If selecFiltro.Count > 0 Then
                CadenaAgrupado = " and (" + campoFiltra + " in ("
                For z = 0 To selecFiltro.Count - 1
                    chkAgrupado.SelectedItem = selecFiltro(z)
                    valor = chkAgrupado.SelectedValue.ToString().Trim().Replace("'", "''")
                    CadenaAgrupado += "'" + valor + "'"
                    If z < selecFiltro.Count - 1 Then
                        CadenaAgrupado += ","
                    End If
                Next
                CadenaAgrupado += "))"
            Else
                CadenaAgrupado = ""
            End If
        ElseIf Me.cmbAgrupar.SelectedIndex = 3 Then
            ' For branch or company grouping, the fragment only requires a non-empty key.
            CadenaAgrupado = " and (" + campoFiltra + " <> ''" + ")"
        ElseIf Me.cmbAgrupar.SelectedIndex = 4 Then
            CadenaAgrupado = " and (" + campoFiltra + " <> ''" + ")"
        End If

        'PERSONAL
        If Me.cmbPersonal.SelectedIndex = 0 Then
            CadenaActivo = " and (" + "ACTIVO" + " = 'SI'" + ")"
        ElseIf Me.cmbPersonal.SelectedIndex = 1 Then
            CadenaActivo = " and (" + "ACTIVO" + " = 'NO'" + ")"
        ElseIf Me.cmbPersonal.SelectedIndex = 2 Then
            CadenaActivo = " and (" + "ACTIVO" + " <> ''" + ")"
        End If

        ''FILTRO DE NOMINA
        If (Me.cmbNomina.Text.ToUpper().Trim() = "TODOS") Then
            CadenaTipoNomina += ""
        Else
            CadenaTipoNomina += " and (" + "CLAVE_NOMINA" + " = '" + Me.cmbNomina.SelectedValue.Trim().Replace("'", "''") + "')"
        End If

    End Sub

    ''' <summary>
    ''' Reloads every catalog that depends on the company and then restores the defaults: all
    ''' payroll types first, both active and inactive staff, grouping by the first entry, and all
    ''' lists checked.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = Me.cmbEmpresa.SelectedValue

        'SUCURSALES
        dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
        'TIPOS TRABAJADORES
        dtTIPOTRABAJADOR = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        'DEPARTAMENTOS
        dtDEPARTAMENTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        'PUESTOS
        dtPUESTO = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim(), "")

        Me.cmbNomina.DataSource = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim(), FiltroEmpresa.Trim(), "T")
        Me.cmbNomina.DisplayMember = "descripcion"
        Me.cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' Requires the payroll catalog to return at least one row, because index 0 cannot be
        ' selected in an empty list.
        Me.cmbNomina.SelectedIndex = 0

        ''POR DEFAULT PARA PERSONAL PONEMOS "AMBOS"
        Me.cmbPersonal.SelectedIndex = 2
        ' SelectedIndexChanged fires only if the index actually changes. The block below repeats
        ' that handler's work so chkAgrupado is rebound to the new company's catalog even when the
        ' index was already 0.
        Me.cmbAgrupar.SelectedIndex = 0

        'PONER SELECCIONE TODO POR DEFAULT
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)

        'PONER POR DEFAULT AGRUPADO POR DEPTARTAMENTO
        CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")

        If Me.cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(Me.chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True
        ElseIf Me.cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(Me.chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True
        ElseIf Me.cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(Me.chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            Me.chkAgrupado.Enabled = False
            Me.btnSeleccion4.Enabled = False
        End If
        cmbOpcionSeleccionada = Me.cmbAgrupar.Text.Trim()
    End Sub
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignored during the initial binding in SetCatalogosGenerales_, because the catalogs are
        ' loaded explicitly there.
        If lContinua = True Then
            FiltraPorEmpresa()
        End If
    End Sub
    Private Sub dtpInicio_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpInicio.ValueChanged
        ' Keeps start ≤ end. Moving the start to the 10th while the end is the 5th moves the end
        ' to the 10th. The end picker's own handler then finds no conflict, so the two handlers do
        ' not loop.
        If Me.dtpInicio.Value > Me.dtpFinal.Value Then
            Me.dtpFinal.Value = Me.dtpInicio.Value
        End If
    End Sub

    Private Sub dtpFinal_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFinal.ValueChanged
        ' The mirror rule: an end date earlier than the start date pulls the start date back to
        ' match it.
        If Me.dtpFinal.Value < Me.dtpInicio.Value Then
            Me.dtpInicio.Value = Me.dtpFinal.Value
        End If
    End Sub
End Class
End Namespace
