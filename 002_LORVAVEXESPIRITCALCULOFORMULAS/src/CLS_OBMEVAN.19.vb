' Runs the regular payroll and the year-end bonus calculation for one worker by calling a fixed
' sequence of concept routines in order against one shared concept collection.
' ProcesarCalculoNomina fills the day-count concepts first. In operating mode "A" it then runs
' perceptions, a deduction block guarded by the PERC total, provisions and fnAplicaConceptos, and
' in every mode it ends with the PERC, DEDU and CHEQ totals. ProcesarCalculoAguinaldo runs a
' shorter chain whose tax step is chosen by the Reglamento of concept "30". Both read the global
' gPARAMS02, and both make only the c_NO_CALCULADO_INCAPACITADO call when CalcularNomina is False.
Imports NRO = LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.CMG.N5.Cls.CATALOGOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.LOGIC

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO
#Region "Emp"

    ''' <summary>
    ''' Entry point for a regular payroll run, called through the NRO.I_FORMULARIO interface. The
    ''' Sub returns nothing; its result is whatever the called routines leave in mCONCEPTOS. Order
    ''' matters: day counts come first, then general concepts, perceptions, the gross totals,
    ''' deductions, provisions and the final totals. A routine that reads another concept from the
    ''' shared collection therefore finds it already computed for this period. mSALDOS, mHORAsEXTRAS
    ''' and mANUALES are only forwarded to the routines that take them.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                     Implements NRO.I_FORMULARIO.ProcesarCalculoNomina
        ' Every step shares the single Catch below, so an exception stops this worker's
        ' calculation at the failing call and every later call in the sequence is skipped.
        Try
            ' When CalcularNomina is False, the only call made is c_NO_CALCULADO_INCAPACITADO;
            ' none of the day counts, perceptions, deductions or totals below run for this worker.
            If mTRABAJADOR.CalcularNomina Then
                ''Calculo de Incidencias
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)               ''DIASF : Dias Falta Injustificado
                ' The day-count calls, from DIASF above through DNOM below, all run before any
                ' perception call, each with the same worker, period and concept collection. New
                ' day-count routines belong in this block so that the perceptions further down see
                ' them.
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)                ''DPXP : Dias permiso por paternidad
                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)                  ''DINCAP : Dias de Incapacidad Empleados por Enf gral
                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)           ''DIASM : Dias de Incapacidad Maternidad
                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   ''DIAST : Dias de incapacidad por riegos de trabajo
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)                ''DIASO : Dias de Permiso Solidario
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)                ''DIASP : Dias de Permiso Sin Sueldo
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)                         ''DIASR : Dias de Retardo
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      ''DIASS : Dias Suspendido
                c_DMAT_DiasMatrimonio(mTRABAJADOR, mPERIODO, mCONCEPTOS)                       ''DMAT : Dias de Matrimonio
                c_DDEF_DiasDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS)                        ''DDEF : Dias por Defunción
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)                    ''DAUS : Dias por Ausentismos
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)                ''DIASC : Dias de Permiso Con Sueldo
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      ''DDESC : Dias de Descanso
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)              ''DIASX : Dias de descanso en vacaciones
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)                     ''DVAC : Dias de vacaciones
                c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)                  ''DVAA: Dias de vacaciones Anticipadas
                ' DVIG and DNOM run after every absence, leave and vacation day count above, so
                ' any of those counts they read are already this period's values.
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)                       ''DVIG : Dias efectivamente trabajados
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)                         ''DNOM : Dias de nomina
                ''Calculo de Conceptos Generales
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    ''Conceptos Generales Semanales
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This call and SEPD above run only when the period category trims to exactly
                    ' "SEMANAL". The comparison is case-sensitive: "SEMANAL  " matches but
                    ' "Semanal" does not. A Nothing category makes Trim throw into the Catch.
                    c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ''Fin de Conceptos Generales Semanales
                c_SOBRESUELDO(mTRABAJADOR, mCONCEPTOS)
                ''Inicio de Percepciones
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then                    ''Modo de Operación Imagen
                    ' All perceptions, deductions and provisions sit inside the test above on the
                    ' first character of gPARAMS02.Modo_Operacion. A mode such as "A1" enters this
                    ' branch. A mode such as "B1" skips straight to the closing PERC, DEDU and
                    ' CHEQ calls, so no perception or deduction routine in this file runs for that
                    ' worker before those totals.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' p_02_SeptimoDia repeats the weekly test used for SEPD, so a non-weekly
                    ' period gets neither the septimo-day count nor this perception.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If
                    ' Each absence and leave perception from 02A to 02T is called after
                    ' p_01_Sueldo and after all day counts, whether or not the worker had that
                    ' incidence; any zero-day case is left to the routine itself.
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
                    p_02Q_PermisoMatrimonio(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02S_PermisoDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02T_Permiso_Por_Horas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_06A_BonoAuxiliar(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' p_10_HORAS_EXTRAS_ receives only the worker, period, concepts and overtime
                    ' collection, while the 10A, 10B and 11B routines after it get the full
                    ' argument set.
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_10B_HorasDobles_SemanaAnterior(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_11B_HorasTriples_SemanaAnterior(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' From here most routines take only the worker, period and concepts; only
                    ' those passed mANUALES, mSALDOS or mHORAsEXTRAS can use those collections.
                    p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_17_FESTIVOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_18A_DESCANSOTRABAJADOANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_20F_VACACIONES_ANTICIPADAS(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        ' The vacation septimo-day perception has the same weekly gate. It runs
                        ' after p_20_VACACIONES_ and p_20F_VACACIONES_ANTICIPADAS, so both
                        ' vacation perceptions are already in the collection when it executes.
                        p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_28A_PREMIO_MENSUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' p_29_OTRAS_PERCEPCIONES_ runs after p_29_BONO_ and p_29B_BONO_PRODUCTIVIDAD_
                    ' even though it shares the 29 prefix; the call order here, not the numeric
                    ' code, decides the sequence.
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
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
                    ' "N" is passed here, as in p_01_Sueldo, fnAplicaPercepciones,
                    ' fnAplicaSaldoSyDeducciones and fnAplicaConceptos; ProcesarCalculoAguinaldo
                    ' makes none of these calls.
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' fnAplicaPercepciones runs after every named perception routine and before
                    ' c_PERC_PERCEPCIONES_, so whatever it writes to mCONCEPTOS is in the
                    ' collection before the first PERC total is computed.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    ' This is the first of two PERC computations in this branch; EXEN and PGR1
                    ' follow it. The PERC check below reads the total as it stands after these
                    ' calls, and PERC is computed again near the end, after deductions and
                    ' provisions.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' d_53_VALES_DESPENSA_ sits outside the PERC guard below, so it runs even for
                    ' a worker whose perceptions total zero, unlike d_53D_VALES_DESPENSA_ inside
                    ' the guard.
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Deductions run only when the PERC total is strictly positive. A total of 0
                    ' or below skips every deduction and tax routine, but the provisions after
                    ' this block still run.
                    If mCONCEPTOS("PERC").Total > 0 Then
                        ''Inicio de Deducciones
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        ' A tax table of "99" selects one of three routines by
                        ' gPARAMS02.ISPTProyectaPeriodo; the value is trimmed, so " 99" also
                        ' matches. Any other table uses d_51_ISPT_SegunTabla instead.
                        ' fnAplicaSaldoSyDeducciones has already run, with True and "N", before
                        ' either path.
                        If mPERIODO.Tabla_Ispt.Trim() = "99" Then             ''Calculo de ISPT Global
                            ' There is no Case Else. An ISPTProyectaPeriodo of 0 or 4 matches no
                            ' case, so no main ISPT routine runs for a table-"99" worker, while
                            ' the adjustment routines below still run.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)            ''Original
                                Case 2
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                    ''Con Proyeccion de Semanas Pagables, Modo Acumula Mensual
                                Case 3
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")        ''Con Proyeccion de Semanas Pagables y subsidio al Empleo Mensual
                            End Select
                        Else
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)           ''Calculo de ISPT segun Tabla del Trabajador
                        End If

                        ' These ISR adjustment, subsidy and credit routines run for every worker
                        ' that reaches the deduction block, whichever ISPT path was taken above.
                        ' They come after the main ISPT call, so any of them that reads its
                        ' concept sees this period's result.
                        d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' d_51x_REGLAMENTO_86_ is unconditional here, whereas
                        ' ProcesarCalculoAguinaldo calls it only when concept "30" has Reglamento
                        ' 86.
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The IMSS routines run after the whole ISR group; d_52D_DEVOLUCION_IMSS_
                        ' comes after both IMSS deductions.
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                  ''CUSI : Cuota Sindical
                        d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                              ''CSDE : Cuota Sindical por defunsion
                        d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                      ''SDEF : Seguro por defunsion

                        d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)                                 ''CFOA : Cuota Fondo de Ahorro.
                        d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                         ''ANFO : Anticipo de Fondo de Ahorro

                        ' From here on the deductions run strictly in the listed order, after all
                        ' tax and IMSS routines.
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_68A_PrestamoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' d_90 and d_91 close the deduction block; d_90_DESC_ANTICIPO_NOMINA_ is
                        ' the only one of the two that ProcesarCalculoAguinaldo also calls.
                        d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ''Fin de Conceptos
                    ''Inicio de Provisiones
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                              ''PIMSP : Provision IMSS Patronal
                    ' PIMSP and the provisions that follow sit outside the PERC guard but inside
                    ' the mode "A" branch, so they run for a worker with zero perceptions yet
                    ' never in any other mode.
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                         ''PINFP : Provision Infonavit Patronal
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          ''AGUI : Provision Aguinaldo
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                         ''PVAC : Provision de Vacaciones
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                 ''SAR : Provision SAR
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  ''PROPV : Provision Prima Vacacional
                    c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Here c_DOS_POR_CIENTO_SN_ runs before fnAplicaConceptos and before the final
                    ' totals; in ProcesarCalculoAguinaldo it runs last, after CHEQ.
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ''Fin de Provisiones
                    fnAplicaConceptos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                End If
                ''Calculo de Conceptos Restantes
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                     ''PERC : Percepciones
                ' PERC is recomputed above, after every branch, and DEDU and CHEQ follow it. These
                ' three run for every worker whose CalcularNomina is True, in any operating mode.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                      ''DEDU : Deducciones
                ' The regular run uses c_CHEQ_NOMINA_ELECTRONICA2_, while ProcesarCalculoAguinaldo
                ' uses c_CHEQ_NOMINA_ELECTRONICA_.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                               ''CHEQ : Cheque de Nomina
            Else
                ' This is the only call made for a worker flagged not to be calculated; the mode,
                ' category and tax settings are never read on this path.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The exception is shown in a modal dialog and not rethrown, so the caller sees a
            ' normal return with mCONCEPTOS holding whatever the calls before the failure wrote.
            MessageBox.Show("CLS_OBMEVAN.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub
#End Region
#Region "Aguinaldo"
    ''' <summary>
    ''' Year-end bonus run, also called through I_FORMULARIO with the same arguments as the regular
    ''' run. It computes the bonus days and concept 30, totals gross pay, applies tax according to
    ''' the Reglamento of concept 30, then makes a short list of deductions and the final totals.
    ''' Unlike the regular run, it has no operating-mode test, no weekly branch and no PERC guard
    ''' before deductions, and it never reads the period's Tabla_Ispt.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                        Implements NRO.I_FORMULARIO.ProcesarCalculoAguinaldo

        Try
            ' This is the same gate as the regular run: a False CalcularNomina leads only to
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then
                ' DAGU is computed before p_30_AGUINALDO_, so the bonus perception runs with this
                ' period's day count already in mCONCEPTOS; p_890Z_AJUSTE_ follows the bonus and
                ' comes before the first PERC total.
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                       ''DAGU : Dias de Aguinaldo.
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                                                    ''30 Percepcion Natural : AGUI - Aguinaldo
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ''< ----------------------------------------------------------------------------------------------------------------->
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                         ''PERC : Total de Percepciones.
                ' EXEN and PGR1 follow the first PERC, as in the regular run, and all three come
                ' before the tax choice below.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''< ----------------------------------------------------------------------------------------------------------------->
                If mCONCEPTOS("30").Reglamento = 80 Then                                                                        ''30 Percepcion Gravada : AGUI - Aguinaldo Gravado
                    ' Reglamento 80 uses the same three-way choice on
                    ' gPARAMS02.ISPTProyectaPeriodo as the regular run, again with no Case Else
                    ' but without the table-"99" test. Example: with ISPTProyectaPeriodo 2 this
                    ' calls d_51_ISPT_Proyecta; with 5 it calls nothing.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                           ''Original
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                   ''Con Proyeccion de Semanas Pagables, Modo Acumula Mensual
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")        ''Con Proyeccion de Semanas Pagables y subsidio al Empleo Mensual
                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    ' Reglamento 86 calls only d_51x_REGLAMENTO_86_. Any other Reglamento value,
                    ' such as 0, reaches neither branch, so no ISR routine runs for the bonus.
                    ' mCONCEPTOS("30") is looked up once for each test.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ''ISPT de CONCEPTOS SIN AJUSTE
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' These deductions run after tax whichever branch was taken, and d_590Z_AJUSTE_ is
                ' the last of them, just before the final totals.
                d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ''< ----------------------------------------------------------------------------------------------------------------->
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                         ''PERC : Total de Percepciones.
                ' PERC is recomputed after the adjustments, then DEDU and CHEQ, in the same order
                ' as the close of the regular run.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                          ''DEDU : Total de Deducciones.
                ' c_DOS_POR_CIENTO_SN_ runs after CHEQ here, the reverse of its position in the
                ' regular run.
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ''< ----------------------------------------------------------------------------------------------------------------->
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' As in the regular run, a worker not marked for calculation gets only this call.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' This is the same handling as the regular run: a dialog with the method name and
            ' message, no rethrow, and no later step in the sequence runs.
            MessageBox.Show("CLS_OBMEVAN.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
