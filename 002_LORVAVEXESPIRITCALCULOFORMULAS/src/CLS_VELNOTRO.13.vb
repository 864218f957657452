' Runs one worker's payroll for one period by calling this class's own concept routines in a fixed
' sequence, each reading and writing the shared mCONCEPTOS collection passed in, so later steps
' see what earlier steps stored there. The regular run first counts day-type concepts. Only when
' gPARAMS02.Modo_Operacion starts with "A" does it then compute perceptions, taxable totals, tax
' and other deductions, and employer provisions. It always ends by recomputing totals and the net
' payment. The year-end bonus run computes concept 30, then chooses a tax routine from that
' concept's Reglamento value. Both entry points skip all of this when the worker's CalcularNomina
' flag is false, and both turn exceptions into a message box instead of rethrowing.
#Region "Imports"
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_APP_DATOS
Imports LORVAVEX.ESPIRIT.FUNCIONESD
#End Region
Partial Public Class CLS_VELNOTRO : Implements I_FORMULARIO
    ''' <summary>
    ''' Entry point for the regular period, required by I_FORMULARIO. Results are not returned; they
    ''' are left in mCONCEPTOS, and mSALDOS, mHORAsEXTRAS and mANUALES are only passed on to the
    ''' routines that take them. Call order matters because routines later in the list read totals
    ''' that earlier ones stored, so moving a call up or down can change the figures.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        ' Any exception from any step is caught below and only shown to the user, so the caller
        ' goes on. Concepts filled in before the failing step keep their values, and the steps
        ' after it never run.
        Try
            ' Workers with CalcularNomina false take the Else branch, which only calls
            ' c_NO_CALCULADO_INCAPACITADO and leaves.
            If mTRABAJADOR.CalcularNomina Then
                ' mTB is just another reference to this same object. Calling through it is the
                ' same as calling on Me, and clearing it at the end does not dispose anything.
                Dim mTB As CLS_VELNOTRO = Me
                ' The day counters run in every operation mode and before any money concept, so
                ' perception routines that read these day concepts see this period's counts. The
                ' final steps also run in every mode.
                mTB.c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DMAT_DiasMatrimonio(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DDEF_DiasDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The seventh-day counter runs only for periods whose trimmed Categoria equals
                ' "SEMANAL"; for example, "SEMANAL " qualifies after Trim. The perception
                ' p_02_SeptimoDia below uses the same test.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then mTB.c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Only the first character of Modo_Operacion is compared, so "A1" and "AB" both
                ' enter this block. Any other first character skips perceptions, deductions,
                ' provisions and fnAplicaConceptos. Execution then jumps straight to the totals
                ' and net-payment steps that follow this block.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    'Percepciones
                    'Cargar Campos De Calculos propios por cliente
                    'Aqui pondremos eventos de cada cliente primero las percepciones
                    mTB.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Sueldo, Honorarios and HonorariosAsimilables are always called one after
                    ' another. Each routine is responsible for deciding whether it applies to this
                    ' worker.
                    mTB.p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    mTB.p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

                    If mPERIODO.Categoria.Trim = "SEMANAL" Then mTB.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' The p_02 letter series (absence, incapacity and leave amounts) runs after
                    ' the c_D day counters computed above, so each of these routines can rely on
                    ' those counts being already set.
                    mTB.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_02Q_PermisoMatrimonio(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_02S_PermisoDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '*******************************************************************

                    mTB.p_02T_Permiso_Por_Horas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' From here most routines receive only worker, period and concepts. Where
                    ' balances, overtime or annual data matter, they are passed explicitly, as in
                    ' the full six-argument calls.
                    mTB.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    mTB.p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The overtime routines p_10_HORAS_EXTRAS_ and p_10C_HORAS_EXTRAS_FIJAS_
                    ' receive the mHORAsEXTRAS collection but not the annual or balance
                    ' collections.
                    mTB.p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    mTB.p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    mTB.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    mTB.p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    mTB.p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    mTB.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' p_21_PRIMA_VACACIONAL_ is the only one in this run of four-argument calls
                    ' that also gets mANUALES.
                    mTB.p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    mTB.p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' p_29_BONO_ and p_29_OTRAS_PERCEPCIONES_ share the 29 prefix but are separate
                    ' methods, and both always run in this order.
                    mTB.p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    mTB.p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    mTB.p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    mTB.p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The literal "N" given here is the same flag value passed to
                    ' fnAplicaPercepciones and fnAplicaConceptos.
                    mTB.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    mTB.p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    mTB.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' c_49_PREVISION_SOCIAL_ has a c_ prefix but sits among the perceptions, so it
                    ' runs after every earlier perception routine has stored its amount.
                    mTB.c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' fnAplicaPercepciones runs after all named perception routines and before the
                    ' perception total is computed, so anything it adds is counted in PERC.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ''para empezar a obtener las percepciones tota les y gravadas
                    mTB.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The exemption concepts are computed after the perception total and before
                    ' the taxable amount, which is the order the taxable step depends on.
                    mTB.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ''******************************************************************
                    ' Saldo a favor
                    mTB.d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Deductions and tax run only when the PERC total computed above is non-zero.
                    ' A total of 0 skips the whole deduction block, while a negative total, for
                    ' example -50, still enters it. The provisions after this block run in either
                    ' case.
                    If mCONCEPTOS("PERC").Total <> 0 Then
                        ' fnAplicaSaldoSyDeducciones is called before the tax routines, with True
                        ' and "N" as its last two arguments.
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        ' A trimmed table code of "99" (so " 99" also matches) selects the routine
                        ' by gPARAMS02.ISPTProyectaPeriodo. Any other code uses
                        ' d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' Only the values 1, 2 and 3 are handled; with no Case Else, any other
                            ' setting runs no concept-51 tax routine on this path.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    mTB.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    mTB.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    mTB.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else
                            mTB.d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' The remaining 51-series adjustments always run after the main tax
                        ' routine chosen above, whichever one it was.
                        mTB.d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        mTB.d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        mTB.d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        mTB.d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        mTB.d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        mTB.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Two pairs of methods share a prefix: d_51C_ISR_INDEM_ and
                        ' d_51C_AJUSTE_CREDITO_, and d_51D_ISR_AJUSTE_ANUAL_ and
                        ' d_51D_AjusteAnualIspt. These are distinct methods, and all four are
                        ' called.
                        mTB.d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        mTB.d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        mTB.d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The IMSS deduction routines come after every tax step and before the
                        ' savings-fund, alimony and credit deductions.
                        mTB.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        mTB.d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        mTB.d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        mTB.d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        mTB.d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' d_54_FONDO_AHORRO_ takes mSALDOS before mANUALES, the reverse of the
                        ' argument order used by most six-argument calls here.
                        mTB.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        mTB.d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        mTB.d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The union-related routines d_58, d_58A and d_58B each receive mANUALES.
                        mTB.d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        mTB.d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        mTB.d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        mTB.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        mTB.d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        mTB.d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        mTB.d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_81_MULTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' d_90_DESC_ANTICIPO_NOMINA_ and d_91_DESC_ANTICIPO_NOMINA_ are separate
                        ' methods; both run, d_90 first.
                        mTB.d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTB.d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' The provision routines run in mode "A" whether or not the deduction block
                    ' above executed.
                    mTB.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTB.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' fnAplicaConceptos is the last step of the mode "A" block; it runs after
                    ' provisions and before the totals are recomputed.
                    fnAplicaConceptos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                End If
                ' PERC is computed a second time here, and in every operation mode, so the total
                ' reflects anything changed by the deduction and provision steps. Outside mode "A"
                ' this is the only PERC computation in the regular run.
                mTB.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' The net-payment step comes last, after both totals, so it sees the final PERC
                ' and DEDU values. The regular run uses c_CHEQ_NOMINA_ELECTRONICA2_, while the
                ' bonus run uses c_CHEQ_NOMINA_ELECTRONICA_.
                mTB.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB = Nothing
            Else
                ' For a worker not being calculated, no day counters or totals are produced; only
                ' c_NO_CALCULADO_INCAPACITADO touches mCONCEPTOS.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Exit Sub
            End If

        Catch ex As Exception
            ' The message names the class and method but then swallows the error, so a caller
            ' looping over workers goes on to the next one.
            MessageBox.Show("CLS_VELNOTRO.ProcesarCalculo : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Entry point for the year-end bonus run, required by I_FORMULARIO. Unlike the regular run, it
    ''' has no Modo_Operacion test and no PERC test. Tax and the listed deductions are always
    ''' attempted for a calculated worker.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try

            If mTRABAJADOR.CalcularNomina Then
                Dim mTB As CLS_VELNOTRO = Me
                ' p_30_AGUINALDO_ must run first; the totals and the tax choice below both read
                ' concept 30 and the totals derived from it.
                mTB.p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' Same sequence as the regular run: perception total, exemptions, then taxable
                ' perception. Tax must follow it.
                mTB.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The tax routine is chosen from concept 30's Reglamento. With 80,
                ' gPARAMS02.ISPTProyectaPeriodo picks 1, 2 or 3, and any other setting picks
                ' nothing. With 86, d_51x_REGLAMENTO_86_ runs. Any other Reglamento value, for
                ' example 0, computes no concept-51 tax here.
                If mCONCEPTOS("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            mTB.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            mTB.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            mTB.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    mTB.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' The annual adjustment runs after whichever tax branch was taken, including when
                ' neither branch applied.
                mTB.d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Only alimony and the d_90 advance discount are deducted in this run; the other
                ' deduction routines of the regular run are not called.
                mTB.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is recomputed after the deductions, as in the regular run, before DEDU and
                ' the net payment.
                mTB.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DOS_POR_CIENTO_SN_ runs after the net-payment step here, whereas in the
                ' regular run it runs before it, inside the mode "A" block.
                mTB.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                mTB = Nothing
            Else
                ' As in the regular run, an uncalculated worker only gets
                ' c_NO_CALCULADO_INCAPACITADO.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Exit Sub
            End If

        Catch ex As Exception
            ' Errors are shown with this method's name and not rethrown, so partial bonus results
            ' may remain in mCONCEPTOS.
            MessageBox.Show("CLS_VELNOTRO.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try

    End Sub

End Class
