Imports LORVAVEX.ESPIRIT.GENERALES
Imports System.Math


Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

    '***************************************************************************************************
    '*****        P R O C E S A R     C A L C U L O      N O M I N A                                  *****
    '***************************************************************************************************
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Runs one employee's regular payroll. Every step gets the same mCONCEPTOS collection,
        ' in this fixed order: day counts, then earnings, then the perception totals, then
        ' taxes and deductions, then employer provisions, and the grand totals last. An
        ' exception stops all remaining steps for this employee, and whatever concepts were
        ' already written stay in place.
        Try
            ' When CalcularNomina is False, only c_NO_CALCULADO_INCAPACITADO runs. No day
            ' counts, earnings or totals are worked out for the employee.
            If mTRABAJADOR.CalcularNomina Then
                '********************************************************
                '*****  DIAS Y HORAS QUE SE LE PAGAN AL TRABAJADOR  *****
                '********************************************************
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'F
                ' These day counts sit outside the operation-mode check, so they run in every
                ' mode and always before any payment step.
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'XP
                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'B
                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'M
                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'T
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'O
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'P
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'R
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'S
                c_DMAT_DiasMatrimonio(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'H
                c_DDEF_DiasDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'E
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'C
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'V
                ' c_DVIG_DiasTrabajados runs after every absence, rest and vacation count, and
                ' c_DNOM_DiasDeNomina runs after it.
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'NL
                ' The seventh-day count runs only when the trimmed category equals "SEMANAL".
                ' The seventh-day payment p_02_SeptimoDia uses the same test, so both must
                ' change together.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' c_SOBRESUELDO also runs in every operation mode and takes no period
                ' argument.
                c_SOBRESUELDO(mTRABAJADOR, mCONCEPTOS)

                ' Only the first character of the operation mode is tested. Only "A" runs
                ' earnings, taxes, deductions and provisions. In any other mode, only the day
                ' counts above and the perception, deduction and electronic payroll totals at
                ' the end run.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' The "N" literal is the same one passed to p_42_FondoAhorro,
                    ' fnAplicaPercepciones, fnAplicaSaldoSyDeducciones,
                    ' d_51_ISPT_ProyectaSUBSMen and fnAplicaConceptos in this run.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    '************************************************************
                    '            P A G O   D E   I N C A P A C I D A D
                    '************************************************************
                    p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'F
                    p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'B
                    p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'M
                    p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'T
                    p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'O
                    p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'P
                    p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'R
                    p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02Q_PermisoMatrimonio(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02S_PermisoDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02T_Permiso_Por_Horas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '*****  PAGO DE COMISIONES  *****
                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '*****  PAGO DE CUARTOS EXTRAS  *****
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '*****  PAGO DE DIAS PENDIENTES POR PAGAR  *****
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '*****  PAGO DE REEMBOLSO DE CREDITO (INFONAVIT)  *****
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '******************************************************
                    '*****  PAGO DE HORAS EXTRAORDINARIAS (DOBLES)		  
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    '******************************************************
                    '*****  COMPENSACION TARJETA VERDE
                    '******************************************************
                    p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '******************************************************
                    '*****  COMPENSACION EJECUTIVA
                    '******************************************************
                    p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'COMPENSACION RENTA
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'TURNOS DOBLES
                    p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DEVOL. DESC. FONACOT
                    p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'COMP. TEMPORAL
                    p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '************************************************************
                    '            P A G O  D E   V A C A C I O N E S
                    '************************************************************
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'V
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'COMPENSACION FONDO FIJO
                    p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'COMPENSACION INCENTIVO
                    p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'COMPENSACION AYUDA RENTA-HOTEL
                    p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'COMPENSACION AYUDA GASOLINA
                    p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'COMPENSACION AYUDA TRANSPORTE
                    p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'COMPENSACION Utiles Escolares
                    p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'COMPENSACION AYUDA DEFUNCION
                    p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'BONOS
                    p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'BONOS
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'OTRAS PERCEPCIONES
                    p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'GRATIFICACION ESPECIAL
                    p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'GRATIFICACION POR RETIRO
                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'PREMIO POR ASISTENCIA
                    p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'ASISTENCIA PERFECTA
                    p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'PREMIO DE ASISTENCIA 
                    p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'PRODUCTIVIDAD DE VENTAS
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'VALES GASOLINA
                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'VALES DE DESPENSA
                    p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'AJUSTE A VALES DE DESPENSA
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'SUBSIDIO POR INCAPACIDAD
                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'AJUSTE A SUELDOS NETOS
                    ' p_56B_RembolsoInfonavit is an earnings step. It runs in addition to
                    ' p_06_RembolsoInfonavit above and to the deduction
                    ' d_56B_REEMBOLSO_INFONAVIT_ below.
                    p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '*****  DESCUENTO DE HORAS POR RETARDOS (DOBLES)
                    d_89_DESCUENTO_HORAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '*****  APLICA DEDUCCIONES E IMPUESTOS
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    '***************************************************************************************
                    '********** SE HACE AQUI PARA OBTENER EL TOTAL DE LAS PERCEPCIONES 
                    '**********   Y DEDUCCIONES ANTES DE PROCESAR EL SUBSIDIO E IMPUESTOS
                    '***************************************************************************************
                    '*****   P E R C E P C I O N E S    *****
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '**************************************************************************************'
                    '*****   APLICA CONCEPTOS YA PROCESADOS
                    '**************************************************************************************'
                    '*****   EXENTOS NOMINA    *****
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '*****   PERCEPCIONES GRAVADAS   *****
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '************************************************************************************
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Vales de Despensa
                    '************************************************************************************

                    If mCONCEPTOS("PERC").Total <> 0 Then

                        '*****  APLICA SALDOS SI LOS HAY Y DESCUENTOS
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        ' This sits inside the check that the PERC total is not zero. With no
                        ' perceptions, the balance step, every tax and every deduction below
                        ' are skipped; a negative total still enters. Table "99" takes the
                        ' ISPT method from ISPTProyectaPeriodo, and a value other than 1, 2 or
                        ' 3 matches no case, so no ISPT method runs. Any other table code uses
                        ' the table-based method instead.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)  'ISPT 
                                Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)  'ISPT 
                                Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")  'ISPT 
                            End Select
                        Else
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ISPT segun tabla
                        End If
                        ' These ISR steps run after whichever ISPT method was chosen above,
                        ' whatever the table code.
                        d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' Here d_51x_REGLAMENTO_86_ runs for every employee with nonzero
                        ' perceptions. The year-end bonus run calls it only when concept "30"
                        ' has Reglamento 86.
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' d_51C_AJUSTE_CREDITO_ is the only tax step given the balances
                        ' collection. It runs after every ISR and subsidy step above.
                        d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        ' d_51D_ISR_AJUSTE_ANUAL_ and d_51D_AjusteAnualIspt are separate steps
                        ' and both run. The same holds for d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_
                        ' and d_51E_ComplementoSubsidioEmpleo.
                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'IMSS CESENTIA, CESANTIA Y VEJEZ
                        d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'DEVOLUCION_IMSS 
                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'CUOTA SINDICAL EXTRAORDINARIA
                        d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'CUOTA SINDICAL DEFUNCION
                        d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' d_53_VALES_DESPENSA_ already ran before the PERC check, so it runs
                        ' even when perceptions are zero. d_53D_VALES_DESPENSA_ runs only
                        ' inside the check.
                        d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Unlike the other steps, d_54_FONDO_AHORRO_ takes the balances before
                        ' the annual concepts. Keep that argument order when editing the call.
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES) 'FONDO DE AHORRO
                        d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PENSION ALIMENTICIA
                        ' Infonavit deductions run in this order: credit, then reimbursement,
                        ' then complement.
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'INFONAVIT
                        d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'COMEDOR DE EMPLEADOS
                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'SEGURO DE VIDA
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ANTICIPO DE SUELDO
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'OTRAS DEDUCCIONES
                        d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) 'GASTOS FUNERALES
                        d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ANTICIPO CAJA CHICA
                        d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DESCUENTO LLAMADAS
                        d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'DSCTO. DE SEGURO DE VIVIENDA
                        d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'RENTA DE CASA
                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'RESPONSABILIDADES
                        d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DESCUENTO DENTISTA
                        d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DESCUENTO TIENDA
                        d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'SEGURO AUTOMOVIL
                        d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DESCUENTO CALZADO
                        d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Funcionarios y Empleados
                        d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Cuota Reposicion Equipo
                        d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Uniformes 
                        d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Descuentos Comedor  
                        d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'CUOTA SINDICAL MUSICOS
                        d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DESCUENTO ESTACIONAMIENTO
                        d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'AGUINALDO DEL SINDICATO
                        d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'AYUDA PARA PRO_FAMILIAR
                        d_81_MULTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'MULTA SINDICAL
                        d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DUPLICADO DE GAFETE
                        d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'LITE SUPPORT
                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'REPOSICION DE TARJETA DE VALES
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'REPOSICION DE TARJETA DE NOMINA
                        d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'FONDO FIJO POR RESPONSABIDAD
                        ' d_90_DESC_ANTICIPO_NOMINA_ and d_91_DESC_ANTICIPO_NOMINA_ both run,
                        ' in this order. Only d_90 is also called in the year-end bonus run.
                        d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' Employer provisions sit outside the PERC check. They run in mode "A"
                    ' even when the employee has no perceptions, and only after every
                    ' deduction.
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'SAR
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Provision Prima Vacacional
                    c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' In the regular payroll, c_DOS_POR_CIENTO_SN_ runs before
                    ' fnAplicaConceptos and the final totals. In the year-end bonus run it
                    ' comes after them.
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '*****  APLICA CONCEPTOS YA PROCESADOS
                    fnAplicaConceptos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                End If
                '*****   P E R C E P C I O N E S    *****
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '*****   D E D U C C I O N E S    *****
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '*****  TOTALIZA NOMINA ELECTRONICA
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The exception is shown in a modal message box and not rethrown. This Sub returns
            ' normally and the caller gets no exception for this employee.
            MessageBox.Show("CLS_TORLERA.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub
    '***************************************************************************************************
    '*****        P R O C E S A R     C A L C U L O      A G U I N A L D O                            *****
    '***************************************************************************************************
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ' Year-end bonus run. Only bonus days, the bonus and its adjustment, its tax, alimony,
        ' the payroll advance and a final deduction adjustment are computed. None of the
        ' regular earnings or deductions run here. The perception, exempt and taxable totals
        ' are worked out before the tax choice below.
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '********************************************************
                '*****   PROCESO PARA EL AGUINALDO
                '********************************************************
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'AGNAL
                ' p_890Z_AJUSTE_ runs after the bonus and before the perception, exempt and
                ' taxable totals. c_PERC_PERCEPCIONES_ then runs twice in this Sub: once
                ' before the tax and again before the final totals.
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '*****   P E R C E P C I O N E S    *****
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '*****   EXENTOS NOMINA    *****
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '*****   PERCEPCIONES GRAVADAS   *****
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Tax on the year-end bonus depends on the Reglamento of concept "30". A value
                ' of 80 uses the ISPT method chosen by ISPTProyectaPeriodo, 86 uses
                ' d_51x_REGLAMENTO_86_, and any other value computes no tax here. Unlike the
                ' regular payroll, Tabla_Ispt is not consulted and there is no check on the
                ' PERC total.
                If mCONCEPTOS.Item("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)  'ISPT 
                        Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)  'ISPT 
                        Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")  'ISPT 
                    End Select
                ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                '*****  APLICA DEDUCCIONES
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_590Z_AJUSTE_ runs after the other bonus deductions and before the totals.
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '********************************************************
                '*****  TOTALIZA NOMINA ELECTRONICA 
                '********************************************************
                '*****   P E R C E P C I O N E S    *****
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '*****   D E D U C C I O N E S    *****
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '*****  TOTALIZA NOMINA ELECTRONICA
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This runs after the perception, deduction and electronic payroll totals, the
                ' reverse of the regular payroll order. This run also uses
                ' c_CHEQ_NOMINA_ELECTRONICA_, while the regular payroll uses
                ' c_CHEQ_NOMINA_ELECTRONICA2_.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' As in the regular payroll, the exception is shown and not rethrown.
            MessageBox.Show("CLS_TORLERA.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try

    End Sub
    '***************************************************************************************************
    '*****        P R O C E S A R     C A L C U L O      F O N D O   A H O R R O                      *****
    '***************************************************************************************************
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        ' Savings fund settlement. The worker's share is returned first, then the company's
        ' share, then p_44Z_LIQFAEMPTRAB_ runs, then the totals. No tax or deduction step runs
        ' in this Sub.
        Try
            ' There is no Else branch, so when CalcularNomina is False nothing runs. The other
            ' two runs call c_NO_CALCULADO_INCAPACITADO in that case.
            If mTRABAJADOR.CalcularNomina Then
                '********************************************************
                '*****  LIQUIDACION DE FONDO DE AHORRO
                '********************************************************
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' p_44Z_LIQFAEMPTRAB_ runs after both returns and before any total.
                ' c_PERC_PERCEPCIONES_ runs twice below, before and after the exempt and
                ' taxable split.
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '*****   P E R C E P C I O N E S    *****
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '*****   EXENTOS NOMINA    *****
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '*****   PERCEPCIONES GRAVADAS   *****
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '********************************************************
                '*****  TOTALIZA NOMINA ELECTRONICA 
                '********************************************************
                '*****   P E R C E P C I O N E S    *****
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '*****   D E D U C C I O N E S    *****
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '*****  TOTALIZA NOMINA ELECTRONICA
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The exception is shown and not rethrown, so the caller gets no exception.
            MessageBox.Show("CLS_TORLERA.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

End Class
