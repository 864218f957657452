' Collects report filters (company, payroll, date range, staffing, format, active status, grouping
' and checked branch, worker-type and grouping keys) and passes them as parameters to an
' NR930010_R report shown in a CR_VISOR viewer. On load, the company combo is filled from a
' catalog for the logged-in user, and FiltraPorEmpresa rebinds every dependent list and resets
' defaults for the chosen company. lContinua stays False until that first fill finishes, so
' company-change events raised while the combo is being bound do not rebuild catalogs early. On
' accept, PreparaFiltro must run first because it fills the filter strings that the report
' parameters read.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ESPIRIT
Namespace ESPIRIT.REPNOM
Public Class NR930010

    Private da As DataHelper
    Private dt As DataTable
    Private row As DataRow
    Dim dtCOMPANIAS As DataTable
    Dim dtCOMPANIAS2 As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Public cmbOpcionSeleccionada As String = ""
    Dim CadenaFiltroOriginal As String
    Dim CadenaFiltro As String
    Dim CadenaFiltro2 As String
    Dim CadenaSucursal As String
    Dim CadenaTipoTrabajador As String
    Dim CadenaAgrupado As String
    Dim CadenaActivo As String
    Dim CadenaNomina As String

    ''' <summary>
    ''' Gate for cmbEmpresa_SelectedIndexChanged; it is set only after a successful initial load.
    ''' </summary>
    Dim lContinua As Boolean = False

    Private NominaCan As String
    Private _tipreporte As String

    Dim FiltroEmpresa As String


    Private Sub NR930010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
    End Sub

    Private Sub SetCatalogosGenerales_()

        dtpDel.Value = Now.Date
        dtpAl.Value = Now.Date
        ' Index 20 requires the staffing combo to hold at least 21 items; otherwise this line
        ' throws ArgumentOutOfRangeException.
        cmbStaffing.SelectedIndex = 20
        cmbFormato.SelectedIndex = 0

        dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        ' With no companies for this user, every input and the accept button are disabled and
        ' lContinua stays False, so the form stays inert.
        If dtCOMPANIAS2 IsNot Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS2
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            cmbNomina.Enabled = True
            cmbStaffing.Enabled = True
            cmbPersonal.Enabled = True
            cmbFormato.Enabled = True
            dtpDel.Enabled = True
            dtpAl.Enabled = True
            cmbAgrupar.Enabled = True
            btnSeleccion2.Enabled = True
            btnSeleccion3.Enabled = True
            btnSeleccion4.Enabled = True
            btnAceptar.Enabled = True

            ' Runs before lContinua is set, so the events fired while binding cmbEmpresa above
            ' were ignored and the catalogs load exactly once here.
            FiltraPorEmpresa()
            lContinua = True
        Else
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            cmbStaffing.Enabled = False
            cmbPersonal.Enabled = False
            cmbFormato.Enabled = False
            dtpDel.Enabled = False
            dtpAl.Enabled = False
            cmbAgrupar.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion3.Enabled = False
            btnSeleccion4.Enabled = False
            btnAceptar.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Enter moves focus to the next control in tab order, the same way Tab does.
    ''' </summary>
    Private Sub NR930010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Return Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Dim rptCAP48 As NR930010_R = Nothing

        Try

            ' Both buttons are disabled while the report is built and viewed so it cannot be
            ' launched twice; the Finally block re-enables them and disposes the report even when
            ' a step throws.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            ' Fills CadenaSucursal, CadenaTipoTrabajador, CadenaAgrupado, CadenaActivo and
            ' CadenaNomina; the parameter lines below would read stale or Nothing values without
            ' it.
            Call PreparaFiltro()
            rptCAP48 = New NR930010_R

            rptCAP48.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            rptCAP48.SetParameterValue("@fecha_i", dtpDel.Value)
            rptCAP48.SetParameterValue("@fecha_f", dtpAl.Value)
            rptCAP48.SetParameterValue("@cveempresa", FiltroEmpresa.Trim)
            rptCAP48.SetParameterValue("@cvenomina", CadenaNomina.Trim)
            rptCAP48.SetParameterValue("@FiltroActivo", CadenaActivo.Trim)
            rptCAP48.SetParameterValue("@FiltroSucursal", CadenaSucursal.Trim)
            rptCAP48.SetParameterValue("@FiltroTipoTrabajador", CadenaTipoTrabajador.Trim)
            rptCAP48.SetParameterValue("@FiltroAgrupado", CadenaAgrupado.Trim)
            rptCAP48.SetParameterValue("@staffing", cmbStaffing.Text.Trim)
            ' Only the first letter of the upper-cased format text is sent; for example, a format
            ' text of "Resumen" sends "R".
            rptCAP48.SetParameterValue("@formato", Mid(cmbFormato.Text.ToUpper.Trim, 1, 1))

            Using frm As New CR_VISOR

                ' The viewer logs the report on before it becomes the ReportSource; ShowDialog
                ' blocks until the viewer closes, so the report is disposed only after the user is
                ' done with it.
                frm.ReporteLogon(rptCAP48)

                frm.crvVisor.ReportSource = rptCAP48

                frm.ShowDialog()
            End Using

        Catch ex As Exception
            ' Any failure while preparing filters, setting parameters or viewing (for instance
            ' calling Trim on a Nothing filter value) ends here as a message box.
            MessageBox.Show("btnAceptar_Click  : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            If rptCAP48 IsNot Nothing Then rptCAP48.Dispose()
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True


        End Try
    End Sub
    ''' <summary>
    ''' Binds a checked list to a table with the given display and value columns; it always returns
    ''' Nothing, and every caller ignores the result.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String) As Object
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
        Return Nothing
    End Function

    ''' <summary>
    ''' One handler serves the three select/deselect buttons and routes each to the list it
    ''' controls.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click
        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If
    End Sub
    ''' <summary>
    ''' Toggles a whole list from the button caption: a caption starting with "S", or a list with
    ''' nothing checked, checks every item and turns each capital "S" in the caption into "Des";
    ''' otherwise every item is unchecked and "Des" turns back into "S". A caption "Seleccionar"
    ''' would become "Deseleccionar" and then revert on the next click.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim tipo As String
        tipo = Mid(boton.Text, 1, 1)

        If chkList.CheckedItems.Count = 0 Or tipo = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
    ''' <summary>
    ''' Checks every item by index; an empty list leaves the loop without doing anything.
    ''' </summary>
    Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count() - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub
    ' quita todos los check de la lista
    Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count() - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged

        ' Each of the three grouping choices rebinds chkAgrupado to its own catalog with its own
        ' display and key columns, checks every item and switches the button caption to its
        ' deselect form.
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
            ' Any other grouping disables the list and its button and unchecks everything, but the
            ' items from the previous choice stay bound.
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False

        End If

        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim

    End Sub

    Private Sub PreparaFiltro()

        Dim i As Integer

        Dim campo, cve As String

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '++                    F I L T R O   S U C U R S A L                    ++
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        campo = "CLAVE_SUCURSAL"
        ' Each checked item is made the selected item so that SelectedValue returns its key
        ' column; single quotes are doubled before quoting. Checked keys 01 and 0'2 give
        ' "(CLAVE_SUCURSAL in ('01','0''2'))". As a side effect, the last checked item is left
        ' selected in the list.
        Dim ArrCheckH As CheckedListBox.CheckedItemCollection = chkSucursales.CheckedItems
        If ArrCheckH.Count > 0 Then
            CadenaSucursal = "(" & campo & " in ("
            For i = 0 To ArrCheckH.Count - 1
                chkSucursales.SelectedItem = ArrCheckH(i)
                cve = chkSucursales.SelectedValue.ToString.Trim.Replace("'", "''")
                CadenaSucursal += "'" & cve & "'"
                If i < ArrCheckH.Count - 1 Then CadenaSucursal += ","
            Next
            CadenaSucursal += "))"
        Else
            ' With nothing checked, the clause still has a complete IN list holding one empty
            ' literal instead of an empty list.
            CadenaSucursal = "(" & campo & " in (''))"
        End If

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '++               F I L T R O   T I P O   T R A B A J A D O             ++
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        campo = "CLAVE_FACTOR"
        ' Same construction as the branch filter, using the worker-type keys under CLAVE_FACTOR.
        ArrCheckH = chkTipoTrabajador.CheckedItems
        If ArrCheckH.Count > 0 Then
            CadenaTipoTrabajador = "(" & campo & " in ("
            For i = 0 To ArrCheckH.Count - 1
                chkTipoTrabajador.SelectedItem = ArrCheckH(i)
                cve = chkTipoTrabajador.SelectedValue.ToString.Trim.Replace("'", "''")
                CadenaTipoTrabajador += "'" & cve & "'"
                If i < ArrCheckH.Count - 1 Then CadenaTipoTrabajador += ","
            Next
            CadenaTipoTrabajador += "))"
        Else
            CadenaTipoTrabajador = "(" & campo & " in (''))"
        End If

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '++                    A G R U P A C I O N  D E L                        ++
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If cmbAgrupar.SelectedIndex = 0 Then
            campo = "CLAVE_DEPTO"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            campo = "CLAVE_CENTRO"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            campo = "CLAVE_PUESTO"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            campo = "CLAVE_SUCURSAL"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            campo = "CLAVE_COMPANIA"
        End If

        ' Only the first three grouping indexes filter on the checked keys; indexes 3 and 4 accept
        ' any non-empty key of their column.
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '++                    F I L T R O   A G R U P A C I O N                 ++
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ArrCheckH = chkAgrupado.CheckedItems
            If ArrCheckH.Count > 0 Then
                CadenaAgrupado = "(" & campo & " in ("
                For i = 0 To ArrCheckH.Count - 1
                    chkAgrupado.SelectedItem = ArrCheckH(i)
                    cve = chkAgrupado.SelectedValue.ToString.Trim.Replace("'", "''")
                    CadenaAgrupado += "'" & cve & "'"
                    If i < ArrCheckH.Count - 1 Then CadenaAgrupado += ","
                Next
                CadenaAgrupado += "))"
            Else
                CadenaAgrupado = "(" & campo & " in (''))"
            End If

        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            CadenaAgrupado = "(" & campo & " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            CadenaAgrupado = "(" & campo & " <> '')"
        End If

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '++                         F I L T R O   A C T I V O                    ++
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If cmbPersonal.SelectedIndex = 0 Then
            CadenaActivo = "(ACTIVO = 'SI')"
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaActivo = "(ACTIVO = 'NO')"
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            CadenaActivo = "(ACTIVO <> '')"
        End If

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '++                   F I L T R O   N O M I N A                          ++
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        CadenaNomina = CStr(cmbNomina.SelectedValue)

    End Sub


    ''' <summary>
    ''' Reloads every company-dependent catalog for the selected company, rebinds the lists and the
    ''' payroll combo, and resets the active and grouping defaults.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)

        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")

        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' Requires the payroll catalog to return at least one row; otherwise setting index 0
        ' throws.
        cmbNomina.SelectedIndex = 0

        cmbPersonal.SelectedIndex = 2

        ' This raises cmbAgrupar_SelectedIndexChanged only if the index actually changes, so the
        ' same rebinding is repeated below to cover the case where it was already 0.
        cmbAgrupar.SelectedIndex = 0
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)
        ' Forces the grouping list fully checked whichever branch selecdeselec took, because that
        ' branch depends on the current caption.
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

    ''' <summary>
    ''' Before the initial load completes, or when the user has no companies, changing the company
    ''' does nothing.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If

    End Sub

    ''' <summary>
    ''' Keeps the range ordered: moving the start past the end drags the end forward. It also runs
    ''' on CloseUp, so choices made in the calendar drop-down are handled as well as focus changes.
    ''' </summary>
    Private Sub dtpDel_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpDel.LostFocus, dtpDel.CloseUp
        If dtpDel.Value > dtpAl.Value Then
            dtpAl.Value = dtpDel.Value
        End If
    End Sub

    ''' <summary>
    ''' The mirror rule: moving the end before the start drags the start back.
    ''' </summary>
    Private Sub dtpAl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpAl.LostFocus, dtpAl.CloseUp
        If dtpAl.Value < dtpDel.Value Then
            dtpDel.Value = dtpAl.Value
        End If
    End Sub
End Class
End Namespace
