' Runs one worker's payroll and year-end bonus ("aguinaldo") calculation by calling the class's
' per-concept routines in a fixed order, and every routine receives the same worker, period and
' concept collection. ProcesarCalculoNomina first counts days. The first letter of
' gPARAMS02.Modo_Operacion then picks one of two chains: "A" runs earnings, tax, deductions and
' provisions, and "C" runs the Honorarios routine and three d_51 withholdings. After either chain
' it always totals earnings and deductions and runs the CHEQ step. ProcesarCalculoAguinaldo runs a
' shorter chain of days, bonus, totals, regulation-driven tax, a few deductions and final totals.
' Workers not flagged for calculation go to a single routine instead, and an exception ends the
' chain with a message box.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO


    ''' <summary>
    ''' Every routine gets the same mCONCEPTOS instance, and this method reads totals back from it
    ''' between steps (PERC, DNOM, DVIG, DPEND and DVAC in the deduction guard). Call order is
    ''' therefore part of the contract: moving a call changes what those entries hold when later
    ''' routines and checks run.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        ' Any exception from any routine jumps straight to the Catch. The remaining routines are
        ' skipped, and mCONCEPTOS keeps whatever the completed calls left in it.
        Try

            ' When CalcularNomina is False, none of the day, earning, deduction or total routines
            ' run. Only c_NO_CALCULADO_INCAPACITADO is called, in the Else branch at the bottom.
            If mTRABAJADOR.CalcularNomina = True Then
                'Obtiene los dias de acuerdo al periodo

                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)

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
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Both conditions are always evaluated because And does not short-circuit, so
                ' TipoNomina.ToString runs even for non-weekly periods. Example: Categoria "
                ' SEMANAL " trims to "SEMANAL", and with TipoNomina 6 the test fails, so no
                ' seventh-day count is made. Keep this condition the exact complement of the one
                ' guarding the type-6 block further down.
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                    ' The same condition guards p_02_SeptimoDia in mode A, so the day count and
                    ' its amount are decided under identical rules. Change both tests together.
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                ' Only the first character of Modo_Operacion is tested, so "A" and any longer
                ' value starting with "A" both enter. This If is independent of the mode "C" If
                ' below, but a single character can match at most one of them. A mode starting
                ' with any other letter runs neither phase and goes straight to the final totals.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                    'Obtiene los importes fijos cada periodo en base a la tabla de tabuladores
                    'sin calcular los ultimos valores que se calculan en la fase C_ o d_
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N") '** 01 SUELDO
                    ' p_01A_Honorarios is also the first call of mode C. Since only one mode runs
                    ' per pass, it executes once per calculation.
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 01A HONORARIOS

                    p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 01B HONORARIOS ASIMILABLES

                    ' This has the same test as the seventh-day count above. For a weekly period
                    ' of type "6" this block is skipped and the proportional vacation/aguinaldo
                    ' block further down runs instead.
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 02 SEPTIMO DIA
                    End If

                    p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 02A. FALTA INJUSTIFICADA
                    p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 02B. INCAPACIDAD E.G.

                    p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 02C. INCAPACIDAD POR MATERNIDAD

                    p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 02D. INCAPACIDAD por ACCIDENTE TRABAJO

                    p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 02E. PERMISO SOLIDARIO
                    p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 02F. PERMISO SIN SUELDO


                    p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 02G. RETARDOS
                    p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 02H. SUSPENDIDO
                    p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 02I. DESCUENTO POR PERMISO CON SUELDO

                    p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 02P. PERMISO POR PATERNIDAD

                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 03_ COMISIONES VENTAS
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 04. CUARTOS EXTRAS


                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N") '** 05. DIAS PENDIENTES

                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 06. REEMBOLSO INFONAVIT()
                    p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 07. COMPENSACION RET()
                    p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 08. COMPENSACION EXT()

                    ' p_10_HORAS_EXTRAS_ and p_10C_HORAS_EXTRAS_FIJAS_ receive only the worker,
                    ' period, concepts and overtime collection, with no saldos or annual concepts.
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS) '** 10 y 10b horas extras

                    p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 10A. HORAS DOBLES

                    p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS) '** 10c horas extras fijas

                    p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 12 COMPENSACION SALARIO

                    p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 13. COMPENSACION EJECUTIVA
                    p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 15 TURNOS DOBLES

                    p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  '** 16 DEVOLUCION FONACOT
                    p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 17 FESTIVO SINDICAL

                    p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 18 DESCANSO TRABAJADO

                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '19 PRIMA DOMINICAL

                    ' This is the complement of the seventh-day test. For a weekly period with
                    ' TipoNomina "6", p_20A and p_30_AGUINALDONOM_ run inside the regular payroll.
                    ' Non-weekly periods and other weekly types skip both.
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6" Then
                        p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 20 VACACIONES PROPORCION NOMINA SEMANAL

                        p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End If

                    ' p_20_VACACIONES_ runs for every period in mode A, whatever the category, and
                    ' always after the weekly type-6 block.
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 20 VACACIONES
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) '** 21 PRIMA VACACIONAL
                    p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '**21A P. VAC. EJERCICIO ANTERIOR

                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '22. PREMIO POR PRODUCTIVIDAD

                    p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '23 GRATIFICACION 10 DE MAYO

                    p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '24 DESCUENTO POR PAGO EN EXCESO

                    p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  '** 25 INCENTIVO 

                    p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 27 AYUDA RENTA
                    p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 27D AYUDA_TRANSPORTE
                    p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 27E UTILES_ESCOLARES

                    p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** AYUDA DEFUNCION

                    p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 29 BONO
                    p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 29 OTRAS PERCEPCIONES
                    p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '31A. GRATIFICACION ESPECIAL

                    p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 32B GRATIFICACION POR RETIRO

                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 40.PREMIO PUNTUALIDAD
                    p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 40B.PREMIO PUNTUALIDAD A
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 41.PREMIO ASISTENCIA
                    p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 41A.PREMIO ASISTENCIA A
                    p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 41C.PREMIO ASISTENCIA CC
                    p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 41d.PREMIO PRODUCTIVIDAD
                    '** 41E.PRODUCTIVIDAD VENTAS
                    p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 45.VALES DESPENSA
                    p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 46.SUBSIDIO POR INCAPACIDAD


                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 50 AJUSTE SUELDOS NETOS
                    p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' fnAplicaPercepciones runs after all the individual p_ routines and before
                    ' the first totals pass, so anything it touches is included in PERC.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")


                    ' This is the first totals pass. PERC, then EXEN, then PGR1 are computed here
                    ' because the deduction guard below reads PERC and the tax routines come after
                    ' it.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** SUMA TODAS LAS PERCEPCIONES
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** CALCULA CONCEPTOS EXENTOS
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** CALCULA PERCEPCIONES GRAVADAS

                    ' d_53_VALES_DESPENSA_ sits outside the guard that follows, so it runs even
                    ' when the worker has no earnings or days. d_53D_VALES_DESPENSA_ runs only
                    ' inside the guard.
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 53 VALES DESPENSA


                    ' All deductions and taxes are skipped unless earnings are nonzero and at
                    ' least one of the four day counters is nonzero. With Or and And, all five
                    ' entries are read every time. Example: PERC 1500 with DNOM, DVIG and DPEND 0
                    ' but DVAC 7 enters the block. PERC 0 with DNOM 7 does not.
                    If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVIG").Total <> 0 Or mCONCEPTOS("DPEND").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then
                        ' fnAplicaSaldoSyDeducciones is the first call inside the guard and the
                        ' only one that receives True, so it runs before any tax routine.
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        'Obtener el ISPT
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            '** 51 PARA FIO REFERENTE EN ESTE CASO A SUBSIDIO EMPLEO
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                ' Select Case has no Case Else. An ISPTProyectaPeriodo outside 1
                                ' to 3 computes no ISPT when Tabla_Ispt is "99". Any other
                                ' Tabla_Ispt value always uses d_51_ISPT_SegunTabla, whatever
                                ' ISPTProyectaPeriodo holds.
                                Case 1
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                            End Select

                        Else
                            '** 51 PARA CALCULARLO SEGUN LA TABLA 
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        End If

                        ' Once the base ISPT routine has been chosen, every routine from here to
                        ' the end of the guard runs unconditionally, each receiving the concept
                        ' collection as left by the previous one.
                        d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The IMSS routines come after all the d_51 tax routines in this block.
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N") '** 52 IMSS

                        d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 52A IMSS CESANTIA VEJEZ


                        d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 52D DEVOLUCION IMSS


                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 53A CUOTA SIND EXTRAORD
                        d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 53B CUOTA SINDICAL DEFUNCION
                        d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 53c SEGURO DEFUNCION
                        d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 53D VALES DESPENSA


                        ' d_54_FONDO_AHORRO_ is one of the few deductions given both mSALDOS and
                        ' mANUALES.
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES) '** 54 FONDO AHORRO
                        d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '**54d ANTICIPO FONDO AHORRO
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 55 PENSION ALIMENTICIA


                        ' The INFONAVIT chain runs in order: credit, then reimbursement, then the
                        ' complement.
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 56 CREDITO INFONAVIT
                        d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 56B REEMBOLSO INFONAVIT
                        d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) '** 58 CUOTA SINDICAL
                        d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) '** 58A SEGURO VIDA CROC
                        d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) '** 58B  DESCUENTOS SINDICAL


                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 59 COMEDOR EMPLEADOS

                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 60A SEGURO DE VIDA
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 61 ANTICIPO SUELDO


                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 65 OTRAS DEDUCCIONES
                        d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) '** 65A
                        d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 65B ANTICIPO_CAJA_CHICA
                        d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) '** 66 SEGURO VIVIENDA
                        d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 67 HABITACION
                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '**68 RESPONSABILIDADES
                        d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '**68A DESCUENTO DENTISTA
                        d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 69 DESCUENTO EN TIENDA
                        d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 70 SEGURO AUTOMOVIL
                        d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 72 FUNCIONARIOS Y EMPLEADOS

                        d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '**73 REPOSICION DE EQUIPO
                        d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 74 UNIFORMES
                        d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 75 DESCUENTO EN COMEDOR
                        d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 77 CUOTA SINDICAL MUSICOS
                        d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 78 PAGO_ESTACIONAMIENTO
                        d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 78A PAGO DE BOLETOS DE AVION
                        d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 79 AGUINALDO PARA EL SINDICATO
                        d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 80 AYUDA PRO FAMILIAR
                        d_81_MULTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 81 MULTA SINDICAL
                        d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 82 GASTOS MEDICOS MENORES
                        d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 83 GASTOS MEDICOS MAYORES
                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** 87 FONDO FIJO

                        d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If



                    ' The provision routines are inside mode A but outside the deduction guard.
                    ' They run even when PERC is zero or all day counters are zero.
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** PROVISION IMSS
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** PROVISION INFONAVIT

                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** PROVISION AGUINALDO
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** PROVISION VACACIONES

                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** PROVISION SAR


                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** PROVISION PRIMA VACACIONES

                    c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_DOS_POR_CIENTO_SN_ is the last routine of mode A, so in payroll it runs
                    ' before the final totals. In the aguinaldo path it runs after them.
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'FIN DE LA FASE DE ANALISIS DE PERCEPCIONES Y DEDUCCIONES

                End If

                ' This is reached only when the mode's first character is "C". This chain computes
                ' no day-based earnings, IMSS or other deductions, only the Honorarios routine and
                ' the three d_51 routines after it.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then


                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '** 01A HONORARIOS

                    d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                End If
                ' This is the second totals pass and runs for every calculated worker whatever the
                ' mode letter, so PERC is recomputed after everything either phase added. In
                ' payroll, c_DEDU_DEDUCCIONES_ is called only here.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** SUMA TODAS lAS PERCEPCIONES
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '** SUMA TODAS LAS DEDUCCIONES


                ' This final step runs after both totals. The aguinaldo path calls
                ' c_CHEQ_NOMINA_ELECTRONICA_ instead of this variant.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else

                ' This is the only routine called for workers whose CalcularNomina is False.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception

            ' The exception is not rethrown, so the caller gets a normal return and cannot tell a
            ' failed worker from a finished one. MessageBox.Show is modal and blocks this thread
            ' until the user closes it.
            MessageBox.Show("CLS_CRYSTAL_SELMERO.ProcesarCalculo : " & ex.Message)

        End Try


    End Sub

    ''' <summary>
    ''' This uses the same parameter set and the same CalcularNomina gate as the payroll method, but
    ''' none of the payroll's mode letter, Tabla_Ispt or deduction-guard checks. The tax choice
    ''' depends only on concept "30".
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try

            If mTRABAJADOR.CalcularNomina = True Then

                ' The day count comes before p_30_AGUINALDO_, and the p_890Z adjustment runs after
                ' the bonus but before the totals, so the totals include it.
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' This first totals pass, PERC then EXEN then PGR1, runs before the tax decision
                ' below.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Concept "30"'s Reglamento selects the tax method. With 80, the same three-way
                ' ISPTProyectaPeriodo choice as payroll is used, again without Case Else. With 86,
                ' d_51x_REGLAMENTO_86_ runs. Any other value runs no tax routine. Example:
                ' Reglamento 86 skips the Select entirely.
                If mCONCEPTOS.Item("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                    End Select

                ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then

                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only alimony, d_63_PRES_CAJA_AHORRO_ and d_90_DESC_ANTICIPO_NOMINA_ are taken
                ' from a bonus payment, and none of the payroll's other deductions.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' d_590Z_AJUSTE_ runs after every deduction and before the second totals pass,
                ' matching the placement of p_890Z on the earnings side.
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' This second totals pass picks up the tax, deductions and adjustment, and the
                ' CHEQ step that follows reads the final result.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Here c_DOS_POR_CIENTO_SN_ runs after the final totals and CHEQ step, whereas in
                ' payroll it runs before them.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else

                ' Workers not flagged for calculation get only this routine, as in payroll.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End If

        Catch ex As Exception
            ' As in payroll, the failure is shown and swallowed. Routines after the failing one
            ' are skipped, and mCONCEPTOS keeps its partial values.
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)

        End Try

    End Sub


End Class
