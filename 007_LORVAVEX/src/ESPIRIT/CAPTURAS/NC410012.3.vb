' Lets the user edit a company and branch's payroll parameters and save them. On load, the form
' creates a CLS_PARAMETROS instance, gives each option control a default and hides one tab. The
' save handler then copies every control into that same instance and builds a long audit
' description from the controls. It writes an audit entry and finally calls one of two insert
' methods on the instance. The instance is held in mPARAMETROS, so the save handler depends on
' Load having run first.
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.ESPIRIT.HC.CLS
Imports LORVAVEX.ESPIRIT.HC
Imports MinetraPresentation

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC410012
  Inherits System.Windows.Forms.Form

#Region "PANEL DE PARAMETROS"

  ''' <summary>
  ''' Creates the parameters object that btnGrabar_Click fills later, then gives every option
  ''' control a known starting selection. An exception anywhere here is shown in a message box
  ''' prefixed with the handler name, and the remaining defaults are not applied.
  ''' </summary>
  Private Sub NC410012_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      mPARAMETROS = New CLS_PARAMETROS
      ' Index 0 is the default for most combos because the save handler treats index 0 as "no",
      ' "A" or the first code.
      cmbPrimaDomAuto.SelectedIndex = 0
      cmbDestoComedor.SelectedIndex = 0
      cmbAusentismos.SelectedIndex = 0
      cmbVacaciones.SelectedIndex = 0
      cmbIncapacidades.SelectedIndex = 0
      cmbPagoConfianza.SelectedIndex = 0
      cmbPagoSindicalizado.SelectedIndex = 0
      cmbPagoVigencia.SelectedIndex = 0
      cmbTipoPrimaVacacional.SelectedIndex = 0
      cmbComplementoPTU.SelectedIndex = 0
      cmbAplicaSocio.SelectedIndex = 0
      ' Both vacation-apply combos start on their second entry, unlike most other combos, which
      ' start at 0.
      cmbAplicaVacC.SelectedIndex = 1
      cmbAplicaVacS.SelectedIndex = 1
      txtPorceSocio.Text = "0"
      cmbValesFPago.SelectedIndex = 0
      chkAplicaIntegridad.Checked = True
      ' Starts on the second entry; the save handler stores this index number directly as
      ' Subsidio_Incap.
      cmbSubIncap.SelectedIndex = 1
      chkAplicaConSN.Checked = False
      cmbParametro.SelectedIndex = 0
      cmbPersonal.SelectedIndex = 0
      cmbTipoContrato.SelectedIndex = 0
      txtSalMin.Text = "0"
      ndDias.Value = 1
      cmbFiniBaja.SelectedIndex = 0

      ' Called only after the fixed defaults above are set, so any selections it makes come after
      ' them.
      SetCatalogosGenerales_()

      ' Only reached when every step above succeeded; if one throws, lContinua keeps whatever
      ' value it had before.
      lContinua = True
      ' Setting Parent to Nothing detaches the page from its TabControl, so the user never sees
      ' it.
      TabPage4.Parent = Nothing
      TabControl1.SelectedTab = TabPage1
    Catch ex As Exception
      MessageBox.Show("NC410012_Load : " & ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Pressing Enter moves focus to the next control in tab order, as Tab would.
  ''' </summary>
  Private Sub NC410012_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    If e.KeyCode = Keys.Enter Then
      Me.ProcessTabKey(True)
    End If
  End Sub

  Private Sub NC410012_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
  End Sub

  ''' <summary>
  ''' Builds the record in three stages: fill mPARAMETROS from the controls, write the audit
  ''' description, then insert. There is no Try block, so an exception from any stage propagates out
  ''' of the handler.
  ''' </summary>
  Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click

    With mPARAMETROS
      .ClaveCompania = _CveEmpresa.Trim
      .ClaveSucursal = cmbSucursales.SelectedValue
      .SINDICALIZADOS = txtClaveSindicalizado.Text
      ' Val reads the leading numeric part of the text: "12.5x" becomes 12.5, and empty or
      ' non-numeric text becomes 0. A mistyped amount is therefore saved as 0 instead of raising
      ' an error.
      .CuotaSindicalMonto = Val(txtCuotaSindicalC.Text)
      .CuotaSindicalPorcentaje = Val(txtCuotaSindicalP.Text)
      .InscripcionSindical = Val(txtInscripcionSindical.Text)
      .SeguroVidaSindicato = Val(txtSeguroVidaSindicato.Text)
      .SeguroVidaConfianza = Val(txtSeguroVidaConfianza.Text)
      .ValesDespensaSc = Val(txtValesDespensaCs.Text)
      .ValesDespensaCp = Val(txtValesDespensaPc.Text)
      .ValesDespensaSp = Val(txtValesDespensaPs.Text)
      .ValesDespensaCc = Val(txtValesDespensaCc.Text)
      .FondoAhorroCp = Val(txtFondoAhorroPc.Text)
      .FondoAhorroSp = Val(txtFondoAhorroPs.Text)
      .FondoAhorroCc = Val(txtFondoAhorroCc.Text)
      .FondoAhorroSc = Val(txtFondoAhorroCs.Text)
      .PremioAsistenciaSp = Val(txtPremioAsistenciaPs.Text)
      .PremioAsistenciaSc = Val(txtPremioAsistenciaCs.Text)
      .PremioAsistenciaCp = Val(txtPremioAsistenciaPc.Text)
      .PremioAsistenciaCc = Val(txtPremioAsistenciaCc.Text)
      .PremioPuntualidadSp = Val(txtPremioPuntualidadPs.Text)
      .PremioPuntualidadSc = Val(txtPremioPuntualidadCs.Text)
      .PremioPuntualidadCp = Val(txtPremioPuntualidadPc.Text)
      .PremioPuntualidadCc = Val(txtPremioPuntualidadCc.Text)
      .FactorSubcidio = Val(txtFactorSubcidio.Text)
      .PrimaDominical = Val(txtPrimaDominical.Text)
      ' Any index other than 0 maps to True, including -1 when nothing is selected.
      .PrimaDominicalAutomatica = IIf(cmbPrimaDomAuto.SelectedIndex = 0, False, True)
      .CuartosExtras = Val(txtCuartosExtras.Text)
      .DescuentoComedor = IIf(cmbDestoComedor.SelectedIndex = 0, False, True)
      .Alimentos = Val(txtAlimentos.Text)
      .PolizaSeguroInfonavit = Val(txtPolizaInfonavit.Text)
      .NoPagaFondoDepto = txtNoPagaFondoDepto.Text
      .NoPagaFondoPuesto = txtNoPagaFondoPuesto.Text
      .Conceptos2pSn = txtConceptos2PSN.Text
      ._2PorcientoSobreNomina = Val(txt2pSn.Text)
      .ConceptosPrevisionSocial = txtConceptoPrevisionSocial.Text
      .PagoConfianza = IIf(cmbPagoConfianza.SelectedIndex = 0, False, True)
      .PagoSindical = IIf(cmbPagoSindicalizado.SelectedIndex = 0, False, True)
      ' Index 0 stores "A"; any other index, including -1, stores "C". The two lines below follow
      ' the same rule.
      .TipoCorteAusentismo = IIf(cmbAusentismos.SelectedIndex = 0, "A", "C")
      .TipoCorteVacaciones = IIf(cmbVacaciones.SelectedIndex = 0, "A", "C")
      .TipoCorteIncapacidades = IIf(cmbIncapacidades.SelectedIndex = 0, "A", "C")
      .NoPagaPrimaDominicalDepto = txtNoPagaPrimaDominicalDepto.Text
      .NoPagaPrimaDominicalPuesto = txtNoPagaPrimaDominicalPuesto.Text
      .NoPagaPrimaDominicalTT = txtNoPagaPrimaDominicalTipoTrabajador.Text
      .ConceptosIETU = txtConceptosIETU.Text
      .ClaveFormulario = txtFormulario.Text
      .TipoCambio = txtTipoCambio.Text
      ' Only indexes 0, 1 and 2 assign a code. Any other index leaves TipoPrimaVacacional
      ' unchanged from its previous value.
      Select Case cmbTipoPrimaVacacional.SelectedIndex
        Case 0 : .TipoPrimaVacacional = "P"
        Case 1 : .TipoPrimaVacacional = "A"
        Case 2 : .TipoPrimaVacacional = "C"
      End Select
      .ValorIETU = Val(txtValorIETU.Text)
      .DiasProyecta = txtDiasProyecta.Text
      .DiasAplica = Val(txtDiasAplicar.Text)
      .TipoTrabajador = txtTipoTrabajador.Text
      .PagoVigencia = cmbPagoVigencia.Text.Trim
      .ISPTProyectaPeriodo = cmbISPTproy.SelectedValue
      ' Stores the combo's position as a number, not its text or value.
      .PagoComplementoPTU = cmbComplementoPTU.SelectedIndex
      .ImporteComplementoPTU = txtComplementoImporte.Text.Trim
      .Trab_p_punt = txtPremioPunt.Text.Trim
      .Trab_p_asis = txtPremioAsis.Text.Trim
      .Modo_Operacion = cmbModoOperacion.Text.Trim
      .SocioActivo = cmbAplicaSocio.Text.Trim
      ' An empty box is stored as 0. Otherwise the trimmed text is assigned to SocioPorcentaje as
      ' it stands.
      If txtPorceSocio.Text.Trim <> String.Empty Then
        .SocioPorcentaje = txtPorceSocio.Text.Trim
      Else
        .SocioPorcentaje = 0
      End If
      .Aplica_Vaca_C = cmbAplicaVacC.Text.Trim
      .Aplica_Vaca_S = cmbAplicaVacS.Text.Trim
      .ValesFormaPago = cmbValesFPago.SelectedIndex
      ' Yes/no flags from check boxes are stored as the strings "SI"/"NO", not as Booleans.
      .Aplica_Integridad = IIf(chkAplicaIntegridad.Checked, "SI", "NO")
      .Subsidio_Incap = cmbSubIncap.SelectedIndex
      .Aplica_Consn = IIf(chkAplicaConSN.Checked, "SI", "NO")
      ' Val takes the leading digits of the combo text, so an empty selection stores 0.
      .Ejercicio = Val(cmbEjercicio.Text)
      .SalMin = txtSalMin.Text.Trim
      .Personal = cmbPersonal.Text.Trim
      .AumentoSueldo = txtAumento.Text.Trim
      .DiasPago = ndDias.Value
      .AplicaStaffing = IIf(chkStaffing.Checked, "SI", "NO")
      .ValorStaffing = ndStaffing.Value
      .TipoNomina = cmbNomina.SelectedValue
      .AplicaUMA = IIf(chkAplicaUMA.Checked, "SI", "NO")
      .AumentoUMA = txtAumentoUMA.Text.Trim
      .TipoContrato = cmbTipoContrato.Text.Trim
      .FiniBaja = cmbFiniBaja.Text.Trim
      ' As with TipoPrimaVacacional, an index outside 0 to 2 leaves Frecuencia_PrimaVac unchanged.
      Select Case cmbFPPrima.SelectedIndex
        Case 0 : .Frecuencia_PrimaVac = "PA"
        Case 1 : .Frecuencia_PrimaVac = "IM"
        Case 2 : .Frecuencia_PrimaVac = "FM"
      End Select
    End With

    ' Operacion "A" is logged as ALTA and any other value as EDITAR. The description is read from
    ' the controls rather than from mPARAMETROS, so it records the trimmed text as typed, not the
    ' Val-converted numbers.
    _descripcionBITA = "PARAMETROS, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
    _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
    _descripcionBITA &= ", Sucursal: " & cmbSucursales.SelectedValue.Trim
    _descripcionBITA &= ", Aplica Integridad: " & IIf(chkAplicaIntegridad.Checked, "SI", "NO")
    _descripcionBITA &= ", Subsidio_Incap: " & cmbSubIncap.Text.Trim
    _descripcionBITA &= ", Sindicalizados: " & txtClaveSindicalizado.Text.Trim
    _descripcionBITA &= ", Modo Operacion: " & cmbModoOperacion.Text.Trim
    _descripcionBITA &= ", CuotaSindicalMonto: " & txtCuotaSindicalC.Text.Trim
    _descripcionBITA &= ", CuotaSindicalPorcentaje: " & txtCuotaSindicalP.Text.Trim
    _descripcionBITA &= ", InscripcionSindical: " & txtInscripcionSindical.Text.Trim
    _descripcionBITA &= ", SeguroVidaSindicato: " & txtSeguroVidaSindicato.Text.Trim
    _descripcionBITA &= ", ValesDespensaSc: " & txtValesDespensaCs.Text.Trim
    _descripcionBITA &= ", ValesDespensaCp: " & txtValesDespensaPc.Text.Trim
    _descripcionBITA &= ", ValesDespensaSp: " & txtValesDespensaPs.Text.Trim
    _descripcionBITA &= ", ValesDespensaCc: " & txtValesDespensaCc.Text.Trim
    _descripcionBITA &= ", FondoAhorroCp: " & txtFondoAhorroPc.Text.Trim
    _descripcionBITA &= ", FondoAhorroSp: " & txtFondoAhorroPs.Text.Trim
    _descripcionBITA &= ", FondoAhorroCc: " & txtFondoAhorroCc.Text.Trim
    _descripcionBITA &= ", FondoAhorroSc: " & txtFondoAhorroCs.Text.Trim
    _descripcionBITA &= ", PremioAsistenciaSp: " & txtPremioAsistenciaPs.Text.Trim
    _descripcionBITA &= ", PremioAsistenciaSc: " & txtPremioAsistenciaCs.Text.Trim
    _descripcionBITA &= ", PremioAsistenciaCp: " & txtPremioAsistenciaPc.Text.Trim
    _descripcionBITA &= ", PremioAsistenciaCc: " & txtPremioAsistenciaCc.Text.Trim
    _descripcionBITA &= ", PremioPuntualidadSp: " & txtPremioPuntualidadPs.Text.Trim
    _descripcionBITA &= ", PremioPuntualidadSc: " & txtPremioPuntualidadCs.Text.Trim
    _descripcionBITA &= ", PremioPuntualidadCp: " & txtPremioPuntualidadPc.Text.Trim
    _descripcionBITA &= ", PremioPuntualidadCc: " & txtPremioPuntualidadCc.Text.Trim
    _descripcionBITA &= ", FactorSubcidio: " & txtFactorSubcidio.Text.Trim
    _descripcionBITA &= ", PrimaDominical: " & txtPrimaDominical.Text.Trim
    _descripcionBITA &= ", PrimaDominicalAutomatica: " & IIf(cmbPrimaDomAuto.SelectedIndex = 0, "NO", "SI")
    _descripcionBITA &= ", CuartosExtras: " & txtCuartosExtras.Text.Trim
    _descripcionBITA &= ", DescuentoComedor: " & IIf(cmbDestoComedor.SelectedIndex = 0, "NO", "SI")
    _descripcionBITA &= ", Alimentos: " & txtAlimentos.Text.Trim
    _descripcionBITA &= ", PolizaSeguroInfonavit: " & txtPolizaInfonavit.Text.Trim
    _descripcionBITA &= ", NoPagaFondoDepto: " & txtNoPagaFondoDepto.Text.Trim
    _descripcionBITA &= ", NoPagaFondoPuesto: " & txtNoPagaFondoPuesto.Text.Trim
    _descripcionBITA &= ", Conceptos2pSn: " & txtConceptos2PSN.Text.Trim
    _descripcionBITA &= ", _2PorcientoSobreNomina: " & txt2pSn.Text.Trim
    _descripcionBITA &= ", ConceptosPrevisionSocial: " & txtConceptoPrevisionSocial.Text.Trim
    _descripcionBITA &= ", PagoConfianza: " & IIf(cmbPagoConfianza.SelectedIndex = 0, "NO", "SI")
    _descripcionBITA &= ", PagoSindical: " & IIf(cmbPagoSindicalizado.SelectedIndex = 0, "NO", "SI")
    _descripcionBITA &= ", TipoCorteAusentismo: " & IIf(cmbAusentismos.SelectedIndex = 0, "A", "C")
    _descripcionBITA &= ", TipoCorteVacaciones: " & IIf(cmbVacaciones.SelectedIndex = 0, "A", "C")
    _descripcionBITA &= ", TipoCorteIncapacidades: " & IIf(cmbIncapacidades.SelectedIndex = 0, "A", "C")
    _descripcionBITA &= ", NoPagaPrimaDominicalDepto: " & txtNoPagaPrimaDominicalDepto.Text.Trim
    _descripcionBITA &= ", NoPagaPrimaDominicalPuesto: " & txtNoPagaPrimaDominicalPuesto.Text.Trim
    _descripcionBITA &= ", NoPagaPrimaDominicalTT: " & txtNoPagaPrimaDominicalTipoTrabajador.Text.Trim
    _descripcionBITA &= ", ConceptosIETU: " & txtConceptosIETU.Text.Trim
    _descripcionBITA &= ", ClaveFormulario: " & txtFormulario.Text.Trim
    _descripcionBITA &= ", TipoCambio: " & txtTipoCambio.Text.Trim
    ' Reads back the code assigned in the With block above, so the log shows "PA", "IM" or "FM"
    ' rather than the combo's text.
    _descripcionBITA &= ", Frecuencia Prima: " & mPARAMETROS.Frecuencia_PrimaVac.Trim
    ' Repeats the index-to-code mapping used for TipoPrimaVacacional above. Both Select blocks
    ' must be changed together, or the log will disagree with what is saved.
    Select Case cmbTipoPrimaVacacional.SelectedIndex
      Case 0 : _descripcionBITA &= ", TipoPrimaVacacional: " & "P"
      Case 1 : _descripcionBITA &= ", TipoPrimaVacacional: " & "A"
      Case 2 : _descripcionBITA &= ", TipoPrimaVacacional: " & "C"
    End Select
    _descripcionBITA &= ", ValorIETU: " & txtValorIETU.Text.Trim
    _descripcionBITA &= ", DiasProyecta: " & txtDiasProyecta.Text.Trim
    _descripcionBITA &= ", DiasAplica: " & txtDiasAplicar.Text.Trim
    _descripcionBITA &= ", TipoTrabajador: " & txtTipoTrabajador.Text.Trim
    _descripcionBITA &= ", PagoVigencia: " & cmbPagoVigencia.Text.Trim
    _descripcionBITA &= ", ISPTProyectaPeriodo: " & cmbISPTproy.SelectedValue
    _descripcionBITA &= ", PagoComplementoPTU: " & cmbComplementoPTU.SelectedValue
    _descripcionBITA &= ", ImporteComplementoPTU: " & txtComplementoImporte.Text.Trim
    _descripcionBITA &= ", Trab_p_punt: " & txtPremioPunt.Text.Trim
    _descripcionBITA &= ", Trab_p_asis: " & txtPremioAsis.Text.Trim
    _descripcionBITA &= ", Aplica Socio: " & cmbAplicaSocio.Text.Trim
    _descripcionBITA &= ", Porcentaje Socio: " & txtPorceSocio.Text.Trim
    _descripcionBITA &= ", Aplica Vacaciones C: " & cmbAplicaVacC.Text.Trim
    _descripcionBITA &= ", Aplica Vacaciones S: " & cmbAplicaVacS.Text.Trim
    _descripcionBITA &= ", Vales Forma Pago: " & cmbValesFPago.Text.Trim
    _descripcionBITA &= ", Aplica Conceptos SN: " & IIf(chkAplicaConSN.Checked, "SI", "NO")
    _descripcionBITA &= ", Finiquito Baja: " & cmbFiniBaja.Text.Trim

    ' The audit entry is written before the insert, so it already exists even if the insert call
    ' throws.
    CreaBitacora()

    ' Index 0 saves through InsertParamtros2; any other index saves through
    ' InsertParamtrosProyeccion. Both act on the same filled mPARAMETROS.
    If cmbParametro.SelectedIndex = 0 Then
      mPARAMETROS.InsertParamtros2()
    Else
      mPARAMETROS.InsertParamtrosProyeccion()
    End If

    ' Shown once the chosen insert call returns without throwing; no result from it is checked.
    MessageBox.Show("La informaciòn se grabò correctamente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

  End Sub

#End Region

End Class
End Namespace
