' Runs a general payroll calculation for one company, one payroll type and the branches checked in
' the list, then runs the follow-up checks and reports. Loading the form fills the company combo,
' and FiltraDatos then loads that company's branches, payroll types and current period, and takes
' a lock for the company. btnAceptar_Click drives the run in a fixed order: capture validation,
' parameter check, fixed captures, the calculation itself, negative-pay and absence reviews,
' integrity validation, the optional detail report and a user log entry. The "D" lock call is made
' when the company changes, after a run, and on cancel or close.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient

Namespace ESPIRIT.CALCULO
Public Class NC510011
    ''' <summary>
    ''' Period for the selected payroll type; it is reloaded on every payroll or company change and
    ''' again just before calculating.
    ''' </summary>
    Dim mPERIODO As CLS_PERIODO
    ''' <summary>
    ''' Both flags stay False while Load binds the combos, so the change events fired by that
    ''' binding do nothing; Load calls FiltraDatos itself instead.
    ''' </summary>
    Dim lContinua As Boolean = False
    Dim lContinua2 As Boolean = False
    ''' <summary>
    ''' Starts True because FiltraDatos checks every branch, so the first click of btnMarcar
    ''' unchecks all of them.
    ''' </summary>
    Dim lSeleccionado As Boolean = True
    ''' <summary>
    ''' Trimmed key of the selected company, set in FiltraDatos and used for the lock calls and the
    ''' period lookups.
    ''' </summary>
    Dim filtroEmpresa2 As String
    ''' <summary>
    ''' Branch keys as a quoted, comma-separated list without the field name or parentheses; built
    ''' in btnAceptar_Click and reused by the dialogs, the log entry and the data calls.
    ''' </summary>
    Dim _sucursales As String
    ''' <summary>
    ''' SQL-style filters for the selected company and the checked branches, passed to the
    ''' calculation and to the detail report.
    ''' </summary>
    Dim filtroEmpresa As String
    Dim filtroSucursal As String
    Dim dtEMPRESAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtCAPTURAS45 As DataTable
    Dim dtNEGATIVOS As DataTable
    ''' <summary>
    ''' Company whose lock is currently held; FiltraDatos compares it with the new selection to
    ''' release the old lock first.
    ''' </summary>
    Dim _cveempresaactual As String = ""
    Private Sub NC510011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label19.Visible = False
        cmbMostrarReporte.SelectedIndex = 0
        cmbSoloCambios.SelectedIndex = 0
        Label18.Visible = False
        Call LimpiaCampos()
        Call SetCatalogosGenerales()
        pnlDatos.BringToFront()
        pnlProceso.SendToBack()
        ' Enabled only after all initial bindings, so later user selections in either combo reload
        ' the dependent data.
        lContinua = True
        lContinua2 = True
    End Sub
    Private Sub NC510011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter moves the focus forward the same way Tab does.
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub
    Private Sub NC510011_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' Releases the company lock before the form goes away; a failure is only shown, and
            ' the Finally block still disposes the form.
            Call BloqueaOperacion()
        Catch ex As Exception
            MessageBox.Show("NC510011_Closing : " & ex.Message)
        Finally
            Dispose(True)
        End Try
    End Sub
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' With no branch checked nothing runs, so ArmaCadenaSql below always has at least one
            ' item.
            If validaDatos() = True Then
                filtroEmpresa = "CLAVE_COMPANIA in ('" & cmbEmpresa.SelectedValue.ToString.Trim & "')"
                filtroSucursal = ArmaCadenaSql(chkLSucursal, "CLAVE_SUCURSAL", "(", ")")
                Dim filtroTipoNomi As String = "CLAVE_NOMINA in ('" & cmbNomina.SelectedValue.ToString.Trim & "')"
                ' Strips the filter down to its values, e.g. "CLAVE_SUCURSAL in ('005','006')"
                ' becomes "'005','006'" after removing the field name, "in", both parentheses and
                ' the spaces.
                _sucursales = filtroSucursal
                _sucursales = _sucursales.Replace("CLAVE_SUCURSAL", "")
                _sucursales = _sucursales.Replace("in", "")
                _sucursales = _sucursales.Replace("(", "")
                _sucursales = _sucursales.Replace(")", "")
                _sucursales = _sucursales.Trim
                ' Only the first row's FORMULARIO value is read to decide whether the capture
                ' dialog is shown.
                dtCAPTURAS45 = CLS_TRABAJADORc.ValidaCapturas45(cmbEmpresa.SelectedValue.ToString.Trim, cmbNomina.SelectedValue.ToString.Trim, _sucursales.Trim)
                If dtCAPTURAS45 IsNot Nothing AndAlso dtCAPTURAS45.Rows.Count > 0 Then
                    Dim rowC45 As DataRow = dtCAPTURAS45.Rows(0)
                    Dim formulario As String = IIf(Not IsDBNull(rowC45("FORMULARIO")), rowC45("FORMULARIO"), "")
                    ' Only formularios starting with CRYSTAL get the NC560011 dialog, and
                    ' CRYSTAL_SYMERIO is left out even though it matches the prefix.
                    If Mid(formulario.Trim, 1, 7) = "CRYSTAL" Then
                        If formulario.Trim <> "CRYSTAL_SYMERIO" Then
                            Dim frm As New NC560011
                            frm.CveEmp = cmbEmpresa.SelectedValue.ToString.Trim
                            frm.CveNom = cmbNomina.SelectedValue.ToString.Trim
                            frm.FilSuc = _sucursales.Trim
                            frm.ShowDialog()
                            frm.Dispose()
                        End If
                    End If
                End If
                ' Any row returned means some selected branch lacks parameters; Aceptar is then
                ' disabled and the run stops without asking.
                Dim dtDatoscumuladosSIST As DataTable = CLS_TRABAJADORc.ValidaParametros(filtroEmpresa.Trim, filtroSucursal.Trim)
                If dtDatoscumuladosSIST IsNot Nothing AndAlso dtDatoscumuladosSIST.Rows.Count > 0 Then
                    btnAceptar.Enabled = False
                    MessageBox.Show("Existen Sucursales sin Configurar Parametros", "Calculo", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Else
                    If MessageBox.Show("¿Desea realizar el Cálculo de nomina?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                        ' Swaps to the progress panel and disables both buttons so the run cannot
                        ' be restarted or the form cancelled midway.
                        pnlDatos.SendToBack()
                        pnlDatos.Visible = False
                        pnlProceso.BringToFront()
                        btnAceptar.Enabled = False
                        btnCancelar.Enabled = False
                        ' Fixed captures are loaded with the "*" argument before the calculation
                        ' reads them.
                        CLS_TRABAJADORc.CargaCapturasFijasNomiAct(cmbEmpresa.SelectedValue.ToString.Trim, Me.cmbNomina.SelectedValue.ToString.Trim, _sucursales.Trim, "*")
                        Me.pBar1.Value = 0
                        Me.lblHoraInicio.Text = Format(DateTime.Now, "HH:mm:ss")
                        Me.lblHoraFin.Text = ""
                        ' DoEvents lets the start time and the cleared progress bar paint before
                        ' the long calculation blocks the UI thread.
                        Application.DoEvents()
                        ' Publishes the period to the global variable and reloads the period
                        ' record, so the calculation uses the latest period data rather than the
                        ' one loaded when the combo changed.
                        g_PERIODO_ACTUAL = lblPeriodo.Text
                        mPERIODO = CLS_PERIODO.GetPeriodoByClaveEmpresaByEspeciales(Me.lblPeriodo.Text, filtroEmpresa2.Trim)
                        gPARAMS02.LoadParametrosSistema()
                        SetVariablesDeEntorno(mPERIODO)
                        ' lblProceso and pBar1 are passed in so the calculation can report its
                        ' progress on this form; the "solo cambios" choice is passed as the combo
                        ' text.
                        CLS_CALCULO.CalculoGeneral(mPERIODO, filtroEmpresa, filtroSucursal, filtroTipoNomi, lblProceso, pBar1, gUSUARIO.Login.Trim, filtroEmpresa2.Trim, cmbSoloCambios.Text.Trim)
                        Me.lblHoraFin.Text = Format(DateTime.Now, "HH:mm:ss")
                        ' Any row returned opens the review dialog in mode "N" for the same
                        ' company, payroll, branches and period.
                        dtNEGATIVOS = CLS_TRABAJADORc.ValidaCalEmpleadosNegativos(cmbEmpresa.SelectedValue.ToString.Trim, cmbNomina.SelectedValue.ToString.Trim, _sucursales.Trim, lblPeriodo.Text.Trim)
                        If Not dtNEGATIVOS Is Nothing AndAlso dtNEGATIVOS.Rows.Count > 0 Then
                            Dim frm4 As New NC560012
                            frm4.Operacion = "N"
                            frm4.CveEmp = cmbEmpresa.SelectedValue.ToString.Trim
                            frm4.CveNom = cmbNomina.SelectedValue.ToString.Trim
                            frm4.FilSuc = _sucursales.Trim
                            frm4.CvePer = lblPeriodo.Text.Trim
                            frm4.dtDatatable = Nothing
                            frm4.ShowDialog()
                            frm4.Dispose()
                        End If
                        ' The absence notice runs only when the period says "SI"; its result
                        ' reuses dtNEGATIVOS, and the dialog in mode "AA" gets the company, the
                        ' period and the period's limit, with no payroll or branch filter.
                        If mPERIODO.Aplica_Aviso_Ause.Trim = "SI" Then
                            dtNEGATIVOS = CLS_TRABAJADORc.ExecutaAvisoAusentismos(cmbEmpresa.SelectedValue.ToString.Trim, lblPeriodo.Text.Trim, mPERIODO.Tope_Aviso_Ause)
                            If Not dtNEGATIVOS Is Nothing AndAlso dtNEGATIVOS.Rows.Count > 0 Then
                                lblProceso.Text = "Aplicando Aviso de Ausentismos"
                                Application.DoEvents()
                                Dim frm4 As New NC560012
                                frm4.Operacion = "AA"
                                frm4.CveEmp = cmbEmpresa.SelectedValue.ToString.Trim
                                frm4.CveNom = ""
                                frm4.FilSuc = ""
                                frm4.CvePer = lblPeriodo.Text.Trim
                                frm4.Tope_Ause = mPERIODO.Tope_Aviso_Ause
                                frm4.dtDatatable = Nothing
                                frm4.ShowDialog()
                                frm4.Dispose()
                            End If
                        End If
                        ' Periods of type REMANENTE skip the integrity validation.
                        If mPERIODO.Tipo_Periodo.Trim <> "REMANENTE" Then
                            lblProceso.Text = "Validando Integridad"
                            Application.DoEvents()
                            Dim dtERR As DataTable = ExecutaValidaIntegridad_(Me.filtroEmpresa2.Trim, Me.cmbNomina.SelectedValue.ToString.Trim, Me.lblPeriodo.Text.Trim, "G", "")
                            ' The condition needs at least two rows, so a result with a single row
                            ' opens no dialog; the rows themselves are handed to the dialog in
                            ' mode "RI".
                            If dtERR IsNot Nothing AndAlso dtERR.Rows.Count - 1 > 0 Then
                                btnCancelar.Enabled = True
                                MessageBox.Show("ERRORES DE INTEGRIDAD", "Presiona el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Dim frm As New NC560012
                                frm.Operacion = "RI"
                                frm.CveEmp = ""
                                frm.CveNom = ""
                                frm.FilSuc = ""
                                frm.CvePer = ""
                                frm.dtDatatable = dtERR
                                frm.ShowDialog()
                                frm.Dispose()
                            End If
                        End If
                        If cmbMostrarReporte.Text.Trim = "SI" Then
                            lblProceso.Text = "Generando Reporte"
                            Application.DoEvents()
                            ' The report's Finally block re-enables Aceptar, which is why Aceptar
                            ' is disabled again below after it returns.
                            Call ImprimirReporteDetalleNomina()
                        End If
                        ' The log entry and the lock release happen after the report, so they also
                        ' run when the report fails, since that method handles its own errors.
                        Call CreaBitacora()
                        CLS_TRABAJADORc.BloqueaOperacion("D", "CR", filtroEmpresa2.Trim)
                        ' After a completed run Aceptar stays disabled, so another calculation
                        ' needs the form to be opened again.
                        btnAceptar.Enabled = False
                        btnCancelar.Enabled = True
                        pnlProceso.SendToBack()
                        pnlDatos.Visible = True
                        pnlDatos.BringToFront()
                        Cursor.Current = System.Windows.Forms.Cursors.Default
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Try
            ' Cancel takes the same path as closing: release the lock, then dispose the form.
            Call BloqueaOperacion()
        Catch ex As Exception
            MessageBox.Show("btnCancelar_Click : " & ex.Message)
        Finally
            Dispose(True)
        End Try
    End Sub
    Private Sub BloqueaOperacion()
        ' cmbEmpresa is enabled only when companies were loaded, which is also the only case in
        ' which FiltraDatos could have set a lock.
        If cmbEmpresa.Enabled = True Then
            CLS_TRABAJADORc.BloqueaOperacion("D", "CR", filtroEmpresa2.Trim)
        End If
        ' Disposes the form here as well as in the callers' Finally blocks.
        Dispose(True)
    End Sub
    Private Sub cmbNomina_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedValueChanged
        Dim dtNomina As DataTable = cmbNomina.DataSource
        ' The DataSource check skips the events raised while the combo is being bound.
        If lContinua = True AndAlso dtNomina IsNot Nothing Then
            ' Refreshes the period labels for the newly chosen payroll type; "SI" in Incluye_Bajas
            ' shows Label18.
            mPERIODO = CLS_PERIODO.GetPeriodoActualEmpresaByEspecial(cmbNomina.SelectedValue, filtroEmpresa2.Trim)
            lblPeriodo.Text = mPERIODO.Clave.Trim
            lblFechaInicio.Text = mPERIODO.FechaInicial.ToShortDateString
            lblFechaFin.Text = mPERIODO.FechaFinal.ToShortDateString
            lblCorteInicio.Text = mPERIODO.FechaCorteInicial.ToShortDateString
            lblCorteFin.Text = mPERIODO.FechaCorteFinal.ToShortDateString
            Label18.Visible = IIf(mPERIODO.Incluye_Bajas.Trim = "SI", True, False)
            lblEspecial.Text = mPERIODO.Tipo_Periodo.Trim
        End If
    End Sub
    Private Sub SetCatalogosGenerales()
        ' Only companies in the user's profile are listed; with none, every input is disabled and
        ' no lock is taken.
        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtEMPRESAS IsNot Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtEMPRESAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            ' Setting the current key to the first company before FiltraDatos makes the two keys
            ' equal, so the first load releases nothing.
            _cveempresaactual = cmbEmpresa.SelectedValue.ToString.Trim
            HabilitaDesa(True)
            FiltraDatos()
        Else
            HabilitaDesa(False)
        End If
    End Sub
    Private Sub CheckAllListItems(ByVal chkList As CheckedListBox)
        ' Checks every item; FiltraDatos uses it so a new company starts with all its branches
        ' selected.
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub
    Private Sub UnChecAllkListItems(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub
    Private Function validaDatos() As Boolean
        ' The only input rule checked: at least one branch must be checked.
        If chkLSucursal.CheckedItems.Count = 0 Then
            MessageBox.Show("Seleccione una Sucursal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            chkLSucursal.Focus()
            Return False
        Else
            Return True
        End If
    End Function
    Private Sub LimpiaCampos()
        ' Clears the labels before the catalogs load; HabilitaDesa also clears the period and
        ' cut-off labels.
        lblPeriodo.Text = ""
        lblFechaInicio.Text = ""
        lblFechaFin.Text = ""
        lblHoraInicio.Text = ""
        lblHoraFin.Text = ""
    End Sub
    Private Sub ImprimirReportePrenomina()
        Dim rpt As LORVAVEX.RPT_RECIBO_ClaveTrabajador = Nothing
        Try
            rpt = New LORVAVEX.RPT_RECIBO_ClaveTrabajador
            rpt.SetParameterValue("@USUARIO", gUSUARIO.Login.Trim)
            ' Crystal selection formulas use square brackets for the value list, e.g.
            ' "{dbENC77.cve340} in ['01']".
            Dim FiltroEmpresaRpt As String = "{dbENC77.cve340} in ['" & Me.cmbEmpresa.SelectedValue.ToString.Trim & "']"
            Dim FiltroSucurlsal As String = ArmaCadenaSql(Me.chkLSucursal, "{dbENC77.cve111}", "[", "]")
            Dim FiltroTipoNomi As String = "{dbENC73.cve116} in ['" & Me.cmbNomina.SelectedValue.ToString.Trim & "']"
            ' The three filters are wrapped and joined with "and", so a record must match the
            ' company, a checked branch and the payroll type.
            rpt.RecordSelectionFormula = "(" & FiltroEmpresaRpt & ") and (" & FiltroSucurlsal & ") and (" & FiltroTipoNomi & ")"
            Dim vs As New CR_VISOR
            vs.ReporteLogon(rpt)
            vs.crvVisor.ReportSource = rpt
            vs.ShowDialog()
        Catch exc As Exception
            MessageBox.Show("ImprimirReportePrenomina : " & exc.Message)
        Finally
            rpt.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Builds an "in" list from the checked items, e.g. field "CLAVE_SUCURSAL" with "(" and ")" and
    ''' items 005 and 006 gives "CLAVE_SUCURSAL in ('005','006')".
    ''' </summary>
    Public Function ArmaCadenaSql(ByVal CheckList As CheckedListBox, ByVal Campo As String, ByVal StartChar As String, ByVal EndChar As String) As String
        'arma cadena para consulta de tipo in -> [NV] in ['005','006']
        Dim cadena As String
        cadena = Campo & " in " & StartChar
        Dim ic As CheckedListBox.CheckedItemCollection
        ic = CheckList.CheckedItems
        Dim ix As Integer
        For ix = 0 To ic.Count - 1
            ' Each checked item is made the selected one so that SelectedValue returns its
            ' value-member key; this leaves the last checked item selected in the list.
            CheckList.SelectedItem = ic(ix)
            cadena = cadena & "'" & CheckList.SelectedValue.ToString.Trim & "',"
        Next
        ' Drops the last character, which is the trailing comma when items exist; with no checked
        ' items it drops StartChar instead.
        cadena = Mid(cadena, 1, Len(cadena) - 1)
        cadena = cadena & EndChar
        Return cadena
    End Function
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMarcar.Click
        ' Flips the stored state and applies it to every branch, then relabels the button with the
        ' action the next click will take.
        lSeleccionado = Not lSeleccionado
        Dim i As Integer
        For i = 0 To chkLSucursal.Items.Count - 1
            chkLSucursal.SetItemChecked(i, lSeleccionado)
        Next
        If lSeleccionado Then
            btnMarcar.Text = "Deseleccionar Todo"
        Else
            btnMarcar.Text = "Seleccionar Todo"
        End If
    End Sub
    ''' <summary>
    ''' Reloads everything that depends on the company and takes the company lock; any error is only
    ''' shown, so later steps are skipped.
    ''' </summary>
    Private Sub FiltraDatos()
        Try
            Dim dtNomina As DataTable
            Dim periodos As Integer
            ' Clearing the data source first keeps the old company's branches from showing if the
            ' new query returns nothing.
            chkLSucursal.DataSource = Nothing
            filtroEmpresa2 = cmbEmpresa.SelectedValue.ToString.Trim
            ' When the company changes, the lock on the previous company is released before this
            ' one is handled.
            If Me._cveempresaactual.Trim <> filtroEmpresa2.Trim Then
                CLS_TRABAJADORc.BloqueaOperacion("D", "CR", _cveempresaactual.Trim)
                _cveempresaactual = filtroEmpresa2.Trim
            End If
            Me.dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, filtroEmpresa2.Trim)
            ' With no branches for the company, payroll, report choice and Aceptar are disabled,
            ' though the payroll catalog is still loaded below.
            If dtSUCURSALES IsNot Nothing AndAlso dtSUCURSALES.Rows.Count > 0 Then
                chkLSucursal.DataSource = dtSUCURSALES
                chkLSucursal.DisplayMember = "nombre_sucursal"
                chkLSucursal.ValueMember = "CLAVE_SUCURSAL"
                Call CheckAllListItems(chkLSucursal)
                cmbNomina.Enabled = True
                cmbMostrarReporte.Enabled = True
                btnAceptar.Enabled = True
            Else
                cmbNomina.Enabled = False
                cmbMostrarReporte.Enabled = False
                btnAceptar.Enabled = False
            End If
            cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, filtroEmpresa2.Trim)
            cmbNomina.DisplayMember = "descripcion"
            cmbNomina.ValueMember = "CLAVE_NOMINA"
            ' Selecting index 0 requires the catalog to have at least one row.
            cmbNomina.SelectedIndex = 0
            dtNomina = cmbNomina.DataSource
            If Not dtNomina Is Nothing Then
                mPERIODO = CLS_PERIODO.GetPeriodoActualEmpresaByEspecial(cmbNomina.SelectedValue, filtroEmpresa2.Trim)
                lblPeriodo.Text = mPERIODO.Clave.Trim
                lblFechaInicio.Text = mPERIODO.FechaInicial.ToShortDateString
                lblFechaFin.Text = mPERIODO.FechaFinal.ToShortDateString
                lblCorteInicio.Text = mPERIODO.FechaCorteInicial.ToShortDateString
                lblCorteFin.Text = mPERIODO.FechaCorteFinal.ToShortDateString
                Label18.Visible = IIf(mPERIODO.Incluye_Bajas.Trim = "SI", True, False)
                lblEspecial.Text = mPERIODO.Tipo_Periodo.Trim
                ' Only periods of type NOMINA are checked for length; for other types the button
                ' keeps the state set above.
                If mPERIODO.Tipo_Periodo.Trim = "NOMINA" Then
                    If mPERIODO.Categoria = "SEMANAL" Then
                        periodos = 7
                    ElseIf mPERIODO.Categoria = "DECENAL" Then
                        periodos = 10
                    ElseIf mPERIODO.Categoria = "CATORCENAL" Then
                        periodos = 14
                    ElseIf mPERIODO.Categoria = "QUINCENAL" Then
                        periodos = 16
                    ElseIf mPERIODO.Categoria = "MENSUAL" Then
                        periodos = 31
                    End If
                    ' The span counts both ends: cut-off dates 1 to 16 give 15 + 1 = 16 days,
                    ' which fits QUINCENAL (16), while 1 to 17 gives 17 and disables Aceptar.
                    Dim aa As Integer = DateDiff(DateInterval.Day, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) + 1
                    btnAceptar.Enabled = True
                    ' For a category not listed above periodos stays 0, so any span of one day or
                    ' more disables the button.
                    If aa > periodos Then
                        MessageBox.Show("Dias de Periodo Administrativo Supera los Dias de Periodo de Pago", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        btnAceptar.Enabled = False
                    End If
                End If
            End If
            ' If ValidaBloqueo with "CL" returns True, the warning label is shown and Aceptar
            ' disabled, and no lock is taken for this company.
            Dim bloq As Boolean = CLS_TRABAJADORc.ValidaBloqueo("CL", filtroEmpresa2.Trim)
            If bloq = True Then
                Label19.Visible = True
                btnAceptar.Enabled = False
            Else
                CLS_TRABAJADORc.BloqueaOperacion("B", "CR", filtroEmpresa2.Trim)
            End If
            ' Recorded after every pass so the next company change releases the lock on this
            ' company.
            _cveempresaactual = filtroEmpresa2.Trim
        Catch ex As Exception
            MessageBox.Show("FiltraDatos : " & ex.Message)
        End Try
    End Sub
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignores the index changes raised while Load binds the company combo.
        If lContinua2 = True Then
            FiltraDatos()
        End If
    End Sub
    ''' <summary>
    ''' Writes a user log row describing the run; a failure is only shown and does not undo the
    ''' calculation.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim mPARAMETROS As New CLS_PARAMETROS
            Dim lcadena As String
            lcadena = "CALCULO NOMINA GENERAL, Empresa: " & cmbEmpresa.SelectedValue.ToString.Trim
            lcadena &= ", Sucursales: " & _sucursales.Trim & ", Tipo Nomina : " & cmbNomina.Text.Trim
            lcadena &= ", Periodo : " & lblPeriodo.Text.Trim & ", Ver Reporte : " & cmbMostrarReporte.Text.Trim
            ' Keeps at most the first 4000 characters of the description.
            lcadena = Mid(lcadena, 1, 4000)
            With mPARAMETROS
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = lcadena
                ' The machine name comes from the COMPUTERNAME environment variable.
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Prepares report data through stored procedures on one connection and command, then shows the
    ''' detail report; the steps run in this order because each procedure call builds on the
    ''' previous one.
    ''' </summary>
    Private Sub ImprimirReporteDetalleNomina()
        Dim rpt As LORVAVEX.PreNomina_Unico = Nothing
        Dim oConexion As SqlConnection = Nothing
        Dim oComando As SqlCommand = Nothing
        Try
            Dim rowX As DataRow
            Dim claveTrab As String
            ' Combines the two SQL filters, e.g. "(CLAVE_COMPANIA in ('01')) and (CLAVE_SUCURSAL
            ' in ('005','006'))", and passes it to the P1 procedure.
            Dim filtroMX As String = "(" & filtroEmpresa.Trim & ") and (" & filtroSucursal.Trim & ")"
            oConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConexion.Open()
            oComando = New SqlCommand
            oComando.Connection = oConexion
            ' CommandTimeout is in seconds, so each call may run for a long time before timing
            ' out.
            oComando.CommandTimeout = 30000
            oComando.CommandType = CommandType.StoredProcedure
            oComando.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
            ' Called once with operation "C" and an empty worker key before the per-worker calls.
            oComando.Parameters.Add("@operacion", "C")
            oComando.Parameters.Add("@clave_trabajador", "")
            oComando.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            Dim registrosAfectados As Integer = oComando.ExecuteNonQuery()
            ' The same command object is reused, so its parameters are cleared after every call;
            ' otherwise the next call would carry the old parameters as well.
            oComando.Parameters.Clear()
            ' For each calculated worker returned by EmpCalc, the P0 procedure runs again with
            ' operation "I" and that worker's key.
            Dim dtEmpCalc As DataTable = CLS_TRABAJADORc.EmpCalc(cmbEmpresa.SelectedValue.ToString.Trim, cmbNomina.SelectedValue, lblPeriodo.Text.Trim, "", 2)
            For Each rowX In dtEmpCalc.Rows
                claveTrab = rowX("CLAVE_TRABAJADOR")
                oComando.CommandType = CommandType.StoredProcedure
                oComando.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                oComando.Parameters.Add("@operacion", "I")
                oComando.Parameters.Add("@clave_trabajador", claveTrab.Trim)
                oComando.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                registrosAfectados = oComando.ExecuteNonQuery()
                oComando.Parameters.Clear()
            Next
            ' P1 runs last with the period, the combined filter and fixed report options; it uses
            ' today's date for the payment and date-range parameters.
            oComando.CommandType = CommandType.StoredProcedure
            oComando.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"
            oComando.Parameters.Add("@periodo", Me.lblPeriodo.Text.Trim)
            oComando.Parameters.Add("@TIPREPORTE", "NOMINA")
            oComando.Parameters.Add("@FECHAPAGO", Now.Date)
            oComando.Parameters.Add("@NOMINACAN", "* CALCULADA *")
            oComando.Parameters.Add("@VERSALDOS", "S")
            oComando.Parameters.Add("@VALESESPECIE", "N")
            oComando.Parameters.Add("@AGRUPACION", "Departamento")
            oComando.Parameters.Add("@FORMATO", "D")
            oComando.Parameters.Add("@OPERACION_ORIGEN", "N")
            oComando.Parameters.Add("@FIN_ACTIVO", 1)
            oComando.Parameters.Add("@FECHA_I", Now.Date)
            oComando.Parameters.Add("@FECHA_F", Now.Date)
            oComando.Parameters.Add("@VEREMPSUC", "E")
            oComando.Parameters.Add("@FILTRORT", filtroMX.Trim)
            oComando.Parameters.Add("@CVEEMPRESA", cmbEmpresa.SelectedValue.ToString.Trim)
            oComando.Parameters.Add("@VERIMPORTES", "0")
            oComando.Parameters.Add("@TIPONOMINA", cmbNomina.SelectedValue)
            oComando.Parameters.Add("@TIPOINFORMACION", "N")
            oComando.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            oComando.Parameters.Add("@CVEGRUPO", "*")
            registrosAfectados = oComando.ExecuteNonQuery()
            oComando.Parameters.Clear()
            ' The grouping parameter is set on the main report and separately on each named
            ' subreport.
            rpt = New LORVAVEX.PreNomina_Unico
            rpt.SetParameterValue("@CampoAgrupacion", "Departamento")
            rpt.SetParameterValue("@SoloResumen", "NO")
            rpt.SetParameterValue("@MostrarFirmas", "SI")
            rpt.SetParameterValue("@USUARIO", gUSUARIO.Login.Trim)
            rpt.SetParameterValue("@CLAVE_EMPRESA", cmbEmpresa.SelectedValue.ToString.Trim)
            rpt.SetParameterValue("@OPERACION", 0)
            rpt.SetParameterValue("@CampoAgrupacion", "Departamento", "srPRECEPCIONESGRUPO")
            rpt.SetParameterValue("@CampoAgrupacion", "Departamento", "srDEDUCCIONESGRUPO")
            rpt.SetParameterValue("@CampoAgrupacion", "Departamento", "srFORMULASGRUPO")
            Dim vs As New CR_VISOR
            vs.ReporteLogon(rpt)
            vs.crvVisor.ReportSource = rpt
            vs.ShowDialog()
            vs.Dispose()
        Catch ex As Exception
            MessageBox.Show("ImprimirReporteDetalleNomina  : " & ex.Message)
        Finally
            ' Runs whether the report worked or not: restores the cursor, re-enables both buttons
            ' and releases the report, command and connection.
            Cursor.Current = System.Windows.Forms.Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            If rpt IsNot Nothing Then rpt.Dispose()
            If oConexion IsNot Nothing Then oConexion.Close()
            If oComando IsNot Nothing Then oComando.Dispose()
            If oConexion IsNot Nothing Then oConexion.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Enables or disables every input together and always clears the period labels; it is called
    ''' with False when the user has no companies.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        lblPeriodo.Text = ""
        lblFechaInicio.Text = ""
        lblFechaFin.Text = ""
        lblEspecial.Text = ""
        lblCorteInicio.Text = ""
        lblCorteFin.Text = ""
        btnMarcar.Enabled = Valor
        cmbMostrarReporte.Enabled = Valor
        btnAceptar.Enabled = Valor
        cmbSoloCambios.Enabled = Valor
    End Sub
    ''' <summary>
    ''' Runs the integrity procedure against the CONN_STRING_BOOK connection and returns its rows.
    ''' </summary>
    Public Function ExecutaValidaIntegridad_(ByVal CveEmpresa As String, ByVal CveNomina As String, ByVal CvePeriodo As String, ByVal Operacion As String, ByVal FiltroTrab As String) As DataTable
        Dim dtDatos As New DataTable
        Dim oConexion As SqlConnection = Nothing
        Dim oComando As SqlCommand = Nothing
        Try
            oConexion = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            oConexion.Open()
            oComando = New SqlCommand
            oComando.Connection = oConexion
            oComando.CommandType = CommandType.StoredProcedure
            oComando.CommandText = "sp_PRO_CierrePaso0ValidaIntegridad_"
            oComando.CommandTimeout = 30000
            oComando.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            oComando.Parameters.Add("@CLAVE_NOMINA", CveNomina.Trim)
            oComando.Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim)
            oComando.Parameters.Add("@OPERACION", Operacion.Trim)
            oComando.Parameters.Add("@FILTROTRAB", FiltroTrab.Trim)
            ' ExecuteNonQuery runs the procedure once, and Fill runs it again to read its result
            ' set into dtDatos.
            Dim registrosAfectados As Integer = oComando.ExecuteNonQuery()
            Dim da As New SqlDataAdapter(oComando)
            da.Fill(dtDatos)
            Return dtDatos
        Catch ex As Exception
            ' After the message the function ends without a return value, so callers receive
            ' Nothing and must check for it, as btnAceptar_Click does.
            MessageBox.Show("ExecutaValidaIntegridad_ : " & ex.Message)
        Finally
            If oConexion IsNot Nothing Then oConexion.Close()
            If oComando IsNot Nothing Then oComando.Dispose()
            If oConexion IsNot Nothing Then oConexion.Dispose()
        End Try
    End Function
End Class
End Namespace
