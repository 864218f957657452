' Calculates one worker's payroll for one period by running a long, fixed sequence of concept
' routines of this partial class. Each routine is handed the same worker, period and concept
' collection, and the balances, overtime and annual collections go to the routines that take them.
' Two entry points implement I_FORMULARIO: the regular payroll run and the year-end bonus run. The
' regular run counts days first, then perceptions, then the exempt and taxable split, then tax and
' deductions, then provisions, and finally the perception and deduction totals and the net amount.
' Which branches run depends on the worker's CalcularNomina flag, on gPARAMS02 settings, and on
' the period's category and payroll type, and any exception ends that worker's calculation with
' only a message box.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO


    ''' <summary>
    ''' Entry point for the regular payroll run of a single worker. The outcome is read back from
    ''' the concept collection, because the method returns nothing. The Catch below keeps any
    ''' exception from reaching the caller, so the call alone does not tell the caller whether the
    ''' calculation finished.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' One Try wraps the whole sequence. If any routine throws, every routine after it is
        ' skipped for this worker, so the concept collection can be left partly computed and the
        ' totals and net amount are not recalculated.
        Try
            ' Workers with CalcularNomina false skip every routine in the With block and get only
            ' the single call in the Else branch.
            If mTRABAJADOR.CalcularNomina Then

                With Me
                    ' The day-count routines run before any perception routine, and they run in
                    ' this fixed order for every mode, including fee-only mode. Every later
                    ' routine receives the same mCONCEPTOS argument, so the order of calls is the
                    ' order in which work is done on the collection, and moving a routine across
                    ' this block changes what is already there when it runs.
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
                    ' DVIG and DNOM come after all the absence, leave, rest and vacation day
                    ' counts. The guard in front of the tax and deduction steps later tests the
                    ' DNOM and DVAC totals.
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' VB's And does not short-circuit, so TipoNomina.ToString is evaluated even
                    ' when the category is not weekly. Only weekly periods whose trimmed payroll
                    ' type is not "6" get the seventh-day count. For example, a "SEMANAL " period
                    ' of type 1 runs it, while a weekly period of type 6 skips it and instead
                    ' enters the branch further down that tests for type "6".
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                        .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If


                    ' Only the first character of Modo_Operacion is checked: "A" runs the full
                    ' salaried sequence below and "C" runs the fee-only block further down. A
                    ' single character cannot be both, so at most one block runs. Any other first
                    ' character skips both and leaves only the day counts, the final totals and
                    ' the net step.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                        '01 Sueldos Y Salarios 
                        .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' Both fee routines run in mode A right after the salary routine, and
                        ' p_01A_Honorarios is also the first call of the mode C block.
                        .p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' This is the same test as the one in front of the seventh-day count, so
                        ' the seventh-day day count and its pay concept are produced together or
                        ' not at all.
                        If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                            '02 SEPTIMO DIA
                            .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        End If


                        '02A FALTA INJUSTIFICADA
                        .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '02B INCAPACIDAD ENFER GENER y ACCI TRABA 
                        .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '02C 'INCAPACIDAD POR MATERNIDAD
                        .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '02D 'INCAPACIDAD POR RIESGO DE TRABAJO
                        .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '02E 'PERMISO CON GOCE PERSONAL SOLID SACUDIMIENTO
                        .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '02F 'PERMISO SIN SUELDO
                        .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '02G 'Retardos
                        .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '02H 'Suspendido por el IMSS
                        .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '02I 'permiso con sueldo 
                        .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        '02P 'PERMISO POR PATERNIDAD
                        .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '03 COMISIONES 
                        .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '04 Cuartos Extras
                        .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '05 DIAS PENDIENTES 
                        .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '06 Rembolso de Infonavit (PL)
                        .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '07 COMPENSACION RETARDOS  
                        .p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '08 COMPENSACION AUSENTISMOS 
                        .p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '10 HORAS EXTRAS 
                        .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                        '10A HORAS EXTRAS DOBLES
                        .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '10C HORAS EXTRAS FIJAS 
                        .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                        '12 COMPENSACION SALARIO 
                        .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '13 COMPENSACION EJECUTIVA 
                        .p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '13A COMPENSACION EJECUTIVA Extra
                        .p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '14 COMPENSACION RENTA 
                        .p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '15 TURNOS DOBLES
                        .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '16 DEVOLUCION DE FONACOT
                        .p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '16A COMPENSACION GRATIFICACION 
                        .p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '16B COMPENSACION TEMPORAL
                        .p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '17B FESTIVO SINDICAL 
                        .p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '18 DESCANSO TRABAJADO
                        .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '19 PRIMA DOMINICAL
                        .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        ' This is the exact complement, on payroll type, of the seventh-day test.
                        ' Weekly periods of type "6" get proportional vacation and the bonus
                        ' inside the regular run instead of the seventh-day pair. Non-weekly
                        ' periods run neither these two routines nor the seventh-day pair.
                        If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6" Then
                            '20-A VACACIONES PROPORCION 
                            .p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '30-A AGUINALDO 
                            .p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End If

                        '20 VACACIONES
                        .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '21 PRIMA VACACIONAL 
                        .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        '21A PRIMA VACACIONAL PX EJER ANT
                        .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '22 PREMIOxPRODUCTIVIDAD
                        .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '23 GRATIFICACION POR 10-MAYO
                        .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '24 DESCUENTO PAGO EN EXCESO 
                        .p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '25 INCENTIVO
                        .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '27 AYUDA RENTA
                        .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '27B AYUDA GASAOLINA
                        .p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '27D AYUDA TRANSPORTE
                        .p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '27E UTILES ESCOLARES
                        .p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '28 AYUDA DEFUNCION
                        .p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '29 BONO
                        .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '29B BONO PRODUCTIVIDAD
                        .p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '29 OTRAS PERCEPCIONES
                        .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '31A GRATIFICACION ESPECIAL
                        .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '32B GRATIFICACION POR RETIRO 
                        .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '40 PREMIO PUNTUALIDAD 
                        .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '40B PREMIO PUNTUALIDAD A LOS QUE GANARON EXCATV 
                        .p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '41 PREMIO Asistencia 
                        .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '41A PREDMIO A LOS QUE GANARON AUCS
                        .p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '41B Premio Asistencia Perfecta 
                        .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '41C Premio Asistencia Ceros Centros 
                        .p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '41D premio de productividad
                        .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '41E PRODUCTIVIDAD VENTAS
                        .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '42 FONDO AHORRO 
                        .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        '43 VALES GASOLINA 
                        .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '45 VALES DE DESPENSA 
                        .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '45A Complemento de Vales 
                        .p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '46 SUBSIDIO POR INCAPACIDAD 
                        .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '49 3% de Previsión 
                        .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '50 AJUSTE A SUELDOS NETO
                        .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '56B Rembolso de Infonavit 
                        .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                        ' This call sits after every individual perception routine, including the
                        ' savings fund, which received the same "N" flag, and before the exempt
                        ' and taxable calculations.
                        fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")


                        'Calcula exentos 
                        .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The perception total is computed just before this call, and the exempt,
                        ' deductible and taxable-perception routines follow in this order. The
                        ' PERC total tested by the deduction guard below comes from that earlier
                        ' c_PERC call, not from the final one near the end.
                        .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' PGR1 runs last of the split routines, after both exempt calculations
                        ' have been made.
                        .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        '53 VALES DESPENSA 
                        .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' And and Or do not short-circuit, so all three lookups are evaluated. Tax
                        ' and deductions run only when the perception total is nonzero and at
                        ' least one of the payroll-day or vacation-day totals is nonzero. For
                        ' example, PERC 1500 with DNOM 0 and DVAC 7 enters, while PERC 0 with DNOM
                        ' 7 does not. When this block is skipped, the provisions after End If
                        ' still run.
                        If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then 'Si no hay percepciones y esta de vacaciones no se le calcula la I.S.P.T. 


                            ' si hay percepciones y dias de nomina
                            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                            'Calcula el Ispt
                            If mPERIODO.Tabla_Ispt.Trim = "99" Then
                                ' There is no Case Else, so a setting other than 1, 2 or 3 runs no
                                ' tax routine at all, while the ISR adjustment, subsidy and
                                ' deduction routines below still run.
                                Select Case gPARAMS02.ISPTProyectaPeriodo
                                    Case 1 '"NORMAL":
                                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 2 '"PROYECTA":
                                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 3 '"PLAN MENSUAL":
                                        .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                End Select
                            Else
                                .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            End If



                            '51B 'ISR Rembolso por Mención de Incapacidad Mayor a 3 días (E.G.) (ARTICULO 148 RLISR)
                            .d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            '51C 'ISR NOMINA INDEMNIZACION 
                            .d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            '51D 'Ajuste anual I.S.P.T.
                            .d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            '51e 'Ajuste Mes Anterior del Subsidio al Empleo
                            .d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            ' Every ISR and subsidy adjustment routine runs here, after the main
                            ' tax step and before the IMSS deduction and the other discounts that
                            ' follow.
                            .d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            '51x Regla Miscelánea 86 
                            .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                            '51C  'Ajuste de Crédito al Salario 
                            .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                            '51D  'Ajuste de I.S.P.T anual 
                            .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            '51E  'Complemento Subsidio al Empleo
                            .d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                            '52 DEDUCCION IMSS 
                            .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                            '52A IMSS  CESANTIA E VEJEZ 
                            .d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            '52D DEVOLUCION IMSS
                            .d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            '53A CUOTA SINDICAL 
                            .d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            '53B 'DESC CUOTA SIND DE DEFUNCION
                            .d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '53C CUOTA SEGURO DEFUNCION 
                            .d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '53D VALES DESPENSA 
                            .d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '54 FONDO AHORRO 
                            .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                            '54D ANTICIPO 
                            .d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            '55PENSION ALIMENTICIA 
                            .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            '56 DESCUENTOS POR INFONAVIT 
                            .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            'nueva REEMBOSLO INFONAVIT
                            .d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            ' The Infonavit credit, reimbursement and complement routines run back
                            ' to back in this order, after the savings fund and alimony
                            ' deductions.
                            .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            '58 CUOTA SINDICAL 
                            .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            '58A SEGURO DE VIDA CROC
                            .d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            '58B OTROS  RELACIONADOS CON EL SINDICAL 
                            .d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            '59 COMEDOR DE EMPLEADO 
                            .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '60A SEGURO DE VIDA 
                            .d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '61 ANTICIPO SUELDO 
                            .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '65 OTRAS DEDUCCIONES
                            .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '65A GASTOS FUNERALES 
                            .d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                            '65B ANTICIPO CAJA CHICA 
                            .d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '65C DESCUENTO LLAMADAS TELEFONICAS 
                            .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '65F
                            .d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '66 SEGURO DE VIVIENDA
                            .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


                            '67 HABITACION OCACIONADO POR FALTAS 
                            .d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '68 RESPONSABILIDADES 
                            .d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '68A Descuento Dentista 
                            .d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '69 Descuento Tienda 
                            .d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '70 SEGURO DE AUTOMOVIL
                            .d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '71D DESCUENTO POR COMPRAR CALZADO 
                            .d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '72 FUNCIONARIOS Y EMPLEADOS
                            .d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '73 CUOTA DE REPOSICION DE EQUIPO 
                            .d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '74 UNIFORMES 
                            .d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '75 DESCUENTOS X COMEDOR 
                            .d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            .d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '78 ESTACIONAMIENTO 
                            .d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '78A PAGO BOLETOS DE AVION 
                            .d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '79 AGUINALDO SINDICATO 
                            .d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '80 AYUDA A PROGENITORES (PADRE O MADRE) O HERMANOS
                            .d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '81 MULTA SINDICAL 
                            .d_81_MULTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '82 GASTOS MEDICOS MENORES 
                            .d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '83 GASTOS MEDICOS MAYORES 
                            .d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '84 DUPLICADO GAFETE 
                            .d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '84A Lite Support 
                            .d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '84A LITE SUPPORT 
                            .d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            '85
                            .d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '86
                            .d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '87
                            .d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '90 DESCUENTOS POR ANTICIPOS DE NOMINA
                            .d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            ' 91 DESCUENTOS POR ANTICIPOS DE NOMINA
                            .d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        End If
                        ' The provisions sit outside the deduction guard but inside mode A.
                        ' Barring an exception, every mode-A worker with CalcularNomina true gets
                        ' them, even when no tax or deductions were calculated.
                        .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'PROVISION PRIMA VACACIONAL 
                        .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The sports step and the optional 2% step run after all provisions and
                        ' ahead of the final totals below.
                        .c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'OPCIONAL Descuento del 2% sobre nomina 
                        .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    ' In mode C the day counts above still run, but no salary, exemption,
                    ' provision or payroll-deduction routine does. Only the fee perception and its
                    ' VAT and ISR routines run, followed by the final totals.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then

                        .p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '51J  'IVA Causado Honorarios (PL)
                        .d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '51F  'IVA RETENIDO 
                        .d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '51G  'ISR HONORARIOS (PL)
                        .d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    ' These final totals run in every mode, including when neither mode block
                    ' matched. They come after every other routine, and in mode A this is the
                    ' second c_PERC call, after the one before the exemption routines.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The net step runs last, after both totals. This run uses
                    ' c_CHEQ_NOMINA_ELECTRONICA2_, while the bonus run uses
                    ' c_CHEQ_NOMINA_ELECTRONICA_.
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End With
            Else
                ' This is the path for workers excluded from calculation. No totals or net routine
                ' is called on it, so the collection is left as this single routine makes it.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The exception is reported and swallowed. The message carries only a fixed label and
            ' the exception text, and execution returns to the caller once the modal box is
            ' closed.
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for the year-end bonus run. It uses the same worker check and the same
    ''' report-and-swallow error handling as the regular run, but a much shorter sequence built
    ''' around concept "30".
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            ' This is the same exclusion as in the regular run. Workers with CalcularNomina false
            ' get only the call in the Else branch.
            If mTRABAJADOR.CalcularNomina Then
                '-------------------------------------
                With Me

                    ' The bonus concept is calculated first, so the perception total and the
                    ' exempt and taxable split that follow already include it.
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


                    '------ PERCECPCIONES------
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '------ DEDUCCIONES -----------
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Unlike the regular run, there are no day counts and no guard on perceptions
                    ' or days. The split routines always run for calculated workers.
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Once the taxable part is known, the tax method is chosen by concept "30"'s
                    ' Reglamento. A value of 80 reuses the ISPTProyectaPeriodo selection without
                    ' the table-code "99" test, 86 uses the rule 86 routine, and any other value
                    ' runs no tax routine here.
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '---PROCESO DE CALCULO DE INDEMNIZACIONES------
                    '-------------------------------------------------------------
                    'Art 142 LISR 
                    If mCONCEPTOS("30").Reglamento = 80 Then
                        ' There is no Case Else here either, so with Reglamento 80 and a setting
                        ' other than 1, 2 or 3, no tax routine runs.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 '"NORMAL":
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 '"PROYECTA":
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 '"PLAN MENSUAL":
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                        'Regla Miscelanea 86
                    ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                        ' This path is reached only when Reglamento is 86, and the
                        ' ISPTProyectaPeriodo setting plays no part on it.
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If


                    ' The annual adjustment runs for every calculated worker, whichever tax branch
                    ' ran, or if none did.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' d_63_PRES_CAJA_AHORRO_ is called only in this run; the regular sequence
                    ' never calls it.
                    .d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '90 DESCUENTOS POR ANTICIPOS DE NOMINA
                    .d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '----------PERCEPCIONES---------
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '----------------DEDUCCIONES----------
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' After the totals, the net is computed with c_CHEQ_NOMINA_ELECTRONICA_. The
                    ' 2% step then follows the totals and net, which is the reverse of the regular
                    ' run, where it comes before them.
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'OPCIONAL Descuento del 2% sobre nomina 
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The same report-and-continue handling as in the regular run applies here. The
            ' worker's collection is left as far as the sequence got before the failing routine.
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

End Class
