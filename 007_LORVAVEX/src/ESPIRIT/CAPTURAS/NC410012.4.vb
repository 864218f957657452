' Fills a payroll-parameters form from the record held in mPARAMETROS, then writes an audit entry
' describing what was loaded. LoadParametros first maps each stored value onto a text box, combo
' box, check box or numeric spinner, turning coded letters and flags into list positions. It then
' reads those controls back, not the record, to build _descripcionBITA, and passes it to
' CreaBitacora. So the logged values are the ones the controls show after mapping. The cancel
' handler disposes the form without logging anything.
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports DevExpress.Utils
Imports MinetraPresentation.ESTetiqueta
Imports LORVAVEX.ESPIRIT.MOD
Imports LORVAVEX.ESPIRIT.CAPTURAS.Dao
Imports CrystalDecisions.CrystalReports.Engine
Imports DevExpress.XtraEditors
Imports LORVAVEX.COMMON.Helper
Imports LORVAVEX.ESPIRIT.SEGURIDAD
Imports System.Transactions
Imports LORVAVEX.ESPIRIT.Nomina

Namespace ESPIRIT.CAPTURAS

Partial Public Class NC410012
    Inherits System.Windows.Forms.Form

#Region "Funciones/Procedimientos"

    ''' <summary>
    ''' Copies the values in the shared mPARAMETROS into the controls, then composes and records the
    ''' audit text. Any bound combo lists must already be filled before this runs, because several
    ''' steps select by value or by matched text. cmbSucursales must also already have a selected
    ''' value.
    ''' </summary>
    Private Sub LoadParametros()

        With mPARAMETROS

            txtClaveSindicalizado.Text = .SINDICALIZADOS.Trim
            txtCuotaSindicalC.Text = .CuotaSindicalMonto
            txtCuotaSindicalP.Text = .CuotaSindicalPorcentaje
            ' FindStringExact returns -1 when no item matches the trimmed text, and SelectedIndex
            ' -1 leaves the combo with no selection instead of raising an error.
            cmbModoOperacion.SelectedIndex = cmbModoOperacion.FindStringExact(.Modo_Operacion.Trim)
            txtInscripcionSindical.Text = .InscripcionSindical
            txtSeguroVidaSindicato.Text = .SeguroVidaSindicato
            txtSeguroVidaConfianza.Text = .SeguroVidaConfianza
            ' The text box suffix reverses the letters of the property suffix (Cs holds Sc, Pc
            ' holds Cp, and so on). Keep this crossed pairing when adding or moving fields,
            ' because the audit lines below are labelled by the property names.
            txtValesDespensaCs.Text = .ValesDespensaSc
            txtValesDespensaPc.Text = .ValesDespensaCp
            txtValesDespensaPs.Text = .ValesDespensaSp
            txtValesDespensaCc.Text = .ValesDespensaCc
            txtFondoAhorroPc.Text = .FondoAhorroCp
            txtFondoAhorroPs.Text = .FondoAhorroSp
            txtFondoAhorroCc.Text = .FondoAhorroCc
            txtFondoAhorroCs.Text = .FondoAhorroSc
            txtPremioAsistenciaPs.Text = .PremioAsistenciaSp
            txtPremioAsistenciaCs.Text = .PremioAsistenciaSc
            txtPremioAsistenciaPc.Text = .PremioAsistenciaCp
            txtPremioAsistenciaCc.Text = .PremioAsistenciaCc
            txtPremioPuntualidadPs.Text = .PremioPuntualidadSp
            txtPremioPuntualidadCs.Text = .PremioPuntualidadSc
            txtPremioPuntualidadPc.Text = .PremioPuntualidadCp
            txtPremioPuntualidadCc.Text = .PremioPuntualidadCc
            txtFactorSubcidio.Text = .FactorSubcidio
            txtPrimaDominical.Text = .PrimaDominical
            ' A Boolean flag becomes a list position, with False giving 0 and True giving 1. The
            ' combo's items must therefore be ordered no, then yes. The audit step reverses this
            ' by treating index 0 as NO.
            cmbPrimaDomAuto.SelectedIndex = IIf(.PrimaDominicalAutomatica, 1, 0)
            txtCuartosExtras.Text = .CuartosExtras
            cmbDestoComedor.SelectedIndex = IIf(.DescuentoComedor, 1, 0)
            txtAlimentos.Text = .Alimentos
            txtPolizaInfonavit.Text = .PolizaSeguroInfonavit
            txtNoPagaFondoDepto.Text = .NoPagaFondoDepto()
            txtNoPagaFondoPuesto.Text = .NoPagaFondoPuesto()
            txtConceptos2PSN.Text = .Conceptos2pSn()
            txt2pSn.Text = ._2PorcientoSobreNomina()
            txtConceptoPrevisionSocial.Text = .ConceptosPrevisionSocial()
            cmbPagoConfianza.SelectedIndex = IIf(.PagoConfianza, 1, 0)
            cmbPagoSindicalizado.SelectedIndex = IIf(.PagoSindical, 1, 0)
            ' Only "A" selects index 0, and any other stored value, including an empty one,
            ' selects index 1. For example, a stored "X" shows as index 1 and is later logged as
            ' "C".
            cmbAusentismos.SelectedIndex = IIf(.TipoCorteAusentismo = "A", 0, 1)
            cmbVacaciones.SelectedIndex = IIf(.TipoCorteVacaciones = "A", 0, 1)
            cmbIncapacidades.SelectedIndex = IIf(.TipoCorteIncapacidades = "A", 0, 1)
            txtNoPagaPrimaDominicalDepto.Text = .NoPagaPrimaDominicalDepto()
            txtNoPagaPrimaDominicalPuesto.Text = .NoPagaPrimaDominicalPuesto()
            txtNoPagaPrimaDominicalTipoTrabajador.Text = .NoPagaPrimaDominicalTT()
            txtConceptosIETU.Text = .ConceptosIETU()
            txtFormulario.Text = .ClaveFormulario()
            txtTipoCambio.Text = .TipoCambio()

            ' Only P, A and C are mapped. With no Case Else, any other code leaves the combo's
            ' current selection unchanged.
            Select Case .TipoPrimaVacacional
                Case "P"
                    cmbTipoPrimaVacacional.SelectedIndex = 0
                Case "A"
                    cmbTipoPrimaVacacional.SelectedIndex = 1
                Case "C"
                    cmbTipoPrimaVacacional.SelectedIndex = 2
            End Select

            ' PA, IM and FM map to positions 0, 1 and 2. Other codes leave cmbFPPrima as it was.
            Select Case .Frecuencia_PrimaVac
                Case "PA"
                    cmbFPPrima.SelectedIndex = 0
                Case "IM"
                    cmbFPPrima.SelectedIndex = 1
                Case "FM"
                    cmbFPPrima.SelectedIndex = 2
            End Select

            txtValorIETU.Text = .ValorIETU
            txtDiasProyecta.Text = .DiasProyecta.ToString
            txtDiasAplicar.Text = .DiasAplica.ToString
            txtTipoTrabajador.Text = .TipoTrabajador
            ' The order here is the reverse of the Boolean combos: "SI" is position 0 and every
            ' other value is position 1.
            cmbPagoVigencia.SelectedIndex = IIf(.PagoVigencia = "SI", 0, 1)
            cmbISPTproy.SelectedValue = .ISPTProyectaPeriodo
            ' The stored number is used directly as the list position. A value below -1 or at or
            ' past the item count makes SelectedIndex throw ArgumentOutOfRangeException.
            cmbComplementoPTU.SelectedIndex = .PagoComplementoPTU
            txtComplementoImporte.Text = .ImporteComplementoPTU.ToString
            txtPremioPunt.Text = .Trab_p_punt.Trim
            txtPremioAsis.Text = .Trab_p_asis.Trim
            ' The text is upper-cased before matching, so the combo items are expected in upper
            ' case.
            cmbAplicaSocio.SelectedIndex = cmbAplicaSocio.FindStringExact(.SocioActivo.Trim.ToUpper)
            txtPorceSocio.Text = .SocioPorcentaje.ToString()
            cmbAplicaVacC.SelectedIndex = cmbAplicaVacC.FindStringExact(.Aplica_Vaca_C.Trim.ToUpper)
            cmbAplicaVacS.SelectedIndex = cmbAplicaVacS.FindStringExact(.Aplica_Vaca_S.Trim.ToUpper)
            ' Like PagoComplementoPTU, these stored numbers are used as raw indexes and must fall
            ' within the combo's item range.
            cmbValesFPago.SelectedIndex = .ValesFormaPago
            ' Only the exact string "SI" checks the box. Any other content, such as "si" or a
            ' blank, leaves it unchecked.
            chkAplicaIntegridad.Checked = IIf(.Aplica_Integridad = "SI", True, False)
            cmbSubIncap.SelectedIndex = .Subsidio_Incap
            chkAplicaConSN.Checked = IIf(.Aplica_Consn = "SI", True, False)
            txtSalMin.Text = .SalMin
            cmbPersonal.SelectedIndex = cmbPersonal.FindStringExact(.Personal.Trim)
            txtAumento.Text = .AumentoSueldo.ToString()
            ' NumericUpDown.Value throws ArgumentOutOfRangeException when the value lies outside
            ' the control's Minimum to Maximum range. DiasPago and ValorStaffing must fit the
            ' limits set on these spinners.
            ndDias.Value = .DiasPago
            chkStaffing.Checked = IIf(.AplicaStaffing = "SI", True, False)
            ndStaffing.Value = .ValorStaffing
            cmbNomina.SelectedValue = .TipoNomina.Trim
            chkAplicaUMA.Checked = IIf(.AplicaUMA = "SI", True, False)
            txtAumentoUMA.Text = .AumentoUMA.ToString()
            cmbTipoContrato.SelectedIndex = cmbTipoContrato.FindStringExact(.TipoContrato.Trim)
            cmbFiniBaja.SelectedIndex = cmbFiniBaja.FindStringExact(.FiniBaja.Trim.ToUpper)

            ' -----------------------------------
            '   Descripcion Bitacora
            ' -----------------------------------
            _descripcionBITA = "PARAMETROS, Operacion: " + IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA += ", Empresa: " + CveEmpresa.Trim
            ' SelectedValue is an Object, so Trim is late-bound here. A combo with nothing
            ' selected makes this line throw before the entry is written.
            _descripcionBITA += ", Sucursal: " + cmbSucursales.SelectedValue.Trim
            _descripcionBITA += ", Aplica Integridad: " + IIf(chkAplicaIntegridad.Checked, "SI", "NO")
            _descripcionBITA += ", Sindicalizados: " + txtClaveSindicalizado.Text.Trim
            _descripcionBITA += ", CuotaSindicalMonto: " + txtCuotaSindicalC.Text.Trim
            _descripcionBITA += ", CuotaSindicalPorcentaje: " + txtCuotaSindicalP.Text.Trim
            _descripcionBITA += ", InscripcionSindical: " + txtInscripcionSindical.Text.Trim
            _descripcionBITA += ", SeguroVidaSindicato: " + txtSeguroVidaSindicato.Text.Trim
            _descripcionBITA += ", ValesDespensaSc: " + txtValesDespensaCs.Text.Trim
            _descripcionBITA += ", ValesDespensaCp: " + txtValesDespensaPc.Text.Trim
            _descripcionBITA += ", ValesDespensaSp: " + txtValesDespensaPs.Text.Trim
            _descripcionBITA += ", ValesDespensaCc: " + txtValesDespensaCc.Text.Trim
            _descripcionBITA += ", FondoAhorroCp: " + txtFondoAhorroPc.Text.Trim
            _descripcionBITA += ", FondoAhorroSp: " + txtFondoAhorroPs.Text.Trim
            _descripcionBITA += ", FondoAhorroCc: " + txtFondoAhorroCc.Text.Trim
            _descripcionBITA += ", FondoAhorroSc: " + txtFondoAhorroCs.Text.Trim
            _descripcionBITA += ", PremioAsistenciaSp: " + txtPremioAsistenciaPs.Text.Trim
            _descripcionBITA += ", PremioAsistenciaSc: " + txtPremioAsistenciaCs.Text.Trim
            _descripcionBITA += ", PremioAsistenciaCp: " + txtPremioAsistenciaPc.Text.Trim
            _descripcionBITA += ", PremioAsistenciaCc: " + txtPremioAsistenciaCc.Text.Trim
            _descripcionBITA += ", PremioPuntualidadSp: " + txtPremioPuntualidadPs.Text.Trim
            _descripcionBITA += ", PremioPuntualidadSc: " + txtPremioPuntualidadCs.Text.Trim
            _descripcionBITA += ", PremioPuntualidadCp: " + txtPremioPuntualidadPc.Text.Trim
            _descripcionBITA += ", PremioPuntualidadCc: " + txtPremioPuntualidadCc.Text.Trim
            _descripcionBITA += ", FactorSubcidio: " + txtFactorSubcidio.Text.Trim
            _descripcionBITA += ", PrimaDominical: " + txtPrimaDominical.Text.Trim
            _descripcionBITA += ", PrimaDominicalAutomatica: " + IIf(cmbPrimaDomAuto.SelectedIndex = 0, "NO", "SI")
            _descripcionBITA += ", CuartosExtras: " + txtCuartosExtras.Text.Trim
            _descripcionBITA += ", DescuentoComedor: " + IIf(cmbDestoComedor.SelectedIndex = 0, "NO", "SI")
            _descripcionBITA += ", Alimentos: " + txtAlimentos.Text.Trim
            _descripcionBITA += ", PolizaSeguroInfonavit: " + txtPolizaInfonavit.Text.Trim
            _descripcionBITA += ", NoPagaFondoDepto: " + txtNoPagaFondoDepto.Text.Trim
            _descripcionBITA += ", NoPagaFondoPuesto: " + txtNoPagaFondoPuesto.Text.Trim
            _descripcionBITA += ", Conceptos2pSn: " + txtConceptos2PSN.Text.Trim
            _descripcionBITA += ", _2PorcientoSobreNomina: " + txt2pSn.Text.Trim
            _descripcionBITA += ", ConceptosPrevisionSocial: " + txtConceptoPrevisionSocial.Text.Trim
            _descripcionBITA += ", PagoConfianza: " + IIf(cmbPagoConfianza.SelectedIndex = 0, "NO", "SI")
            ' Logs the code implied by the position, not the stored code. Index 0 gives "A" and
            ' everything else gives "C".
            _descripcionBITA += ", TipoCorteAusentismo: " + IIf(cmbAusentismos.SelectedIndex = 0, "A", "C")
            _descripcionBITA += ", TipoCorteVacaciones: " + IIf(cmbVacaciones.SelectedIndex = 0, "A", "C")
            _descripcionBITA += ", TipoCorteIncapacidades: " + IIf(cmbIncapacidades.SelectedIndex = 0, "A", "C")
            _descripcionBITA += ", NoPagaPrimaDominicalDepto: " + txtNoPagaPrimaDominicalDepto.Text.Trim
            _descripcionBITA += ", NoPagaPrimaDominicalPuesto: " + txtNoPagaPrimaDominicalPuesto.Text.Trim
            _descripcionBITA += ", NoPagaPrimaDominicalTT: " + txtNoPagaPrimaDominicalTipoTrabajador.Text.Trim
            _descripcionBITA += ", ConceptosIETU: " + txtConceptosIETU.Text.Trim
            _descripcionBITA += ", ClaveFormulario: " + txtFormulario.Text.Trim
            _descripcionBITA += ", TipoCambio: " + txtTipoCambio.Text.Trim
            ' If the prima vacacional combo kept an unmatched or empty selection, no case applies
            ' and the entry has no TipoPrimaVacacional part.
            Select Case cmbTipoPrimaVacacional.SelectedIndex
                Case 0
                    _descripcionBITA += ", TipoPrimaVacacional: P"
                Case 1
                    _descripcionBITA += ", TipoPrimaVacacional: A"
                Case 2
                    _descripcionBITA += ", TipoPrimaVacacional: C"
            End Select
            _descripcionBITA += ", ValorIETU: " + txtValorIETU.Text.Trim
            _descripcionBITA += ", DiasProyecta: " + txtDiasProyecta.Text.Trim
            _descripcionBITA += ", DiasAplica: " + txtDiasAplicar.Text.Trim
            _descripcionBITA += ", TipoTrabajador: " + txtTipoTrabajador.Text.Trim
            ' Logs the combo's displayed text instead of a code, so the entry reads however the
            ' item is captioned.
            _descripcionBITA += ", PagoVigencia: " + cmbPagoVigencia.Text.Trim()
            _descripcionBITA += ", ISPTProyectaPeriodo: " + cmbISPTproy.SelectedValue
            _descripcionBITA += ", PagoComplementoPTU: " + cmbComplementoPTU.SelectedValue
            _descripcionBITA += ", ImporteComplementoPTU: " + txtComplementoImporte.Text.Trim()
            _descripcionBITA += ", Trab_p_punt: " + txtPremioPunt.Text.Trim
            _descripcionBITA += ", Trab_p_asis: " + txtPremioAsis.Text.Trim
            _descripcionBITA += ", Aplica Socio: " + cmbAplicaSocio.Text.Trim
            _descripcionBITA += ", Porcentaje Socio: " + txtPorceSocio.Text.Trim
            ' Vacation, socio and finiquito settings are logged by their visible text, which
            ' matched their stored values earlier apart from case and trimming.
            _descripcionBITA += ", Aplicar Vacaciones C : " + cmbAplicaVacC.Text.Trim
            _descripcionBITA += ", Aplicar Vacaciones S : " + cmbAplicaVacS.Text.Trim
            _descripcionBITA += ", Vales Forma Pago : " + cmbValesFPago.Text.Trim()
            _descripcionBITA += ", Aplica ConSN: " + IIf(chkAplicaConSN.Checked, "SI", "NO")
            _descripcionBITA += ", Finiquito Baja : " + cmbFiniBaja.Text.Trim
            ' Runs on every call, so each load of the parameters produces one audit entry, even if
            ' nothing is saved afterwards.
            CreaBitacora()


        End With

    End Sub

#End Region

#Region "Controles"

    ''' <summary>
    ''' Dispose(True) releases the form and its controls directly, without a save step or an audit
    ''' entry, so any edits made in the form are discarded.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

#End Region

End Class

End Namespace
