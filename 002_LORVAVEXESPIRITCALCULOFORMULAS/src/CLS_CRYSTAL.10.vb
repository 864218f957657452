' Calculates payroll concepts for one worker by calling this class's concept routines in a fixed
' order, with every routine receiving the same mCONCEPTOS collection from the caller.
' ProcesarCalculoNomina counts days first. Then, by the first character of
' gPARAMS02.Modo_Operacion, it computes either the full earnings, tax, deduction and provision
' chain or a short fee chain, and ends by totalling earnings, deductions and the payslip.
' ProcesarCalculoAguinaldo runs a shorter chain for the year-end bonus. Checks part way through
' the chain read totals from mCONCEPTOS, so each check sees only what the calls before it have
' left there, and reordering calls can change which steps run.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Regular-period calculation for one worker. Nothing is returned; the only output is what the
    ''' called steps leave in mCONCEPTOS and the other collections. mANUALES, mSALDOS and
    ''' mHORAsEXTRAS reach only the steps whose signatures take them.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' An exception from any step stops the rest of the chain for this worker and is shown in a
        ' message box instead of being rethrown. The caller therefore carries on with whatever the
        ' steps before the failure had already done.
        Try
            ' Workers whose CalcularNomina is False get only c_NO_CALCULADO_INCAPACITADO. No day
            ' counts or amounts are computed for them.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' Day counts run before any amount step and whatever the operating mode, so
                    ' the 'A' and 'C' branches below both start from the same counts.
                    .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The seventh-day count applies only when Categoria trims to SEMANAL and
                    ' TipoNomina is not 6. VB's And evaluates both sides, so TipoNomina is
                    ' converted even for non-weekly periods, and neither value may be Nothing.
                    ' Example: Categoria "SEMANAL " with TipoNomina 3 runs the step; with
                    ' TipoNomina 6 it is skipped.
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                        .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' Mode 'A' is the full salaried chain. Only the first character of
                    ' Modo_Operacion is tested, so "AB" also matches. A value that starts with
                    ' neither 'A' nor 'C' runs only the day counts above and the closing totals at
                    ' the end.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                        .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' Same condition as the seventh-day count, so the amount step runs exactly
                        ' when the count step ran.
                        If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                            .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        End If
                        .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The overtime steps take only the overtime collection next to the worker,
                        ' period and concepts; they do not receive the annual or balance
                        ' collections.
                        .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                        .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                        .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' This is the complement of the seventh-day test for weekly periods. A
                        ' SEMANAL period with TipoNomina 6 gets the proportional vacation and
                        ' bonus steps instead of the seventh day, so a weekly period takes exactly
                        ' one of the two paths. Non-weekly periods take neither.
                        If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6" Then
                            .p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End If
                        ' These vacation steps run for every mode 'A' worker, including weekly
                        ' TipoNomina 6 periods that already ran the proportional vacation step
                        ' above.
                        .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The literal "N" passed here is the same flag value later given to
                        ' fnAplicaSaldoSyDeducciones.
                        .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' Earnings are totalled here, before the exempt and taxable steps and
                        ' before the check below reads the PERC entry. They are totalled again
                        ' after all branches.
                        .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' The exempt steps run before PGR1, and all three run before any tax step,
                        ' which only starts inside the check below.
                        .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' This vouchers step sits outside the check below, so it runs even when
                        ' the withholdings and deductions are skipped.
                        .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Withholdings and deductions run only when PERC is nonzero and at least
                        ' one of DNOM or DVAC is nonzero. Example: PERC 5000, DNOM 0 and DVAC 7
                        ' passes; PERC 5000 with DNOM and DVAC both 0 skips every step up to the
                        ' End If. VB's And and Or read all three entries every time.
                        If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then
                            ' Balances and deductions are applied through
                            ' fnAplicaSaldoSyDeducciones before any income-tax step in this
                            ' branch.
                            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                            ' Table "99" selects the ISPT routine by
                            ' gPARAMS02.ISPTProyectaPeriodo: 1 uses the plain routine, 2 the
                            ' projected one and 3 the projected one with monthly subsidy. Any
                            ' other setting calls none of the three. Every other table goes to
                            ' d_51_ISPT_SegunTabla.
                            If mPERIODO.Tabla_Ispt.Trim = "99" Then
                                Select Case gPARAMS02.ISPTProyectaPeriodo
                                    Case 1
                                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 2
                                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 3
                                        .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                End Select
                            Else
                                .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            End If
                            ' These ISR adjustments run after whichever main ISPT routine was
                            ' chosen above, and they run even when none was.
                            .d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                            .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            ' Social security, union, savings fund, housing credit and other
                            ' deductions follow the tax steps, still inside the check on PERC and
                            ' the day totals.
                            .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                            .d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            .d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            .d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                            .d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            .d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_81_MULTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                        ' Employer provisions run for every mode 'A' worker, outside the
                        ' deductions check, so they are computed even when taxes and deductions
                        ' were skipped.
                        .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' Mode 'C' is a fee-only chain: honoraria, then the VAT and ISR steps on them,
                    ' with no day-total check. Both mode tests read the same first character, so
                    ' at most one of the two branches runs.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                        .p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If
                    ' These closing totals run in every mode. PERC is totalled again after all
                    ' earnings and deduction steps, and in mode 'C' this is its only total. The
                    ' payslip step runs last, after deductions are totalled.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' Only the not-calculated step runs here; the closing totals are not recomputed
                ' for this worker.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The message names the class and method and shows only the exception text.
            MessageBox.Show("CLS_CRYSTAL.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Year-end bonus run for one worker. It takes no day counts and ignores Modo_Operacion. It
    ''' computes the bonus, totals it and splits exempt from taxable amounts, then applies tax by
    ''' the Reglamento of concept 30, the annual adjustment and alimony, and closes with totals.
    ''' Unlike the regular run it finishes with c_CHEQ_NOMINA_ELECTRONICA_ and then
    ''' c_DOS_POR_CIENTO_SN_.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            ' As in the regular run, workers with CalcularNomina False get only the not-calculated
            ' step.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' There is no check on PERC or the day totals here, so tax and deductions are
                    ' attempted whatever the bonus amount.
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The Reglamento of concept 30 picks the tax method. A value of 80 uses the
                    ' same ISPTProyectaPeriodo switch as the regular run, but without checking
                    ' Tabla_Ispt. A value of 86 uses d_51x_REGLAMENTO_86_. Any other value
                    ' calculates no tax here, while the steps after this block still run.
                    If mCONCEPTOS("30").Reglamento = 80 Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' The annual adjustment and alimony run for every Reglamento value, after any
                    ' tax step above.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Earnings are totalled a second time, after the deduction steps, before the
                    ' deduction total and the payslip.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' As in the regular run, the exception is shown and swallowed, so the remaining bonus
            ' steps are skipped for this worker.
            MessageBox.Show("CLS_CRYSTAL.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

End Class
