' Runs the per-worker payroll calculation for one period through two entry points of I_FORMULARIO.
' Each is a fixed sequence of calls to routines of the partial class CLS_CALDENOR2, and every
' routine receives the same worker, period and concept collection. The regular payroll first runs
' the day-count routines. Then the first character of gPARAMS02.Modo_Operacion picks either the
' full chain of percepciones, tax, deductions and provisions ("A") or a tax-only recalculation
' ("C"), and the totals are recomputed at the end. The aguinaldo path runs a shorter chain and
' picks its tax routine from the Reglamento of concept "30". In every path, exentos and gravada
' run before the ISPT routine and the totals routines run last, so moving a call can change what
' later steps read.
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS
Imports LORVAVEX.ESPIRIT.CALCULO.ISPT
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_CALDENOR2 : Implements I_FORMULARIO

    ''' <summary>
    ''' Results build up in mCONCEPTOS, which every step receives; mSALDOS, mHORAsEXTRAS and
    ''' mANUALES go only to the steps that take them. Order matters because later steps read totals
    ''' that earlier steps leave in the collection. For example, the deduction guard reads PERC,
    ''' DNOM, DVIG, DPEND and DVAC.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        ' One Try covers the whole sequence. An exception in any step skips every later step for
        ' this worker, including the closing totals, and does not propagate to the caller.
        Try

            ' When CalcularNomina is false, none of the day, percepcion, tax or total routines
            ' run.
            If mTRABAJADOR.CalcularNomina Then

                ' The day-count routines run for every calculated worker before any mode test, so
                ' modes "A" and "C" both see them.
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

                'ESTAS ACCIONES DE ACTIVA SOLO PARA SEMANAL POR DOMINGO
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                    ' Runs only for a period whose trimmed Categoria is "SEMANAL" and whose
                    ' TipoNomina, turned to text and trimmed, is not "6". A SEMANAL period with
                    ' TipoNomina "6" gets p_20A and p_30_AGUINALDONOM_ further down instead, so a
                    ' weekly period takes exactly one of the two branches.
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                '---------------------------------------------------------------------------------------------------------------------------------------------------------
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                    ' Mode "A" runs the full chain. A first character other than "A" or "C" skips
                    ' both branches and goes straight to the closing totals.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'ACCIONES PARA SEPTIMO DIA
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                        ' Uses the same SEMANAL and not-"6" test as the day routine above, so this
                        ' percepcion runs only in periods where that day routine also ran.
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If


                    ' The absence percepciones run after all the day routines and before the other
                    ' percepciones, in the order written.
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
                    ' The overtime routines p_10_ and p_10C_ take mHORAsEXTRAS but neither mSALDOS
                    ' nor mANUALES.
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

                    'P- FESTIVO T-SINDICAL
                    p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'P - PRIMA DOMINICAL
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Exact complement of the septimo-dia test among SEMANAL periods: here
                    ' TipoNomina must be "6". These two calls run before p_20_VACACIONES_ and
                    ' p_21_PRIMA_VACACIONAL_, which run for every period in mode "A".
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6" Then
                        'P-VACACIONES EJERCIDAS
                        p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        'P-AGUINALDO NOMINA SEMANAL
                        p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End If

                    'P-VACACIONES EJERCIDAS
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'P-PRIMA VACACIONAL EJERCIDA
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    ' p_21A_ follows the general vacation and vacation-premium routines and takes
                    ' no mANUALES.
                    p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'Premio Por Productividad
                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'P-Gratificacion 10 mayo
                    p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'Descuento por pago en exceso
                    p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'AYUDA POR RENTA
                    p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'AYUDA POR GASOLINA
                    p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'AYUDA POR TRANSPORTE
                    p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'AYUDA POR UTILES ESCOLARES
                    p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'P-Ayuda Para Defuncion
                    p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'P-Bono
                    p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'P. 29B Bono Productividad
                    p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'P - Otras Percepciones
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The special and retirement gratifications run before the attendance and
                    ' punctuality premiums, which receive the full set of collections.
                    p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'P Premio Puntualidad
                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    'Premio Asistencia
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'Premio de productividad
                    p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'Premio Productividad Ventas
                    p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'P- FONDO DE AHORRO general
                    p_42_FondoAhorro(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    ' p_43_ValesGasolina_ sits between the fondo de ahorro and the vales de
                    ' despensa routines and takes only the worker, period and concepts.
                    p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '------------------------------------------------------------------
                    'P- VALES DE DESPENSA
                    p_45_ValesDespensa(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_45A_ComplementoVales(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '------------------------------------------------------------------

                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_56B_RembolsoInfonavit(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' fnAplicaPercepciones runs after every p_ routine, and c_PERC_PERCEPCIONES_
                    ' runs right after it. The PERC total that the guard below reads is therefore
                    ' taken after all percepciones of mode "A" have run.
                    Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Exentos and gravada are worked out after the percepcion total and before any
                    ' ISPT routine. All three tax paths in this class keep that order.
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This vales deduction sits outside the guard below. It runs even for a worker
                    ' with no percepciones or no days, while the deductions inside the guard do
                    ' not.
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Deductions run only when PERC is non-zero and at least one of DNOM, DVIG,
                    ' DPEND or DVAC is non-zero. Example: PERC 1500 with DNOM 0, DVIG 0, DPEND 0
                    ' and DVAC 3 passes, but PERC 1500 with all four at 0 skips every deduction.
                    ' VB And and Or do not short-circuit, so all five concepts are looked up each
                    ' time.
                    If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVIG").Total <> 0 _
                                                             Or mCONCEPTOS("DPEND").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then

                        ' Balances and deductions are applied before any tax routine, with True
                        ' and "N" as the last two arguments.
                        fnAplicaSaldoSyDeducciones(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        ' A trimmed table of "99" picks the ISPT routine from
                        ' gPARAMS02.ISPTProyectaPeriodo; any other table uses
                        ' d_51_ISPT_SegunTabla. With "99" and a value other than 1, 2 or 3, no
                        ' ISPT routine runs, because the Select Case has no Case Else.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    d_51_ISPT_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    Call d_51_ISPT_Proyecta(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    Call d_51_ISPT_ProyectaSUBSMen(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            Call d_51_ISPT_SegunTabla(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' The ISR, subsidy and credit adjustments run after the main ISPT step, in
                        ' the order written.
                        Call d_51B_ISR_RLISR_ART_148142_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51C_ISR_INDEM_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        'Ajuste Subsidio Mensual Decreto Actualiza la formula
                        d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        'Ajuste Subsidio
                        d_51x_REGLAMENTO_86_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        ' d_51C_AJUSTE_CREDITO_ is passed mSALDOS but not mANUALES, unlike the
                        ' ajuste and complemento routines around it.
                        d_51C_AJUSTE_CREDITO_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        d_51D_AjusteAnualIspt(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_ComplementoSubsidioEmpleo(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The IMSS deductions follow all tax and subsidy steps.
                        Call d_52_Imss(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_52D_DEVOLUCION_IMSS_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_53C_SEGURO_DEFUNCION_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_53D_VALES_DESPENSA_(mTRABAjADOR, mPERIODO, mCONCEPTOS)

                        ' d_54_FONDO_AHORRO_ takes mSALDOS before mANUALES, the reverse of the
                        ' order used by most routines here.
                        d_54_FONDO_AHORRO_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_55_PENSION_ALIMENTICIA_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        Call d_56_CreditoInfonavit(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_56B_REEMBOLSO_INFONAVIT_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_56C_ComplementoInfonavit(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The union and insurance deductions take mANUALES but not mSALDOS.
                        d_58_CUOTA_SINDICAL_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_58A_SEGURO_VIDA_CROC_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_59_COMEDOREMPLEADOS_(mTRABAjADOR, mPERIODO, mCONCEPTOS)

                        d_60A_SEGURO_VIDA_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_61_ANTICIPO_SUELDO_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_65_OTRAS_DEDUCCIONES_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_65A_GASTOS_FUNERALES_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        d_65B_ANTICIPO_CAJA_CHICA_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_65C_DescuentoLlamadas_(mTRABAjADOR, mPERIODO, mCONCEPTOS)

                        d_65F_ReposicionTarjeta_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_66_SEGURO_VIVIENDA_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_67_HABITACION_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_68_RESPONSABILIDADES_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_68A_DESCUENTO_DENTISTA_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_69_DESCUENTO_TIENDA_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_70_SEGURO_AUTOMOVIL_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_71D_DESCUENTO_CALZADO_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_73_CUOTA_REPOSICION_EQ_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_74_UNIFORMES_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_75_DESCUENTOS_COMEDOR_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_78_ESTACIONAMIENTO_(mTRABAjADOR, mPERIODO, mCONCEPTOS)

                        d_78A_PAGO_BOLETOS_AVION_(mTRABAjADOR, mPERIODO, mCONCEPTOS)

                        'Se cambia el nombre del concepto a Aguinaldo Sindicato
                        d_79_AGUINALDO_SINDICATO_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_80_AYUDA_PRO_FAMILIAR_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_81_MULTA_SINDICAL_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_82_GASTOS_MEDICOS_MENORES_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_83_GASTOS_MEDICOS_MAYORES_(mTRABAjADOR, mPERIODO, mCONCEPTOS)

                        'Duplicado de Gafete
                        d_84_DUPLICADO_GAFETE_(mTRABAjADOR, mPERIODO, mCONCEPTOS)

                        'Paquete Soluciones para el hogar
                        d_84A_LITE_SUPPORT_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        d_84A_LITE_SUPPORT_(mTRABAjADOR, mPERIODO, mCONCEPTOS)

                        'Reposicion Tarjeta de Vales
                        d_85_ReposicionTarjetaVales_(mTRABAjADOR, mPERIODO, mCONCEPTOS)

                        'Reposicion Tarjeta de Nomina por deterioro
                        d_86_ReposicionTarjetaNomina_(mTRABAjADOR, mPERIODO, mCONCEPTOS)

                        'Descuento para el Fondo Fijo
                        d_87_FONDO_FIJO_(mTRABAjADOR, mPERIODO, mCONCEPTOS)

                        ' The two anticipo routines are the last deductions inside the guard;
                        ' routine 90 also runs in the aguinaldo path.
                        Call d_90_DESC_ANTICIPO_NOMINA_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                        Call d_91_DESC_ANTICIPO_NOMINA_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' The provisions sit outside the deduction guard but inside mode "A". They run
                    ' for every worker calculated in that mode, even one with no percepciones or
                    ' days.
                    Call c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                '------------------------------------------------------------------------------------------------------------------------------------------------

                'Cambios ISPT y Subsidio
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                    ' Mode "C" reruns only the honorarios asimilables percepcion, exentos, gravada
                    ' and ISPT. The ISPT routine is chosen by the same table and
                    ' ISPTProyectaPeriodo rule as in mode "A". No other percepcion, deduction or
                    ' provision routine runs here.
                    p_01B_HonorariosAsimilables(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    c_EXEN_EXENTOS_NOMINA_(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAjADOR, mPERIODO, mCONCEPTOS)

                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                Call d_51_ISPT_Proyecta(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                Call d_51_ISPT_ProyectaSUBSMen(mTRABAjADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        Call d_51_ISPT_SegunTabla(mTRABAjADOR, mPERIODO, mCONCEPTOS)
                    End If

                End If

                ' These totals run for every calculated worker whatever the mode. In mode "A",
                ' PERC is computed again here, after the deductions and provisions.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The electronic payroll routine runs last, after both the percepcion and
                ' deduction totals.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Si el trabajador no Calcula Nomina
            Else
                ' The only call for a worker whose CalcularNomina is false.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception

            ' The message carries only the class and method prefix and ex.Message. The exception
            ' is swallowed.
            MessageBox.Show("CLS_CALDENOR2.ProcesarCalculo : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Aguinaldo Cadena
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        ' Uses the same single Try as the payroll path: a failure in any step skips the rest,
        ' including the totals, and is only shown in a message box.
        Try

            ' Uses the same CalcularNomina gate as the payroll path. Unlike that path, no
            ' Modo_Operacion test applies here.
            If mTRABAJADOR.CalcularNomina Then
                ' The aguinaldo day count runs before p_30_AGUINALDO_.
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' p_890Z_AJUSTE_ runs between the aguinaldo percepcion and the first percepcion
                ' total.
                Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC is totaled here, before exentos and gravada, and totaled again after the
                ' deductions.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax routine depends on the Reglamento of concept "30", not on the period's
                ' ISPT table. A value of 80 uses the ISPTProyectaPeriodo choice (1, 2 or 3), and
                ' 86 uses d_51x_REGLAMENTO_86_. Any other value runs no tax routine, and neither
                ' does 80 with an ISPTProyectaPeriodo outside 1 to 3.
                If mCONCEPTOS.Item("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                ' This path runs only these deductions and the d_590Z adjustment, with no guard on
                ' PERC or day totals.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' d_590Z_AJUSTE_ runs after the other deductions and before the totals that read
                ' them.
                Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This path uses c_CHEQ_NOMINA_ELECTRONICA_ where the payroll path uses
                ' c_CHEQ_NOMINA_ELECTRONICA2_. It also runs c_DOS_POR_CIENTO_SN_ after the totals
                ' rather than among the provisions.
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The message carries the method prefix and ex.Message; the exception does not
            ' propagate to the caller.
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)

        End Try

    End Sub

End Class
