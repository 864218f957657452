' Drives a Windows Forms screen that captures, saves and adjusts one employee settlement record
' held in mFINIQUITO. On load it resets the controls and loads the catalogs and grid styles; when
' an Id is supplied it loads that settlement, and it then narrows the screen for the read-only and
' closing modes. Key fields are checked on LostFocus against catalog DataTables, and the shared
' flag lContinua turns those checks off while help dialogs or messages take focus. Saving either
' updates the loaded settlement or inserts a new one, registers it as in use, and writes an audit
' entry. Closing the form releases that registration.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Calculos
Imports LORVAVEX.ESPIRIT
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class NC620010_01
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Order matters here: mTRABAJADOR is created and the fields, catalogs, grid styles and concept
	''' table are set up before any settlement is loaded, because LoadFiniquito,
	''' SetControlesAuxiliares and CargaSaldos fill those controls. Any exception, including one
	''' from setting SelectedIndex on an empty combo, is shown in a message box and ends the rest of
	''' the setup.
	''' </summary>
	Private Sub NC620010_01_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try

            Dim Copyright As String = My.Application.Info.Copyright.ToString.Trim
            Dim copyright1 As String = "21.3.4.1030"

            sbpMensaje.Text = copyright1.Trim

            Label26.Visible = False
            cmbCategoria.SelectedIndex = 0
            cmbConcFijos.SelectedIndex = 0
			cmbCatPago.SelectedIndex = 0
			cmbEstadoCalculo.SelectedIndex = 0
			pnlExcel.Visible = False


			Me.mTRABAJADOR = New CLS_TRABAJADOR

			LimpiaCampos_()
			SetCatalogosGenerales_()
			Me.SetTableStyle_()
			Me.SetTableStyleSaldos_()
			Me.CreateTablaConceptos_()


			' An Id above zero means an existing settlement opens with its saved data and
			' balances. With no Id, the calculate button stays disabled and the cursor starts on
			' the worker key.
			If Me._ID_FINIQUITO > 0 Then
				LoadFiniquito(Me._ID_FINIQUITO)
				Me.SetControlesAuxiliares()
                Me.CargaSaldos()
            Else
                btnCalcularFiniquito.Enabled = False
                txtClaveTrabajador.Focus()
            End If

            ' CONSULTA makes the screen read-only and shows the consult buttons and the Excel
            ' panel. CIERRE also locks the dates and keys but leaves the cheque number editable,
            ' and it paints the locked fields white. Any other mode keeps the full editing layout.
            If Me._modo_operacion = "CONSULTA" Then
				Label1.Text = "CONSULTA DE FINIQUITO"
				pnlConceptos.Visible = False
				pnlBotones1.Visible = False
				pnlBotonesCierre.Visible = False
				pnlBotonesConsulta.Visible = True
				pnlBotonesConsulta.BringToFront()
				pnlExcel.Visible = True
				dtpFechaBaja.Enabled = False
				dtpFechaIngreso.Enabled = False
				dtpFechaPago.Enabled = False
				txtClaveFiniquito.Enabled = False
				txtClaveCausa.Enabled = False
				chkConsideraNomina.Enabled = False
				chkAplicaSubs.Enabled = False
				txtCheque.Enabled = False
				dtpFiniquito.Enabled = False
				cmbCategoria.Enabled = False
				cmbCatPago.Enabled = False
				cmbConcFijos.Enabled = False
				chkHistVig.Enabled = False
				cmbEstadoCalculo.Enabled = False

			ElseIf Me._modo_operacion = "CIERRE" Then
				Label1.Text = "CIERRE DE FINIQUITO"
				pnlConceptos.Visible = False
				pnlBotones1.Visible = False
				chkHistVig.Visible = False
				pnlBotonesConsulta.Visible = True
				pnlBotonesCierre.Visible = True
				pnlBotonesCierre.BringToFront()
				dtpFechaIngreso.Enabled = False
				dtpFechaBaja.Enabled = False
				txtClaveFiniquito.Enabled = False 
				txtClaveCausa.Enabled = False 
				txtCheque.Enabled = True
				txtClaveTrabajador.BackColor = Color.White
				dtpFechaIngreso.BackColor = Color.White
				dtpFechaBaja.BackColor = Color.White
				txtClaveFiniquito.BackColor = Color.White
				txtClaveCausa.BackColor = Color.White
				chkConsideraNomina.Visible = False
				chkAplicaSubs.Visible = False
				cmbCategoria.Enabled = False
				cmbCatPago.Enabled = False
				cmbConcFijos.Enabled = False
				chkHistVig.Enabled = False
				cmbEstadoCalculo.Enabled = False

			End If

			' System parameters are loaded last; btnEliminarConcepto_Click later reads
			' ClaveFormulario from them.
			gPARAMS02.LoadParametrosSistema()

            ' Each call moves focus one control forward in tab order, so focus ends two controls
            ' past the current one.
            ProcessTabKey(True)
            ProcessTabKey(True)

		Catch ex As Exception
			MessageBox.Show("NC620010_01_Load : " & ex.Message)
		End Try
	End Sub

    ''' <summary>
    ''' Enter behaves like Tab when the form receives the key, so data entry can move from field to
    ''' field with Enter.
    ''' </summary>
    Private Sub NC620010_01_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' This is the same release call that btnSalir_Click makes, under the same condition.
    ''' </summary>
    Private Sub NC620010_01_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The edit lock is released for any settlement that already has an Id, whether it was
        ' opened by Id or created in this session.
        If Me.mFINIQUITO IsNot Nothing AndAlso Me.mFINIQUITO.Id > 0 Then
            CLS_TRABAJADOR.ExitFiniquitoenLinea(Me.mFINIQUITO.Id, Me.mFINIQUITO.ClaveTrabajador.Trim, gUSUARIO.Login.Trim, "")
        End If
    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        ' grabar_finiquito shows its confirmation message only while this flag is set.
        ' DesabilitaCalculo runs afterwards whether or not validation passed, because
        ' grabar_finiquito returns no result.
        Me._mostrarmensaje = True
        grabar_finiquito()
        DesabilitaCalculo()

    End Sub

    ''' <summary>
    ''' Nothing is saved unless ValidaCampos_ passes. A loaded settlement is updated, together with
    ''' its concept detail. Otherwise a new settlement is built from the worker labels and inserted.
    ''' Both paths then compose the same audit text and call CreaBitacora.
    ''' </summary>
    Private Sub grabar_finiquito()

        Try

            If Me.ValidaCampos_() Then

                If Me.mFINIQUITO IsNot Nothing Then
                    With Me.mFINIQUITO
                        .SalarioDiario = Me.lblSueldoDiario.Text
                        .SalarioIntegrado = Me.lblSueldoDiario.Tag
                        .FechaIngreso = Me.dtpFechaIngreso.Value
                        .FechaBaja = Me.dtpFechaBaja.Value
                        .ClaveFiniquito = Me.txtClaveFiniquito.Text.Trim
                        .ClaveCausa = Me.txtClaveCausa.Text.Trim
                        .ConsideraNomina = Me.chkConsideraNomina.Checked
                        .FechaAplicacion = Me.dtpFiniquito.Value
                        .Fecha_Pago = Me.dtpFechaPago.Value
                        .LiquidaSaldos = "SI"
                        .Historial_Vig = IIf(Me.chkHistVig.Checked, "SI", "NO")
                        ' txtCheque accepts only digits and control keys through its KeyPress
                        ' handler, so CDbl sees a whole number. If the text is empty, CDbl raises
                        ' an error, and the catch below reports it before anything is saved.
                        .Cheque = CDbl(Me.txtCheque.Text)
                        .operacion = "N"
                        .modo = _Modo

                        ' Service years are rounded up once six or more extra months have accrued.
                        ' For example, lblAnios 4 with lblMeses 7 stores 5, while 4 with 5 stores
                        ' 4.
                        .Anios = IIf(Val(Me.lblMeses.Text) >= 6, Val(Me.lblAnios.Text) + 1, Val(Me.lblAnios.Text))
                        .DiasAguinaldo = Val(Me.lblDiasAguinaldo.Text.Trim)
                        .DiasVacaciones = Val(Me.lblDiasVacaciones.Text.Trim)
                        .PorcentajePrima = Val(Me.lblPorcentajePrima.Text.Trim)

                        .Categoria = Me.cmbCategoria.Text.Trim
                        .Confijos = Me.cmbConcFijos.SelectedIndex
                        .Cat_Pago = Me.cmbCatPago.SelectedIndex
                        .Estado_Calculo = Me.cmbEstadoCalculo.Text.Trim()
                        .AplicaPagoSubs = Me.chkAplicaSubs.Checked


                        ' Only the settlement key F99 switches CalculoPorDias on; every other key
                        ' clears it.
                        If Me.txtClaveFiniquito.Text.Trim = "F99" Then
                            .CalculoPorDias = True
                            .FechaIngreso = Me.dtpFechaIngreso.Value
                        Else
                            .CalculoPorDias = False
                        End If



                    End With

                    Me.mFINIQUITO.Update()
                    Me.mFINIQUITO.UpdateFiniquitoDetalle()

                Else
                    ' The new record takes its worker, salary and factor data from the labels that
                    ' LoadTrabajador filled. Its mode is always MANUAL, unlike the update path,
                    ' which keeps _Modo.
                    Me.mFINIQUITO = New CLS_FINIQUITO
                    With Me.mFINIQUITO
                        .ClaveTrabajador = Me.txtClaveTrabajador.Text
                        .Nombre = Me.lblNombreTrabajador.Text
                        .RFC = Me.lblRFC.Text
                        .ClaveCompania = Me.lblClaveCompania.Text
                        .ClaveSucursal = Me.lblClaveSucursal.Text
                        .ClaveDepartamento = Me.lblClaveDepto.Text
                        .ClavePuesto = Me.lblClavePuesto.Text

                        .TipoFactor = Me.lblClaveIntegracion.Text
                        .FactorIntegracion = Me.lblFactor.Text
                        .SalarioDiario = Me.lblSueldoDiario.Text
                        .SalarioIntegrado = Me.lblSueldoDiario.Tag
                        .PercepcionesMes = Me.lblPercepcion.Text
                        .ISPT = Me.lblISPT.Text

                        .FechaIngreso = Me.dtpFechaIngreso.Value
                        .FechaBaja = Me.dtpFechaBaja.Value
                        .ClaveFiniquito = Me.txtClaveFiniquito.Text
                        .ClaveCausa = Me.txtClaveCausa.Text
                        .ConsideraNomina = Me.chkConsideraNomina.Checked
                        .FechaAplicacion = Me.dtpFiniquito.Value
                        .Fecha_Pago = Me.dtpFechaPago.Value
                        .LiquidaSaldos = "SI"
                        .Historial_Vig = IIf(Me.chkHistVig.Checked, "SI", "NO")
                        .Cheque = CDbl(Me.txtCheque.Text)
                        .operacion = "N"
                        .modo = "MANUAL"

                        .Categoria = Me.cmbCategoria.Text.Trim
                        .Confijos = Me.cmbConcFijos.SelectedIndex
                        .Cat_Pago = Me.cmbCatPago.SelectedIndex
                        .Estado_Calculo = Me.cmbEstadoCalculo.Text.Trim()

                        .AplicaPagoSubs = Me.chkAplicaSubs.Checked

                    End With

                    Me.mFINIQUITO.Insert()
                    ' The settlement is already inserted when it is registered here as in use. If
                    ' the returned first row reports ENLINEA true, the user sees who holds it and
                    ' the method exits without writing the audit entry or showing the
                    ' confirmation.
                    dtTRABFINI = CLS_TRABAJADOR.GetFiniquitoenLinea(Me.mFINIQUITO.Id, txtClaveTrabajador.Text.Trim, gUSUARIO.Login.Trim, "NUEVO")
                    _FINIcvetra = dtTRABFINI.Rows(0)("CLAVE_TRABAJADOR")
                    _FINIusuario = dtTRABFINI.Rows(0)("USUARIO")
                    _FINIopcion = dtTRABFINI.Rows(0)("OPCION")
                    _FINIenLinea = dtTRABFINI.Rows(0)("ENLINEA")
                    If _FINIenLinea = True Then
                        MessageBox.Show("El Registro del Finiquito " & Me.mFINIQUITO.Id.ToString.Trim & " del Trabajador " & _FINIcvetra.Trim & " se Encuentra Ocupado por el Usuario " & _FINIusuario.Trim & " en la Opcion " & _FINIopcion.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                End If
                ' The audit text is built from the screen values rather than from mFINIQUITO, so
                ' it records what the user sees, including the Id assigned on insert.
                _descripcion = "FINIQUITOS Operacion : " & Me.Operacion.Trim
                _descripcion += ", Estado Calculo: " & Me.cmbEstadoCalculo.Text.Trim
                _descripcion += ", Empresa: " & Me.lblClaveCompania.Text.Trim
                _descripcion += ", ID : " & Me.mFINIQUITO.Id
                _descripcion += ", Trabajador : " & Me.txtClaveTrabajador.Text.Trim
                _descripcion += ", Sucursal : " & Me.lblClaveSucursal.Text.Trim
                _descripcion += ", Departamento : " & Me.lblClaveDepto.Text.Trim
                _descripcion += ", Puesto : " & Me.lblClavePuesto.Text.Trim
                _descripcion += ", Tipo Factor : " & Me.lblClaveIntegracion.Text.Trim
                _descripcion += ", Factor : " & Me.lblFactor.Text.Trim
                _descripcion += ", Sueldo Diario : " & Me.lblSueldoDiario.Text.Trim
                _descripcion += ", Sueldo Integrado : " & Me.lblSueldoDiario.Tag
                _descripcion += ", Fecha Ingreso : " & Me.dtpFechaIngreso.Value.ToShortDateString
                _descripcion += ", Fecha Baja : " & Me.dtpFechaBaja.Value.ToShortDateString
                _descripcion += ", Fecha Pago : " & Me.dtpFechaPago.Value.ToShortDateString
                _descripcion += ", Clave Finiquito : " & Me.txtClaveFiniquito.Text.Trim
                _descripcion += ", Causa Finiquito : " & Me.txtClaveCausa.Text.Trim
                _descripcion += ", Concidera Nomina : " & IIf(Me.chkConsideraNomina.Checked, "SI", "NO")
                _descripcion += ", Fecha Aplicacion : " & Me.dtpFiniquito.Value.ToShortDateString
                _descripcion += ", Con. Fijos : " & Me.cmbConcFijos.Text.Trim
                _descripcion += ", Aplica Pago Subs : " & IIf(Me.chkAplicaSubs.Checked, "SI", "NO")

                Me.CreaBitacora()

                If _mostrarmensaje Then
                    MessageBox.Show("Información de Finiquito actualizada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The settlement registration is released only for a record that has an Id. The form is then
    ''' disposed directly.
    ''' </summary>
    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        If Me.mFINIQUITO IsNot Nothing Then
            If Me.mFINIQUITO.Id > 0 Then
                CLS_TRABAJADOR.ExitFiniquitoenLinea(Me.mFINIQUITO.Id, Me.mFINIQUITO.ClaveTrabajador.Trim, gUSUARIO.Login.Trim, "")
            End If
        End If

        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' lContinua is cleared while the help dialog is open, so the LostFocus check does not run on a
    ''' half-typed key while focus moves to the dialog. It is set again when the dialog returns.
    ''' </summary>
    Private Sub txtClaveTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            Me.ayudaTrabajadores_()
            lContinua = True

        End If
    End Sub

    Private Sub txtClaveTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.DoubleClick
        lContinua = False
        Me.ayudaTrabajadores_()
        lContinua = True

    End Sub

    ''' <summary>
    ''' The status bar hint tells the user which help key applies to this field.
    ''' </summary>
    Private Sub txtClaveTrabajador_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.GotFocus
        Me.staBar.Panels(1).Text = "<F4> Ayuda trabajadores"
    End Sub

    ''' <summary>
    ''' The worker key is validated when focus leaves the field. A worker with open settlements is
    ''' rejected first. Then the key must exist in dtTRABAJADORES. An empty key, or lContinua set to
    ''' false, skips every check.
    ''' </summary>
    Private Sub txtClaveTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.LostFocus
        Try
            Dim oDataRow As DataRow()

            If lContinua Then
                If txtClaveTrabajador.Text.Trim <> String.Empty Then

                    dtVALIDAFIN = CLS_TRABAJADOR.ValidaExisteFiniquito(txtClaveTrabajador.Text.Trim)
                    If dtVALIDAFIN IsNot Nothing Then
                        If dtVALIDAFIN.Rows.Count > 0 Then
                            MessageBox.Show("Existen Finiquitos Abiertos de Este Trabajador ... Revisar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Me.txtClaveTrabajador.Text = ""
                            Me.txtClaveTrabajador.Tag = ""
                            LimpiaCampos_()
                            Me.txtClaveTrabajador.Focus()
                            lContinua = True
                            Exit Sub
                        End If
                    End If

                    ' LoadTrabajador runs for every valid key. Salary, service time, monthly
                    ' earnings, auxiliary controls and balances are recalculated only when the key
                    ' differs from Tag, the last key loaded. Leaving the field again with the same
                    ' worker therefore keeps the earlier results.
                    oDataRow = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & Me.txtClaveTrabajador.Text & "'")
                    If oDataRow.Length > 0 Then
                        With oDataRow(0)
                            LoadTrabajador(txtClaveTrabajador.Text.Trim)
                            If Me.txtClaveTrabajador.Text.Trim <> Me.txtClaveTrabajador.Tag Then
                                Me.ValidaSalariosUltimoMovimientoBaja(Me.dtpFechaBaja.Value)
                                Me.CalculaAnioMesDia_()
                                Me.CalculaPercepcionesMes_(dtpFechaBaja.Value)
                                Me.txtClaveTrabajador.Tag = Me.txtClaveTrabajador.Text.Trim
                                Me.SetControlesAuxiliares()
                                Me.CargaSaldos()

                            End If

                        End With
                    Else
                        ' lContinua stays off while the message box and the refocus move focus
                        ' around, so the guarded LostFocus handlers of other controls do nothing
                        ' during that time.
                        lContinua = False
                        MessageBox.Show("Clave de Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.txtClaveTrabajador.Text = ""
                        Me.txtClaveTrabajador.Tag = ""
                        LimpiaCampos_()
                        Me.txtClaveTrabajador.Focus()
                        lContinua = True
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub txtClaveFiniquito_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveFiniquito.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            Me.ayudaLiquidaciones_()
            lContinua = True

        End If
    End Sub

    Private Sub txtClaveFiniquito_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveFiniquito.DoubleClick
        lContinua = False
        Me.ayudaLiquidaciones_()
        lContinua = True

    End Sub

    Private Sub txtClaveFiniquito_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveFiniquito.GotFocus
        Me.staBar.Panels(1).Text = "<F4> Ayuda tipo de finiquitos"
    End Sub

    ''' <summary>
    ''' A matching settlement type rewrites the box with the catalog's trimmed key and shows its
    ''' description. An unknown key is cleared, and focus returns to the field.
    ''' </summary>
    Private Sub txtClaveFiniquito_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveFiniquito.LostFocus
        Try
            Dim oDataRow As DataRow()
            If lContinua Then
                If txtClaveFiniquito.Text.Trim <> String.Empty Then

                    oDataRow = dtLIQUIDACIONES.Select("CLAVE_FINIQUITO='" & Me.txtClaveFiniquito.Text & "'")
                    If oDataRow.Length > 0 Then
                        With oDataRow(0)
                            Me.txtClaveFiniquito.Text = Trim(.Item("CLAVE_FINIQUITO"))
                            Me.lblNombreFiniquito.Text = Trim(.Item("descripcion"))
                        End With
                    Else
                        MessageBox.Show("Clave tipo finiquito no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.txtClaveFiniquito.Text = ""
                        Me.txtClaveFiniquito.Focus()
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveFiniquito_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub txtClaveCausa_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveCausa.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            Me.ayudaCausas_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClaveCausa_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveCausa.DoubleClick
        lContinua = False
        Me.ayudaCausas_()
        lContinua = True
    End Sub

    Private Sub txtClaveCausa_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveCausa.GotFocus
        Me.staBar.Panels(1).Text = "<F4> Ayuda causas baja"
    End Sub

    ''' <summary>
    ''' An unknown cause key is cleared and refocused. A match only replaces the typed text with the
    ''' catalog key.
    ''' </summary>
    Private Sub txtClaveCausa_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveCausa.LostFocus
        Try
            Dim oDataRow As DataRow()
            If lContinua Then
                If txtClaveCausa.Text.Trim <> String.Empty Then

                    oDataRow = dtCAUSAS.Select("CLAVE_CAUSA='" & Me.txtClaveCausa.Text & "'")
                    If oDataRow.Length > 0 Then
                        With oDataRow(0)
                            Me.txtClaveCausa.Text = Trim(.Item("CLAVE_CAUSA"))
                        End With
                    Else
                        MessageBox.Show("Clave causa no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.txtClaveCausa.Text = ""
                        Me.txtClaveCausa.Focus()
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveCausa_LostFocus : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Only digit and control characters, such as Backspace, reach the box, so a decimal point or
    ''' sign cannot be typed.
    ''' </summary>
    Private Sub txtCheque_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCheque.KeyPress
        If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs when focus leaves the termination date and when its calendar closes. LoadTrabajador can
    ''' overwrite both date pickers from the worker record, so the user's dates are saved before it
    ''' runs and restored after it. Salary and service figures are then recalculated for the chosen
    ''' termination date.
    ''' </summary>
    Private Sub dtpFechaBaja_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaBaja.LostFocus, dtpFechaBaja.CloseUp
        If lContinua Then
            Dim oFechaIngreso As Date
            Dim oFechaBaja As Date

            oFechaIngreso = dtpFechaIngreso.Value
            oFechaBaja = dtpFechaBaja.Value

            LoadTrabajador(txtClaveTrabajador.Text.Trim)

            dtpFechaIngreso.Value = oFechaIngreso
            dtpFechaBaja.Value = oFechaBaja


            Me.ValidaSalariosUltimoMovimientoBaja(Me.dtpFechaBaja.Value)
            Me.CalculaAnioMesDia_()
            Me.CalculaPercepcionesMes_(dtpFechaBaja.Value)

            ' The empty catch ignores failures here, such as a null mFINIQUITO when no settlement
            ' exists yet, and leaves the picker unchanged.
            Try
                dtpFiniquito.Value = mFINIQUITO.FechaAplicacion
            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' The current cell is forced back to column 0 and the whole row is selected, so the grid
    ''' always behaves like a row selector.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim oDataGridCell As DataGridCell

        oDataGridCell.RowNumber = Me.dgDatos.CurrentRowIndex
        oDataGridCell.ColumnNumber = 0
        Me.dgDatos.CurrentCell = oDataGridCell
        Me.dgDatos.Select(oDataGridCell.RowNumber)

    End Sub

    ''' <summary>
    ''' The concept dialog edits the grid's DataTable in place. Afterwards, any pending change means
    ''' a concept was added or edited, and only the first changed row is copied into the matching
    ''' entry of mFINIQUITO.Conceptos. AcceptChanges clears the change state so the next dialog
    ''' starts clean. The detail is not written to the database here; grabar_finiquito writes it on
    ''' an update.
    ''' </summary>
    Private Sub btnAgregarConcepto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregarConcepto.Click
        Try
            Dim dt As DataTable
            Dim row As DataRow
            Dim Clave_concepto As String
            dt = CType(Me.dgDatos.DataSource, DataTable)

            Dim oForm As New NC620010_03
            oForm.Conceptos = dt
            oForm.IdFin = Me._ID_FINIQUITO
            oForm.ClaveTrab = Me.txtClaveTrabajador.Text.Trim
            oForm.ShowDialog()


            If dt.GetChanges IsNot Nothing Then
                row = dt.GetChanges.Rows(0)

                Clave_concepto = CType(row("CLAVE_CONCEPTO"), String)

                mFINIQUITO.Conceptos(Clave_concepto.Trim).Cap1 = CType(row("cap1"), Double)
                mFINIQUITO.Conceptos(Clave_concepto.Trim).Cap2 = CType(row("cap2"), Double)
                mFINIQUITO.Conceptos(Clave_concepto.Trim).Cap3 = CType(row("cap3"), Double)
                mFINIQUITO.Conceptos(Clave_concepto.Trim).Capturado = CType(row("capturado"), Boolean)
                mFINIQUITO.Conceptos(Clave_concepto.Trim).Captura = CType(row("captura"), String)
                mFINIQUITO.Conceptos(Clave_concepto.Trim).Exento = CType(row("exento"), Double)
                mFINIQUITO.Conceptos(Clave_concepto.Trim).Gravado = CType(row("gravado"), Double)
                dt.AcceptChanges()

                ' After a concept changes, MarcaFiniquito is called with NO for this Id, printing
                ' is disabled and Label26 is shown; removing a concept has the same effects.
                CLS_FINIQUITO.MarcaFiniquito(Me.mFINIQUITO.Id, "NO")
                btnImprimir1.Enabled = False
                Label26.Visible = True

            End If

        Catch ex As Exception
            MessageBox.Show("btnAgregarConcepto_Click : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' The concept key is read from column 1 of the selected grid row. Unlike adding, removal
    ''' zeroes the captured amounts and total, writes an audit entry and saves the detail at once.
    ''' </summary>
    Private Sub btnEliminarConcepto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminarConcepto.Click
        Try
            Dim clave_concepto As String = Me.dgDatos.Item(Me.dgDatos.CurrentRowIndex, 1)
            clave_concepto = clave_concepto.Trim
            Dim dt As DataTable
            Dim oDataRow() As DataRow

            dt = CType(Me.dgDatos.DataSource, DataTable)

            oDataRow = dt.Select("CLAVE_CONCEPTO='" & clave_concepto & "'")
            If oDataRow.Length > 0 Then

                dt.Rows.Remove(oDataRow(0))

                ' RECALCULA IMPORTES DEL DETALLE 

                mFINIQUITO.Conceptos(clave_concepto).Cap1 = 0
                mFINIQUITO.Conceptos(clave_concepto).Cap2 = 0
                mFINIQUITO.Conceptos(clave_concepto).Cap3 = 0
                mFINIQUITO.Conceptos(clave_concepto).Total = 0

                Dim clave_formulario As String
                clave_formulario = gPARAMS02.ClaveFormulario.ToUpper.Trim

                ' Only one configured form key marks the removed concept as captured; every other
                ' key marks it as not captured.
                Select Case clave_formulario

                    Case "HYATTRM"
                        mFINIQUITO.Conceptos(clave_concepto).Capturado = True

                    Case Else
                        mFINIQUITO.Conceptos(clave_concepto).Capturado = False

                End Select

                CLS_FINIQUITO.MarcaFiniquito(Me.mFINIQUITO.Id, "NO")
                Label26.Visible = True
                btnImprimir1.Enabled = False

                _descripcion = "FINIQUITOS Operacion : " & "BORRA CONCEPTO "
                _descripcion += ", ID : " & Me.mFINIQUITO.Id
                _descripcion += ", Trabajador : " & Me.txtClaveTrabajador.Text.Trim
                _descripcion += ", Concepto : " & clave_concepto.Trim

                Me.CreaBitacora()

                Me.mFINIQUITO.UpdateFiniquitoDetalle()

            End If
        Catch ex As Exception
            MessageBox.Show("btnEliminarConcepto_Click : " & ex.Message)
        End Try
    End Sub


End Class
End Namespace
