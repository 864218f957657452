' Runs one worker's payroll calculation for the three entry points of I_FORMULARIO: the regular
' payroll, the year-end bonus (aguinaldo) and the savings-fund payout. Each entry point first
' checks the worker's CalcularNomina flag. It then calls a fixed sequence of routines that all
' share the same worker, period and concept collection. The shared mCONCEPTOS collection carries
' results from step to step: later checks read totals such as PERC, DNOM or the Reglamento of
' concept 30, which the earlier routines work on. So the call order inside each method is part of
' the logic. The global gPARAMS02 selects the operating mode and the ISR method.
Imports MinetraCore
Imports MinetraLogic
Imports MinetraLogic.ClsFormula

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO
    ''' <summary>
    ''' Regular payroll run. Day counts come first (absences, leaves, rest days, vacation, worked
    ''' and payroll days), because the perception routines work from them. In mode "A" it then
    ''' computes perceptions, their exempt and taxable parts, deductions and provisions. In mode "C"
    ''' it only computes fees and the taxes on them. Both modes end by recomputing the totals and
    ''' the net pay.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                             , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
    Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Any exception stops the remaining steps for this worker and is only shown in a message
        ' box, so the caller gets no exception and carries on with whatever the earlier steps left
        ' in mCONCEPTOS.
        Try
            ' Workers with CalcularNomina off skip every calculation and go to
            ' c_NO_CALCULADO_INCAPACITADO in the Else branch.
            If mTRABAJADOR.CalcularNomina Then

                '--------------- CALCULO EN CICLO DE LAS INCAPACIDADES -------------------------
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)          ' solo Quincenal 01 01 2015 BIENES RAICES
                ' Each leave and absence type has its own day counter, and all of them take the
                ' same three arguments: worker, period and concepts.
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

                '-------------------CALCULO EN CICLO DE DESCANSOS Y VACACIONES ---------------------------------------
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Rest days and rest days due to vacation are counted before vacation days and
                ' worked days, which are computed next.
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-----------------------------------------------------------------------
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' DVIG (worked days) and DNOM (payroll days) are two of the four day totals the
                ' deduction guard below checks. The other two are DPEND and DVAC.
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then

                End If
                ' Mid(..., 1, 1) takes only the first character of Modo_Operacion, so any mode
                ' string starting with "A" runs the full payroll block. "A" and "C" cannot both
                ' match, so a mode starting with "C" gets only the fee calculation further down.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    'CALCULOS COMPLEMENTALES DE PROVISIONES
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N") ' 09-02-2016
                    ' Fees and assimilated fees are computed right after the base salary, so they
                    ' are in place before the perception totals are added up.
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' 20-12-2019
                    p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' 20-12-2019
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then

                    End If
                    ' Absence and leave amounts run after p_01_Sueldo and after the day counters
                    ' above, in the same order as those counters.
                    p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' X Reglamento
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

                    ' Overtime is computed from the mHORAsEXTRAS collection passed in by the
                    ' caller. It runs before double hours and fixed overtime.
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)                      ' OJO PERU
                    p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   ' OJO
                    p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                 ' OJO Perú
                    ' modificado 20-Oct-2015
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6" Then
                        ' The period test compares trimmed strings, so it needs the category to be
                        ' exactly "SEMANAL" and the payroll type to read "6". Only for that
                        ' combination are proportional vacation and the year-end bonus also
                        ' computed inside the regular payroll. The general vacation routines that
                        ' follow run for every period type.
                        p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End If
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
                    p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                 ' 03-10-2019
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
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")    ' sector calzado
                    p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   ' sector bienes raices
                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' fnAplicaPercepciones runs after every p_ routine, so anything it applies is
                    ' included when the perception total is built on the next line.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' The PERC total built here feeds the deduction guard below. The order PERC,
                    ' then EXEN, then PGR1 is the same in all three entry points.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'OJO
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '-----------------------------------------------------------------------------------------------------------
                    '                DEDUCCIONES Y RETENCIONES NÓMINA NORMAL
                    '-----------------------------------------------------------------------------------------------------------
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Deductions and taxes run only when perceptions are nonzero and at least one
                    ' of the four day totals is nonzero. For example, PERC 1500 with DVAC 7 and
                    ' the other three at 0 passes. PERC 0 skips the whole block even when days
                    ' exist. VB And/Or do not short-circuit, so all five lookups are made every
                    ' time.
                    If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVIG").Total <> 0 Or mCONCEPTOS("DPEND").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then
                        ' Balances and recurring deductions are applied before the income tax
                        ' routines, with the True flag and mode "N".
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        ' Tabla_Ispt "99" selects the tax routine through ISPTProyectaPeriodo.
                        ' Values 1, 2 and 3 each pick a variant, and any other value computes no
                        ' base ISR here. Every other table code goes to d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                        ' The ISR adjustments (regulation articles, severance, annual adjustment,
                        ' employment subsidy) come after the base ISR in this order. Their results
                        ' build on the base figure.
                        d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTrAS) 'nuevo 20170724   
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTrAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTrAS)      'nuevo 20-03-18
                        d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTrAS)      'nuevo 08042024
                        d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTrAS)       'nuevo 20170724
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)      'nuevo 20170724
                        ' Social-security contributions are computed after all ISR routines.
                        ' Severance and old-age contributions and the IMSS refund follow.
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")        ' Modulo dependiente
                        d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' 05-08-2016

                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  ' 02-10-15
                        d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          ' 02-10-15
                        d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' The housing credit is split into the base discount, the refund and the
                        ' complement, called in that order.
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)             ' Modulo dependiente
                        d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)             ' Modulo dependiente
                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)   ' 30-Junio-2016
                        d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) ' 09-11-2015
                        d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)          ' 09-11-2015
                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    ' OJO
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSaldos)
                        d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      ' 27 SEP 2019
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
                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      ' 15-10-2015
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     ' 15-10-2015
                        d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If
                    ' 12-Abril-2016
                    '-----------------------------------------------------------------------------------------------------------
                    '                PROVISIONES 
                    '-----------------------------------------------------------------------------------------------------------
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Together with the IMSS provision just above, these employer provisions run
                    ' in mode "A" whether or not the deduction guard passed. They run after
                    ' perceptions and deductions are complete.
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' OJO X Regla
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'OJO por regla
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' Operating mode starting with "C": only fee income and the taxes withheld on it.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then

                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' 20-12-2019
                    ' The VAT charged, VAT withheld and ISR on fees run right after
                    ' p_01A_Honorarios, in that order, because they are computed on the fee
                    ' amount.
                    d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' 20-12-2019   
                    d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' 20-12-2019
                    d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' 20-12-2019

                End If
                ' The totals are rebuilt after either mode. This lets PERC pick up anything added
                ' after the earlier PERC pass, including the whole mode "C" branch. The electronic
                ' payroll net pay comes last, after DEDU.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Workers not flagged for calculation still pass through this routine, so their
                ' concept collection is handled here rather than left unprocessed.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The message names CLS_CRYSTAL_CIS, not this class, so search for that text when
            ' tracing an error report.
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Year-end bonus run. It first counts bonus days and then computes the bonus. Perceptions and
    ''' their exempt and taxable split follow, then ISR chosen by the regulation code of concept 30.
    ''' A short fixed list of deductions comes next, and the net pay closes the run.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                             , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
    Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then

                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The bonus amount uses mANUALES together with the day count set on the previous
                ' line, so the two calls must stay in this order.
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' The perception adjustment runs before the totals, so it is counted in PERC, EXEN
                ' and PGR1.
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'OJO
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Concept 30's Reglamento chooses the tax method. With 80, the same
                ' ISPTProyectaPeriodo selection as the regular payroll applies. With 86, the
                ' article 86 routine applies. Any other value means no ISR is computed for the
                ' bonus.
                If mCONCEPTOS("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select

                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only alimony, savings-bank loans and payroll advance discounts are deducted from
                ' the bonus. The deduction adjustment follows them.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   ' 05 febrero 2018
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     ' 05 febrero 2018
                d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is rebuilt after the adjustments. Net pay here uses
                ' c_CHEQ_NOMINA_ELECTRONICA, not the "2" variant used in the regular payroll.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Unlike the regular payroll, where it runs among the provisions, this routine
                ' runs after net pay in the bonus run.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Savings-fund payout. It returns the worker's and the employer's contributions, rebuilds the
    ''' perception, exempt, taxable and deduction totals, and then computes net pay. There is no
    ''' Else branch, so workers not flagged for calculation are skipped without calling
    ''' c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                               , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
    Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The worker's share is returned before the employer's share. Both routines read
                ' the mSALDOS and mANUALES collections.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'OJO
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' No deduction routines run in this payout, so DEDU holds only what the earlier
                ' routines left in mCONCEPTOS.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' As in the other entry points, the error is only displayed, and the caller goes on to
            ' the next step with no exception raised.
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub
End Class
