' Runs an individual payroll calculation for workers picked by hand from one company, a set of its
' branches and one payroll type, in that type's current period. At load, SetCatalogosGenerales
' fills the companies and calls FiltraDatos, which loads branches and payroll types, takes the
' screen lock and calls FiltraTrabajadores. FiltraTrabajadores loads the period and fills the
' available-workers grid, plus an empty copy of it that receives the chosen workers. btnAceptar
' validates the choice, loads fixed captures, runs the calculation, logs it, runs the absence and
' integrity checks and can print a report. The company lock is taken with "B" and released with
' "D" through CLS_TRABAJADORc.BloqueaOperacion, keyed by filtroEmpresa2; the form releases it when
' the company changes or the form closes.
Imports LORVAVEX.ESPIRIT

Namespace ESPIRIT.CALCULO
Public Class NC520011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Period shown on screen, set by FiltraTrabajadores from the payroll type; btnAceptar reloads
    ''' it by the period key in lblPeriodo before calculating.
    ''' </summary>
    Dim mPERIODO As CLS_PERIODO
    Dim dtTRABAJADORES As DataTable
    ''' <summary>
    ''' lContinua and lContinua2 gate the payroll-type and company change handlers; they stay False
    ''' while Load fills the combos, so binding events raised then cause no reload, and Load turns
    ''' them on at its end.
    ''' </summary>
    Dim lContinua As Boolean = False
    Dim lContinua2 As Boolean = False
    ''' <summary>
    ''' State of the mark-all toggle; starts True because FiltraDatos checks every branch, so the
    ''' first click unchecks them.
    ''' </summary>
    Dim lSeleccionado As Boolean = True
    ''' <summary>
    ''' Load styles the grids before any data is bound, then loads the catalogs, which call
    ''' FiltraDatos and FiltraTrabajadores directly; the gating flags are switched on only
    ''' afterwards.
    ''' </summary>
    Private Sub NC520011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            cmbMostrarReporte.SelectedIndex = 0
            Label18.Visible = False
            Label17.Visible = False
            ' Aceptar stays off until FiltraTrabajadores finds a NOMINA period whose cut days fit,
            ' or a worker is moved into the selected grid.
            btnAceptar.Enabled = False
            LimpiaCampos()
            SetTableStyle1_()
            SetTableStyle2_()
            SetCatalogosGenerales()
            ' The data panel is in front while choosing; the process panel is brought forward only
            ' while a calculation runs.
            pnlDatos.BringToFront()
            pnlProceso.SendToBack()
        lContinua = True
        lContinua2 = True
        ' Cleared last, so chkLSucursal_LostFocus starts refiltering only once loading is done.
        primer_vez = False

    End Sub


    Private primer_vez As Boolean = True

    ''' <summary>
    ''' Bare key of the selected company, set by FiltraDatos; it keys the lock, the period lookups
    ''' and the worker queries.
    ''' </summary>
    Private filtroEmpresa2 As String
    ''' <summary>
    ''' Branch keys as a quoted, comma-separated list, stripped out of filtroSucursal;
    ''' "CLAVE_SUCURSAL in ('01','02')" becomes "'01','02'".
    ''' </summary>
    Private _sucursales As String
    Private _trabajadores As String
    ''' <summary>
    ''' Table of selected workers, captured by btnAceptar; CreaBitacora reads it too, so it must run
    ''' after btnAceptar sets it.
    ''' </summary>
    Private dt As DataTable
    ''' <summary>
    ''' IN clauses built when the calculation starts; ImprimirReporteDetalleNomina reuses both as
    ''' its report filter.
    ''' </summary>
    Private filtroEmpresa As String
    Private filtroSucursal As String
    Private Sub NC520011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter moves focus to the next control, as Tab would.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub
    ''' <summary>
    ''' Closing goes through the same lock release as the Cancel button.
    ''' </summary>
    Private Sub NC520011_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            BloqueaOperacion()

        Catch ex As Exception
            MessageBox.Show("btnCancelar_Click : " + ex.Message)
        Finally
            Dispose(True)
        End Try
    End Sub
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' validaDatos ensures at least one checked branch and at least one selected worker
            ' before anything runs.
            If Me.validaDatos Then
                Dim dr As DataRow
                Dim clave As String
                dt = Me.dgTrabajadores2.DataSource

                ' For company "01" this gives "CLAVE_COMPANIA in ('01')".
                Me.filtroEmpresa = "CLAVE_COMPANIA in ('" & cmbEmpresa.SelectedValue.ToString.Trim & "')"
                Me.filtroSucursal = ArmaCadenaSql(Me.chkLSucursal, "CLAVE_SUCURSAL", "(", ")")
                Me._sucursales = Me.filtroSucursal
                Me._sucursales = Me._sucursales.Replace("CLAVE_SUCURSAL", "")
                Me._sucursales = Me._sucursales.Replace("in", "")
                Me._sucursales = Me._sucursales.Replace("(", "")
                Me._sucursales = Me._sucursales.Replace(")", "")
                Me._sucursales = Me._sucursales.Trim
                Dim dt5 As DataTable
                ' Any row returned names a branch without parameters, and it stops the run before
                ' the confirmation question.
                dt5 = CLS_TRABAJADORc.ValidaParametros(Me.filtroEmpresa.Trim, Me.filtroSucursal.Trim)
                If Not dt5 Is Nothing AndAlso dt5.Rows.Count > 0 Then
                    MessageBox.Show("Existen Sucursales sin Configurar Parametros", "Calculo", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Else
                    If MessageBox.Show("¿Desea realizar el Cálculo de nomina?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                        ' Swaps to the process panel and locks both buttons; DoEvents repaints the
                        ' screen before the long calculation blocks the UI thread.
                        pnlDatos.SendToBack()
                        pnlDatos.Visible = False
                        pnlProceso.BringToFront()
                        btnAceptar.Enabled = False
                        btnCancelar.Enabled = False
                        pBar1.Value = 0
                        lblHoraInicio.Text = Format(Date.Now, "HH:mm:ss")
                        lblHoraFin.Text = ""
                        Application.DoEvents()
                        Dim FiltroSemanas As String
                        FiltroSemanas = "("
                        ' For each selected worker, fixed captures are loaded for the company,
                        ' payroll type and branch list, and the worker key is added to
                        ' FiltroSemanas.
                        For Each dr In dt.Rows
                            clave = dr("CLAVE_TRABAJADOR")
                            CLS_TRABAJADORc.CargaCapturasFijasNomiAct(cmbEmpresa.SelectedValue.ToString.Trim(), cmbNomina.SelectedValue.ToString.Trim(),
                                                                            Me._sucursales.Trim(), clave.Trim())

                            FiltroSemanas = FiltroSemanas & "'" & clave.Trim & "',"
                        Next
                        ' Drops the trailing comma and closes the list: "('A','B'," becomes
                        ' "('A','B')". validaDatos guarantees at least one worker, so a comma is
                        ' always there to drop.
                        FiltroSemanas = Microsoft.VisualBasic.Mid(FiltroSemanas, 1, Len(FiltroSemanas.Trim) - 1)
                        FiltroSemanas = FiltroSemanas & ")"

                        ' Publishes the period key globally, then reloads the period by key and
                        ' company before the system parameters and environment are set for
                        ' CalculoIndividual.
                        g_PERIODO_ACTUAL = lblPeriodo.Text
                        mPERIODO = CLS_PERIODO.GetPeriodoByClaveEmpresaByEspeciales(lblPeriodo.Text, filtroEmpresa2.Trim)
                        gPARAMS02.LoadParametrosSistema()
                        SetVariablesDeEntorno(mPERIODO)
                        ' Calculates the selected workers in dt, reporting progress through
                        ' lblProceso and pBar1.
                        CLS_CALCULO.CalculoIndividual(dt, mPERIODO, lblProceso, pBar1, gUSUARIO.Login.Trim(), filtroEmpresa2.Trim)
                        ' Writes the log entry while dt and _sucursales still hold this run's
                        ' selection.
                        CreaBitacora()
                        CLS_TRABAJADORc.BloqueaOperacion("D", "CR", filtroEmpresa2.Trim)
                        ' Absence notices run only when the period flag is "SI", and the dialog
                        ' opens only when the query returns rows.
                        If mPERIODO.Aplica_Aviso_Ause.Trim = "SI" Then
                            dtNEGATIVOS = CLS_TRABAJADORc.ExecutaAvisoAusentismos(cmbEmpresa.SelectedValue.ToString.Trim, Me.lblPeriodo.Text.Trim,
                                                                                mPERIODO.Tope_Aviso_Ause)
                            If Not dtNEGATIVOS Is Nothing AndAlso dtNEGATIVOS.Rows.Count > 0 Then
                                lblProceso.Text = "Aplicando Aviso de Ausentismos"
                                Application.DoEvents()
                                ' The dialog is shown modally with operation "AA" and the company,
                                ' period and limit; the calculation waits until it closes.
                                Dim NAus As New NC560012
                                NAus.Operacion = "AA"
                                NAus.CveEmp = cmbEmpresa.SelectedValue.ToString.Trim
                                NAus.CveNom = ""
                                NAus.FilSuc = ""
                                NAus.CvePer = Me.lblPeriodo.Text.Trim
                                NAus.Tope_Ause = mPERIODO.Tope_Aviso_Ause
                                NAus.dtDatatable = Nothing
                                NAus.ShowDialog()
                                NAus.Dispose()
                            End If
                        End If
                    ' Integrity validation is skipped for REMANENTE periods.
                    If Not mPERIODO.Tipo_Periodo.Trim = "REMANENTE" Then
                        lblProceso.Text = "Validando Integridad"
                        Application.DoEvents()
                        Dim dtIntegridad As DataTable
                        ' Operation "I" with FiltroSemanas restricts the check to the workers just
                        ' calculated.
                        dtIntegridad = ExecutaValidaIntegridad_(filtroEmpresa2.Trim, cmbNomina.SelectedValue.ToString.Trim, _
                         lblPeriodo.Text.Trim, "I", FiltroSemanas.Trim)
                        ' The condition holds only when the result has two or more rows; Nothing,
                        ' an empty result or a single row shows no errors.
                        If Not dtIntegridad Is Nothing AndAlso dtIntegridad.Rows.Count - 1 > 0 Then
                            btnCancelar.Enabled = True
                            MessageBox.Show("ERRORES DE INTEGRIDAD", "Presiona el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Dim fm As New NC560012
                            fm.Operacion = "RI"
                            fm.CveEmp = ""
                            fm.CveNom = ""
                            fm.FilSuc = ""
                            fm.CvePer = ""
                            fm.dtDatatable = dtIntegridad
                            fm.ShowDialog()
                            fm.Dispose()
                        End If
                    End If
                        ' The company is taken again as FiltraDatos does, so a further run on this screen is
                        ' locked too; closing the form or changing the company releases it.
                        CLS_TRABAJADORc.BloqueaOperacion("B", "CR", filtroEmpresa2.Trim)
                        btnAceptar.Enabled = False
                        btnCancelar.Enabled = True
                        pnlProceso.SendToBack()
                        pnlDatos.Visible = True
                        pnlDatos.BringToFront()
                        lblHoraFin.Text = Format(Date.Now, "HH:mm:ss")
                        ' The report runs only when the combo text is "SI"; its Finally re-enables
                        ' Cancel.
                        If cmbMostrarReporte.Text.Trim = "SI" Then
                            ImprimirReporteDetalleNomina()
                        End If
                        Cursor.Current = Cursors.Default
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel releases the lock and closes the form, just as closing the window does.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Try
            BloqueaOperacion()
        Catch ex As Exception
            MessageBox.Show("btnCancelar_Click : " + ex.Message)
        Finally
            Dispose(True)
        End Try
    End Sub
    ''' <summary>
    ''' The lock is released only when the company combo is enabled, which HabilitaDesa allows only
    ''' once companies were loaded; the form is then disposed.
    ''' </summary>
    Private Sub BloqueaOperacion()
        If cmbEmpresa.Enabled Then
            CLS_TRABAJADORc.BloqueaOperacion("D", "CR", filtroEmpresa2.Trim)
        End If
        Dispose(True)
    End Sub
    Private Sub cmbNomina_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedValueChanged
        ' Reloads workers for the new payroll type only after Load, and only when the payroll
        ' types have been bound.
        Dim dt As DataTable = cmbNomina.DataSource
        If lContinua AndAlso Not dt Is Nothing Then
            Me.FiltraTrabajadores()
        End If
    End Sub
    ''' <summary>
    ''' Prefix filter on the available workers: typing "12" gives "CLAVE_TRABAJADOR like '12%'"; the
    ''' first match is selected so btnSelect moves it, and no match disables btnSelect.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Try
            Dim dt As DataTable = dgTrabajadores1.DataSource
            dt.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text & "%'"

            Dim nRegistros As Integer = dt.DefaultView.Count
            If nRegistros > 0 Then
                dgTrabajadores1.Select(0)
                btnSelect.Enabled = True
            Else
                btnSelect.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " + ex.Message)
        End Try
    End Sub
    Private dtEMPRESAS As DataTable
    Private dtSUCURSALES As DataTable
    ''' <summary>
    ''' Loads the companies the user's profile allows and selects the first; an empty result
    ''' disables the whole screen through HabilitaDesa(False).
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        Me.dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtEMPRESAS Is Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then
            Me.cmbEmpresa.DataSource = dtEMPRESAS
            Me.cmbEmpresa.DisplayMember = "nombre_compania"
            Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            Me.cmbEmpresa.SelectedIndex = 0
            ' Recorded before FiltraDatos so that, on the first load, it sees no company change
            ' and releases no lock.
            _cveempresaactual = cmbEmpresa.SelectedValue.ToString.Trim
            Me.HabilitaDesa(True)
            Me.FiltraDatos()
        Else
            Me.HabilitaDesa(False)
        End If
    End Sub
    ''' <summary>
    ''' Checks every branch in the list; FiltraDatos calls it after each rebinding, so a new company
    ''' starts with all branches checked.
    ''' </summary>
    Private Sub CheckAllListItems(ByVal chkList As CheckedListBox)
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
    ''' <summary>
    ''' Returns False after warning the user; the branch check also moves focus to the branch list.
    ''' </summary>
    Private Function validaDatos() As Boolean
        If Me.chkLSucursal.CheckedItems.Count = 0 Then
            MessageBox.Show("Seleccione una Sucursal", "Presione el botón para continuar", _
             MessageBoxButtons.OK, MessageBoxIcon.Warning)
            chkLSucursal.Focus()
            Return False
        End If

        If CType(Me.dgTrabajadores2.DataSource, DataTable).Rows.Count = 0 Then
            MessageBox.Show("Seleccione trabajador(es) a calcular", "Presione el botón para continuar", _
             MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function
    Private Sub LimpiaCampos()
        Me.lblPeriodo.Text = ""
        Me.lblFechaInicio.Text = ""
        Me.lblFechaFin.Text = ""
        Me.lblHoraInicio.Text = ""
        Me.lblHoraFin.Text = ""
    End Sub
    ''' <summary>
    ''' Moves the current available row to the selected table; ImportRow copies it before Remove, so
    ''' the row is never missing from both tables.
    ''' </summary>
    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Try
            Dim dt1 As DataTable = Me.dgTrabajadores1.DataSource
            Dim dt2 As DataTable = Me.dgTrabajadores2.DataSource
            If Not dt1 Is Nothing AndAlso dt1.Rows.Count > 0 Then
                Dim bmgr As BindingManagerBase = Me.dgTrabajadores1.BindingContext(Me.dgTrabajadores1.DataSource, Me.dgTrabajadores1.DataMember)
                Dim dr As DataRow = CType(bmgr.Current, DataRowView).Row

                dt2.ImportRow(dr)
                dt1.Rows.Remove(dr)
                ' Aceptar is enabled only while the selected table has rows and the closing block
                ' (Label17) is hidden.
                Me.btnAceptar.Enabled = CType(IIf(Not dt2 Is Nothing AndAlso dt2.Rows.Count > 0 AndAlso Not Me.Label17.Visible, True, False), Boolean)
                Me.txtClave.Text = ""
                ' Clears the prefix filter so the whole remaining list shows again.
                dt1.DefaultView.RowFilter = ""
                Me.txtClave.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("btnSelect_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current selected row back to the available table, with the same Aceptar rule as
    ''' btnSelect.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Try
            Dim dt1 As DataTable = Me.dgTrabajadores1.DataSource
            Dim dt2 As DataTable = Me.dgTrabajadores2.DataSource
            If Not dt2 Is Nothing AndAlso dt2.Rows.Count > 0 Then
                Dim bmgr As BindingManagerBase = Me.dgTrabajadores1.BindingContext(Me.dgTrabajadores2.DataSource, Me.dgTrabajadores2.DataMember)
                Dim dr As DataRow = CType(bmgr.Current, DataRowView).Row

                dt1.ImportRow(dr)
                dt2.Rows.Remove(dr)
                Me.btnAceptar.Enabled = CType(IIf(Not dt2 Is Nothing AndAlso dt2.Rows.Count > 0 AndAlso Not Me.Label17.Visible, True, False), Boolean)
            End If
        Catch ex As Exception
            MessageBox.Show("btnBack_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one read-only worker-key column to the table style that already sits at index 0; if
    ''' none exists, the error is caught and shown.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Try
            Dim ts As DataGridTableStyle = Me.dgTrabajadores1.TableStyles(0)
            Dim dgtc As DataGridTextBoxColumn

            dgtc = New DataGridTextBoxColumn()
            dgtc.MappingName = "CLAVE_TRABAJADOR"
            dgtc.HeaderText = "Trabajador"
            dgtc.Alignment = HorizontalAlignment.Left
            dgtc.Width = 130
            dgtc.NullText = ""
            ts.GridColumnStyles.Add(dgtc)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " + ex.Message)
        End Try
    End Sub
    Private Sub SetTableStyle2_()
        Try
            Dim ts As DataGridTableStyle = Me.dgTrabajadores2.TableStyles(0)
            Dim dgtc As DataGridTextBoxColumn


            dgtc = New DataGridTextBoxColumn()
            dgtc.MappingName = "CLAVE_TRABAJADOR"
            dgtc.HeaderText = "Trabajador"
            dgtc.Alignment = HorizontalAlignment.Left
            dgtc.Width = 130
            dgtc.NullText = ""
            ts.GridColumnStyles.Add(dgtc)


            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a record selection formula from the selected workers: keys A and B give
    ''' "{dbENC77.cve107} in ['A','B']".
    ''' </summary>
    Private Sub ImprimirReportePrenomina()
        Dim objRptNomina As RPT_RECIBO_ClaveTrabajador
        Try
            Dim dt1 As DataTable = Me.dgTrabajadores2.DataSource

            Dim dr As DataRow
            Dim strFiltro As String = ""
            For Each dr In dt1.Rows
                strFiltro = strFiltro & "'" & Trim(dr("CLAVE_TRABAJADOR")) & "',"
            Next
            strFiltro = Mid(strFiltro, 1, (strFiltro.Length - 1))
            strFiltro = "{dbENC77.cve107} in [" & strFiltro & "]"

            objRptNomina = New RPT_RECIBO_ClaveTrabajador
            objRptNomina.SetParameterValue("@USUARIO", gUSUARIO.Login.Trim)
            objRptNomina.RecordSelectionFormula = strFiltro
            Dim objVisor As New CR_VISOR
            objVisor.ReporteLogon(objRptNomina)
            objVisor.crvVisor.ReportSource = objRptNomina
            objVisor.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("ImprimirReportePrenomina : " + ex.Message)
        Finally
            objRptNomina.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Loads the current period for the chosen payroll type and company, shows its dates, checks
    ''' its cut length and fills the two worker grids.
    ''' </summary>
    Private Sub FiltraTrabajadores()
            Try
                Dim dt As DataTable
                Dim filtro2 As String
                Dim ndiasEsp As Integer
                ' With no branch checked, ArmaCadenaSql returns "t.cve111 in ('')", so the query
                ' still gets a well-formed clause.
                filtro2 = ArmaCadenaSql(Me.chkLSucursal, "t.cve111", "(", ")")
                mPERIODO = CLS_PERIODO.GetPeriodoActualEmpresaByEspecial(cmbNomina.SelectedValue, filtroEmpresa2.Trim)
                Me.lblPeriodo.Text = mPERIODO.Clave.Trim
                Me.lblFechaInicio.Text = mPERIODO.FechaInicial.ToShortDateString
                Me.lblFechaFin.Text = mPERIODO.FechaFinal.ToShortDateString
                Me.lblCorteInicio.Text = mPERIODO.FechaCorteInicial.ToShortDateString
                Me.lblCorteFinal.Text = mPERIODO.FechaCorteFinal.ToShortDateString
                ' Label18 is shown only when the period includes terminated workers ("SI").
                Me.Label18.Visible = CType(IIf(mPERIODO.Incluye_Bajas.Trim = "SI", True, False), Boolean)
                Dim ndiasCorte As Integer
                ' Expected days come from the category; the cut length counts both ends. QUINCENAL
                ' allows 16, so a cut from the 1st to the 16th (16 days) passes and one to the
                ' 17th (17) fails. An unlisted category leaves the limit at 0, so any cut fails.
                If mPERIODO.Tipo_Periodo.Trim = "NOMINA" Then
                    If mPERIODO.Categoria = "SEMANAL" Then
                        ndiasEsp = 7
                    ElseIf mPERIODO.Categoria = "DECENAL" Then
                        ndiasEsp = 10
                    ElseIf mPERIODO.Categoria = "CATORCENAL" Then
                        ndiasEsp = 14
                        ElseIf mPERIODO.Categoria = "QUINCENAL" Then
                            ndiasEsp = 16
                        ElseIf mPERIODO.Categoria = "MENSUAL" Then
                            ndiasEsp = 31
                    End If
                    ndiasCorte = CInt(DateDiff(DateInterval.Day, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) + 1)
                    ' Aceptar is enabled here only on the NOMINA path, and not while the closing block
                    ' (Label17) is shown. For other period types this method leaves its state as it was.
                    btnAceptar.Enabled = Not Me.Label17.Visible
                    If ndiasCorte > ndiasEsp Then
                        MessageBox.Show("Dias de Periodo Administrativo Supera los Dias de Periodo de Pago", "Presione el botón para continuar", _
                       MessageBoxButtons.OK, MessageBoxIcon.Error)
                        btnAceptar.Enabled = False
                    End If
                End If
                Me.lblEspecial.Text = mPERIODO.Tipo_Periodo.Trim
                With mPERIODO
                    ' PTU uses its own query, without the user login; every other listed type uses
                    ' GetTrabajadoresVigentes4. An unlisted type leaves dt as Nothing, and the
                    ' grids are then cleared.
                    If .Tipo_Periodo.Trim = "AGUINALDO" Then
                        dt = CLS_TRABAJADOR.GetTrabajadoresVigentes4(mPERIODO.FechaInicial, mPERIODO.FechaFinal, mPERIODO.TipoNomina.ToString.Trim, filtro2, gUSUARIO.Login.Trim, filtroEmpresa2.Trim)
                    ElseIf .Tipo_Periodo.Trim = "FONDO DE AHORRO" Then
                        dt = CLS_TRABAJADOR.GetTrabajadoresVigentes4(mPERIODO.FechaInicial, mPERIODO.FechaFinal, mPERIODO.TipoNomina.ToString.Trim, filtro2, gUSUARIO.Login.Trim, filtroEmpresa2.Trim)
                    ElseIf .Tipo_Periodo.Trim = "PTU" Then
                        dt = CLS_TRABAJADOR.GetTrabajadoresVigentesPTU3(mPERIODO.FechaInicial, mPERIODO.FechaFinal, mPERIODO.TipoNomina.ToString.Trim, filtro2, filtroEmpresa2.Trim)
                    ElseIf .Tipo_Periodo.Trim = "NOMINA" Then
                        dt = CLS_TRABAJADOR.GetTrabajadoresVigentes4(mPERIODO.FechaInicial, mPERIODO.FechaFinal, mPERIODO.TipoNomina.ToString.Trim, filtro2, gUSUARIO.Login.Trim, filtroEmpresa2.Trim)
                    ElseIf .Tipo_Periodo.Trim = "CANCELAR" Then
                        dt = CLS_TRABAJADOR.GetTrabajadoresVigentes4(mPERIODO.FechaInicial, mPERIODO.FechaFinal, mPERIODO.TipoNomina.ToString.Trim, filtro2, gUSUARIO.Login.Trim, filtroEmpresa2.Trim)
                    ElseIf .Tipo_Periodo.Trim = "ESPECIAL" Then
                        dt = CLS_TRABAJADOR.GetTrabajadoresVigentes4(mPERIODO.FechaInicial, mPERIODO.FechaFinal, mPERIODO.TipoNomina.ToString.Trim, filtro2, gUSUARIO.Login.Trim, filtroEmpresa2.Trim)
                    ElseIf .Tipo_Periodo.Trim = "REMANENTE" Then
                        dt = CLS_TRABAJADOR.GetTrabajadoresVigentes4(mPERIODO.FechaInicial, mPERIODO.FechaFinal, mPERIODO.TipoNomina.ToString.Trim, filtro2, gUSUARIO.Login.Trim, filtroEmpresa2.Trim)
                    ElseIf .Tipo_Periodo.Trim = "CONTINGENCIA" Then
                        dt = CLS_TRABAJADOR.GetTrabajadoresVigentes4(mPERIODO.FechaInicial, mPERIODO.FechaFinal, mPERIODO.TipoNomina.ToString.Trim, filtro2, gUSUARIO.Login.Trim, filtroEmpresa2.Trim)
                    ElseIf .Tipo_Periodo.Trim = "ESPECIAL 2" Then
                        dt = CLS_TRABAJADOR.GetTrabajadoresVigentes4(mPERIODO.FechaInicial, mPERIODO.FechaFinal, mPERIODO.TipoNomina.ToString.Trim, filtro2, gUSUARIO.Login.Trim, filtroEmpresa2.Trim)
                    End If
                End With

            ' The selected table is an empty clone with the same schema, so ImportRow between the
            ' tables works; both are sorted by key, and AllowNew is off, so the grids offer no
            ' new-row line.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                dt.DefaultView.Sort = "CLAVE_TRABAJADOR"
                dt.DefaultView.AllowNew = False

                Dim dt2 As DataTable
                dt2 = dt.Clone
                dt2.DefaultView.Sort = "CLAVE_TRABAJADOR"
                dt2.DefaultView.AllowNew = False

                Me.dgTrabajadores1.DataSource = dt
                Me.dgTrabajadores2.DataSource = dt2
                Label4.Text = "Trabajadores : " & dt.Rows.Count.ToString
                Me.txtClave.Enabled = True
                Me.btnSelect.Enabled = True
                Me.btnBack.Enabled = True
            Else
                ' With no workers, both grids are unbound and the move and search controls are
                ' disabled.
                Me.dgTrabajadores1.DataSource = Nothing
                Me.dgTrabajadores2.DataSource = Nothing
                Me.txtClave.Enabled = False
                Me.btnSelect.Enabled = False
                Me.btnBack.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("FiltraTrabajadores : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds an IN clause from the checked items' values: checked keys 01 and 03 with field
    ''' "CLAVE_SUCURSAL" give "CLAVE_SUCURSAL in ('01','03')". Each checked item is made the
    ''' selected item to read its value, so the list's selection moves as a side effect.
    ''' </summary>
    Public Function ArmaCadenaSql(ByVal CheckList As CheckedListBox, _
  ByVal Campo As String, ByVal StartChar As String, ByVal EndChar As String) As String
        If CheckList.CheckedItems.Count > 0 Then
            Dim cadena As String = ""
            cadena = Campo & " in " & StartChar
            Dim j As Integer
            For j = 0 To CheckList.CheckedItems.Count - 1
                CheckList.SelectedItem = CheckList.CheckedItems.Item(j)
                cadena = cadena & "'" & CheckList.SelectedValue.ToString.Trim & "',"
            Next
            ' Removes the last comma before EndChar closes the list.
            cadena = Mid(cadena, 1, Len(cadena) - 1)
            cadena = cadena & EndChar
            Return cadena
        Else
            ' With nothing checked, callers still get a syntactically complete clause.
            Return Campo & " in ('')"
        End If
    End Function
    Private Sub chkLSucursal_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLSucursal.LostFocus
        ' Leaving the branch list refilters the workers, but only after Load and only when
        ' companies were loaded.
        If Not primer_vez And cmbEmpresa.Enabled Then
            Me.FiltraTrabajadores()
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMarcar.Click
        ' Flips the toggle, applies it to every branch, sets the button caption to the next action
        ' and then refilters the workers.
        lSeleccionado = Not lSeleccionado
        Dim i As Integer
        For i = 0 To chkLSucursal.Items.Count - 1
            chkLSucursal.SetItemChecked(i, lSeleccionado)
        Next
        If lSeleccionado Then
            btnMarcar.Text = "Desmarcar Todas"
        Else
            btnMarcar.Text = "Marcar Todas"
        End If
        Me.FiltraTrabajadores()
    End Sub
    ''' <summary>
    ''' Company whose lock this screen currently holds; FiltraDatos compares it with the new
    ''' selection to know which lock to release.
    ''' </summary>
    Private _cveempresaactual As String = ""
    Private dtNEGATIVOS As DataTable
    ''' <summary>
    ''' Reloads everything that depends on the company: it releases the old company's lock, rebinds
    ''' the branches (all checked) and payroll types, refilters the workers, then either shows the
    ''' closing block or takes the lock.
    ''' </summary>
    Private Sub FiltraDatos()
        Try
            Dim dt As DataTable
            filtroEmpresa2 = Me.cmbEmpresa.SelectedValue.ToString.Trim
            Me.Label17.Visible = False
            ' Equal on the first load, so nothing is released then.
            If _cveempresaactual.Trim <> filtroEmpresa2.Trim Then
                CLS_TRABAJADORc.BloqueaOperacion("D", "CR", _cveempresaactual.Trim)
                _cveempresaactual = filtroEmpresa2.Trim
            End If
            ' Unbinds the branch list first so that rebinding to the new table starts clean.
            Me.chkLSucursal.DataSource = Nothing
            Me.dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, filtroEmpresa2.Trim)
            If Not dtSUCURSALES Is Nothing AndAlso dtSUCURSALES.Rows.Count > 0 Then
                Me.chkLSucursal.DataSource = dtSUCURSALES
                Me.chkLSucursal.DisplayMember = "nombre_sucursal"
                Me.chkLSucursal.ValueMember = "CLAVE_SUCURSAL"
                CheckAllListItems(Me.chkLSucursal)
                Me.cmbNomina.Enabled = True
                Me.cmbMostrarReporte.Enabled = True
            Else
                Me.cmbNomina.Enabled = False
                Me.cmbMostrarReporte.Enabled = False
            End If
            Me.cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, filtroEmpresa2.Trim)
            Me.cmbNomina.DisplayMember = "descripcion"
            Me.cmbNomina.ValueMember = "CLAVE_NOMINA"
            ' After Load this binding can already trigger FiltraTrabajadores through the
            ' payroll-type handler; the explicit call below covers the load, while lContinua is
            ' still False.
            Me.cmbNomina.SelectedIndex = 0
            dt = cmbNomina.DataSource
            If Not dt Is Nothing Then
                Me.FiltraTrabajadores()
            End If
            Dim lBloqueo As Boolean
            ' Checked after FiltraTrabajadores, so a "CL" block overrides any Aceptar state set
            ' there.
            lBloqueo = CLS_TRABAJADORc.ValidaBloqueo("CL", filtroEmpresa2.Trim)
            If lBloqueo Then
                Me.Label17.Visible = True
                btnAceptar.Enabled = False
            Else
                CLS_TRABAJADORc.BloqueaOperacion("B", "CR", filtroEmpresa2.Trim)
            End If
            _cveempresaactual = filtroEmpresa2.Trim
        Catch ex As Exception
            MessageBox.Show("FiltraDatos : " + ex.Message)
        End Try
    End Sub
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Blocked during Load, since SetCatalogosGenerales calls FiltraDatos itself.
        If lContinua2 Then
            FiltraDatos()
        End If
    End Sub
    ''' <summary>
    ''' Writes one user-log entry describing this run; it must follow btnAceptar, which sets dt and
    ''' _sucursales.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim clsParams As New CLS_PARAMETROS
            Dim desproceso, DescTrabajadores As String
            Dim dr As DataRow
            Dim cveEmp As String
            DescTrabajadores = ""
            For Each dr In dt.Rows
                cveEmp = dr("CLAVE_TRABAJADOR")
                DescTrabajadores = DescTrabajadores & cveEmp.Trim & ", "
            Next
            ' Drops the trailing ", ": "A, B, " becomes "A, B".
            DescTrabajadores = Mid(DescTrabajadores, 1, Len(DescTrabajadores) - 2)
            desproceso = "CALCULO NOMINA INDIVIDUAL, " & _
                                        "Empresa: " & cmbEmpresa.SelectedValue.ToString.Trim
            desproceso = desproceso & ", " & "Sucursales: " & _sucursales.Trim
            desproceso = desproceso & ", " & "Tipo Nomina : " & cmbNomina.Text.Trim
            desproceso = desproceso & ", " & "Periodo : " & lblPeriodo.Text.Trim
            desproceso = desproceso & ", " & "Ver Reporte : " & cmbMostrarReporte.Text.Trim
            desproceso = desproceso & ", " & "Trabajadores : " & DescTrabajadores.Trim
            ' Caps the description at 4000 characters, so a long worker list is cut off at the
            ' end.
            desproceso = Mid(desproceso, 1, 4000)
            With clsParams
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = desproceso
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Prepares the report data with stored procedures on one connection and one command, then
    ''' shows the report. The steps are: "C" once with an empty worker, "I" for each calculated
    ''' worker, then P1 with the period and filters. Parameters are cleared after every call because
    ''' the command is reused.
    ''' </summary>
    Private Sub ImprimirReporteDetalleNomina()
        Dim objRptNomina As PreNomina_Unico
        Dim objVisor As CR_VISOR
        Dim dtdatos As DataTable
        Dim dr As DataRow
        Dim clave As String
        Dim result As Integer
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim FiltroSemanas As String
        Try
            ' For company 01 and branches 01 and 02: "(CLAVE_COMPANIA in ('01')) and
            ' (CLAVE_SUCURSAL in ('01','02'))".
            FiltroSemanas = "(" & Me.filtroEmpresa.Trim & ")" & " and (" & Me.filtroSucursal.Trim & ")"
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            ' Timeout is in seconds, so this allows very long runs.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
            cmd.Parameters.Add("@operacion", "C")
            cmd.Parameters.Add("@clave_trabajador", "")
            cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)

            result = cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' Workers are taken from EmpCalc for the company, payroll type and period, not from
            ' the grid selection.
            dtdatos = CLS_TRABAJADORc.EmpCalc(Me.cmbEmpresa.SelectedValue.ToString.Trim, cmbNomina.SelectedValue, _
                                            Me.lblPeriodo.Text.Trim, "", 2)
            For Each dr In dtdatos.Rows
                clave = dr("CLAVE_TRABAJADOR")

                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                cmd.Parameters.Add("@operacion", "I")
                cmd.Parameters.Add("@clave_trabajador", clave.Trim)
                cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                result = cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"
            cmd.Parameters.Add("@periodo", Me.lblPeriodo.Text.Trim)
            cmd.Parameters.Add("@TIPREPORTE", "NOMINA")
            cmd.Parameters.Add("@FECHAPAGO", Now.Date)
            cmd.Parameters.Add("@NOMINACAN", "* CALCULADA *")
            cmd.Parameters.Add("@VERSALDOS", "S")
            cmd.Parameters.Add("@VALESESPECIE", "N")
            cmd.Parameters.Add("@AGRUPACION", "Departamento")
            cmd.Parameters.Add("@FORMATO", "D")
            cmd.Parameters.Add("@OPERACION_ORIGEN", "N")
            cmd.Parameters.Add("@FIN_ACTIVO", 1)
            cmd.Parameters.Add("@FECHA_I", Now.Date)
            cmd.Parameters.Add("@FECHA_F", Now.Date)
            cmd.Parameters.Add("@VEREMPSUC", "E")
            cmd.Parameters.Add("@FILTRORT", FiltroSemanas.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", Me.cmbEmpresa.SelectedValue.ToString.Trim)
            cmd.Parameters.Add("@VERIMPORTES", "0")
            cmd.Parameters.Add("@TIPONOMINA", cmbNomina.SelectedValue)
            cmd.Parameters.Add("@TIPOINFORMACION", "N")
            cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            cmd.Parameters.Add("@CVEGRUPO", "*")
            result = cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            objRptNomina = New PreNomina_Unico
            objRptNomina.SetParameterValue("@CampoAgrupacion", "Departamento")
            objRptNomina.SetParameterValue("@SoloResumen", "NO")
            objRptNomina.SetParameterValue("@MostrarFirmas", "SI")
            objRptNomina.SetParameterValue("@USUARIO", gUSUARIO.Login.Trim)
            objRptNomina.SetParameterValue("@CLAVE_EMPRESA", Me.cmbEmpresa.SelectedValue.ToString.Trim)
            objRptNomina.SetParameterValue("@OPERACION", 0)
            ' The three-argument form sets the grouping parameter inside each named subreport.
            objRptNomina.SetParameterValue("@CampoAgrupacion", "Departamento", "srPRECEPCIONESGRUPO")
            objRptNomina.SetParameterValue("@CampoAgrupacion", "Departamento", "srDEDUCCIONESGRUPO")
            objRptNomina.SetParameterValue("@CampoAgrupacion", "Departamento", "srFORMULASGRUPO")

            objVisor = New CR_VISOR
            objVisor.ReporteLogon(objRptNomina)
            objVisor.crvVisor.ReportSource = objRptNomina
            objVisor.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("ImprimirReporteDetalleNomina  : " + ex.Message)
        Finally
            ' Always restores the cursor, re-enables Cancel and releases the viewer, report,
            ' command and connection that were created.
            Cursor.Current = Cursors.Default
            btnCancelar.Enabled = True
            If Not objVisor Is Nothing Then objVisor.Dispose()
            If Not objRptNomina Is Nothing Then objRptNomina.Dispose()
            If Not cmd Is Nothing Then cmd.Dispose()
            If Not cn Is Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Enables or disables the selection controls together and blanks every period label.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        lblPeriodo.Text = ""
        lblFechaInicio.Text = ""
        lblFechaFin.Text = ""
        lblCorteInicio.Text = ""
        lblCorteFinal.Text = ""
        lblEspecial.Text = ""
        btnMarcar.Enabled = Valor
        cmbMostrarReporte.Enabled = Valor
        btnSelect.Enabled = Valor
        btnBack.Enabled = Valor
        txtClave.Enabled = Valor
    End Sub
    ''' <summary>
    ''' Runs the integrity validation procedure on the CONN_STRING_BOOK database and returns its
    ''' rows. On error it shows the message and returns Nothing, which the caller checks for.
    ''' </summary>
    Public Function ExecutaValidaIntegridad_(ByVal CveEmpresa As String, ByVal CveNomina As String, _
                                ByVal CvePeriodo As String, ByVal Operacion As String, ByVal FiltroTrab As String) As DataTable

        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_BOOK)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_PRO_CierrePaso0ValidaIntegridad_"
            cmd.CommandTimeout = 30000
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CLAVE_NOMINA", CveNomina.Trim)
            cmd.Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim)
            cmd.Parameters.Add("@OPERACION", Operacion.Trim)
            cmd.Parameters.Add("@FILTROTRAB", FiltroTrab.Trim)
            cmd.ExecuteNonQuery()
            ' The adapter runs the command through its SelectCommand and fills dt from the result
            ' set.
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ExecutaValidaIntegridad_ : " & ex.Message)
        Finally
            If Not cmd Is Nothing Then cmd.Dispose()
            If Not cn Is Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Function
End Class
End Namespace
