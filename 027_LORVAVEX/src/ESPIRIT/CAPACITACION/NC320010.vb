' Collects filter choices for a training-course report and shows the report in a Crystal Reports
' viewer window. On load, the company combo is filled from a catalog scoped to the logged-in user.
' FiltraPorEmpresa then reloads the branch, worker-type, department, position, cost-center,
' employer-registration and course catalogs for the selected company and checks every list item.
' When the accept button is clicked, PreparaFiltro turns the checked items and combo indexes into
' condition strings in SQL IN syntax, held in form fields. btnAceptar_Click_1 passes those strings
' to the main report and to its DET_CURSOS subreport. The lContinua flag keeps company changes
' from reloading catalogs until the first load has finished.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Namespace ESPIRIT.CAPACITACION
Public Class NC320010
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Created in the Load handler and used by FiltraPorEmpresa to fetch the course catalog of the
    ''' selected company.
    ''' </summary>
    Dim mCAPACITACION As CLS_CAPACITACION


    Private da As PROCNASA.DataAccess.DataHelper
    Private dt As System.Data.DataTable
    Private row As DataRow
    ''' <summary>
    ''' Per-company catalogs filled by FiltraPorEmpresa; the department, cost-center, position and
    ''' registration tables are kept so a grouping change can rebind chkAgrupado without fetching
    ''' again.
    ''' </summary>
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtTIPOTRABAJADOR As DataTable
    Private dtDEPARTAMENTOS As DataTable
    Private dtCENTROCOSTO As DataTable
    Private dtPUESTO As DataTable
    Private dtRegPatronal As DataTable
    Private dtCursos As DataTable


    Private CadenaFiltro As String


    ''' <summary>
    ''' Stays False while cmbEmpresa is being bound, so the SelectedIndexChanged events raised
    ''' during binding do not call FiltraPorEmpresa; SetCatalogosGenerales_ calls it once itself and
    ''' then sets this True.
    ''' </summary>
    Private lContinua As Boolean = False
    ''' <summary>
    ''' FiltroEmpresa holds the selected company key; the Cadena fields are rebuilt by PreparaFiltro
    ''' on every accept click.
    ''' </summary>
    Private FiltroEmpresa As String, VerSueldo As String, FiltraSueldo As String, CadenaSucursal As String, CadenaTipoTrabajador As String
    Private CadenaAgrupado As String
    Private CadenaTipoNomina As String, CadenaActivo As String
    ''' <summary>
    ''' Trimmed text of cmbAgrupar, refreshed whenever the grouping changes or the company is
    ''' reloaded.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = ""



    Private Sub NC320010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mCAPACITACION = New CLS_CAPACITACION()

        Dim cmb As New ComboBox

        ' Setting the index raises cmbEstado_SelectedIndexChanged, and index 0 enables the date
        ' range and the evaluated combo before the catalogs load.
        cmbEstado.SelectedIndex = 0


        cmbEvaluados.SelectedIndex = 0


        SetCatalogosGenerales_()

    End Sub


    ''' <summary>
    ''' When the user has at least one company, binds it and enables the filter controls; when the
    ''' catalog is Nothing or empty, disables them and the accept button, so no report can be
    ''' requested. Any exception is shown in a message box.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        Try

            dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

            If Not dtCOMPANIAS Is Nothing Then
                If dtCOMPANIAS.Rows.Count > 0 Then
                    cmbEmpresa.Enabled = True
                    cmbEmpresa.DataSource = dtCOMPANIAS
                    cmbEmpresa.DisplayMember = "nombre_compania"
                    cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                    ' Raises cmbEmpresa_SelectedIndexChanged, but lContinua is still False, so
                    ' nothing reloads here.
                    cmbEmpresa.SelectedIndex = 0
                    cmbPersonal.Enabled = True
                    dtpInicio.Enabled = True
                    dtpFinal.Enabled = True
                    cmbAgrupar.Enabled = True
                    btnSeleccion2.Enabled = True
                    btnSeleccion3.Enabled = True
                    btnSeleccion4.Enabled = True
                    btnAceptar.Enabled = True

                    ' Must follow the ValueMember assignment, because FiltraPorEmpresa reads
                    ' cmbEmpresa.SelectedValue as the company key.
                    FiltraPorEmpresa()
                    ' Start is set before end; if the end date were earlier than today,
                    ' dtpInicio_ValueChanged would move it forward to today.
                    dtpInicio.Value = Now.Date
                    dtpFinal.Value = Now.Date
                    lContinua = True
                Else
                    cmbEmpresa.Enabled = False
                    cmbPersonal.Enabled = False
                    dtpInicio.Enabled = False
                    dtpFinal.Enabled = False
                    cmbAgrupar.Enabled = False
                    btnSeleccion2.Enabled = False
                    btnSeleccion3.Enabled = False
                    btnSeleccion4.Enabled = False
                    btnAceptar.Enabled = False
                End If
            Else
                cmbEmpresa.Enabled = False
                cmbPersonal.Enabled = False
                dtpInicio.Enabled = False
                dtpFinal.Enabled = False
                cmbAgrupar.Enabled = False
                btnSeleccion2.Enabled = False
                btnSeleccion3.Enabled = False
                btnSeleccion4.Enabled = False
                btnAceptar.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales_ : " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Turns Enter into Tab-style focus movement; keys typed in child controls reach this handler
    ''' only when the form's KeyPreview is set.
    ''' </summary>
    Private Sub NC320010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)

        End If
    End Sub

    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        ' Must run first, because it fills the Cadena fields read below.
        PreparaFiltro()
        Dim rpt As New LORVAVEX.NC320010_R

        rpt.SetParameterValue("@CVEMPRESA", FiltroEmpresa.Trim)

        ' CadenaActivo stays "" when cmbPersonal has no selection, since PreparaFiltro handles
        ' only indexes 0 to 2.
        rpt.SetParameterValue("@FiltroActivo", CadenaActivo.Trim)
        rpt.SetParameterValue("@fecha_i", dtpInicio.Value)
        rpt.SetParameterValue("@fecha_f", dtpFinal.Value)
        rpt.SetParameterValue("@FiltroSucursal", CadenaSucursal.Trim)
        rpt.SetParameterValue("@FiltroTipoTrabajador", CadenaTipoTrabajador.Trim)
        rpt.SetParameterValue("@FiltroAgrupado", CadenaAgrupado.Trim)

        ' The CLAVE_CURSO value of the selected course row; Nothing when the course catalog is
        ' empty.
        rpt.SetParameterValue("@CLAVE_CURSO", cmbCursos.SelectedValue)
        ' The combo indexes, not their texts, are sent for @EVALUADOS and @ESTADO, so the report
        ' depends on the order of those combo items.
        rpt.SetParameterValue("@EVALUADOS", cmbEvaluados.SelectedIndex)
        rpt.SetParameterValue("@ESTADO", cmbEstado.SelectedIndex)
        rpt.SetParameterValue("@INFORMACION", "T")

        ' The displayed grouping text is sent, for example "Departamento", not the column name
        ' chosen in PreparaFiltro.
        rpt.SetParameterValue("@CampoAgrupacion", cmbAgrupar.Text.Trim)

        'Se pasan los mismos parametros al subreporte
        rpt.SetParameterValue("@CVEMPRESA", FiltroEmpresa.Trim, "DET_CURSOS")
        ' The third argument names the subreport; every value matches the main report except
        ' @INFORMACION, which is "C" here and "T" above.
        rpt.SetParameterValue("@FiltroActivo", CadenaActivo.Trim, "DET_CURSOS")
        rpt.SetParameterValue("@fecha_i", dtpInicio.Value, "DET_CURSOS")
        rpt.SetParameterValue("@fecha_f", dtpFinal.Value, "DET_CURSOS")
        rpt.SetParameterValue("@FiltroSucursal", CadenaSucursal.Trim, "DET_CURSOS")
        rpt.SetParameterValue("@FiltroTipoTrabajador", CadenaTipoTrabajador.Trim, "DET_CURSOS")
        rpt.SetParameterValue("@FiltroAgrupado", CadenaAgrupado.Trim, "DET_CURSOS")

        rpt.SetParameterValue("@CLAVE_CURSO", cmbCursos.SelectedValue, "DET_CURSOS")
        rpt.SetParameterValue("@EVALUADOS", cmbEvaluados.SelectedIndex, "DET_CURSOS")
        rpt.SetParameterValue("@ESTADO", cmbEstado.SelectedIndex, "DET_CURSOS")
        rpt.SetParameterValue("@INFORMACION", "C", "DET_CURSOS")

        ' ReporteLogon receives the report before it is attached to the viewer; ShowDialog blocks
        ' until the viewer closes.
        Dim reporte As New CR_VISOR
        reporte.ReporteLogon(rpt)
        reporte.crvVisor.ReportSource = rpt
        reporte.ShowDialog()


    End Sub

    ''' <summary>
    ''' Binds a CheckedListBox to a catalog table; callers use it as a statement and re-check the
    ''' items afterwards, since a rebound list starts with nothing checked.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value


    End Function

    ''' <summary>
    ''' One handler serves the three select buttons; the sender's identity picks the list and button
    ''' pair. selecdeselec does not read the third argument.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click

        If sender Is btnSeleccion2 Then
            selecdeselec(Me.chkSucursales, Me.btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(Me.chkTipoTrabajador, Me.btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(Me.chkAgrupado, Me.btnSeleccion4, 1)
        End If


    End Sub

    ''' <summary>
    ''' Toggles a whole list. If nothing is checked, or the label starts with "S", all items are
    ''' checked and "S" becomes "Des" (for example "Sel" becomes "Desel"); otherwise all items are
    ''' cleared and "Desel" returns to "Sel".
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)

        Dim text As String = Mid(boton.Text, 1, 1)

        ' An empty check set always leads to checking everything, whatever the label says. Or
        ' evaluates both sides, which is harmless here.
        If chkList.CheckedItems.Count = 0 _
            Or text = "S" Then
            CheckListItems_(chkList)
            ' Replace touches only uppercase "S", and a label already starting with "Des" has
            ' none, so repeating this call leaves it unchanged.
            boton.Text = boton.Text.Replace("S", "Des")

        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

    End Sub

    ''' <summary>
    ''' For an empty list the loop runs from 0 to -1 and does nothing.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim iIdx As Integer
        For iIdx = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(iIdx, CheckState.Checked)
            chkList.SetItemChecked(iIdx, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim iIdx As Integer
        For iIdx = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(iIdx, CheckState.Unchecked)
            chkList.SetItemChecked(iIdx, False)
        Next
    End Sub

    ''' <summary>
    ''' The four grouping texts that have a catalog rebind chkAgrupado, check all items and enable
    ''' the list. PreparaFiltro reads the grouping by index (0, 1, 2 and 5 use the list), so the
    ''' order of cmbAgrupar's items must match these texts.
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
        ElseIf cmbAgrupar.Text = "Registro Patronal" Then

            infoLstconceptos(chkAgrupado, dtRegPatronal, "descripcion_registro", "registro_patronal")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True

        Else
            ' Other groupings leave the previous binding in place but unchecked and disabled;
            ' PreparaFiltro builds a non-empty-column condition for them instead of reading the
            ' list.
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If

        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim()

    End Sub

    ''' <summary>
    ''' Builds the filter strings. For example, branches "01" and "O'X" checked give
    ''' "(CLAVE_SUCURSAL IN ('01','O''X'))". If no branch or worker type is checked, its string
    ''' becomes two single quotes, and if no grouping item is checked CadenaAgrupado becomes "".
    ''' Leading spaces are trimmed by the caller.
    ''' </summary>
    Private Sub PreparaFiltro()
        CadenaSucursal = ""
        CadenaTipoTrabajador = ""
        CadenaAgrupado = ""
        CadenaTipoNomina = ""
        CadenaActivo = ""
        Dim campo As String, chk As CheckedListBox.CheckedItemCollection, dato As String
        Dim i As Integer
        Try

            campo = "CLAVE_SUCURSAL"
            chk = chkSucursales.CheckedItems
            If chk.Count > 0 Then
                CadenaSucursal = "(" & campo & " IN ("
                For i = 0 To chk.Count - 1
                    ' The checked items are bound rows, so each one is selected in turn to read
                    ' its ValueMember key through SelectedValue; the list's selection ends on the
                    ' last checked item.
                    chkSucursales.SelectedItem = chk.Item(i)
                    ' Single quotes are doubled so a key stays inside its quoted literal.
                    dato = chkSucursales.SelectedValue.ToString.Trim.Replace("'", "''")
                    CadenaSucursal &= "'" & dato & "'"
                    If i < chk.Count - 1 Then
                        CadenaSucursal &= ","
                    End If
                Next
                CadenaSucursal &= "))"
            Else
                CadenaSucursal = "''"
            End If

            campo = "CLAVE_FACTOR"
            chk = chkTipoTrabajador.CheckedItems
            If chk.Count > 0 Then
                CadenaTipoTrabajador = " (" & campo & " IN ("
                For i = 0 To chk.Count - 1
                    chkTipoTrabajador.SelectedItem = chk.Item(i)
                    dato = chkTipoTrabajador.SelectedValue.ToString.Trim.Replace("'", "''")

                    CadenaTipoTrabajador &= "'" & dato & "'"
                    If i < chk.Count - 1 Then
                        CadenaTipoTrabajador &= ","
                    End If
                Next
                CadenaTipoTrabajador &= "))"
            Else
                CadenaTipoTrabajador = "''"
            End If


            ' Maps the grouping index to a column; an index outside 0 to 5 matches no branch
            ' below, and CadenaAgrupado stays "".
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
            ElseIf cmbAgrupar.SelectedIndex = 5 Then
                campo = "REG_PATRONAL"
            End If

            If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Or cmbAgrupar.SelectedIndex = 5 Then
                chk = chkAgrupado.CheckedItems
                If chk.Count > 0 Then
                    CadenaAgrupado = " (" & campo & " IN ("
                    For i = 0 To chk.Count - 1
                        chkAgrupado.SelectedItem = chk.Item(i)
                        dato = chkAgrupado.SelectedValue.ToString.Trim.Replace("'", "''")
                        CadenaAgrupado &= "'" & dato & "'"
                        If i < chk.Count - 1 Then
                            CadenaAgrupado &= ","
                        End If
                    Next
                    CadenaAgrupado &= "))"
                Else
                    CadenaAgrupado = ""
                End If
            ElseIf cmbAgrupar.SelectedIndex = 3 Then
                ' Branch and company groupings have no item list, so they only require the column
                ' to be non-empty.
                CadenaAgrupado = " (" & campo & " <> '')"
            ElseIf cmbAgrupar.SelectedIndex = 4 Then
                CadenaAgrupado = " (" & campo & " <> '')"
            End If

            ' Index 0 keeps active staff, 1 inactive staff, and 2 any non-empty value;
            ' FiltraPorEmpresa defaults to 2.
            If cmbPersonal.SelectedIndex = 0 Then
                CadenaActivo = " (ACTIVO = 'SI')"
            ElseIf cmbPersonal.SelectedIndex = 1 Then
                CadenaActivo = " (ACTIVO = 'NO')"
            ElseIf cmbPersonal.SelectedIndex = 2 Then
                CadenaActivo = " (ACTIVO <> '')"
            End If

        Catch ex As Exception
            MessageBox.Show("PreparaFiltro : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reloads every company-dependent catalog and resets the list selections and defaults; it runs
    ''' at load time and on each company change once lContinua is True.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        Try
            FiltroEmpresa = cmbEmpresa.SelectedValue

            dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
            infoLstconceptos(Me.chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

            dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
            infoLstconceptos(Me.chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

            dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
            dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
            dtCENTROCOSTO = CLS_CAPACITACION.GetCatCentroCosto(FiltroEmpresa.Trim, "")
            dtRegPatronal = CLS_CATALOGOS.GetCatalogoRegistrosPatronalesPfl(gUSUARIO.Login, FiltroEmpresa)

            dtCursos = mCAPACITACION.GetCatalogoCursosTodosByEmpresa(FiltroEmpresa.Trim)
            cmbCursos.DataSource = dtCursos
            cmbCursos.DisplayMember = "nombre_curso"
            cmbCursos.ValueMember = "CLAVE_CURSO"
            ' Guards against an empty course catalog, where index 0 would throw.
            If cmbCursos.Items.Count > 0 Then cmbCursos.SelectedIndex = 0

            cmbPersonal.SelectedIndex = 2
            ' Raises cmbAgrupar_SelectedIndexChanged only if the index actually changes; the block
            ' below repeats that handler's work so the grouping list is bound for the new company
            ' either way.
            cmbAgrupar.SelectedIndex = 0

            ' The lists were just rebound and have nothing checked, so each toggle checks all
            ' items and moves its label to the "Des" form.
            selecdeselec(Me.chkSucursales, Me.btnSeleccion2, 1)
            selecdeselec(Me.chkTipoTrabajador, Me.btnSeleccion3, 1)
            selecdeselec(Me.chkAgrupado, Me.btnSeleccion4, 1)

            CheckListItems_(chkAgrupado)
            ' Every item is checked, so the button label starts with "Des" and the next click
            ' clears them.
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

            ElseIf cmbAgrupar.Text = "Registro Patronal" Then

                infoLstconceptos(chkAgrupado, dtRegPatronal, "descripcion_registro", "registro_patronal")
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

            cmbOpcionSeleccionada = cmbAgrupar.Text.Trim()

        Catch ex As Exception
            MessageBox.Show("FiltraPorEmpresa : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ignores the events raised while cmbEmpresa is first bound.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Keeps start no later than end. For example, moving start to the 10th while end is the 5th
    ''' sets end to the 10th; dtpFinal_ValueChanged then finds the two dates equal and changes
    ''' nothing, so the handlers do not loop.
    ''' </summary>
    Private Sub dtpInicio_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpInicio.ValueChanged
        If dtpInicio.Value > dtpFinal.Value Then
            dtpFinal.Value = dtpInicio.Value
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the start-date rule: an end date before the start pulls the start back to it.
    ''' </summary>
    Private Sub dtpFinal_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFinal.ValueChanged
        If dtpFinal.Value < dtpInicio.Value Then
            dtpInicio.Value = dtpFinal.Value
        End If
    End Sub


    ''' <summary>
    ''' Only state index 0 enables the date range and the evaluated combo. The report still receives
    ''' the dates and the evaluated index in the other states. This also overrides the enabling done
    ''' in SetCatalogosGenerales_ whenever the state changes.
    ''' </summary>
    Private Sub cmbEstado_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEstado.SelectedIndexChanged

        Label6.Enabled = IIf(cmbEstado.SelectedIndex = 0, True, False)
        Label7.Enabled = IIf(cmbEstado.SelectedIndex = 0, True, False)
        dtpInicio.Enabled = IIf(cmbEstado.SelectedIndex = 0, True, False)
        dtpFinal.Enabled = IIf(cmbEstado.SelectedIndex = 0, True, False)
        Label8.Enabled = IIf(cmbEstado.SelectedIndex = 0, True, False)
        cmbEvaluados.Enabled = IIf(cmbEstado.SelectedIndex = 0, True, False)

    End Sub
End Class
End Namespace
