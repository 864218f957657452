' Runs the payroll calculation for one worker through three I_FORMULARIO entry points: a regular
' payroll run, an aguinaldo run and a fondo de ahorro run. Each entry point first checks
' mTRABAJADOR.CalcularNomina. It then calls the class's calculation members one after another in a
' fixed order, handing every step the same worker, period and concept arguments. The regular run
' goes from day counts to percepciones, then percepción totals and exentos, then an ISPT method
' picked from the period table and gPARAMS02, then deductions gated on the PERC total, and ends
' with provisions and closing totals. The other two runs follow the same pattern with a much
' shorter list of steps. Each run wraps its whole sequence in one Try, so the first step that
' throws stops every later one, and its message goes to a MessageBox instead of reaching the
' caller.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT
Imports CONSOFT
Imports System.Windows.Forms
Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Regular payroll run. The six arguments go unchanged to the step methods. Most p_ and d_
    ''' steps receive all six, while the c_ day-count steps and several p_ and d_ steps receive only
    ''' worker, period and concepts. mANUALES is a second concept collection that reaches only some
    ''' steps, such as the aguinaldo, prima vacacional and ISPT steps. Being a Sub, it returns
    ''' nothing, so whatever it produces is left in the arguments or the instance by the called
    ''' steps.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        ' One handler covers the entire sequence. A throw in any step skips every step after it,
        ' including the provisions and the closing c_PERC, c_DEDU and cheque steps, and the Catch
        ' below only reports it.
        Try
            ' Workers whose CalcularNomina is False bypass the whole With block and take the Else
            ' branch. The With on CType(Me, CLS_VALRERO) only lets the calls below use the leading
            ' dot on this same instance. Within it, all seventeen c_ day-count steps run before
            ' the first p_ payment step, p_01_Sueldo.
            If mTRABAJADOR.CalcularNomina Then

                '-- Inicializar variables miembro
                With CType(Me, CLS_VALRERO)


                    '1. DIAS FALTA INJUSTIFICADA
                    .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '2. PERMISO PARA PATERNIDAD
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '3. JUSTIFICADAS
                    .c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '4. DIAS INCAPACIDAD ENFERMEDAD GENERAL
                    .c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '5. INCAPACIDAD MATERNIDAD
                    .c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '6. DIAS INCAPACIDAD RIESGO DE TRABAJO
                    .c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '7. DIAS PERMISO SOLIDARIO
                    .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '8. DIAS PERMISO SIN SUELDO
                    .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '9. DIAS DE RETARDO
                    .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '10. DIAS SUSPENDIDO
                    .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '11. DIAS AUSENTISMO
                    .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '12. DIAS DE PERMISO CON SUELDO
                    .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '13. DESCANSO
                    .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '14. DIAS DE DESCANSO POR VACACIONES
                    .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '15. DIAS DE VACACIONES
                    .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '16. DIAS TRABAJADOS
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '17. DIAS DE NOMINA
                    .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_SEPD runs only when Categoria, after Trim, equals "SEMANAL". A stored
                    ' value of "SEMANAL " with trailing spaces still matches, and any other
                    ' category skips the step. It runs after the last day count, c_DNOM, and
                    ' before p_01_Sueldo, so it sits between the counting steps and the paying
                    ' steps.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    '18. SUELDO
                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '19. SEPTIMO DIA
                    If mCONCEPTOS.Item("02").IsVigente Then
                        ' The payment step p_02 depends on concept "02" reporting IsVigente, and
                        ' this check is separate from the category test above. A weekly period can
                        ' therefore run c_SEPD while p_02 is skipped. The lookup by key "02"
                        ' happens for every period category. If the collection raises on that key,
                        ' the Catch ends the run at this point.
                        .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    '20. FALTAS INJUSTIFICADAS
                    .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '20b PAGO DE INCAP EG 60-40-ajuste ISR
                    .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '20c PAGO INCAP MATERNIDAD 100
                    .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '20d PAGO DE INCAP RT 100
                    .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '20e PERMISO SOLIDARIO
                    .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '20f PERMISO SIN SUELDO
                    .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '20g DIAS DE RETARDOS
                    .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '20H DIAS SUSPENDIDO
                    .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '20i PERMISO CON SUELDO
                    .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '20j DESCANSO X VACACIONES-ajuste ISR
                    .p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '20K PERMISO AL 50 DOBLES
                    .P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '20l FALTAS JUSTIFICADAS
                    .p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '20M DIAS PAGADOS DE MAS
                    .p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '20 P PERM PATER X 5 DIAS
                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '21. COMISIONES Y VALES
                    .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '22. CUARTOS EXTRAS
                    .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '22a DESPENSA POR CONTRATO PRODUCTIVIDAD 
                    .p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '23. DIAS PENDIENTES
                    .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '23a DESCANSO POR VACACIONES DIA FESTIVO
                    .P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '23b DEVOLUCION DE DIAS PAGADOS EN EXCESO [ SENCILLO ]
                    .P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '24. INCENTIVO DE PRODUCTIVIDAD
                    .p_06_IncentivoProductividad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '25. PREMIO DE EFICIENCIA
                    .p_07_PremioEficiencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '25a. PREMIO DE EFICIENCIA SUMADO AL SET
                    .p_07B_PremioEficienciaSumSet(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '26. DESCUENTO DESPENSAS
                    .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '27. HORAS NO TRABAJADAS
                    .p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '27a PAGO DE HORAS EXTRAS AUTOMATICO
                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    '28. PAGO DE HORAS DOBLES
                    .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '28a PAGO DE HORAS DOBLES CAPTURADAS
                    .p_10B_HorasDoblesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '28b PAGO DE HORAS EXTRAS FIJAS
                    .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    '29. PAGO DE HORAS TRIPLES CAPTURADAS
                    .p_11A_HorasTriplesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '30_ANTICIPO_DE_SUELDO_
                    .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '30A BONOS EJECUTIVO 2006
                    .P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '31_GRATIFICACIONES_
                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '32_RETROACTIVO_
                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '33_TURNOS_DOBLES_
                    .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '33a TRANSPORTE
                    .P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '34_COMPENSACIONES_
                    .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '34a EVENTOS ESPECIALES
                    .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '34B PREMIO MES DE LIMPIEZA
                    .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '34c Camas extras
                    .P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '34D PAGO TURNO SENCILLO
                    .P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '37a DESC EN FECHA DE VAC EN SDO
                    .P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '38. FESTIVOS TRABAJADOS
                    .p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '39. PRIMA DOMINICAL
                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '40. VACACIONES
                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '40a GRATIFICACION POR VACACIONES
                    .p_20B_GRATIF_X_VACACIONES(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '41 VACACIONES POR PRIMA DE SEPTIMO DIA
                    .p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '41. PRIMA VACACIONAL
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    '42. PREMIO POR PRODUCTIVIDAD Y CUMPLIMIENTO                    
                    .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '43_COMPENSACION_FONACOT_
                    .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '43a SEGURO DE VIDA
                    .p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '44_FONDO_FIJO_
                    .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '44a REMBOLSO RESPONSABILIDAD
                    .p_26_RembolsoResponsabilidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '45_AYUDA_DE_RENTA_
                    .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '46_OTRAS_PERCEPCIONES_
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '46a DIF SALARIO
                    .p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '47_AGUINALDO_
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    '48_Pago_PTU_
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '48a Pago de GRATIFICACION ESPECIAL
                    .p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '53y. GRATIFICACION POR RETIRO
                    .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '54c. PROPINAS 
                    .p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '60. PremioPuntualidad
                    .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '60a DESPENSA POR CONTRATO PRODUCTIVIDAD CATEGORIA MONTO
                    .p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '61. PremioAsistencia
                    .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '62. FondoAhorro
                    .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    '54d. VALES_DE_DESPENSA_
                    .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '65_SUBSIDIO_POR_INCAP_
                    .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '65a PAGO DE INCAP 100 AL 40
                    .p_46A_INCAPACIDAD_AL_40(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '65b PAGO DE INCAP 100 AL 60
                    .p_46B_INCAPACIDAD_AL_60(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '65C INCAP POR RIESGO DE TRABAJO
                    .p_46C_INC_R_TRABAJO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '65d INCAP MATERNIDAD 100%
                    .p_46D_INC_MATERNIDAD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '65e INCAP IMSS 60%
                    .p_46E_INC_IMSS_60_N(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '55a REMBOLSO DE GASTOS MEDICOS SIN LIMITE DE MONTO
                    .p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '55A. INDEM X RIESGO DE TRABAJO DE ENFERMEDAD
                    .p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' These two steps run after the medical-refund and indemnity steps and before
                    ' the net-salary adjustment steps. That keeps them inside the percepción
                    ' phase, ahead of fnAplicaPercepciones and c_PERC further down.
                    .p_49Y_LIQ_CAJA_AHORRO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_49Z_LIQ_INTERESES_CAJA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '55A. AJUSTE_AL_SUELDO_NETO
                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '55B. AJUSTE_AL_SUELDO_NETO ISPT INVERTIDO
                    .p_50B_AJUSTE_ISPT_INVERTIDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' 91B REMBOLSO DE INFONAVIT
                    .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '91c Fonacot
                    .d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '52b PREVISION SOCIAL
                    .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Closes the percepción phase. fnAplicaPercepciones is called without the With
                    ' dot and gets the same "N" flag that is passed to p_42_FondoAhorro and
                    ' fnAplicaSaldoSyDeducciones. After it come c_PERC, the two exentos steps and
                    ' c_PGR1, in that order, all before the ISPT selection.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' First of two c_PERC calls in this run; the second comes after the provision
                    ' steps near the end. Moving either call changes which steps have already run
                    ' by the time it executes.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '62_EXENTOS_NOMINA_
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '93_EXENTOS_DEDUCIBLES_
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '94_PERCEPCION_GRAVADA_1_
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Chooses the ISPT method. A Tabla_Ispt of "99" after Trim selects one of five
                    ' methods through gPARAMS02.ISPTProyectaPeriodo, and any other table code
                    ' calls d_51_ISPT_SegunTabla. For example, "99" with ISPTProyectaPeriodo = 4
                    ' calls d_51_ISPT_ProyectaDiasFijos, while "05" calls d_51_ISPT_SegunTabla
                    ' whatever the parameter holds. After this If, d_51x_REGLAMENTO_86_ runs for
                    ' every table code, unlike the aguinaldo run where it depends on a concept's
                    ' Reglamento.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' The Select has no Case Else. With table "99" and a parameter outside 1
                        ' to 5, such as 0, no ISPT method runs and control goes straight to
                        ' d_51x_REGLAMENTO_86_ and the adjustment steps.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            ' Values 1 to 5 map one-to-one onto the five methods below, in this
                            ' order.
                            Case 1
                                '94a PROMEDIO DE ISPT
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                '94b PROYECTO DE ISPT
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                '94b PROYECTA ISPT
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 4
                                '94b PROYECTA ISPT DIAS FIJOS
                                .d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            ' All five methods in this Select take the same four arguments,
                            ' including mANUALES. d_51_ISPT_SegunTabla in the Else branch gets
                            ' only worker, period and concepts.
                            Case 5
                                '94c PROPORCION INVERSA
                                .d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        'ISPT SEGUN TABLA
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    '96_REGLAMENTO_86_
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '98_AJUSTE_CREDITO
                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    '149 AJUSTE_ANUAL_ISR
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    'COMPLEMENTO SUBSIDIO AL EMPLEO COMPLESD
                    .d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Deductions run only when the PERC concept total is above zero. A total of 0,
                    ' or a negative total, skips the whole block from fnAplicaSaldoSyDeducciones
                    ' through d_86_ReposicionTarjetaNomina_ and goes straight to the provisions.
                    ' The test reads mCONCEPTOS only after every percepción, tax and adjustment
                    ' step above has run, so its outcome comes from whatever concept "PERC" holds
                    ' at that point. Example: a worker whose only step left PERC at 0 gets IMSS,
                    ' pensión, Infonavit and cuota steps skipped but still gets every provision.
                    If mCONCEPTOS.Item("PERC").Total > 0 Then

                        '95_RESUMIR_CONCEPTOS_SALDO_Y_DEDUCCION_
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        '108_IMSS_
                        .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '111_VALES_DE_DESPENSA_
                        .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '63D CUOTA SINDICAL EXTRAORDINARIA
                        .d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '63D SINDICAL ORDINARIA %
                        .d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '63C CUOTA_SINDICALPRODEFUNCION
                        .d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '117_FONDO_DE_AHORRO_
                        .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                        '118_PENSION_ALIMENTICIA_
                        .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '118B PENSION_ALIMENTICIA_2_
                        .d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                        '121_CREDITOS_DE_INFONAVIT_
                        .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '122_AJUSTE_INFONAVIT_
                        .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '121. COMPLEMENTO_INFONAVIT
                        .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '125_CUOTA_SINDICAL_
                        .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '125A_CUOTA_INSCRIPCION
                        .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        '125b_CUOTA_EXTRAORDINARIA
                        .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '125c_CUOTA_POR_PORCENTAJE
                        .d_58C_CUOTA_POR_PORCENTAJE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        '127_COMEDOR_EMPLEADOS_
                        .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '127a SEGURO DE VIDA TOPE MONTO
                        .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '128_ANTICIPO_DE_SUELDO_
                        .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '129_OTRAS_DEDUCCIONES_
                        .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'Descuento de Tintorería
                        .d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                        'Fondo de Ahorro Retroactivo
                        .d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'Descuento de Llamadas Personales
                        .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'Descuento de Reposicion de Tarjeta
                        .d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '128b_SEGURO_DE_VIVIENDA_
                        .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


                        ' Like every step in this block, it runs only when PERC is positive. It
                        ' sits between d_66_SEGURO_VIVIENDA_ and d_69_NotasConsumo_ in the order.
                        .d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '98. NOTAS DE CONSUMO
                        .d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '73 CuotaEMME
                        .d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '85 Reposicion Tarjeta Vales
                        .d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        '86 Reposicion Tarjeta Nomina
                        .d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    '97. PROVISION
                    '123. Provisión de IMSS
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '124. Provisión de INFONAVIT
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '113. Provisión de Aguinaldo
                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '114. Provisión de Vacaciones
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '115. PROVISION_SAR
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '115a. PROVISION_PRIMA_VACACIONES
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' 98 PERCEPCIONES EMPRESA
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '150. DEDUCCIONES PROVISIONADAS
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' 99. PROVISION_CHEQUE_NOMINA
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' 100.--2 POR CIENTO AL MILLAR
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End With


            Else
                ' Workers not flagged for calculation get only c_NO_CALCULADO_INCAPACITADO. None
                ' of the provision or closing-total steps from the With block run for them.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


            ' Reached only when no step threw; it leaves before the Catch.
            Exit Sub

        Catch ex As Exception
            ' The error is shown with the run name and ex.Message and then swallowed. The Sub ends
            ' normally, so the caller receives no exception and cannot tell from the call that the
            ' sequence stopped partway.
            MessageBox.Show("CLS_VALRERO.ProcesarCalculo : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Aguinaldo run. It starts from p_30_AGUINALDO_, then runs the percepción totals, the tax
    ''' step, three deductions and the closing steps. Unlike the regular run it has no day counts,
    ''' no fnAplicaPercepciones call and no PERC check. As a result, d_55, d_61 and d_63A run
    ''' whatever the percepción total is. c_PERC is called twice, once before exentos and once
    ''' before c_DEDU. This run uses c_CHEQ_NOMINA_ELECTRONICA_, while the regular run uses
    ''' c_CHEQ_NOMINA_ELECTRONICA2_.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ' Same single handler as the regular run: a throw in any step stops the remaining steps
        ' and is only reported.
        Try
            ' CalcularNomina gates this run too, and False leads to the same
            ' c_NO_CALCULADO_INCAPACITADO fallback.
            If mTRABAJADOR.CalcularNomina Then

                '-- Inicializar variables miembro
                With CType(Me, CLS_VALRERO)

                    '49 AGUINALDO
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


                    '98 PERCEPCIONES EMPRESA
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '62_EXENTOS_NOMINA_
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '93_EXENTOS_DEDUCIBLES_
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '94_PERCEPCION_GRAVADA_1_
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Here the tax treatment comes from the Reglamento of concept "30", not from
                    ' the period's Tabla_Ispt, so d_51_ISPT_SegunTabla is never called in this
                    ' run. A Reglamento of 80 uses the same five-way ISPTProyectaPeriodo choice as
                    ' the regular run, and 86 calls d_51x_REGLAMENTO_86_. Any other value, for
                    ' example 0, runs neither and goes straight to d_51D_AjusteAnualIspt.
                    If mCONCEPTOS.Item("30").Reglamento = 80 Then
                        '96_REGLAMENTO_80_
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            ' As in the regular run there is no Case Else. Reglamento 80 with a
                            ' parameter outside 1 to 5 therefore calls no ISPT method, and the
                            ' flow continues with the annual adjustment.
                            Case 1
                                '94a PROMEDIO DE ISPT
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                '94b PROYECTO DE ISPT
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                '94b PROYECTO DE ISPT
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 4
                                '94B PROYECTO de ISPT dias fijos
                                .d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 5
                                '94c PROPORCION INVERSA
                                .d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select

                    ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then
                        '96_REGLAMENTO_86_
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    '149 AJUSTE_ANUAL_ISR
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '118_PENSION_ALIMENTICIA_
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '128_ANTICIPO_DE_SUELDO_
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '63A PRESTAMO PERSONAL
                    .d_63A_PRESTAMO_PERSONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '98 PERCEPCIONES EMPRESA
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '150. DEDUCCIONES PROVISIONADAS
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' 99. PROVISION_CHEQUE_NOMINA
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' 100.--2 POR CIENTO AL MILLAR
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With


            Else
                ' Same fallback as the regular run for workers whose CalcularNomina is False.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


            ' Reached only when every step completed without throwing.
            Exit Sub


        Catch ex As Exception
            ' Reports under this run's name, and again the caller gets no exception.
            MessageBox.Show("CLS_VALRERO.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Fondo de ahorro run. It calls p_28_INTERESES_, the two devolución steps and p_44Z, then the
    ''' percepción totals and the closing c_DEDU and cheque steps. It has no ISPT, no deduction and
    ''' no c_DOS_POR_CIENTO_SN_ step. As in the aguinaldo run, c_PERC runs twice and the cheque step
    ''' is c_CHEQ_NOMINA_ELECTRONICA_.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        ' A throw in any of the steps below ends the run here, and the Catch only shows the
        ' message.
        Try
            ' There is no Else in this run. A worker with CalcularNomina False gets no step call
            ' at all, not even c_NO_CALCULADO_INCAPACITADO, unlike in the other two runs.
            If mTRABAJADOR.CalcularNomina Then
                '-- Inicializar variables miembro
                With CType(Me, CLS_VALRERO)

                    'INTERESES
                    .p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '46_DevolucionFondoAhorroTrabajador
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '46a_DevolucionFondoAhorroEmpresa
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '45_LIQUIDACION_FA_E_T
                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' 98 PERCEPCIONES EMPRESA
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '62_EXENTOS_NOMINA_
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '93_EXENTOS_DEDUCIBLES_
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '94_PERCEPCION_GRAVADA_1_
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' 98 PERCEPCIONES EMPRESA
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '150. DEDUCCIONES PROVISIONADAS
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' 99. PROVISION_CHEQUE_NOMINA
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With


            End If


            ' Normal exit after the With block, or straight away when CalcularNomina is False.
            Exit Sub

        Catch ex As Exception
            ' Same report-and-continue handling as the other two runs: the message names this run,
            ' and no exception leaves the Sub.
            MessageBox.Show("CLS_VALRERO.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub


End Class
