' Runs the payroll calculation for one worker in one period as a fixed, ordered sequence of
' concept routines, implementing the I_FORMULARIO contract for both a regular run and an aguinaldo
' run. Each step receives the same worker, period and concept collection, and many steps also
' receive the annual concepts, balances and overtime collections. The global gPARAMS02 chooses
' between the full payroll branch and the honorarios branch and picks the ISPT method. Day counts
' come first, then earnings, then block totals, then taxes and deductions, provisions, and finally
' the net totals. Workers not flagged for calculation skip all of this and get a single
' not-calculated step instead.
Imports System.Windows.Forms
Imports LORVAVEX.Datos
Imports LORVAVEX.ESPIRIT.COMMON

Imports LORVAVEX.ESPIRIT.CALCULO.PROCESAR

Partial Public Class CLS_CRYSTAL_VTA_CV
     Implements I_FORMULARIO

     ''' <summary>
     ''' Regular payroll entry point. The only gate is mTRABAJADOR.CalcularNomina. The routines
     ''' share mCONCEPTOS, and many also receive mANUALES, mSALDOS and mHORAsEXTRAS, so moving a
     ''' call changes what has already been set when later calls run. mANUALES has the same
     ''' collection type as mCONCEPTOS but is passed separately, and only to some routines.
     ''' </summary>
     Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

         ' If any step throws, the rest of this worker's sequence stops at that point. The
         ' exception is shown in a message box and not rethrown, so the caller goes on to its next
         ' worker, and concepts set before the failure keep their values.
         Try
             ' -------------------------------------------------------
             ' --------------Validar que se calcule la nómina
             ' -------------------------------------------------------
             If mTRABAJADOR.CalcularNomina Then

                 '-------------------------------------------------------------------------
                 '-------------CALCULOS PRELIMINARES------------------------------------
                 '-------------------------------------------------------------------------
                 c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 ' Day-count block. These run for every calculable worker before the mode check,
                 ' so they execute even when the mode is neither "A" nor "C". The more specific
                 ' absence counts run before c_DAUS, and DVIG and DNOM come last.
                 c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                 c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                 c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 ' DNOM, DVIG and DVAC are among the totals read later by the guard in front of
                 ' the tax and deduction block, so these counts must stay ahead of that guard.
                 c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                 '-------------------------------------------------------------------------
                 '-------------Calculo de Conceptos y pases ----------------------------
                 '-------------------------------------------------------------------------
                 If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then 'El tipo de nomina 6 no calcula septimo dia
                     ' Counts the seventh day only when the trimmed Categoria is exactly "SEMANAL"
                     ' and the trimmed TipoNomina text is not "6". For example, "SEMANAL " with
                     ' type 1 counts it, while "SEMANAL" with type 6 skips it.
                     c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 End If

                 ' Only the first character of Modo_Operacion is compared. For example, "AX"
                 ' enters this full payroll branch and "C1" enters the honorarios branch further
                 ' down. Any other leading character runs neither branch, leaving only the day
                 ' counts and the final totals.
                 If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                     '-----------------------------------------------
                     '----------- Conceptos de Nomina
                     '-----------------------------------------------
                     p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                     ' p_01A_Honorarios is also called in the "C" branch. One character cannot
                     ' equal both "A" and "C", so at most one of the two calls runs per worker.
                     p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then 'El tipo de nomina 6 no calcula septimo dia
                         ' Uses the same test as the seventh-day count above, so this earning is
                         ' computed only in runs where that count was produced.
                         p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     End If
                     ' The p_02 series runs in a fixed order that follows the day-count block, one
                     ' routine per absence or permission kind counted earlier.
                     p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                     p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     ' The overtime routines p_10_HORAS_EXTRAS_ and p_10C_HORAS_EXTRAS_FIJAS_
                     ' receive mHORAsEXTRAS but not mANUALES or mSALDOS, unlike p_10A_HorasDobles.
                     p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                     p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                     p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     'OJO: SOLO PARA CALCULO SEMANAL = 6 - NVO ORDEN 
                     '---------------------------------------
                     'proporción vacaciones y aguinaldo
                     '---------------------------------------
                     If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6" Then
                         ' This condition is the reverse of the seventh-day test. A "SEMANAL"
                         ' period therefore gets either the seventh day (type other than 6) or
                         ' these proportional vacation and aguinaldo earnings (type 6), never
                         ' both. Any other category gets neither. These proportional steps run
                         ' before p_20_VACACIONES_ and p_21_PRIMA_VACACIONAL_.
                         p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                     End If

                     ' From here on the earnings run unconditionally within mode "A", whatever the
                     ' period category or payroll type.
                     p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                     p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     ' Fondo de ahorro earning receives the same "N" argument as p_01_Sueldo.
                     ' d_54_FONDO_AHORRO_ in the deduction block also works with mSALDOS and
                     ' mANUALES.
                     p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                     p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     ' Last individual earning. fnAplicaPercepciones runs right after it, before
                     ' any block total is taken.
                     p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                     'Aplica Percepciones
                     fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                     '-----------------------------------------------
                     '-----------  TOTALES DE BLOQUES
                     '-----------------------------------------------
                     c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     ' Exempt and taxable totals follow the percepciones total taken just before.
                     ' c_PERC_PERCEPCIONES_ runs again at the very end, after deductions, so the
                     ' PERC value available here covers only the earnings processed up to this
                     ' point.
                     c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     ' After this total and the pre-tax despensa deduction comes a guard. Taxes
                     ' and deductions run only when mCONCEPTOS("PERC").Total is nonzero and at
                     ' least one of DNOM, DVIG, DPEND or DVAC is nonzero. For example, PERC 1500
                     ' with only DVAC 3 proceeds, while PERC 0 jumps straight to provisions.
                     ' Inside the guard, fnAplicaSaldoSyDeducciones runs with True before any tax.
                     c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                     '-----------------------------------------------
                     '-----------  CONCEPTOS DE DEDUCCIONES ANTES DE IMPUESTOS
                     '-----------------------------------------------
                     d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                     '-----------------------------------------------
                     '-----------  VALIDAR SI HAY DIAS DE NOMINA PARA CONTINUAR CON EL CALCULO NORMAL DE NOMINA
                     '-----------------------------------------------
                     If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVIG").Total <> 0 Or mCONCEPTOS("DPEND").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then
                         'ACTUALIZAR SALDO DE VACACIONES
                         fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                         '-----------------------------------------------
                         '-----------  CONCEPTOS DE IMPUESTOS
                         '-----------------------------------------------
                         If mPERIODO.Tabla_Ispt.Trim = "99" Then
                             ' Used only when the trimmed Tabla_Ispt is "99". ISPTProyectaPeriodo
                             ' picks one of three ISPT routines. A value outside 1 to 3 matches no
                             ' Case, and no ISPT routine from this Select runs.
                             Select Case gPARAMS02.ISPTProyectaPeriodo
                                 Case 1
                                     d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                 Case 2
                                     d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                 Case 3
                                     d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                             End Select
                         Else
                             ' Any Tabla_Ispt other than "99" uses the table-driven routine
                             ' instead of the projection settings.
                             d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         End If
                         ' The ISR and subsidy adjustments below run after whichever base ISPT
                         ' routine was chosen, in this fixed order.
                         d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                         d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                         d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                         d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                         d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                         d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         ' d_51C_AJUSTE_CREDITO_ is the only tax step here that receives mSALDOS
                         ' without mANUALES.
                         d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                         d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                         d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                         '-----------------------------------------------
                         '-----------  CONCEPTOS DE DEDUCCIONES 
                         '-----------------------------------------------
                         d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                         d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                         d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                         d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                         d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                         ' mSALDOS comes before mANUALES in this argument list, the reverse of
                         ' most other calls. Keep this order when editing.
                         d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                         d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                         d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                         d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                         d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                         d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                         d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         ' d_65A_GASTOS_FUNERALES_ also receives mSALDOS, unlike the neighbouring
                         ' deductions.
                         d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                         d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                         d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                         d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_81_MULTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                         d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                         ' Last deduction inside the PERC and days guard. Everything from
                         ' fnAplicaSaldoSyDeducciones up to here is skipped when that guard fails.
                         d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     End If

                     '-----------------------------------------------
                     '-----------  CONCEPTOS DE PROVISIONES 
                     '-----------------------------------------------
                     c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     ' Provisions sit outside the guard, so they run for every mode "A" worker,
                     ' including those whose taxes and deductions were skipped.
                     c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                     ' c_AYDE_Deportes_ and c_DOS_POR_CIENTO_SN_ close the mode "A" branch. Here
                     ' c_DOS_POR_CIENTO_SN_ runs before the final totals, while in the aguinaldo
                     ' run it runs after them.
                     c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                     c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 End If
                 '-----------------------------------------------
                 '-----------  CALCULO DE HONORARIO
                 '-----------------------------------------------
                 If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                     ' Honorarios branch: the fee earning, then IVA causado, IVA retenido and ISR
                     ' on honorarios, in that order. None of the payroll earnings, deductions or
                     ' provisions from mode "A" run here.
                     p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                     d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                 End If

                 '-----------------------------------------------
                 '-----------  TOTALES DE NETO Y CODIGO QR
                 '-----------------------------------------------
                 c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 ' Final totals run for every calculable worker in any mode. c_PERC_PERCEPCIONES_
                 ' is recomputed just before this, so it reflects everything set above. The
                 ' regular run uses c_CHEQ_NOMINA_ELECTRONICA2_, while the aguinaldo run uses
                 ' c_CHEQ_NOMINA_ELECTRONICA_.
                 c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

             Else
                 ' Workers with CalcularNomina False get only this step, with no day counts and no
                 ' totals.
                 c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
             End If

         Catch ex As Exception
             ' The message prefixes the exception text with the class and method name to show
             ' where the run stopped.
             MessageBox.Show("CLS_CRYSTAL_VTA_CV.ProcesarCalculo : " & ex.Message)

         End Try

     End Sub

     ''' <summary>
     ''' Aguinaldo entry point. It uses the same CalcularNomina gate as the regular run but has no
     ''' mode check and no PERC or days guard, so every calculable worker goes through the whole
     ''' sequence.
     ''' </summary>
     Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
         ' Failures are handled as in the regular run: the sequence stops, a message is shown, and
         ' nothing is rethrown.
         Try
             If mTRABAJADOR.CalcularNomina Then
                 ' Aguinaldo days are computed before p_30_AGUINALDO_ in the call order.
                 c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                 ' The p_890Z adjustment earning runs after the aguinaldo earning and before any
                 ' total, so the earnings totals that follow include it.
                 p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                 'Aplica Percepciones
                 c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 '-----------------------------------------------
                 '-----------  TOTALES DE BLOQUES
                 '-----------------------------------------------
                 c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 ' Exempt and taxable totals follow the percepciones total, in the same order as
                 ' the regular run.
                 c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                 '-----------------------------------------------
                 '-----------  CONCEPTOS DE IMPUESTOS
                 '-----------------------------------------------
                 If mCONCEPTOS("30").Reglamento = 80 Then
                     ' The tax routine depends on mCONCEPTOS("30").Reglamento instead of
                     ' Tabla_Ispt. A value of 80 uses the same ISPTProyectaPeriodo choice as the
                     ' regular run, and 86 uses the article-86 routine. Any other value, such as
                     ' 0, computes no tax in this run.
                     Select Case gPARAMS02.ISPTProyectaPeriodo
                         Case 1
                             d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                         Case 2
                             d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                         Case 3
                             d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                     End Select
                 ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                     ' Article-86 routine, also called in the regular run after the ISR
                     ' adjustments.
                     d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 End If


                 ' Only four deductions apply in the aguinaldo run: pension alimenticia, caja de
                 ' ahorro, anticipo de nómina and the 590Z adjustment.
                 d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                 d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                 ' The d_590Z adjustment deduction runs last among deductions, so the final
                 ' deduction total includes it.
                 d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                 '-----------------------------------------------
                 '-----------  TOTALES DE NETO Y CODIGO QR
                 '-----------------------------------------------
                 c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 ' Percepciones are recomputed and deductions totalled before the
                 ' electronic-payroll step. c_DOS_POR_CIENTO_SN_ then runs after these totals.
                 c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                 c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
             Else
                 ' As in the regular run, a worker not flagged for calculation gets only the
                 ' not-calculated step.
                 c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
             End If
         Catch ex As Exception
             ' Unlike the regular run, this message carries only the method name, without the
             ' class name.
             MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
         End Try
     End Sub
 End Class
