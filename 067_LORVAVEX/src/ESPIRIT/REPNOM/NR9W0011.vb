' Queries accumulated payroll amounts through SQL Server stored procedures, shows them in a grid
' and can copy the grid to Excel. On load it builds concept filter lists and fills the company,
' year, settlement, payroll-type, period, branch and concept lists. Radio-button handlers funnel
' into ValidaCheckSeleccionado, which sets the report code tipo_rpt and the payroll filter
' Filtro_TN. btnReporte_Click turns checked list items into SQL text fragments kept in fields, and
' SetAcumulados passes them to one of four wrappers. lContinua and lContinua2 keep cascading combo
' events quiet until loading ends, and filter changes clear the grid through DesabilitaConsulta.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Namespace ESPIRIT.REPNOM
Public Class NR9W0011
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "


    ''' <summary>
    ''' Cached catalog tables. dtACUMULADOS holds the last query result bound to dgDatos, and
    ''' dtMESES and dtBIMESTRES are built in memory by SetTablasMesBim.
    ''' </summary>
    Dim dtACUMULADOS, dtPERIODOS, dtCONCEPTOS, dtMESES, dtBIMESTRES, dtEJERCICIOS As DataTable
    Dim dtSUCURSALES, dtTIPOSNOMINA, dtCOMPANIAS, dtTIPOSFINIQUITOS As DataTable
    ''' <summary>
    ''' tipo_rpt is the report code set by ValidaCheckSeleccionado: P, RP, M, B, A or F. bimestre
    ''' holds "bimestre_1" to "bimestre_6" from cmbBimestre. seleccion_mesBimAnio and conceptos are
    ''' text fragments built in btnReporte_Click and read by SetAcumulados. tipoPDC is the first
    ''' character of the concept-type combo.
    ''' </summary>
    Dim tipo_rpt, bimestre, seleccion_mesBimAnio, conceptos, tipoPDC As String
    ''' <summary>
    ''' Branch filter fragment such as " AND (t.cve111 IN ('01','02'))", built per report run.
    ''' </summary>
    Dim sucursales As String
    ''' <summary>
    ''' Current toggle state of the three select-all buttons, as returned by seleccionarTodo; each
    ''' call flips it.
    ''' </summary>
    Dim lSeleccionado, lSeleccionado2, lSeleccionado3 As Boolean

    Dim da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Dim dt As DataTable

    ''' <summary>
    ''' Load guards. lContinua lets nomina, period and ValidaCheckSeleccionado reloads run;
    ''' lContinua2 lets company changes refilter and current-period checks call ValidaCalculo. Both
    ''' stay False until NR9W0011_Load has filled the catalogs.
    ''' </summary>
    Dim lContinua, lContinua2 As Boolean
    ''' <summary>
    ''' Payroll-type filter for CargaTiposNomina: "N" in current-period mode, "T" in every other
    ''' mode.
    ''' </summary>
    Dim Filtro_TN As String

    Private mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO

    ''' <summary>
    ''' Selected company key, refreshed from cmbEmpresa and passed to every catalog and report
    ''' query.
    ''' </summary>
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' Parenthesised quoted lists such as "('B2%N','A1')" built by TomaConceptosPARAMS and passed
    ''' to the concept catalog query.
    ''' </summary>
    Dim _FiltraCon2SN As String
    Dim _FiltraConIETU As String
    ''' <summary>
    ''' Row count used for the record label and as the Excel progress maximum.
    ''' </summary>
    Dim _registrosTotal As Int32

    ''' <summary>
    ''' Branch column name placed in the branch filter, chosen by report code in btnReporte_Click.
    ''' </summary>
    Dim _cmpSuc As String
#End Region

    Public Sub New()
        MyBase.New()

        ' The guards are False while InitializeComponent runs, so events raised during form setup
        ' skip the reload handlers they gate.
        lSeleccionado = False
        lSeleccionado2 = False
        lSeleccionado3 = False
        lContinua = False
        lContinua2 = False

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Load order matters. The concept filter lists must exist before anything reads _FiltraCon2SN,
    ''' and lContinua is set only after the catalogs are bound. That way events raised while binding
    ''' do not call CargaTiposNomina or FiltraNomina with FiltroEmpresa still unset.
    ''' </summary>
    Private Sub NR9W0011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TomaConceptosPARAMS()

        ' Setting the index raises cmbTipoConcepto_SelectedIndexChanged, which loads the concept
        ' list with the filters built just above.
        cmbTipoConcepto.SelectedIndex = 0
        chkIncluirCeros.Checked = False

        Filtro_TN = "N"

        cmbEstadoFin.SelectedIndex = 0

        cmbTipoAcum.SelectedIndex = 0

        ProgressBar1.Visible = False
        Label17.Visible = False

        ' Runs while both guards are still False, so ValidaCheckSeleccionado skips
        ' CargaTiposNomina and ValidaCalculo during this first pass.
        SetCatalogosGenerales_()

        lContinua = True

        pnlMesBimAnio.Visible = False
        pnlMesBimAnio.SendToBack()

        ' Zero-based index from the calendar month, so January gives 0 and December gives 11.
        cmbMes.SelectedIndex = (Date.Now.Month - 1)
        ' Selecting the bimester raises cmbBimestre_SelectedIndexChanged, which sets the bimestre
        ' field before any report can run.
        setAnioBimestre()


        lContinua2 = True


    End Sub

    ''' <summary>
    ''' Reloads the payroll types allowed for the user, company and current Filtro_TN. When rows
    ''' come back it selects the first one and refreshes the periods; otherwise it unbinds the
    ''' combo. Setting DataSource also raises SelectedValueChanged, which runs FiltraNomina once
    ''' lContinua is True.
    ''' </summary>
    Private Sub CargaTiposNomina()
        Dim dt As DataTable

        dt = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, Filtro_TN.Trim)


        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, Filtro_TN.Trim)
            cmbNomina.DisplayMember = "descripcion"
            cmbNomina.ValueMember = "CLAVE_NOMINA"

            cmbNomina.SelectedIndex = 0

            FiltraPeriodos()
        Else
            cmbNomina.DataSource = Nothing
        End If
    End Sub

#Region "Eventos de Filtrado"
    ''' <summary>
    ''' Fills the company combo from the user's profile. With no companies it disables the whole
    ''' filter area through HabilitaDesa and stops. Otherwise it binds years, settlement types,
    ''' payroll types, periods, branches and concepts in dependency order, all keyed on the first
    ''' company. ValidaCheckSeleccionado then runs last to set tipo_rpt for the default radio state.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"

            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)

            ' Read right after selecting index 0, so the year query uses the first company's key.
            FiltroEmpresa = cmbEmpresa.SelectedValue

            dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosAcumuladosEmpresa(FiltroEmpresa.Trim)

            cmbEjercicio.DataSource = dtEJERCICIOS
            cmbEjercicio.DisplayMember = "ejercicio"
            cmbEjercicio.ValueMember = "ejercicio"

            dtTIPOSFINIQUITOS = CLS_CATALOGOS.GetCatalogoTiposDeFiniquitos()

            cmbTipoFiniquito.DataSource = dtTIPOSFINIQUITOS
            cmbTipoFiniquito.DisplayMember = "descripcion2"
            cmbTipoFiniquito.ValueMember = "CLAVE_FINIQUITO"

            FiltraporEmpresa()
            FiltraNomina()

            ' The concept type is identified by its first character only; for example, a text
            ' starting with "8" selects the type SetAcumulados routes to the yearly return query.
            tipoPDC = Mid(cmbTipoConcepto.Text, 1, 1)
            dtCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptosPDC(tipoPDC, _FiltraCon2SN.Trim, _FiltraConIETU)

            ' The month and bimester tables must exist before ValidaCheckSeleccionado calls
            ' SetMesBim.
            SetTablasMesBim()

            lstConceptos.DataSource = dtCONCEPTOS
            lstConceptos.DisplayMember = "clave_nombre"
            lstConceptos.ValueMember = "CLAVE_CONCEPTO"

            CheckAllListItems(lstConceptos)
            ValidaCheckSeleccionado()
        Else
            HabilitaDesa(False)
        End If
    End Sub
    ''' <summary>
    ''' Rebinds the payroll-type, period and branch lists to the company in cmbEmpresa and checks
    ''' every branch. If the company has no branches the list is emptied, and ValidaDatos will then
    ''' refuse to run a report.
    ''' </summary>
    Private Sub FiltraporEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtTIPOSNOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)

        cmbNomina.DataSource = dtTIPOSNOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"

        FiltraPeriodos()

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)

        If Not dtSUCURSALES Is Nothing AndAlso _
         dtSUCURSALES.Rows.Count > 0 Then
            chkLSucursal.DataSource = dtSUCURSALES
            chkLSucursal.DisplayMember = "nombre_sucursal"
            chkLSucursal.ValueMember = "CLAVE_SUCURSAL"

            CheckAllListItems(chkLSucursal)
        Else
            chkLSucursal.DataSource = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Makes Enter move focus like Tab; the form sees keys here only when its KeyPreview property
    ''' is on.
    ''' </summary>
    Private Sub NR9W0011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub
    ''' <summary>
    ''' Switches between the by-concept mode and the by-month/bimester/year mode. Both reset the
    ''' scope to the current period. The period panel is shown only in the second mode, and
    ''' settlements, accumulation type and include-zeros are available only in the first. The scope
    ''' and report code are then recomputed and the grid cleared.
    ''' </summary>
    Private Sub rbsRPT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbConceptos.CheckedChanged, rbMesBimAnio.CheckedChanged
        If rbConceptos.Checked Then
            rbPeriodoActual.Enabled = True
            rbFiniquitos.Enabled = True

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
    ''' <summary>
    ''' CheckedChanged fires both on check and on uncheck, so switching between two of these buttons
    ''' runs ValidaCheckSeleccionado twice; the second run sees the final state.
    ''' </summary>
    Private Sub rbs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPeriodoActual.CheckedChanged, rbMensual.CheckedChanged, rbBimestral.CheckedChanged, rbAnual.CheckedChanged
        ValidaCheckSeleccionado()
        DesabilitaConsulta()
    End Sub
    Private Sub cmbBimestre_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBimestre.SelectedIndexChanged
        ' Maps index 0-5 to the bimester key that matches the Valor column of dtBIMESTRES. For
        ' example, index 2 gives "bimestre_3" and the May-June label; any other index leaves both
        ' unchanged.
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
    ''' <summary>
    ''' Routes each select-all button to its own checked list and stores the flipped toggle state so
    ''' the next click reverses it.
    ''' </summary>
    Private Sub btns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccionar1.Click, _
        btnSeleccionar2.Click, btnSeleccionar3.Click

        If sender Is btnSeleccionar1 Then
            lSeleccionado = seleccionarTodo(lstMesBimAnio, btnSeleccionar1, lSeleccionado)
        ElseIf sender Is btnSeleccionar2 Then
            lSeleccionado2 = seleccionarTodo(lstConceptos, btnSeleccionar2, lSeleccionado2)
        ElseIf sender Is btnSeleccionar3 Then
            lSeleccionado3 = seleccionarTodo(chkLSucursal, btnSeleccionar3, lSeleccionado3)
        End If
    End Sub
    ''' <summary>
    ''' Validates the filters, then builds SQL fragments from the checked lists before querying.
    ''' Settlement reports (tipo_rpt "F") filter branches on a.CLAVE_SUCURSAL and every other report
    ''' on t.cve111. The form is disabled during the query and re-enabled in Finally, even when
    ''' validation fails.
    ''' </summary>
    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Try
            If ValidaDatos() Then
                Me.Enabled = False

                _cmpSuc = IIf(tipo_rpt = "F", "a.CLAVE_SUCURSAL", "t.cve111")

                ' armaCadenaSQL leaves the IN list open, so the two closing parentheses are
                ' appended here. For example, branches 01 and 02 give " AND (t.cve111 IN
                ' ('01','02'))".
                sucursales = armaCadenaSQL(chkLSucursal, " AND (" & _cmpSuc & " IN (", "'")
                sucursales = sucursales + "))"


                If rbConceptos.Checked Then
                    ' In concept mode the month values are quoted, and with nothing checked this
                    ' yields a single space, which SetAcumulados replaces with cmbMes text.
                    seleccion_mesBimAnio = armaCadenaSQL(lstMesBimAnio, "", "'")
                    conceptos = armaCadenaSQL(lstConceptos, " AND (C.cve93 IN (", "'")
                    conceptos = conceptos + "))"
                ElseIf rbMesBimAnio.Checked Then
                    If rbMensual.Checked Or rbBimestral.Checked Then
                        ' Monthly and bimonthly values go unquoted, for example "Enero,febrero" or
                        ' "bimestre_1,bimestre_2".
                        seleccion_mesBimAnio = armaCadenaSQL(lstMesBimAnio, "", "")
                        conceptos = armaCadenaSQL(lstConceptos, " AND (CLAVE_CONCEPTO IN (", "'")
                        conceptos = conceptos + "))"
                    End If

                    If rbAnual.Checked Then
                        seleccion_mesBimAnio = "anual"
                        conceptos = armaCadenaSQL(lstConceptos, " AND (CLAVE_CONCEPTO IN (", "'")
                        conceptos = conceptos + "))"
                    End If

                    ' Period summary needs only a bare list such as "('A1','B3')".
                    ' seleccion_mesBimAnio is not rebuilt on this path and keeps its earlier
                    ' value.
                    If rbPeriodoActual.Checked Then
                        conceptos = armaCadenaSQL(lstConceptos, "(", "'")
                        conceptos = conceptos + ")"
                    End If
                End If

                SetAcumulados()
            End If

        Catch ex As Exception
            MessageBox.Show("btnReporte_Click : " + ex.Message)
        Finally
            Me.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Copies the current grid to a new Excel workbook; the form is disabled so the grid cannot
    ''' change during the copy.
    ''' </summary>
    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        Me.Enabled = False

        ExportaDataGridToExcel(Me.dgDatos)

        Me.Enabled = True
    End Sub
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub
#End Region

#Region "Metodos Principales"
    ''' <summary>
    ''' Chooses one stored-procedure wrapper and binds its result to the grid. Concept type 8 wins
    ''' over the report mode. Otherwise concept mode uses the per-concept query, and the
    ''' month/bimester/year mode uses either the calendar query or the period summary, by radio
    ''' state. The settlement type and the two zero flags are passed as "SI"/"NO" text.
    ''' </summary>
    Private Sub SetAcumulados()
        Dim tStyle As New DataGridTableStyle
        Dim IncluyeCeros As String
        Dim TotalesCeros As String
        Dim TipoFini As String

        dgDatos.TableStyles.Clear()

        IncluyeCeros = IIf(chkIncluirCeros.Checked = True, "SI", "NO")
        TotalesCeros = IIf(ChkTotalesCeros.Checked = True, "SI", "NO")
        TipoFini = cmbTipoFiniquito.SelectedValue

        ' Type 8 (Declaracion Anual) ignores the report type and concept list. Only year, nomina,
        ' branches and company reach sp_RPT_AcumuladosMELRETIX_.
        If tipoPDC.Trim = "8" Then
            dtACUMULADOS = GetAcumuladosMELRETIX(cmbEjercicio.Text.Trim, _
                                            cmbNomina.SelectedValue, _
                                             sucursales, FiltroEmpresa.Trim)
        Else

            If rbConceptos.Checked Then
                ' A single space from armaCadenaSQL trims to empty, so an empty month list falls
                ' back to the month in cmbMes.
                If seleccion_mesBimAnio.Trim = "" Then
                    seleccion_mesBimAnio = cmbMes.Text.Trim
                End If

                ' Year text is converted to the Integer parameter implicitly. Estado fin and
                ' accumulation type are passed as combo indexes, and the concept type as its first
                ' character.
                dtACUMULADOS = GetAcumuladosXConcepto(tipo_rpt, _
                                          cmbEjercicio.Text.Trim, _
                                          seleccion_mesBimAnio, _
                                          bimestre, _
                                          cmbPeriodos.Text.Trim, _
                                          conceptos, _
                                          cmbNomina.SelectedValue, _
                                              sucursales, _
                                          cmbEstadoFin.SelectedIndex, _
                                              FiltroEmpresa.Trim, cmbTipoAcum.SelectedIndex, IncluyeCeros.Trim, TipoFini.Trim, TotalesCeros.Trim, Mid(cmbTipoConcepto.Text.Trim, 1, 1))
            ElseIf rbMesBimAnio.Checked Then
                If rbMensual.Checked Or rbBimestral.Checked Or rbAnual.Checked Then
                    dtACUMULADOS = GetAcumuladosXMesBimAnio(tipo_rpt, cmbEjercicio.Text.Trim, seleccion_mesBimAnio, conceptos, cmbNomina.SelectedValue, sucursales, FiltroEmpresa.Trim)
                End If
                If rbPeriodoActual.Checked Then
                    ' Only RP reaches here, since ValidaCheckSeleccionado sets RP whenever the
                    ' current period is chosen in this mode.
                    If tipo_rpt = "RP" Then ' Resumen Periodo
                        dtACUMULADOS = GetAcumuladosXConceptoResPeriodo(tipo_rpt, cmbPeriodos.Text.Trim, conceptos, cmbNomina.SelectedValue.Trim, sucursales, FiltroEmpresa.Trim)
                    End If
                End If
            End If
        End If

        _registrosTotal = 0

        ' A wrapper that failed returns Nothing, which lands in the empty branch and disables
        ' export.
        If Not dtACUMULADOS Is Nothing AndAlso dtACUMULADOS.Rows.Count > 0 Then
            dgDatos.DataSource = dtACUMULADOS
            btnExportar.Enabled = True
            dgDatos.Select(0)

            dgDatos.TableStyles.Add(tStyle)

            If rbConceptos.Checked Then
                ' In concept mode the label counts one row fewer than the table holds; for
                ' example, 11 rows show "Registros: 10".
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

        ' Resets the count to the full row count after the label is drawn, so the export progress
        ' bar maximum equals the number of rows it walks.
        If Not dtACUMULADOS Is Nothing Then _registrosTotal = dtACUMULADOS.Rows.Count
        MessageBox.Show("Consulta Realiza Satisfactoriamente", "Realizando Consulta", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    ''' <summary>
    ''' Builds the two small tables behind lstMesBimAnio. Descripcion is shown and Valor is the text
    ''' armaCadenaSQL copies into the query, so these strings must match what the stored procedure
    ''' expects.
    ''' </summary>
    Private Sub SetTablasMesBim()
        dtMESES = New DataTable
        dtBIMESTRES = New DataTable

        Dim dcDESCRIPCION As New DataColumn("Descripcion")
        Dim dcVALOR As New DataColumn("Valor")

        dcDESCRIPCION.DataType = GetType(String)
        dtMESES.Columns.Add(dcDESCRIPCION)
        dcVALOR.DataType = GetType(String)
        dtMESES.Columns.Add(dcVALOR)

        dcDESCRIPCION = New DataColumn("Descripcion")
        dcVALOR = New DataColumn("Valor")

        dcDESCRIPCION.DataType = GetType(String)
        dtBIMESTRES.Columns.Add(dcDESCRIPCION)
        dcVALOR.DataType = GetType(String)
        dtBIMESTRES.Columns.Add(dcVALOR)

        Dim drMES As DataRow

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Enero"
        drMES("Valor") = "Enero"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Febrero"
        drMES("Valor") = "febrero"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Marzo"
        drMES("Valor") = "marzo"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Abril"
        drMES("Valor") = "abril"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Mayo"
        drMES("Valor") = "mayo"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Junio"
        drMES("Valor") = "junio"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Julio"
        drMES("Valor") = "julio"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Agosto"
        drMES("Valor") = "agosto"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Septiembre"
        drMES("Valor") = "septiembre"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Octubre"
        drMES("Valor") = "octubre"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Noviembre"
        drMES("Valor") = "noviembre"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Diciembre"
        drMES("Valor") = "diciembre"
        dtMESES.Rows.Add(drMES)


        Dim drBIMESTRE As DataRow

        drBIMESTRE = dtBIMESTRES.NewRow
        drBIMESTRE("Descripcion") = "Bimestre 1"
        drBIMESTRE("Valor") = "bimestre_1"
        dtBIMESTRES.Rows.Add(drBIMESTRE)

        drBIMESTRE = dtBIMESTRES.NewRow
        drBIMESTRE("Descripcion") = "Bimestre 2"
        drBIMESTRE("Valor") = "bimestre_2"
        dtBIMESTRES.Rows.Add(drBIMESTRE)

        drBIMESTRE = dtBIMESTRES.NewRow
        drBIMESTRE("Descripcion") = "Bimestre 3"
        drBIMESTRE("Valor") = "bimestre_3"
        dtBIMESTRES.Rows.Add(drBIMESTRE)

        drBIMESTRE = dtBIMESTRES.NewRow
        drBIMESTRE("Descripcion") = "Bimestre 4"
        drBIMESTRE("Valor") = "bimestre_4"
        dtBIMESTRES.Rows.Add(drBIMESTRE)

        drBIMESTRE = dtBIMESTRES.NewRow
        drBIMESTRE("Descripcion") = "Bimestre 5"
        drBIMESTRE("Valor") = "bimestre_5"
        dtBIMESTRES.Rows.Add(drBIMESTRE)

        drBIMESTRE = dtBIMESTRES.NewRow
        drBIMESTRE("Descripcion") = "Bimestre 6"
        drBIMESTRE("Valor") = "bimestre_6"
        dtBIMESTRES.Rows.Add(drBIMESTRE)
    End Sub
    ''' <summary>
    ''' Binds the month or bimester table to the checked list. For annual and settlement scopes the
    ''' data source is left unchanged and only the members are reset.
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

#End Region

#Region "Exportar Excell"
    ''' <summary>
    ''' Writes the grid to a new Excel workbook through late-bound COM. Row 1 gets one header per
    ''' column style of the first table style, each looked up in dbENC49 to append its description.
    ''' Each data row is then written cell by cell using the style's MappingName.
    ''' Application.DoEvents keeps the label and progress bar repainting during the long loops.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim i As Integer
        Dim dRow As DataRow
        Dim dCol As DataColumn

        ' variable para controlar la instancia de Excel.Application
        Dim oExcel As Object

        ' contadores para las filas, columnas y cantidad de columnas
        Dim ColIndex, FilIndex As Integer

        Dim dtc As DataGridTableStyle
        Dim dtColumn As DataGridColumnStyle

        ' Header texts and column names share index positions 0 to 500, so up to 501 column styles
        ' fit.
        Dim arreglo(500) As String
        Dim arregloNombre(500) As String
        Dim elemento As Integer
        Dim concepto, descrip As String


        Try

            'comprobamos si el dataGrid tiene asociado un DataSource
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Else
                '------------
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                '------------
                Label17.Visible = True
                Label17.Enabled = True
                Label17.Text = "Preparando Interface a EXCEL"
                Application.DoEvents()

                'iniciando contador para las filas de excel 
                i = 1
                ColIndex = 0
                elemento = 0

                If Not Datos.TableStyles.Item(0) Is Nothing Then
                    dtc = Datos.TableStyles.Item(0)

                    ' recorremos las columnas del DataGridTableStyle
                    For Each dtColumn In dtc.GridColumnStyles

                        'asignamos el encabezado de la columna
                        arreglo(elemento) = dtColumn.HeaderText
                        arregloNombre(elemento) = dtColumn.MappingName
                        elemento = elemento + 1
                    Next


                End If
                'ahora,  se pasan las filas y columnas
                oExcel = CreateObject("Excel.Application")

                ' The current thread's culture is switched to en-US before the Excel automation
                ' calls and stays switched after this method returns.
                System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

                With oExcel

                    'creamos un libro de excel
                    .SheetsInNewWorkbook = 1
                    'agregamos una planilla
                    .Workbooks.Add()

                    'seleccionamos la planilla restante
                    .Worksheets(1).Select()

                    '------------
                    ProgressBar1.Visible = True
                    ProgressBar1.Enabled = True
                    ' Header progress runs 0 to elemento-1, one step per column.
                    ProgressBar1.Maximum = elemento
                    ProgressBar1.Value = 0
                    '------------
                    'colocando los conceptos----------------------
                    For FilIndex = 0 To elemento - 1
                        Label17.Text = "Generando EXCEL Encabezados"

                        ProgressBar1.Value = FilIndex
                        Application.DoEvents()
                        concepto = arreglo(FilIndex)
                        ' The header text is treated as a concept key. A match gives
                        ' "key-description", trimmed, and no match keeps the bare key. Quotes are
                        ' doubled so a key containing ' still forms a valid literal.
                        dt = SqlHelper.ExecuteDatatable("select txt79 from dbENC49 where (cve93 = '" & concepto.Replace("'", "''") & "')", gCONFIG.CONN_STRING_BOOK)
                        If dt.Rows.Count = 0 Then
                            descrip = concepto
                        Else
                            descrip = concepto & "-" & dt.Rows(0)("txt79")
                            descrip = descrip.Trim
                        End If
                        .Cells(i, FilIndex + 1).Value = descrip

                    Next
                    i = i + 1

                    'colocando las filas---------------
                    Dim contador As Integer
                    contador = 1
                    '------------
                    ProgressBar1.Maximum = _registrosTotal
                    ProgressBar1.Value = 0
                    'recorremos todas las filas, y por cada fila todas las columnas
                    'y vamos escribiendo.
                    For Each dRow In CType(Datos.DataSource, DataTable).Rows
                        FilIndex = 1
                        ColIndex = 0
                        Label17.Text = "Generando EXCEL Registro " & Format(contador, "#,##0") & " de " & Format(_registrosTotal, "#,##0")

                        ProgressBar1.Value = contador
                        For FilIndex = 0 To elemento - 1

                            ' Indexing dRow by column name assumes every mapping name exists in
                            ' the bound DataTable; a missing one raises and goes to the Catch.
                            .Cells(i, FilIndex + 1).Value = dRow(arregloNombre(FilIndex).Trim)

                        Next
                        System.Windows.Forms.Application.DoEvents()

                        'pasamos a la siguiente fila de excel
                        i = i + 1

                        contador = contador + 1
                    Next

                    'dejamos el libro visible
                    oExcel.Visible = True
                End With


            End If

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            ' On error Excel is told to quit without prompts; any failure while quitting is
            ' ignored so the original message stays the one shown.
            If Not oExcel Is Nothing Then
                Try
                    oExcel.DisplayAlerts = False
                    oExcel.Quit()
                Catch
                End Try
            End If
        Finally
            MessageBox.Show("Exportacion a Excel terminadad Satisfactoriamente", "Realizando Consulta", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Label17.Visible = False
            ProgressBar1.Visible = False

            ' liberamos la instancia del objeto Excel
            If Not oExcel Is Nothing Then
                ' Releases this form's COM reference; on success the workbook stays open and
                ' visible to the user.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Runs the same header walk and dbENC49 description lookup as the Excel export, one column at
    ''' a time, but touches no workbook. An unbound grid gets the same warning.
    ''' </summary>
    Public Sub DescripcionConceptos(ByVal Datos As DataGrid)

        Dim i As Integer
        Dim dRow As DataRow


        ' contadores para las filas, columnas y cantidad de columnas
        Dim ColIndex, FilIndex As Integer

        Dim dtc As DataGridTableStyle
        Dim dtColumn As DataGridColumnStyle

        Dim arreglo(200) As String
        Dim arregloNombre(200) As String
        Dim elemento As Integer
        Dim concepto, descrip As String


        Try

            'comprobamos si el dataGrid tiene asociado un DataSource
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Else

                'iniciando contador para las filas de excel 
                i = 1
                ColIndex = 0
                elemento = 0

                If Not Datos.TableStyles.Item(0) Is Nothing Then
                    dtc = Datos.TableStyles.Item(0)

                    ' recorremos las columnas del DataGridTableStyle
                    For Each dtColumn In dtc.GridColumnStyles

                        'asignamos el encabezado de la columna
                        arreglo(elemento) = dtColumn.HeaderText
                        arregloNombre(elemento) = dtColumn.MappingName
                        elemento = elemento + 1
                    Next


                End If


                'colocando los conceptos----------------------
                For ColIndex = 0 To elemento - 1
                    concepto = arreglo(ColIndex)
                    dt = SqlHelper.ExecuteDatatable("select txt79 from dbENC49 where (cve93 = '" & concepto.Replace("'", "''") & "')", gCONFIG.CONN_STRING_BOOK)
                    If dt.Rows.Count = 0 Then
                        descrip = concepto
                    Else
                        descrip = concepto & "-" & dt.Rows(0)("txt79")
                        descrip = descrip.Trim
                    End If

                Next

            End If

        Catch ex As Exception
            MessageBox.Show("DescripcionConceptos : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Funciones"
    ''' <summary>
    ''' Turns the checked items of a list into a comma-separated list, each value wrapped in
    ''' caracter and prefixed with campo. With nothing checked it returns a single space. For
    ''' example, values A1 and B3 with campo "(" and caracter "'" give "('A1','B3'". Values are read
    ''' by selecting each item in turn, so the last checked item is left selected.
    ''' </summary>
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String, ByVal caracter As String) As String
        Dim sqlCommand As String = " "
        Dim indice As Integer

        If clb.CheckedItems.Count > 0 Then
            sqlCommand = campo
            With clb.CheckedItems

                For indice = 0 To .Count - 1
                    clb.SelectedItem = .Item(indice)
                    sqlCommand += caracter + clb.SelectedValue.ToString.Trim + caracter + ","
                Next
                ' Drops the trailing comma left by the loop.
                sqlCommand = Mid(sqlCommand, 1, Len(sqlCommand) - 1)

            End With
        End If
        Return sqlCommand
    End Function
    ''' <summary>
    ''' Selects the bimester holding today's month: months 1-2 give index 0 and 11-12 give index 5,
    ''' so May gives 2. The change raises cmbBimestre_SelectedIndexChanged. No value is assigned to
    ''' the return, so it returns Nothing.
    ''' </summary>
    Public Function setAnioBimestre()
        Dim intMes As Integer = Date.Now.Month
        If intMes >= 1 AndAlso intMes <= 2 Then
            cmbBimestre.SelectedIndex = 0
        ElseIf intMes >= 3 AndAlso intMes <= 4 Then
            cmbBimestre.SelectedIndex = 1
        ElseIf intMes >= 5 AndAlso intMes <= 6 Then
            cmbBimestre.SelectedIndex = 2
        ElseIf intMes >= 7 AndAlso intMes <= 8 Then
            cmbBimestre.SelectedIndex = 3
        ElseIf intMes >= 9 AndAlso intMes <= 10 Then
            cmbBimestre.SelectedIndex = 4
        ElseIf intMes >= 11 AndAlso intMes <= 12 Then
            cmbBimestre.SelectedIndex = 5
        End If

    End Function
    ''' <summary>
    ''' Flips the passed state, checks or unchecks every item to match and relabels the button.
    ''' Callers must store the result, since the Boolean is passed by value; passing False checks
    ''' everything and returns True.
    ''' </summary>
    Public Function seleccionarTodo(ByVal clb As CheckedListBox, ByVal btn As Button, ByVal lseleccion As Boolean) As Boolean
        Dim indice As Integer

        lseleccion = Not lseleccion

        'Almacena el estado que contendran todos los disponibilidades (mar/desmarcado)
        For indice = 0 To clb.Items.Count - 1
            clb.SetItemChecked(indice, lseleccion)
        Next

        If lseleccion Then
            btn.Text = "Deselecionar Todo"
        Else
            btn.Text = "Selecionar Todo"
        End If

        Return lseleccion
    End Function
#End Region

#Region "Liberando Proceso Resumen de acumulados gracias por la informacion ..."

#Region "Metodos"

    ''' <summary>
    ''' Runs sp_RPT_AcumuladosxConcepto on its own connection and fills a new DataTable. The command
    ''' timeout is 30000 seconds. Parameter types are inferred from the values passed. On any
    ''' exception the error is shown and Nothing is returned, which SetAcumulados treats as no data.
    ''' The three sibling wrappers below follow the same pattern.
    ''' </summary>
    Private Function GetAcumuladosXConcepto(ByVal TipoRPT As String, ByVal Anio As Integer, ByVal Mes As String, ByVal Bimestre As String, ByVal Periodo As String, ByVal Conceptos As String, ByVal TipoNomina As String, _
                                          ByVal Sucursales As String, ByVal EstadoFin As Integer, ByVal CveEmpresa As String, ByVal TipoAcumulado As Integer, ByVal IncluyeCeros As String, _
                                      ByVal TipoFini As String, ByVal TotalesCeros As String, ByVal TipoConcepto As String) As DataTable

        Dim cn As SqlConnection
        Dim cmm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmm = New SqlCommand()
            cmm.Connection = cn
            cmm.CommandTimeout = 30000
            cmm.CommandType = CommandType.StoredProcedure
            cmm.CommandText = "sp_RPT_AcumuladosxConcepto"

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

            da = New SqlDataAdapter(cmm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetAcumuladosXConcepto : " & ex.Message)
        Finally
            cn.Close()
            If Not cmm Is Nothing Then cmm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Yearly query used when the concept type is 8; it takes only year, payroll type, branch
    ''' fragment and company.
    ''' </summary>
    Private Function GetAcumuladosMELRETIX(ByVal Anio As Integer, ByVal TipoNomina As String, ByVal Sucursales As String, ByVal CveEmpresa As String) As DataTable

        Dim cn As SqlConnection
        Dim cmm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmm = New SqlCommand()
            cmm.Connection = cn
            cmm.CommandTimeout = 30000
            cmm.CommandType = CommandType.StoredProcedure
            cmm.CommandText = "sp_RPT_AcumuladosMELRETIX_"

            cmm.Parameters.Add("@anio", Anio)
            cmm.Parameters.Add("@TipoNomina", TipoNomina)
            cmm.Parameters.Add("@Sucursales", Sucursales)
            cmm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            da = New SqlDataAdapter(cmm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetAcumuladosMELRETIX : " & ex.Message)
        Finally
            cn.Close()
            If Not cmm Is Nothing Then cmm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Period summary query for tipo_rpt RP; the concept list here is a bare parenthesised list
    ''' rather than an AND clause.
    ''' </summary>
    Private Function GetAcumuladosXConceptoResPeriodo(ByVal TipoRPT As String, ByVal Periodo As String, ByVal Conceptos As String, ByVal TipoNomina As String, _
                                          ByVal Sucursales As String, ByVal CveEmpresa As String) As DataTable

        Dim cn As SqlConnection
        Dim cmm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable


        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmm = New SqlCommand()
            cmm.Connection = cn
            cmm.CommandTimeout = 30000
            cmm.CommandType = CommandType.StoredProcedure
            cmm.CommandText = "sp_RPT_AcumuladosxConceptoResPeriodo"

            cmm.Parameters.Add("@tipo_rpt", TipoRPT)
            cmm.Parameters.Add("@periodo", Periodo)
            cmm.Parameters.Add("@conceptos", Conceptos)
            cmm.Parameters.Add("@TipoNomina", TipoNomina)
            cmm.Parameters.Add("@Sucursales", Sucursales)
            cmm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            da = New SqlDataAdapter(cmm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetAcumuladosXConceptoResPeriodo : " & ex.Message)
        Finally
            cn.Close()
            If Not cmm Is Nothing Then cmm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Calendar query for monthly, bimonthly and annual scopes. Seleccion is the comma list of
    ''' month or bimester values, or "anual".
    ''' </summary>
    Private Function GetAcumuladosXMesBimAnio(ByVal TipoRPT As String, ByVal Anio As Integer, ByVal Seleccion As String, ByVal Conceptos As String, ByVal TipoNomina As String, _
                                          ByVal Sucursales As String, ByVal CveEmpresa As String) As DataTable

        Dim cn As SqlConnection
        Dim cmm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmm = New SqlCommand()
            cmm.Connection = cn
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

            da = New SqlDataAdapter(cmm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetAcumuladosXMesBimAnio : " & ex.Message)
        Finally
            cn.Close()
            If Not cmm Is Nothing Then cmm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Key filter: backspace (8) always passes, and any other key passes only if its character
    ''' appears in ano; a 0 return suppresses the key.
    ''' </summary>
    Public Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String, ByVal ano As String) As Short
        If KeyAscii = 8 Then Return KeyAscii
        If InStr(ano, Chr(KeyAscii)) = 0 Then Return 0 Else Return KeyAscii
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Checks the inputs in order and stops at the first failure with a message. At least one
    ''' branch must be checked; outside the current period the year text needs four or more
    ''' characters. Monthly and bimonthly scopes in calendar mode need a checked month or bimester,
    ''' and a concept is always required. For P and RP reports the period's payroll table must
    ''' exist.
    ''' </summary>
    Public Function ValidaDatos() As Boolean
        If chkLSucursal.CheckedItems.Count = 0 Then
            MessageBox.Show("Debe seleccionar sucursales", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        If rbPeriodoActual.Checked = False And cmbEjercicio.Text.Length < 4 Then
            MessageBox.Show("El año se encuentra mal capturado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        If rbMesBimAnio.Checked And (rbMensual.Checked Or rbBimestral.Checked) Then
            If lstMesBimAnio.CheckedItems.Count = 0 Then
                MessageBox.Show("Debe seleccionar un Mes o Bimestre", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        End If

        If lstConceptos.CheckedItems.Count = 0 Then
            MessageBox.Show("Debe seleccionar un concepto", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        If tipo_rpt = "P" Or tipo_rpt = "RP" Then
            Dim Periodo As String
            Dim sCadSQL As String
            Dim SelectCmm As SqlCommand
            Dim cn As SqlConnection

            'busca si hay calculo en el periodo
            Periodo = cmbPeriodos.Text.Trim
            Try
                ' The period text becomes part of a table name, such as [dtXXNOMI] for period XX,
                ' with any ] doubled so the bracketed name stays one identifier. Only whether the
                ' statement runs matters; any exception, such as a missing table, is reported as
                ' no calculation for that period.
                sCadSQL = "select top 1 clave_trabajador from [dt" + Periodo.Trim.Replace("]", "]]") + "NOMI] "

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()

                SelectCmm = New SqlCommand()
                SelectCmm.Connection = cn
                SelectCmm.CommandTimeout = 500
                SelectCmm.CommandType = CommandType.Text
                SelectCmm.CommandText = sCadSQL
                SelectCmm.ExecuteNonQuery()
                cn.Close()

                SelectCmm.Dispose()
                cn.Dispose()

            Catch ex As Exception
                cn.Close()

                If Not SelectCmm Is Nothing Then SelectCmm.Dispose()
                cn.Dispose()

                MessageBox.Show("No existe calculo del periodo: " + Periodo.Trim)
                Return False
            End Try
        End If


        Return True
    End Function
    ''' <summary>
    ''' Reloads the concept list for the chosen type and checks every concept. Type 8 forces the
    ''' annual scope, locks the other scopes and the concept list, and calls ValidaCheckSeleccionado
    ''' explicitly. Other types re-enable them, including rbFiniquitos, regardless of the report
    ''' mode.
    ''' </summary>
    Private Sub cmbTipoConcepto_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoConcepto.SelectedIndexChanged
        tipoPDC = Mid(cmbTipoConcepto.Text, 1, 1)
        dtCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptosPDC(tipoPDC, _FiltraCon2SN.Trim, _FiltraConIETU)

        lstConceptos.DataSource = dtCONCEPTOS
        lstConceptos.DisplayMember = "clave_nombre"
        lstConceptos.ValueMember = "CLAVE_CONCEPTO"

        ' Passing False means everything gets checked and the stored toggle becomes True, so the
        ' next button click clears the list.
        lSeleccionado2 = seleccionarTodo(lstConceptos, btnSeleccionar2, False)

        If tipoPDC.Trim = "8" Then
            rbAnual.Checked = True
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
    ''' Refreshes the current period for the selected payroll type, reloads the period list and
    ''' clears the grid. The "*" value skips both the period lookup and, inside FiltraPeriodos, the
    ''' reload.
    ''' </summary>
    Private Sub FiltraNomina()
        Dim dt As DataTable

        dt = cmbNomina.DataSource

        If Not dt Is Nothing Then
            If cmbNomina.SelectedValue <> "*" Then
                mPERIODO = CLS_PERIODO.GetPeriodoActualEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)
            End If
        End If

        FiltraPeriodos()
        DesabilitaConsulta()
    End Sub
    ''' <summary>
    ''' Central state switch run after every scope or mode change. It maps the checked scope to
    ''' tipo_rpt and Filtro_TN and enables the matching inputs. For the current period in calendar
    ''' mode the code becomes RP. Each scope also sets the period panel's visibility. Once loading
    ''' is done it reloads the payroll types for the new Filtro_TN and clears the grid.
    ''' </summary>
    Private Sub ValidaCheckSeleccionado()
        'Valida cual de los CheckBox estan seleccionados, Periodo Actuales ó Periodos Anteriores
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
                tipo_rpt = "RP" ' Resumen por Periodo
            End If

            If Not rbMesBimAnio.Checked Then
                pnlMesBimAnio.Visible = False
                pnlMesBimAnio.SendToBack()
            End If

            ' The calculation check runs only after load, so opening the form does not show the
            ' pending-calculation error.
            If lContinua2 Then
                ValidaCalculo()
            End If

        ElseIf rbMensual.Checked Then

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

            If Not rbMesBimAnio.Checked Then
                pnlMesBimAnio.Visible = True
                pnlMesBimAnio.BringToFront()
            End If

            ' Monthly and bimonthly scopes rebind lstMesBimAnio to their value table; annual
            ' leaves it bound but disabled.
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

            If Not rbMesBimAnio.Checked Then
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

            If Not rbMesBimAnio.Checked Then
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

            If Not rbMesBimAnio.Checked Then
                pnlMesBimAnio.Visible = False
                pnlMesBimAnio.SendToBack()
            End If

            SetMesBim()
        End If

        ' Guarded because CargaTiposNomina reads FiltroEmpresa, which is set only once the
        ' companies are loaded.
        If lContinua Then
            CargaTiposNomina()
        End If

        DesabilitaConsulta()
    End Sub
    ''' <summary>
    ''' Also fires when the combo's DataSource is rebound; the guard skips those rebinds during
    ''' load.
    ''' </summary>
    Private Sub cmbNomina_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedValueChanged
        If lContinua Then
            FiltraNomina()
        End If
    End Sub
    ''' <summary>
    ''' Checks every item; used after each rebinding of the branch and concept lists so all start
    ''' selected.
    ''' </summary>
    Private Sub CheckAllListItems(ByVal chkList As CheckedListBox)
        Dim i As Integer

        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub
    ''' <summary>
    ''' Loads the periods for the selected payroll type and company, skipped when the value is "*".
    ''' </summary>
    Private Sub FiltraPeriodos()
        If cmbNomina.SelectedValue <> "*" Then
            dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNominaEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)
            cmbPeriodos.DataSource = dtPERIODOS
            cmbPeriodos.DisplayMember = "CLAVE_PERIODO"

            ' SelectedIndex = 0 on an empty list throws, so it is set only when a period row exists.
            If dtPERIODOS IsNot Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then cmbPeriodos.SelectedIndex = 0
            DesabilitaConsulta()
        End If
    End Sub
    ''' <summary>
    ''' Asks the catalog whether the selected period is calculated. A False result disables report
    ''' and export and shows an error; True re-enables both.
    ''' </summary>
    Private Sub ValidaCalculo()
        Dim LCalculo As Boolean

        LCalculo = CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbNomina.SelectedValue, cmbPeriodos.Text.Trim, FiltroEmpresa.Trim)

        If LCalculo = False Then
            btnReporte.Enabled = False
            btnExportar.Enabled = False
            MessageBox.Show("En este periodo existen conceptos sin calcular" + vbCrLf + _
                                       "debe realizar un calculo general o individual", "Proceso Abortado", _
                                       MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            btnReporte.Enabled = True
            btnExportar.Enabled = True
        End If

    End Sub
    ''' <summary>
    ''' Only the current-period scope depends on the period's calculation state, so other scopes
    ''' ignore period changes.
    ''' </summary>
    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        If lContinua Then
            If rbPeriodoActual.Checked Then

                ValidaCalculo()
                DesabilitaConsulta()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Ignored until load ends, since SetCatalogosGenerales_ calls FiltraporEmpresa itself.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua2 Then
            FiltraporEmpresa()
            DesabilitaConsulta()
        End If
    End Sub
    ''' <summary>
    ''' Builds the two concept filter lists from dbENC49: concepts marked aplica_psn = 'SI' and
    ''' those marked aplica_ietu = 'SI'. Each list starts with a fixed entry, so with no rows the
    ''' trailing-comma trim still leaves "('B2%N')". With rows A1 and B3 the first list becomes
    ''' "('B2%N','A1','B3')".
    ''' </summary>
    Private Sub TomaConceptosPARAMS()
        _FiltraCon2SN = "('B2%N',"
        _FiltraConIETU = "('BIETU',"
        Dim dt As DataTable
        dt = SqlHelper.ExecuteDatatable("select cve93 as CLAVE_CONCEPTO from dbENC49 where (aplica_psn = 'SI')", gCONFIG.CONN_STRING_BOOK)
        Dim dr As DataRow
        Dim CvCon As String

        For Each dr In dt.Rows
            CvCon = dr("CLAVE_CONCEPTO")
            _FiltraCon2SN += "'" & CvCon.Trim & "',"
        Next
        _FiltraCon2SN = Mid(_FiltraCon2SN, 1, Len(_FiltraCon2SN) - 1)
        _FiltraCon2SN += ")"

        dt = SqlHelper.ExecuteDatatable("select cve93 as CLAVE_CONCEPTO from dbENC49 where (aplica_ietu = 'SI')", gCONFIG.CONN_STRING_BOOK)
        For Each dr In dt.Rows
            CvCon = dr("CLAVE_CONCEPTO")
            _FiltraConIETU += "'" & CvCon.Trim & "',"
        Next
        _FiltraConIETU = Mid(_FiltraConIETU, 1, Len(_FiltraConIETU) - 1)
        _FiltraConIETU += ")"

    End Sub
    ''' <summary>
    ''' Turns the whole filter area on or off at once; SetCatalogosGenerales_ calls it with False
    ''' when the user has no companies.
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
    ''' Clears the grid, disables export and resets the label, so after a filter change a result has
    ''' to be queried again before it can be exported.
    ''' </summary>
    Private Sub DesabilitaConsulta()
        dgDatos.DataSource = Nothing
        btnExportar.Enabled = False
        Label14.Text = "Registros: 0"

    End Sub
    Private Sub cmbTipoAcum_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoAcum.SelectedIndexChanged, cmbEjercicio.SelectedIndexChanged
        DesabilitaConsulta()
    End Sub
    Private Sub chkIncluirCeros_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIncluirCeros.CheckedChanged
        DesabilitaConsulta()
    End Sub

End Class
End Namespace
