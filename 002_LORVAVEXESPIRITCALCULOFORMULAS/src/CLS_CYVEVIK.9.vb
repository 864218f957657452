' Runs the per-worker payroll calculation for five kinds of run: ordinary payroll, aguinaldo,
' savings-fund payout, PTU and special period. Each run calls the class's concept routines in a
' fixed sequence. Every entry point hands the same mCONCEPTOS, mANUALES, mSALDOS and mHORAsEXTRAS
' objects to each step, so each routine works on the collections as the earlier steps left them,
' and the order of calls is part of the result. A sequence computes its perceptions, then
' perception totals, exempt and taxable amounts, then tax and deductions, and ends with the
' deduction total and the net-pay step. Settings in gPARAMS02, fields of the period and the
' Reglamento of certain concepts choose which tax routine runs.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CYVEVIK
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Ordinary payroll for one worker. Day counts come first. Only in operating mode "A" does it
    ''' then compute perceptions, taxable base, deductions and provisions. The closing perception,
    ''' deduction and net-pay steps run in every mode.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoNomina

        ' Any exception stops the remaining steps for this worker and leaves mCONCEPTOS partly
        ' computed. The exception is shown in a message box and is not passed on to the caller.
        Try

            ' When CalcularNomina is false, no concept is computed and the worker goes to
            ' c_NO_CALCULADO_INCAPACITADO instead.
            If mTRABAJADOR.CalcularNomina Then
                With Me

                    ' The day-count concepts all run before any amount, so any perception routine
                    ' below that reads them sees this period's values. c_DVIG and c_DNOM come
                    ' last, after every absence, leave and rest-day type has been processed.
                    Call .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The seventh-day count, and its payment in the mode "A" block, are computed
                    ' only when the trimmed period category is exactly "SEMANAL". Other categories
                    ' skip both.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then Call .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Only the first character of Modo_Operacion is tested. When it is not "A",
                    ' perceptions, tax, deductions and provisions are all skipped, and only the
                    ' closing totals after End If run over the day counts.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                        Call .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        If mPERIODO.Categoria.Trim = "SEMANAL" Then Call .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                        Call .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        Call .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .p_48_INDEM_POR_RIESGO_ENFERMEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' fnAplicaPercepciones runs after every fixed perception routine and
                        ' before the first perception total, so anything it adds is included in
                        ' that total.
                        Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        ' This first perception total is taken before the exempt and taxable steps
                        ' and before the zero check below, so all of them work on the full set of
                        ' perceptions computed above.
                        Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' Tax and all deductions run only when the perception total is non-zero. A
                        ' worker with a zero total gets no deductions, but the provisions after
                        ' End If are still computed.
                        If mCONCEPTOS("PERC").Total <> 0 Then

                            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                            ' Example: a Tabla_Ispt of " 99 " trims to "99", and the tax routine
                            ' is then chosen by ISPTProyectaPeriodo, where 2 picks
                            ' d_51_ISPT_Proyecta. Any other table code goes to
                            ' d_51_ISPT_SegunTabla.
                            If mPERIODO.Tabla_Ispt.Trim = "99" Then

                                ' Only the values 1, 2 and 3 have a case. Any other value runs no
                                ' period tax routine, and the steps from d_51C_ISR_INDEM_ onward
                                ' still run.
                                Select Case gPARAMS02.ISPTProyectaPeriodo

                                    Case 1
                                        Call .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 2
                                        Call .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 3
                                        Call .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                                End Select

                            Else

                                Call .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            End If

                            ' The remaining tax adjustments and deductions run after the period
                            ' tax routine chosen above, in this fixed order. Any of them that
                            ' reads an earlier concept finds this period's value.
                            Call .d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            Call .d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            Call .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            Call .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            Call .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            Call .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                            Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            Call .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Call .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_60B_SEGURO_AUTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Call .d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                        ' The provisions are inside the mode "A" branch but outside the non-zero
                        ' perception check, so they are computed even when deductions were
                        ' skipped.
                        Call .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' Perceptions are totalled again after deductions and provisions, so c_DEDU
                    ' and c_CHEQ work on figures that reflect those steps. In any mode other than
                    ' "A", this is the only perception total taken.
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The message prefix names the class and this entry point, which tells apart which run
            ' failed.
            MessageBox.Show("CLS_CYVEVIK.ProcesarCalculo : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Aguinaldo run. It computes concept 30 and the tax for it, then the same closing steps as
    ''' payroll. The tax rule is chosen by the Reglamento stored on concept "30", not by the
    ''' period's table code.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoAguinaldo

        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me
                    ' Concept 30 is computed first so that the totals and exempt and taxable steps
                    ' that follow include it.
                    Call .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Reglamento 80 uses the ISPTProyectaPeriodo choice (1, 2 or 3) with no
                    ' Tabla_Ispt check and no table-based fallback. Reglamento 86 uses
                    ' d_51x_REGLAMENTO_86_. Any other value computes no tax here, although the
                    ' annual adjustment below still runs.
                    If mCONCEPTOS("30").Reglamento = 80 Then

                        Select Case gPARAMS02.ISPTProyectaPeriodo

                            Case 1
                                Call .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                Call .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                Call .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        End Select

                    ElseIf mCONCEPTOS("30").Reglamento = 86 Then

                        Call .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    Call .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_60B_SEGURO_AUTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Unlike the ordinary run, this run also calls d_63_PRES_CAJA_AHORRO_, and it
                    ' calls none of the other ordinary deductions except pension and car
                    ' insurance.
                    Call .d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Here c_DOS_POR_CIENTO_SN_ runs after the net-pay step, whereas the ordinary
                    ' run calls it before its closing totals.
                    Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With

            Else

                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CYVEVIK.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Savings-fund payout. It computes the worker and company refunds, a combined concept and a
    ''' fund-loan deduction, then the totals. No tax routine is called. When CalcularNomina is false
    ''' nothing runs at all, and c_NO_CALCULADO_INCAPACITADO is not called.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me
                    ' The worker refund is computed before the company refund, and both come
                    ' before p_44Z, which receives neither mSALDOS nor mANUALES.
                    Call .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The loan deduction is placed before any total is taken, so
                    ' c_DEDU_DEDUCCIONES_ at the end includes it.
                    Call .d_62_PRES_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Perceptions are totalled a second time just before deductions and net pay.
                    ' The only calls between the two totals are the exempt and taxable steps.
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CYVEVIK.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' PTU run. Tax always comes from d_51x_REGLAMENTO_86_PTU_, whatever the Reglamento,
    ''' ISPTProyectaPeriodo or Tabla_Ispt. c_PGR1_PERCEPCION_GRAVADA_ is not called here, and
    ''' perceptions are totalled only once.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoPTU

        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me
                    Call .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The PTU tax runs after both exempt steps, so it works on the perception
                    ' total and exempt values already set for this run.
                    Call .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' As in the aguinaldo run, c_DOS_POR_CIENTO_SN_ follows the net-pay step
                    ' rather than preceding it.
                    Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With

            Else

                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CYVEVIK.ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Special period run. It computes perceptions 22 and 29 only, with the tax rule chosen by the
    ''' Reglamento on concept "29". When CalcularNomina is false nothing runs.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me

                    ' Only these two perception routines run. No day counts, salary, provisions or
                    ' deductions other than pension are computed in this run.
                    Call .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Reglamento 80 follows the same choice as the ordinary run, including the
                    ' Tabla_Ispt "99" check and the table-based fallback. Reglamento 86 uses
                    ' d_51x_REGLAMENTO_86_. Any other value skips tax.
                    If mCONCEPTOS("29").Reglamento = 80 Then

                        If mPERIODO.Tabla_Ispt.Trim = "99" Then

                            Select Case gPARAMS02.ISPTProyectaPeriodo

                                Case 1
                                    Call .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    Call .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    Call .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            End Select

                        Else

                            Call .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        End If

                    ElseIf mCONCEPTOS("29").Reglamento = 86 Then

                        Call .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    ' Pension and the closing steps run whichever tax branch was taken.
                    ' Perceptions are not totalled again after tax in this run.
                    Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            End If

        Catch ex As Exception
            ' Unlike the other four entry points, this message carries no class-name prefix.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try

    End Sub

End Class
