' A Windows Forms screen that lets a user pick a company, payroll type, branches and payroll
' concepts, then queries accumulated payroll amounts through one of four stored procedures and
' shows them in a grid that can be exported to Excel. On load it builds the catalogs in a chain:
' company feeds exercises, payroll types and branches; payroll type feeds periods; concept type
' feeds the concept list. The radio buttons run through ValidaCheckSeleccionado, which sets the
' report code tipo_rpt and the payroll filter Filtro_TN and then reloads payroll types. The report
' button validates input, turns checked list items into SQL text fragments, and passes them to
' SetAcumulados, which chooses the procedure. The flags lContinua and lContinua2 hold back event
' handlers while the load runs, and nearly every filter change calls DesabilitaConsulta so shown
' results never disagree with the current filters.
Imports System.Globalization
Imports System.Data.SqlClient
Imports System.Threading
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.MINETRA.WinForms.Common.Classes


Namespace ESPIRIT.REPNOM
Public Class NR9W0013

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "Declaraciones"

    ''' <summary>
    ''' Result of the last query and the table bound to dgDatos; SetAcumulados sets it back to
    ''' Nothing before each query.
    ''' </summary>
    Private dtACUMULADOS As DataTable
    Private dtPERIODOS As DataTable
    Private dtCONCEPTOS As DataTable
    Private dtMESES As DataTable
    Private dtBIMESTRES As DataTable
    Private dtEJERCICIOS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtTIPOSNOMINA As DataTable
    Private dtCOMPANIAS As DataTable
    Private dtTIPOSFINIQUITOS As DataTable

    ''' <summary>
    ''' Report code set by ValidaCheckSeleccionado: "P" current period, "RP" current period in
    ''' summary mode, "M" monthly, "B" bimonthly, "A" annual, "F" settlements. It is passed to the
    ''' procedures, picks the branch field in btnReporte_Click and triggers the period table check
    ''' in ValidaDatos.
    ''' </summary>
    Private tipo_rpt As String
    ''' <summary>
    ''' Procedure value of the chosen bimester, "bimestre_1" to "bimestre_6", written only by
    ''' cmbBimestre_SelectedIndexChanged.
    ''' </summary>
    Private bimestre As String
    ''' <summary>
    ''' Comma list of checked months or bimesters from lstMesBimAnio, or the word "anual" for the
    ''' annual summary.
    ''' </summary>
    Private seleccion_mesBimAnio As String
    ''' <summary>
    ''' Concept filter fragment such as " ('C1','C2')", built from the checked concepts.
    ''' </summary>
    Private conceptos As String
    Private tipoPDC As String
    Private sucursales As String
    ''' <summary>
    ''' Toggle states of the three select-all buttons; seleccionarTodo flips the state it is given
    ''' and returns the new one, which is stored back here.
    ''' </summary>
    Private lSeleccionado As Boolean = False
    Private lSeleccionado2 As Boolean = False
    Private lSeleccionado3 As Boolean = False

    Private da As PROCNASA.DataAccess.DataHelper
    Private dt As DataTable
    ''' <summary>
    ''' Becomes True only after SetCatalogosGenerales_ finishes, so the payroll and period handlers
    ''' and the payroll reload in ValidaCheckSeleccionado ignore the bindings made while the form
    ''' loads.
    ''' </summary>
    Private lContinua As Boolean = False
    ''' <summary>
    ''' Becomes True as the last step of the load; it gates the company change handler and the
    ''' calculation check in ValidaCheckSeleccionado.
    ''' </summary>
    Private lContinua2 As Boolean = False
    ''' <summary>
    ''' "N" in current period mode and "T" in every other mode; CargaTiposNomina passes it to the
    ''' payroll type catalog.
    ''' </summary>
    Private Filtro_TN As String
    Private mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO

    ''' <summary>
    ''' Key of the selected company, trimmed and passed to every catalog query and procedure.
    ''' </summary>
    Private FiltroEmpresa As String

    ''' <summary>
    ''' Parenthesised SQL list of concept keys built by TomaConceptosPARAMS; it must be filled
    ''' before any call to GetCatalogoConceptosPDC, which trims it.
    ''' </summary>
    Private _FiltraCon2SN As String
    Private _FiltraConIETU As String

    ''' <summary>
    ''' Row count shown in Label14; ExportaDataGridToExcel uses it as the progress bar maximum.
    ''' </summary>
    Private _registrosTotal As Integer

    ''' <summary>
    ''' Branch column named in the branch filter; it depends on whether the settlements report is
    ''' chosen.
    ''' </summary>
    Private _cmpSuc As String
    ''' <summary>
    ''' Set by ValidaEsNorberia; decides whether the operation combo is shown and which index it
    ''' starts at.
    ''' </summary>
    Private OPERACION As Boolean

#End Region


    ''' <summary>
    ''' The order of steps matters: ValidaEsNorberia sets cmbOperacion before FiltraporEmpresa reads
    ''' its text, and TomaConceptosPARAMS must fill the concept filters before any concept catalog
    ''' is loaded.
    ''' </summary>
    Private Sub NR9W0013_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strCopy As String
        Dim strVersion As String

        strCopy = My.Application.Info.Copyright.ToString.Trim
        strVersion = "19.11.13.1217"
        sbpMensaje.Text = strVersion.Trim
        ValidaEsNorberia()
        TomaConceptosPARAMS()
        ' Selecting the first concept type can raise cmbTipoConcepto_SelectedIndexChanged, which
        ' sets tipoPDC and loads the concept list.
        cmbTipoConcepto.SelectedIndex = 0
        chkIncluirCeros.Checked = False
        Filtro_TN = "N" 'Filtra todas las nominas (NORMAL)

        cmbEstadoFin.SelectedIndex = 0
        cmbTipoAcum.SelectedIndex = 0

        ProgressBar1.Visible = False
        Label17.Visible = False

        ' Catalogs are bound before lContinua turns True, so the SelectedValueChanged and
        ' SelectedIndexChanged handlers fired by these bindings return at once.
        SetCatalogosGenerales_()
        lContinua = True

        pnlMesBimAnio.Visible = False
        pnlMesBimAnio.SendToBack()

        ' The month combo follows the current month: in March, Month is 3 and the index is 2.
        cmbMes.SelectedIndex = Date.Now.Month - 1
        ' Setting the bimester index raises cmbBimestre_SelectedIndexChanged, which gives the
        ' bimestre field its first value.
        setAnioBimestre()
        ' Turned on last so that the company change handler does not run FiltraporEmpresa a second
        ' time during the load.
        lContinua2 = True

    End Sub

    ''' <summary>
    ''' Reloads the payroll type combo for the user, company and Filtro_TN, then refreshes periods.
    ''' When the catalog is empty the combo is left unbound and periods are not touched.
    ''' </summary>
    Private Sub CargaTiposNomina()

        Dim dt As DataTable


        dt = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, Filtro_TN.Trim)

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

            ' The catalog is queried a second time for the binding; choosing index 0 can raise
            ' cmbNomina_SelectedValueChanged, which also refreshes periods.
            cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, Filtro_TN.Trim)
            cmbNomina.DisplayMember = "descripcion"
            cmbNomina.ValueMember = "CLAVE_NOMINA"
            cmbNomina.SelectedIndex = 0

            FiltraPeriodos()
        Else

            cmbNomina.DataSource = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Loads the companies the user may see. With at least one, it enables the inputs, fills the
    ''' settlement types, runs the company and payroll cascades and loads the concept list with
    ''' every item checked; with none, every input stays disabled.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then

            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            Call HabilitaDesa(True)
            ' FiltroEmpresa must hold a value before FiltraporEmpresa and FiltraNomina, which both
            ' trim it.
            FiltroEmpresa = cmbEmpresa.SelectedValue

            dtTIPOSFINIQUITOS = CLS_CATALOGOS.GetCatalogoTiposDeFiniquitos()

            cmbTipoFiniquito.DataSource = dtTIPOSFINIQUITOS
            cmbTipoFiniquito.DisplayMember = "descripcion2"
            cmbTipoFiniquito.ValueMember = "CLAVE_FINIQUITO"

            FiltraporEmpresa()
            FiltraNomina()

            ' The concept type is coded by the first character of the combo text; this same
            ' character is later sent as @tipoconcepto.
            tipoPDC = Mid(cmbTipoConcepto.Text, 1, 1)

            dtCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptosPDC(tipoPDC, _FiltraCon2SN.Trim, _FiltraConIETU)

            ' The month and bimester tables must exist before SetMesBim binds one of them to
            ' lstMesBimAnio.
            SetTablasMesBim()

            lstConceptos.DataSource = dtCONCEPTOS
            lstConceptos.DisplayMember = "clave_nombre"
            lstConceptos.ValueMember = "CLAVE_CONCEPTO"

            ' All concepts start checked, but lSeleccionado2 stays False, so the first click on
            ' btnSeleccionar2 checks everything again and only the second click clears it.
            Call CheckAllListItems(lstConceptos)
            ValidaCheckSeleccionado()

        Else

            HabilitaDesa(False)

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds everything that hangs off the company: exercises for the company and operation
    ''' text, payroll types (this catalog does not use Filtro_TN), periods and branches, with every
    ''' branch checked. The branch list is rebound only when its catalog returns rows.
    ''' </summary>
    Private Sub FiltraporEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosAcumuladosEmpresaByOrigen(FiltroEmpresa.Trim, cmbOperacion.Text.Trim)
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"

        dtTIPOSNOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbNomina.DataSource = dtTIPOSNOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        FiltraPeriodos()

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)

        If dtSUCURSALES IsNot Nothing AndAlso dtSUCURSALES.Rows.Count > 0 Then

            chkLSucursal.DataSource = dtSUCURSALES
            chkLSucursal.DisplayMember = "nombre_sucursal"
            chkLSucursal.ValueMember = "CLAVE_SUCURSAL"

            Call CheckAllListItems(chkLSucursal)

        End If

    End Sub

    Private Sub NR9W0013_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control in tab order, like the Tab key.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    ''' <summary>
    ''' Both radio buttons raise CheckedChanged when they are checked and when they are cleared, so
    ''' one switch runs this handler twice. Each branch goes back to the current period option.
    ''' Summary mode shows the month and bimester panel, disables the settlement option and turns
    ''' off the accumulation type and zero options.
    ''' </summary>
    Private Sub rbsRPT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbConceptos.CheckedChanged, rbMesBimAnio.CheckedChanged

        If rbConceptos.Checked Then

            rbPeriodoActual.Enabled = True
            rbFiniquitos.Enabled = True

            ' Checking rbPeriodoActual here can raise rbs_CheckedChanged, which runs
            ' ValidaCheckSeleccionado as well.
            rbPeriodoActual.Checked = True
            pnlMesBimAnio.Visible = False
            pnlMesBimAnio.SendToBack()
            cmbEstadoFin.Enabled = False
            Label15.Enabled = True
            cmbTipoAcum.Enabled = True
            chkIncluirCeros.Enabled = True


        ElseIf rbMesBimAnio.Checked Then

            rbPeriodoActual.Enabled = True
            rbFiniquitos.Enabled = False
            cmbEstadoFin.Enabled = False
            rbPeriodoActual.Checked = True
            pnlMesBimAnio.Visible = True
            pnlMesBimAnio.BringToFront()
            Label15.Enabled = False
            cmbTipoAcum.Enabled = False
            chkIncluirCeros.Enabled = False

        End If

        ValidaCheckSeleccionado()

        DesabilitaConsulta()

    End Sub

    Private Sub rbs_CheckedChanged(sender As Object, e As EventArgs) Handles rbAnual.CheckedChanged, rbBimestral.CheckedChanged, _
            rbMensual.CheckedChanged, rbPeriodoActual.CheckedChanged

        ' Each of these radio buttons also raises the event when it is cleared, so one change of
        ' option runs this handler twice; the second run finds the new option checked.
        ValidaCheckSeleccionado()

        DesabilitaConsulta()

    End Sub

    Private Sub cmbBimestre_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBimestre.SelectedIndexChanged

        ' Maps the combo index to a label and procedure value; for example index 2 gives "Mayo -
        ' Junio" and "bimestre_3". An index of -1 leaves bimestre as it was.
        Select Case cmbBimestre.SelectedIndex

            Case 0

                lblBimestre.Text = "Enero - Febrero"
                bimestre = "bimestre_1"

            Case 1

                lblBimestre.Text = "Marzo - Abril"
                bimestre = "bimestre_2"

            Case 2

                lblBimestre.Text = "Mayo - Junio"
                bimestre = "bimestre_3"

            Case 3

                lblBimestre.Text = "Julio - Agosto"
                bimestre = "bimestre_4"

            Case 4

                lblBimestre.Text = "Septiembre - Octubre"
                bimestre = "bimestre_5"

            Case 5

                lblBimestre.Text = "Noviembre - Diciembre"
                bimestre = "bimestre_6"

        End Select

        DesabilitaConsulta()

    End Sub

    Private Sub btns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccionar1.Click, _
                btnSeleccionar2.Click, btnSeleccionar3.Click

        ' Each button toggles its own list and keeps its own state flag, so the three lists toggle
        ' on their own.
        If sender Is btnSeleccionar1 Then

            lSeleccionado = seleccionarTodo(lstMesBimAnio, btnSeleccionar1, lSeleccionado)

        ElseIf sender Is btnSeleccionar2 Then

            lSeleccionado2 = seleccionarTodo(lstConceptos, btnSeleccionar2, lSeleccionado2)

        ElseIf sender Is btnSeleccionar3 Then

            lSeleccionado3 = seleccionarTodo(chkLSucursal, btnSeleccionar3, lSeleccionado3)

        End If

    End Sub

    ''' <summary>
    ''' Builds the branch, month and concept fragments from the checked lists, then runs
    ''' SetAcumulados. The button is disabled while the query runs and enabled again on success or
    ''' error; when ValidaDatos fails it is left as it was.
    ''' </summary>
    Private Sub btnReporte_Click(sender As System.Object, e As System.EventArgs) Handles btnReporte.Click

        Try

            If ValidaDatos() Then

                btnReporte.Enabled = False

                ' The settlement report filters on a.CLAVE_SUCURSAL and every other report on
                ' t.cve111. With branches 01 and 05 checked, armaCadenaSQL returns " AND (t.cve111
                ' IN ('01','05'" and the next line closes both parentheses.
                _cmpSuc = IIf(tipo_rpt = "F", "a.CLAVE_SUCURSAL", "t.cve111")
                sucursales = armaCadenaSQL(chkLSucursal, " AND (" & _cmpSuc & " IN (", "'")
                sucursales += "))"

                If rbConceptos.Checked Then

                    ' In concept mode the month keys are quoted. When none are checked,
                    ' armaCadenaSQL returns " ", and SetAcumulados replaces it with the month
                    ' combo text.
                    seleccion_mesBimAnio = armaCadenaSQL(lstMesBimAnio, "", "'")

                    conceptos = armaCadenaSQL(lstConceptos, " (", "'")
                    conceptos += ")"

                ElseIf rbMesBimAnio.Checked Then

                    If rbMensual.Checked Or rbBimestral.Checked Then
                        ' Monthly and bimonthly summaries send the keys unquoted, such as
                        ' "febrero,marzo" or "bimestre_1,bimestre_2".
                        seleccion_mesBimAnio = armaCadenaSQL(lstMesBimAnio, "", "")
                        conceptos = armaCadenaSQL(lstConceptos, " (", "'")
                        conceptos += ")"
                    End If

                    If rbAnual.Checked Then
                        seleccion_mesBimAnio = "anual"
                        conceptos = armaCadenaSQL(lstConceptos, " (", "'")
                        conceptos += ")"
                    End If

                    ' The current period summary rebuilds only the concept list;
                    ' seleccion_mesBimAnio keeps its last value and the RP procedure does not
                    ' receive it.
                    If rbPeriodoActual.Checked Then
                        conceptos = armaCadenaSQL(lstConceptos, " (", "'")
                        conceptos += ")"
                    End If

                End If

                SetAcumulados()

                btnReporte.Enabled = True

            End If

        Catch ex As Exception
            btnReporte.Enabled = True
            MessageBox.Show("btnReporte_Click : " & ex.Message)
        Finally

            Me.Enabled = True

        End Try

    End Sub

    ''' <summary>
    ''' Exports through CLS_Excel, not through ExportaDataGridToExcel, and disables the form for the
    ''' length of the call.
    ''' </summary>
    Private Sub btnExportar_Click(sender As System.Object, e As System.EventArgs) Handles btnExportar.Click

        Me.Enabled = False
        CLS_Excel.ExportAndOpenExcelFile(Me.dgDatos)
        Me.Enabled = True

    End Sub

    Private Sub btnCerrar_Click(sender As System.Object, e As System.EventArgs) Handles btnCerrar.Click

        ' Disposing the form closes it and releases its controls.
        Me.Dispose(True)

    End Sub

    ''' <summary>
    ''' This chooses one procedure. Concept type 8 always uses the MELRETIX procedure, whatever report
    ''' kind is selected. Otherwise the concept report uses XConcepto, and the summary uses
    ''' XMesBimAnio for month, bimonth or year. The current period is used only when tipo_rpt is
    ''' "RP". In any other case dtACUMULADOS stays Nothing and the grid is cleared.
    ''' </summary>
    Private Sub SetAcumulados()

        Dim dtTableStyle As New DataGridTableStyle
        Dim strIncluyeCeros As String
        Dim strIncluyeTotalesCeros As String
        Dim strTipoFini As String
        Dim strAgrupar As String
        strAgrupar = IIf(chkAgrupar.Checked, "SI", "NO")

        Dim dtPorConcepto As DataTable
        dtPorConcepto = CLS_CATALOGOS.GetCatalogoConceptosPDC(tipoPDC, _FiltraCon2SN.Trim, _FiltraConIETU)

        ' Starts from Nothing so that a case that matches no branch below shows an empty grid and
        ' not the previous result.
        dtACUMULADOS = Nothing

        strIncluyeCeros = IIf(chkIncluirCeros.Checked, "SI", "NO")
        strIncluyeTotalesCeros = IIf(ChkTotalesCeros.Checked, "SI", "NO")
        strTipoFini = cmbTipoFiniquito.SelectedValue

        If tipoPDC.Trim = "8" Then '(DECLARACION ANUAL DEDUCCIONES)

            dtACUMULADOS = GetAcumuladosMELRETIX(cmbEjercicio.Text.Trim, cmbNomina.SelectedValue, sucursales, FiltroEmpresa.Trim)

        Else

            If rbConceptos.Checked Then

                ' armaCadenaSQL returns " " when no month is checked, and this trims to empty, so
                ' the month combo text, for example "Marzo", is sent instead.
                If seleccion_mesBimAnio.Trim = "" Then
                    seleccion_mesBimAnio = cmbMes.Text.Trim
                End If

                ' The year text is converted to the Integer parameter, and a non-numeric year
                ' raises an error caught in btnReporte_Click. The fin-state, accumulation type and
                ' operation values go to the procedure as combo positions, not as text, so
                ' reordering the items of those combos changes what the procedure receives.
                dtACUMULADOS = GetAcumuladosXConcepto(tipo_rpt, cmbEjercicio.Text.Trim, seleccion_mesBimAnio, bimestre, _
                                            cmbPeriodos.Text.Trim, conceptos, cmbNomina.SelectedValue, sucursales, cmbEstadoFin.SelectedIndex, FiltroEmpresa.Trim, _
                                            cmbTipoAcum.SelectedIndex, strIncluyeCeros.Trim, strTipoFini.Trim, strIncluyeTotalesCeros.Trim, Mid(cmbTipoConcepto.Text.Trim, 1, 1), _
                                            cmbOperacion.SelectedIndex, strAgrupar.Trim)

            ElseIf rbMesBimAnio.Checked Then

                If rbMensual.Checked Or rbBimestral.Checked Or rbAnual.Checked Then
                    dtACUMULADOS = GetAcumuladosXMesBimAnio(tipo_rpt, cmbEjercicio.Text.Trim, seleccion_mesBimAnio, _
                                                        conceptos, cmbNomina.SelectedValue, sucursales, FiltroEmpresa.Trim, cmbOperacion.SelectedIndex, Mid(cmbTipoConcepto.Text.Trim, 1, 1), strAgrupar.Trim)
                End If


                If rbPeriodoActual.Checked Then

                    If tipo_rpt = "RP" Then
                        dtACUMULADOS = GetAcumuladosXConceptoResPeriodo(tipo_rpt, cmbPeriodos.Text.Trim, conceptos, cmbNomina.SelectedValue.Trim, _
                                                                        sucursales, FiltroEmpresa.Trim, Mid(cmbTipoConcepto.Text.Trim, 1, 1), strAgrupar.Trim)

                    End If

                End If

            End If

        End If

        ' The concept report count leaves one row of the result out, so 101 returned rows show as
        ' "Registros: 100". The format adds thousands separators, so 1234 becomes "1,234".
        _registrosTotal = 0
        If dtACUMULADOS IsNot Nothing AndAlso dtACUMULADOS.Rows.Count > 0 Then

            ' The grid columns must be rebuilt before binding, because each procedure returns a
            ' different set of columns.
            llenacolummnas(dtACUMULADOS)

            ' The old binding is cleared before the new table is bound.
            dgDatos.DataSource = Nothing
            dgDatos.DataSource = dtACUMULADOS
            ' Turning off auto width lets BestFitColumns size each column to its content and not
            ' squeeze the columns into the grid width.
            GridView1.OptionsView.ColumnAutoWidth = False
            GridView1.BestFitColumns()
            ' Lets the grid paint before the modal message box appears.
            Application.DoEvents()

            btnExportar.Enabled = True
            If rbConceptos.Checked = True Then
                _registrosTotal = dtACUMULADOS.Rows.Count - 1
            Else
                _registrosTotal = dtACUMULADOS.Rows.Count
            End If
        Else
            _registrosTotal = 0
            dgDatos.DataSource = Nothing
            btnExportar.Enabled = False
        End If

        Label14.Text = "Registros: " & Format(_registrosTotal, "#,##0")
        ' The success message appears even when no rows came back.
        MessageBox.Show("Consulta Realiza Satisfactoriamente", "Realizando Consulta", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Builds two in-memory tables with Descripcion and Valor columns for lstMesBimAnio. Valor is
    ''' what armaCadenaSQL joins into seleccion_mesBimAnio, so these strings must match what the
    ''' summary procedure expects; the bimester values are the same strings that cmbBimestre writes
    ''' to bimestre.
    ''' </summary>
    Private Sub SetTablasMesBim()

        Dim dr As DataRow
        Dim dc As DataColumn

        dtMESES = New DataTable
        dtBIMESTRES = New DataTable

        dc = New DataColumn("Descripcion")
        dc.DataType = GetType(String)
        dtMESES.Columns.Add(dc)

        dc = New DataColumn("Valor")
        dc.DataType = GetType(String)
        dtMESES.Columns.Add(dc)

        dc = New DataColumn("Descripcion")
        dc.DataType = GetType(String)
        dtBIMESTRES.Columns.Add(dc)

        dc = New DataColumn("Valor")
        dc.DataType = GetType(String)
        dtBIMESTRES.Columns.Add(dc)

        dr = dtMESES.NewRow()
        dr("Descripcion") = "Enero"
        dr("Valor") = "Enero"
        dtMESES.Rows.Add(dr)

        dr = dtMESES.NewRow()
        dr("Descripcion") = "Febrero"
        dr("Valor") = "febrero"
        dtMESES.Rows.Add(dr)

        dr = dtMESES.NewRow()
        dr("Descripcion") = "Marzo"
        dr("Valor") = "marzo"
        dtMESES.Rows.Add(dr)

        dr = dtMESES.NewRow()
        dr("Descripcion") = "Abril"
        dr("Valor") = "abril"
        dtMESES.Rows.Add(dr)

        dr = dtMESES.NewRow()
        dr("Descripcion") = "Mayo"
        dr("Valor") = "mayo"
        dtMESES.Rows.Add(dr)

        dr = dtMESES.NewRow()
        dr("Descripcion") = "Junio"
        dr("Valor") = "junio"
        dtMESES.Rows.Add(dr)

        dr = dtMESES.NewRow()
        dr("Descripcion") = "Julio"
        dr("Valor") = "julio"
        dtMESES.Rows.Add(dr)

        dr = dtMESES.NewRow()
        dr("Descripcion") = "Agosto"
        dr("Valor") = "agosto"
        dtMESES.Rows.Add(dr)

        dr = dtMESES.NewRow()
        dr("Descripcion") = "Septiembre"
        dr("Valor") = "septiembre"
        dtMESES.Rows.Add(dr)

        dr = dtMESES.NewRow()
        dr("Descripcion") = "Octubre"
        dr("Valor") = "octubre"
        dtMESES.Rows.Add(dr)

        dr = dtMESES.NewRow()
        dr("Descripcion") = "Noviembre"
        dr("Valor") = "noviembre"
        dtMESES.Rows.Add(dr)

        dr = dtMESES.NewRow()
        dr("Descripcion") = "Diciembre"
        dr("Valor") = "diciembre"
        dtMESES.Rows.Add(dr)

        dr = dtBIMESTRES.NewRow()
        dr("Descripcion") = "Bimestre 1"
        dr("Valor") = "bimestre_1"
        dtBIMESTRES.Rows.Add(dr)

        dr = dtBIMESTRES.NewRow()
        dr("Descripcion") = "Bimestre 2"
        dr("Valor") = "bimestre_2"
        dtBIMESTRES.Rows.Add(dr)

        dr = dtBIMESTRES.NewRow()
        dr("Descripcion") = "Bimestre 3"
        dr("Valor") = "bimestre_3"
        dtBIMESTRES.Rows.Add(dr)

        dr = dtBIMESTRES.NewRow()
        dr("Descripcion") = "Bimestre 4"
        dr("Valor") = "bimestre_4"
        dtBIMESTRES.Rows.Add(dr)

        dr = dtBIMESTRES.NewRow()
        dr("Descripcion") = "Bimestre 5"
        dr("Valor") = "bimestre_5"
        dtBIMESTRES.Rows.Add(dr)

        dr = dtBIMESTRES.NewRow()
        dr("Descripcion") = "Bimestre 6"
        dr("Valor") = "bimestre_6"
        dtBIMESTRES.Rows.Add(dr)

    End Sub

    ''' <summary>
    ''' Binds the month table for the monthly option and the bimester table for the bimonthly
    ''' option. For any other option the list keeps whatever table it had, and only the member names
    ''' are set again.
    ''' </summary>
    Private Sub SetMesBim()

        If rbMensual.Checked Then

            lstMesBimAnio.DataSource = dtMESES

        ElseIf rbBimestral.Checked Then

            lstMesBimAnio.DataSource = dtBIMESTRES

        End If

        lstMesBimAnio.DisplayMember = "Descripcion"
        lstMesBimAnio.ValueMember = "Valor"


    End Sub

    ''' <summary>
    ''' Writes the grid to a new Excel workbook through late-bound COM automation. The columns come
    ''' from the first table style of the DataGrid, with room for 501, since the arrays run from 0
    ''' to 500. Each header is looked up in dbENC49 to become "key-description", and each row is
    ''' then written by its mapping name, with a label and progress bar showing progress.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim dre As DataRow
        Dim cell As Integer
        Dim objExcel As Object
        Dim dtstyle As DataGridTableStyle
        Dim cstyle As DataGridColumnStyle
        Dim Columnas(500) As String
        Dim ConceptosNom(500) As String
        Dim NumColumnas As Integer

        Dim strConcepto As String
        Dim strCveConcNom As String

        Dim reg As Integer
        Dim r, k As Integer

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Label17.Visible = True
            Label17.Enabled = True
            Label17.Text = "Preparando Interface a EXCEL"
            Application.DoEvents()
            reg = 1
            cell = 0
            NumColumnas = 0

            ' Header text is used for the dbENC49 lookup, and the mapping name is used to read
            ' each column from the DataRow.
            If Datos.TableStyles(0) IsNot Nothing Then

                dtstyle = Datos.TableStyles(0)

                For Each cstyle In dtstyle.GridColumnStyles
                    Columnas(NumColumnas) = cstyle.HeaderText
                    ConceptosNom(NumColumnas) = cstyle.MappingName
                    NumColumnas = NumColumnas + 1
                Next cstyle

            End If


            objExcel = CreateObject("Excel.Application")

            ' Cells are written through the automation object under the en-US culture; this change
            ' stays on the UI thread after the export ends.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

            With objExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                ProgressBar1.Visible = True
                ProgressBar1.Enabled = True
                ProgressBar1.Maximum = NumColumnas
                ProgressBar1.Value = 0

                For cell = 0 To NumColumnas - 1
                    Label17.Text = "Generando EXCEL Encabezados"
                    ProgressBar1.Value = cell
                    Application.DoEvents()

                    strCveConcNom = Columnas(cell)
                    ' When no row is found the header stays the bare key; otherwise the txt79
                    ' description is joined to it with a dash.
                    dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("select txt79 from dbENC49 where (cve93 = '" & strCveConcNom.Replace("'", "''") & "')", gCONFIG.CONN_STRING_BOOK)

                    If dt.Rows.Count = 0 Then
                        strConcepto = strCveConcNom
                    Else

                        strConcepto = strCveConcNom & "-" & dt.Rows(0).Item("txt79")
                        strConcepto = strConcepto.Trim
                    End If

                    .Cells(reg, cell + 1).Value = strConcepto

                Next cell

                ' Data rows start on row 2 of the sheet, under the header row.
                reg = reg + 1

                r = 1

                ProgressBar1.Maximum = _registrosTotal
                ProgressBar1.Value = 0
                For Each dre In CType(Datos.DataSource, DataTable).Rows

                    cell = 1
                    k = 0

                    Label17.Text = "Generando EXCEL Registro " & Format(r, "#,##0") & " de " & Format(_registrosTotal, "#,##0")
                    ProgressBar1.Value = r

                    For cell = 0 To NumColumnas - 1
                        .Cells(reg, cell + 1).Value = dre(ConceptosNom(cell).Trim)
                    Next cell
                    reg = reg + 1
                    r = r + 1

                Next dre

                .Visible = True

            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            MessageBox.Show("Exportacion a Excel terminadad Satisfactoriamente", "Realizando Consulta", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Label17.Visible = False
            ProgressBar1.Visible = False
            ' Releases the COM reference to Excel; the application stays open and visible for the
            ' user.
            If objExcel IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objExcel)
        End Try

    End Sub

    ''' <summary>
    ''' Walks the columns of the first table style, with room for 201, and builds the same
    ''' "key-description" label from dbENC49 that the export uses for its headers.
    ''' </summary>
    Public Sub DescripcionConceptos(ByVal Datos As DataGrid)

        Dim cell As Integer
        Dim dtstyle As DataGridTableStyle
        Dim cstyle As DataGridColumnStyle
        Dim Columnas(200) As String
        Dim ConceptosNom(200) As String
        Dim NumColumnas As Integer

        Dim strConcepto As String
        Dim strCveConcNom As String

        Dim reg As Integer

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            reg = 1
            cell = 0
            NumColumnas = 0

            If Datos.TableStyles(0) IsNot Nothing Then

                dtstyle = Datos.TableStyles(0)

                For Each cstyle In dtstyle.GridColumnStyles
                    Columnas(NumColumnas) = cstyle.HeaderText
                    ConceptosNom(NumColumnas) = cstyle.MappingName
                    NumColumnas = NumColumnas + 1
                Next cstyle

            End If

            For cell = 0 To NumColumnas - 1
                strCveConcNom = Columnas(cell)
                dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("select txt79 from dbENC49 where (cve93 = '" & strCveConcNom.Replace("'", "''") & "')", gCONFIG.CONN_STRING_BOOK)
                If dt.Rows.Count = 0 Then

                    strConcepto = strCveConcNom

                Else

                    strConcepto = strCveConcNom & "-" & dt.Rows(0).Item("txt79")
                    strConcepto = strConcepto.Trim
                End If
            Next cell

        Catch ex As Exception
            MessageBox.Show("DescripcionConceptos : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Joins the values of the checked items into SQL text. It starts from campo, wraps each value
    ''' in caracter, adds a comma after each one and removes the last comma. With campo " (",
    ''' caracter "'" and items C1 and C2 checked, it returns " ('C1','C2" and the caller adds ")".
    ''' With nothing checked it returns " ".
    ''' </summary>
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String, ByVal caracter As String) As String

        Dim i As Integer
        Dim sel As CheckedListBox.CheckedItemCollection
        Dim s As String = " "

        If clb.CheckedItems.Count > 0 Then

            s = campo
            sel = clb.CheckedItems
            For i = 0 To sel.Count - 1

                ' The value of an item is read by making it the selected item, so the list
                ' selection ends on the last checked item.
                clb.SelectedItem = sel.Item(i)
                s = s & caracter & clb.SelectedValue.ToString.Trim & caracter & ","

            Next

            s = Mid(s, 1, Len(s) - 1)

        End If

        Return s

    End Function

    Public Function setAnioBimestre()

        ' Picks the bimester that holds the current month: for July, month 7 gives index 3, "Julio
        ' - Agosto".
        Select Case Date.Now.Month

            Case 1 To 2
                cmbBimestre.SelectedIndex = 0
            Case 3 To 4
                cmbBimestre.SelectedIndex = 1
            Case 5 To 6
                cmbBimestre.SelectedIndex = 2
            Case 7 To 8
                cmbBimestre.SelectedIndex = 3
            Case 9 To 10
                cmbBimestre.SelectedIndex = 4
            Case 11 To 12
                cmbBimestre.SelectedIndex = 5

        End Select

    End Function

    Public Function seleccionarTodo(ByVal clb As CheckedListBox, ByVal btn As Button, ByVal lseleccion As Boolean) As Boolean

        Dim i As Integer

        lseleccion = Not lseleccion

        For i = 0 To clb.Items.Count - 1
            clb.SetItemChecked(i, lseleccion)
        Next

        If lseleccion Then
            btn.Text = "Deselecionar Todo"
        Else
            btn.Text = "Selecionar Todo"
        End If

        Return lseleccion

    End Function

    ''' <summary>
    ''' Runs sp_RPT_AcumuladosxConcepto on the system connection and fills a new table from its
    ''' first result. On any error it shows the message and returns Nothing, which SetAcumulados
    ''' treats as no data.
    ''' </summary>
    Private Function GetAcumuladosXConcepto(ByVal TipoRPT As String, ByVal Anio As Integer, ByVal Mes As String, ByVal Bimestre As String, ByVal Periodo As String, ByVal Conceptos As String, _
                                            ByVal TipoNomina As String, ByVal Sucursales As String, ByVal EstadoFin As Integer, ByVal CveEmpresa As String, ByVal TipoAcumulado As Integer _
                                            , ByVal IncluyeCeros As String, ByVal TipoFini As String, ByVal TotalesCeros As String, ByVal TipoConcepto As String, ByVal Origen As Integer, ByVal Agrupar As String) As DataTable


        Dim Tabla As New DataTable
        Dim cnx As SqlConnection
        Dim cmm As SqlCommand
        Dim da As SqlDataAdapter

        Try

            cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnx.Open()

            cmm = New SqlCommand
            cmm.Connection = cnx
            ' CommandTimeout is in seconds, so long-running reports are given plenty of time.
            cmm.CommandTimeout = 30000
            cmm.CommandType = CommandType.StoredProcedure
            cmm.CommandText = "sp_RPT_AcumuladosxConcepto"
            ' The names of these parameters must match the stored procedure; the user login is
            ' added below, as the only value not taken from the caller.
            cmm.Parameters.Add("@tipo_rpt", TipoRPT)
            cmm.Parameters.Add("@anio", Anio)
            cmm.Parameters.Add("@mes", Mes)
            cmm.Parameters.Add("@bimestre", Bimestre)
            cmm.Parameters.Add("@periodo", Periodo)
            cmm.Parameters.Add("@conceptos", Conceptos)
            cmm.Parameters.Add("@TipoNomina", TipoNomina)
            cmm.Parameters.Add("@Sucursales", Sucursales)
            cmm.Parameters.Add("@estadofin", EstadoFin)
            cmm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmm.Parameters.Add("@TIPOACUMULADO", TipoAcumulado)
            cmm.Parameters.Add("@INCLUYECEROS", IncluyeCeros.Trim)
            cmm.Parameters.Add("@TIPOFINI", TipoFini.Trim)
            cmm.Parameters.Add("@TOTALESCEROS", TotalesCeros.Trim)
            cmm.Parameters.Add("@tipoconcepto", TipoConcepto.Trim)
            cmm.Parameters.Add("@usuario", gUSUARIO.Login.Trim)
            cmm.Parameters.Add("@ORIGEN", Origen)
            cmm.Parameters.Add("@AGRUPAR", Agrupar.Trim)

            da = New SqlDataAdapter(cmm)
            da.Fill(Tabla)

            Return Tabla

        Catch ex As Exception

            MessageBox.Show("GetAcumuladosXConcepto : " & ex.Message)

        Finally

            ' The connection, command and adapter are closed and disposed whether the fill
            ' succeeds or fails.
            If cnx IsNot Nothing Then cnx.Close()
            If cmm IsNot Nothing Then cmm.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnx IsNot Nothing Then cnx.Dispose()

        End Try

    End Function


    ''' <summary>
    ''' Runs sp_RPT_AcumuladosMELRETIX_ with only year, payroll type, branch filter and company. It
    ''' takes no concept or month selection, and errors are handled as in GetAcumuladosXConcepto.
    ''' </summary>
    Private Function GetAcumuladosMELRETIX(ByVal Anio As Integer, ByVal TipoNomina As String, ByVal Sucursales As String, ByVal CveEmpresa As String) As DataTable


        Dim Tabla As New DataTable
        Dim cnx As SqlConnection
        Dim cmm As SqlCommand
        Dim da As SqlDataAdapter

        Try

            cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnx.Open()

            cmm = New SqlCommand
            cmm.Connection = cnx
            cmm.CommandTimeout = 30000
            cmm.CommandType = CommandType.StoredProcedure
            cmm.CommandText = "sp_RPT_AcumuladosMELRETIX_"
            cmm.Parameters.Add("@anio", Anio)
            cmm.Parameters.Add("@TipoNomina", TipoNomina)
            cmm.Parameters.Add("@Sucursales", Sucursales)
            cmm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)


            da = New SqlDataAdapter(cmm)
            da.Fill(Tabla)

            Return Tabla

        Catch ex As Exception

            MessageBox.Show("GetAcumuladosMELRETIX : " & ex.Message)

        Finally

            If cnx IsNot Nothing Then cnx.Close()
            If cmm IsNot Nothing Then cmm.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnx IsNot Nothing Then cnx.Dispose()

        End Try

    End Function


    ''' <summary>
    ''' Runs sp_RPT_AcumuladosxConceptoResPeriodo for one period key, with the concept and branch
    ''' fragments. It takes no year, because the period key alone chooses the data.
    ''' </summary>
    Private Function GetAcumuladosXConceptoResPeriodo(ByVal TipoRPT As String, ByVal Periodo As String, ByVal Conceptos As String, ByVal TipoNomina As String, ByVal Sucursales As String, ByVal CveEmpresa As String, ByVal TipoConcepto As String, ByVal Agrupar As String) As DataTable

        Dim Tabla As New DataTable
        Dim cnx As SqlConnection
        Dim cmm As SqlCommand
        Dim da As SqlDataAdapter

        Try

            cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnx.Open()

            cmm = New SqlCommand
            cmm.Connection = cnx
            cmm.CommandTimeout = 30000
            cmm.CommandType = CommandType.StoredProcedure
            cmm.CommandText = "sp_RPT_AcumuladosxConceptoResPeriodo"
            cmm.Parameters.Add("@tipo_rpt", TipoRPT)
            cmm.Parameters.Add("@periodo", Periodo)
            cmm.Parameters.Add("@conceptos", Conceptos)
            cmm.Parameters.Add("@TipoNomina", TipoNomina)
            cmm.Parameters.Add("@Sucursales", Sucursales)
            cmm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmm.Parameters.Add("@tipoconcepto", TipoConcepto.Trim)
            cmm.Parameters.Add("@AGRUPAR", Agrupar.Trim)

            da = New SqlDataAdapter(cmm)
            da.Fill(Tabla)

            Return Tabla


        Catch ex As Exception

            MessageBox.Show("GetAcumuladosXConceptoResPeriodo : " & ex.Message)

        Finally

            If cnx IsNot Nothing Then cnx.Close()
            If cmm IsNot Nothing Then cmm.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnx IsNot Nothing Then cnx.Dispose()

        End Try

    End Function

    Private Function GetAcumuladosXMesBimAnio(ByVal TipoRPT As String, ByVal Anio As Integer, ByVal Seleccion As String, ByVal Conceptos As String, ByVal TipoNomina As String, ByVal Sucursales As String, ByVal CveEmpresa As String, ByVal Origen As Integer, ByVal TipoConcepto As String, ByVal Agrupar As String) As DataTable

        Dim Tabla As New DataTable
        Dim cnx As SqlConnection
        Dim cmm As SqlCommand
        Dim da As SqlDataAdapter

        Try

            cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnx.Open()

            cmm = New SqlCommand
            cmm.Connection = cnx
            cmm.CommandTimeout = 30000
            cmm.CommandType = CommandType.StoredProcedure
            cmm.CommandText = "sp_RPT_AcumuladosxMesBimAnio"

            cmm.Parameters.Add("@tipo_rpt", TipoRPT)
            cmm.Parameters.Add("@anio", Anio)
            cmm.Parameters.Add("@seleccion", Seleccion)
            cmm.Parameters.Add("@conceptos", Conceptos)
            cmm.Parameters.Add("@TipoNomina", TipoNomina)
            cmm.Parameters.Add("@Sucursales", Sucursales)
            cmm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmm.Parameters.Add("@ORIGEN", Origen)
            cmm.Parameters.Add("@tipoconcepto", TipoConcepto.Trim)
            cmm.Parameters.Add("@AGRUPAR", Agrupar.Trim)

            da = New SqlDataAdapter(cmm)
            da.Fill(Tabla)

            Return Tabla


        Catch ex As Exception

            MessageBox.Show("GetAcumuladosXMesBimAnio : " & ex.Message)

        Finally

            If cnx IsNot Nothing Then cnx.Close()
            If cmm IsNot Nothing Then cmm.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnx IsNot Nothing Then cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Filters a key press against the characters in ano. Backspace, code 8, always passes; any
    ''' other key passes only when its character appears in ano and otherwise becomes 0. With ano
    ''' "0123456789", key 53 ("5") returns 53 and key 97 ("a") returns 0.
    ''' </summary>
    Public Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String, ByVal ano As String) As Short

        If KeyAscii = 8 Then
            SoloNumeros = KeyAscii
            Exit Function
        Else
            If InStr(ano, Chr(KeyAscii)) = 0 Then
                SoloNumeros = 0
            Else
                SoloNumeros = KeyAscii
            End If
        End If


    End Function
    ''' <summary>
    ''' Checks the inputs in a fixed order and stops at the first failure with a warning. The checks
    ''' are: at least one branch; a year of at least four characters unless the current period is
    ''' chosen; a month or bimester for the monthly or bimonthly summary; at least one concept; and,
    ''' for the period reports, a calculated period table.
    ''' </summary>
    Public Function ValidaDatos() As Boolean

        If chkLSucursal.CheckedItems.Count = 0 Then
            MessageBox.Show("Debe seleccionar sucursales", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If rbPeriodoActual.Checked = False And cmbEjercicio.Text.Length < 4 Then
            MessageBox.Show("El año se encuentra mal capturado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If rbMesBimAnio.Checked = True And (rbMensual.Checked Or rbBimestral.Checked) And lstMesBimAnio.CheckedItems.Count = 0 Then
            MessageBox.Show("Debe seleccionar un Mes o Bimestre", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If lstConceptos.CheckedItems.Count = 0 Then
            MessageBox.Show("Debe seleccionar un concepto", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' For period reports it probes the table named "dt", then the period key, then "NOMI"; a
        ' period key K queries [dtKNOMI]. Any error, such as a missing table, is reported as a
        ' period with no calculation.
        If tipo_rpt = "P" Or tipo_rpt = "RP" Then

            Dim nombre_tabla As String
            Dim cmd As SqlCommand
            Dim cnn As SqlConnection

            nombre_tabla = cmbPeriodos.Text.Trim
            Try

                Dim cmdTexto As String

                ' Closing brackets in the key are doubled, so the name stays inside one bracketed
                ' identifier.
                cmdTexto = "select top 1 clave_trabajador from [dt" & nombre_tabla.Trim.Replace("]", "]]") & "NOMI] "

                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()

                cmd = New SqlCommand
                cmd.Connection = cnn
                cmd.CommandTimeout = 500
                cmd.CommandType = CommandType.Text
                cmd.CommandText = cmdTexto
                ' The select is run only to see whether it raises an error; its rows are not read.
                cmd.ExecuteNonQuery()

                cnn.Close()
                cmd.Dispose()
                cnn.Dispose()


            Catch ex As Exception

                If cnn IsNot Nothing Then cnn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                If cnn IsNot Nothing Then cnn.Dispose()

                MessageBox.Show("No existe calculo del periodo: " & nombre_tabla.Trim)
                Return False

            End Try

        End If


        Return True

    End Function

    ''' <summary>
    ''' Switching the concept type reloads the concept catalog for the new first character, checks
    ''' every concept and clears the results. The grouping box is shown only for type "E" and is
    ''' unchecked in every case.
    ''' </summary>
    Private Sub cmbTipoConcepto_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoConcepto.SelectedIndexChanged

        tipoPDC = Mid(cmbTipoConcepto.Text, 1, 1)

        chkAgrupar.Visible = IIf(tipoPDC.Trim = "E", True, False)
        chkAgrupar.Checked = IIf(chkAgrupar.Visible = True, False, False)

        dtCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptosPDC(tipoPDC, _FiltraCon2SN.Trim, _FiltraConIETU)

        lstConceptos.DataSource = dtCONCEPTOS
        lstConceptos.DisplayMember = "clave_nombre"
        lstConceptos.ValueMember = "CLAVE_CONCEPTO"


        lSeleccionado2 = seleccionarTodo(lstConceptos, btnSeleccionar2, False)

        ' The MELRETIX procedure takes no concept list, so type 8 locks the form to the annual report
        ' with the concept list disabled.
        If tipoPDC.Trim = "8" Then

            'solo deja anual
            rbAnual.Checked = True
            ' Checking rbAnual before this raises rbs_CheckedChanged, so tipo_rpt is already "A".
            ' Going back to another type enables the options again but leaves the annual option
            ' chosen.
            rbPeriodoActual.Enabled = False
            rbMensual.Enabled = False
            rbBimestral.Enabled = False
            rbFiniquitos.Enabled = False
            ValidaCheckSeleccionado()
            lstConceptos.Enabled = False
            btnSeleccionar2.Enabled = False


        Else
            rbPeriodoActual.Enabled = True
            rbMensual.Enabled = True
            rbBimestral.Enabled = True
            rbFiniquitos.Enabled = True
            lstConceptos.Enabled = True
            btnSeleccionar2.Enabled = True

        End If

        DesabilitaConsulta()

    End Sub

    ''' <summary>
    ''' Fetches the current period of the selected payroll type unless its value is "*", then
    ''' refreshes periods and clears results.
    ''' </summary>
    Private Sub FiltraNomina()

        Dim dtNominas As DataTable

        dtNominas = cmbNomina.DataSource

        If dtNominas IsNot Nothing Then

            If cmbNomina.SelectedValue <> "*" Then
                mPERIODO = CLS_PERIODO.GetPeriodoActualEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)
            End If

        End If
        FiltraPeriodos()
        DesabilitaConsulta()
    End Sub

    ''' <summary>
    ''' Maps the chosen time option to tipo_rpt and Filtro_TN and enables the controls that option
    ''' uses. The current period becomes "RP" in summary mode; monthly shows the panel outside
    ''' summary mode. Because Filtro_TN can change, it reloads payroll types once the load has
    ''' finished.
    ''' </summary>
    Private Sub ValidaCheckSeleccionado()

        If rbPeriodoActual.Checked Then
            Filtro_TN = "N"
            tipo_rpt = "P"
            cmbEstadoFin.Enabled = False
            cmbPeriodos.Enabled = True
            cmbMes.Enabled = False
            cmbBimestre.Enabled = False
            cmbEjercicio.Enabled = False
            lstMesBimAnio.Enabled = False
            btnSeleccionar1.Enabled = False
            cmbTipoFiniquito.Enabled = False
            If rbMesBimAnio.Checked Then
                tipo_rpt = "RP"
            End If
            If rbMesBimAnio.Checked = False Then
                pnlMesBimAnio.Visible = False
                pnlMesBimAnio.SendToBack()
            End If
            ' The pending calculation check runs only after the load, so it cannot raise its error
            ' box while the form is still opening.
            If lContinua2 Then ValidaCalculo()


        ElseIf rbMensual.Checked = True Then

            Filtro_TN = "T"
            tipo_rpt = "M"
            cmbEstadoFin.Enabled = False
            btnReporte.Enabled = True
            btnExportar.Enabled = True
            cmbPeriodos.Enabled = False
            cmbTipoFiniquito.Enabled = False
            cmbMes.Enabled = True
            cmbBimestre.Enabled = False
            cmbEjercicio.Enabled = True
            lstMesBimAnio.Enabled = True
            btnSeleccionar1.Enabled = True
            If rbMesBimAnio.Checked = False Then
                pnlMesBimAnio.Visible = True
                pnlMesBimAnio.BringToFront()
            End If
            ' Rebinding lstMesBimAnio here keeps its items in step with the monthly or bimonthly
            ' option.
            SetMesBim()

        ElseIf rbBimestral.Checked Then

            Filtro_TN = "T"
            tipo_rpt = "B"
            cmbEstadoFin.Enabled = False
            btnReporte.Enabled = True
            btnExportar.Enabled = True
            cmbPeriodos.Enabled = False
            cmbTipoFiniquito.Enabled = False
            cmbMes.Enabled = False
            cmbBimestre.Enabled = True
            cmbEjercicio.Enabled = True
            lstMesBimAnio.Enabled = True
            btnSeleccionar1.Enabled = True
            If rbMesBimAnio.Checked = False Then
                pnlMesBimAnio.Visible = False
                pnlMesBimAnio.SendToBack()
            End If
            SetMesBim()

        ElseIf rbAnual.Checked Then

            Filtro_TN = "T"
            tipo_rpt = "A"
            cmbEstadoFin.Enabled = False
            cmbTipoFiniquito.Enabled = False
            btnReporte.Enabled = True
            btnExportar.Enabled = True
            cmbPeriodos.Enabled = False
            cmbMes.Enabled = False
            cmbBimestre.Enabled = False
            cmbEjercicio.Enabled = True
            lstMesBimAnio.Enabled = False
            btnSeleccionar1.Enabled = False
            If rbMesBimAnio.Checked = False Then
                pnlMesBimAnio.Visible = False
                pnlMesBimAnio.SendToBack()
            End If

        ElseIf rbFiniquitos.Checked Then

            Filtro_TN = "T"
            tipo_rpt = "F"
            cmbEstadoFin.Enabled = True
            cmbTipoFiniquito.Enabled = True
            btnReporte.Enabled = True
            btnExportar.Enabled = True
            cmbPeriodos.Enabled = False
            cmbMes.Enabled = True
            cmbBimestre.Enabled = False
            cmbEjercicio.Enabled = True
            If rbMesBimAnio.Checked = False Then
                pnlMesBimAnio.Visible = False
                pnlMesBimAnio.SendToBack()
            End If
            SetMesBim()

        End If

        ' CargaTiposNomina reads the Filtro_TN value set above, so this call must come after the
        ' option branches.
        If lContinua Then CargaTiposNomina()
        DesabilitaConsulta()

    End Sub

    Private Sub cmbNomina_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbNomina.SelectedValueChanged
        If Not lContinua Then Exit Sub
        FiltraNomina()
    End Sub

    ''' <summary>
    ''' Checks every item of a CheckedListBox by index.
    ''' </summary>
    Private Sub CheckAllListItems(chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub

    ''' <summary>
    ''' Loads the periods of the selected payroll type and company and selects the first one when
    ''' there is any. A payroll value of "*" leaves the period combo unchanged.
    ''' </summary>
    Private Sub FiltraPeriodos()

        If cmbNomina.SelectedValue <> "*" Then

            dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNominaEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)
            cmbPeriodos.DataSource = dtPERIODOS
            cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
            If dtPERIODOS IsNot Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then cmbPeriodos.SelectedIndex = 0
            DesabilitaConsulta()

        End If

    End Sub

    ''' <summary>
    ''' Asks the catalog about the selected payroll type, period and company. A False result
    ''' disables report and export and shows an error; a True result enables both.
    ''' </summary>
    Private Sub ValidaCalculo()

        If Not CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbNomina.SelectedValue, cmbPeriodos.Text.Trim, FiltroEmpresa.Trim) Then
            btnReporte.Enabled = False
            btnExportar.Enabled = False
            MessageBox.Show("En este periodo existen conceptos sin calcular" & vbCrLf & "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            btnReporte.Enabled = True
            btnExportar.Enabled = True
        End If

    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        If Not lContinua Then Exit Sub
        ' Only the current period report depends on the chosen period, so only then is its
        ' calculation checked again.
        If rbPeriodoActual.Checked Then
            ValidaCalculo()
            DesabilitaConsulta()
        End If

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged

        If lContinua2 Then
            Call FiltraporEmpresa()
            DesabilitaConsulta()
        End If


    End Sub

    ''' <summary>
    ''' Builds two SQL IN lists from fixed seed keys plus the keys in dbENC49 flagged 'SI' in
    ''' aplica_psn and aplica_ietu. Each seed ends with a comma and every key adds another, so
    ''' removing the last character and adding ")" closes the list. With one key K1 the result is
    ''' "('B2%N','K1')", and with no rows it is "('B2%N')".
    ''' </summary>
    Private Sub TomaConceptosPARAMS()

        Dim dt2SN As DataTable
        Dim dt3 As DataRow
        Dim ClaveConcepto As String

        _FiltraCon2SN = "('B2%N',"
        _FiltraConIETU = "('BIETU',"

        'PARA IMSS
        dt2SN = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("select cve93 as CLAVE_CONCEPTO from dbENC49 where (aplica_psn = 'SI')", gCONFIG.CONN_STRING_BOOK)

        For Each dt3 In dt2SN.Rows
            ClaveConcepto = dt3("CLAVE_CONCEPTO")
            _FiltraCon2SN += "'" & ClaveConcepto.Trim & "',"
        Next

        _FiltraCon2SN = Mid(_FiltraCon2SN, 1, Len(_FiltraCon2SN) - 1)
        _FiltraCon2SN += ")"

        'PARA IETU
        dt2SN = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("select cve93 as CLAVE_CONCEPTO from dbENC49 where (aplica_ietu = 'SI')", gCONFIG.CONN_STRING_BOOK)

        For Each dt3 In dt2SN.Rows
            ClaveConcepto = dt3("CLAVE_CONCEPTO")
            _FiltraConIETU += "'" & ClaveConcepto.Trim & "',"
        Next

        _FiltraConIETU = Mid(_FiltraConIETU, 1, Len(_FiltraConIETU) - 1)
        _FiltraConIETU += ")"

    End Sub

    ''' <summary>
    ''' Enables or disables every input together; it is called with False when the user has no
    ''' company.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)

        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        chkIncluirCeros.Enabled = Valor

        rbConceptos.Enabled = Valor
        rbMesBimAnio.Enabled = Valor
        btnSeleccionar3.Enabled = Valor
        rbPeriodoActual.Enabled = Valor
        rbMensual.Enabled = Valor
        rbBimestral.Enabled = Valor
        rbAnual.Enabled = Valor
        rbFiniquitos.Enabled = Valor

        cmbPeriodos.Enabled = Valor
        cmbEstadoFin.Enabled = Valor
        btnSeleccionar1.Enabled = Valor
        cmbTipoAcum.Enabled = Valor
        cmbEjercicio.Enabled = Valor
        cmbTipoConcepto.Enabled = Valor
        btnSeleccionar2.Enabled = Valor
        btnReporte.Enabled = Valor
        btnExportar.Enabled = Valor
        cmbPeriodos.Enabled = Valor
        lstConceptos.Enabled = Valor

        ChkTotalesCeros.Enabled = Valor

    End Sub

    ''' <summary>
    ''' Clears the grid and the count and disables export, so a result is never shown beside filters
    ''' that changed after the query. The report button is left as it is.
    ''' </summary>
    Private Sub DesabilitaConsulta()
        dgDatos.DataSource = Nothing
        btnExportar.Enabled = False
        Label14.Text = "Registros: 0"
    End Sub

    ''' <summary>
    ''' A change of accumulation type or of year clears the shown results.
    ''' </summary>
    Private Sub cmbTipoAcum_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoAcum.SelectedIndexChanged, cmbEjercicio.SelectedIndexChanged
        DesabilitaConsulta()

    End Sub

    Private Sub chkIncluirCeros_CheckedChanged(sender As Object, e As EventArgs) Handles chkIncluirCeros.CheckedChanged
        DesabilitaConsulta()
    End Sub

    ''' <summary>
    ''' Rebuilds GridView1 with one visible column per table column, in table order.
    ''' </summary>
    Private Sub llenacolummnas(ByVal dt As DataTable)
        GridView1.Columns.Clear()
        For x As Integer = 0 To dt.Columns.Count - 1
            GridView1.Columns.AddVisible(dt.Columns(x).ColumnName)
        Next

    End Sub

    Private Sub ValidaEsNorberia()
        OPERACION = CLS_PARAMETROS.GetEsNorberia
        Label18.Visible = OPERACION
        cmbOperacion.Visible = OPERACION
        cmbOperacion.SelectedIndex = IIf(OPERACION = True, 0, 1)
    End Sub

End Class
End Namespace
