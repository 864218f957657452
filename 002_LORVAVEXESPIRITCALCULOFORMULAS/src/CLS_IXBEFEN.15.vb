' Runs the payroll formulas for one worker and one period as fixed sequences of calls to the
' class's own concept methods, in three kinds of run: ordinary payroll, aguinaldo and savings-fund
' settlement. All steps in a run work on the same mCONCEPTOS collection, so it is shared state:
' earlier steps write concept values that later steps and the total steps build on. The ordinary
' run goes from day counters to earnings, then to the earnings, exempt and taxed totals, then to
' tax and other deductions, and ends with provisions and net totals. Each run is gated by the
' worker's CalcularNomina flag, and an exception stops the run and is shown in a message box
' instead of reaching the caller.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO
#Region " FORMULAS PARA CALCULAR NOMINA "

    ''' <summary>
    ''' Ordinary payroll run for one worker. Every step takes the same worker, period and concept
    ''' collection. Most earnings and deduction steps also get the annual concepts, balances and
    ''' overtime collections. The order of calls is part of the logic: moving a step changes which
    ''' concept values already exist in mCONCEPTOS when it runs.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
            , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        ' Any exception from any step ends the run at that step. Concepts already written keep
        ' their values, the steps after it never run, and the caller gets no exception back.
        Try
            ' Workers with CalcularNomina off get no formulas at all; the Else branch hands them
            ' to c_NO_CALCULADO_INCAPACITADO instead.
            If mTRABAJADOR.CalcularNomina Then
                'Para sacar las percepcionesfijas y las deducciones fijas 9/Nov/2004
                With Me
                    ' The c_ day-count steps all run before any p_ earnings step. A new day
                    ' counter belongs in this group so it is set in mCONCEPTOS before the earnings
                    ' that follow.
                    .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

                    '10/Ago/2011. Ajuste Empresa asigna concepto DVIG como ordinario (sumarize) y se tiene un maximo. La formula colocara este maximo
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Days of payroll is computed after DVIG and all the absence and rest counters
                    ' above, so every day counter in this group has already run.
                    .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '06/Oct/2011
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' First earnings step. It comes after every day counter, including the
                    ' seventh-day count just above it.
                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    'Para que no se genere doble pago de la prima dominical
                    '12/Ago/2010
                    If mCONCEPTOS.Item("02").IsVigente Then
                        ' Runs only when concept 02 is current in mCONCEPTOS. When it is not, no
                        ' seventh-day payment is made here, though the c_SEPD day count above
                        ' still ran.
                        .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If
                    ' The 02A to 02P steps repeat, per absence or permit type, the order of the
                    ' day counters above. Each one runs on every call, with no check of whether
                    ' its counter is current.
                    .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '******27/Mar/2013. Permiso Paternidad. Pendientes por pagar 2012
                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Commissions and the following earnings steps come after all absence-related
                    ' earnings.
                    .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '09/Abr/2013. Parte de acuerdo Sindical
                    .p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Pending days and the descanso-festivo difference step that follows run after
                    ' the sueldo and seventh-day steps.
                    .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '13/Nov/2009. Pago de Diferencias x descanso festivo x vacaciones pagadas de septimo dia
                    .P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '26/Ene/2010
                    .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Position levelling runs after destajos and before the despensa and overtime
                    ' steps.
                    .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '------------------------------
                    .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Unlike the steps around it, this overtime step gets only the overtime
                    ' collection and no annual concepts or balances. The 10A step after it gets
                    ' the full set.
                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Steps with the short signature work only from the worker, period and concept
                    ' collection.
                    .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '01/Sep/2011
                    .P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Gratificaciones, retroactivo and turnos dobles use the short signature. The
                    ' transporte step between them gets the full set of collections.
                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '28/Sep/2010
                    .P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '09/Abr/2013. Permiso ventas yotras areas
                    .P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The captured festivo trabajado step comes right after 17A and before the
                    ' descanso trabajado step 18.
                    .p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '17/Sep/2010. Se agrega el concepto de DESCANSO TRABAJADO IMSS
                    .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '--------------------------------

                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Both prima dominical steps run one after the other, after the festivo and
                    ' descanso steps.
                    .p_19A_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Vacation pay is computed before its 20B and 20C variants and before prima
                    ' vacacional 21.
                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '08/AGO/2007 ********************************************
                    .p_20B_GRATIF_X_VACACIONES(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '20/ABR/2010 ********************************************
                    .p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Prima vacacional, like aguinaldo 30 below, gets the annual concepts but not
                    ' the balances or overtime collections.
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    ' Productivity premium and the steps down to 29 mostly use the short
                    ' signature. The exceptions are 23A and 29A, which get the full set.
                    .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '26/Mar/2013. Se cambia el nombre de la percepcion
                    .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '******27/Sep/2010
                    .p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Fondo fijo runs after the 23 and 23A steps and before incentivo.
                    .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The same aguinaldo step is the only earnings step in
                    ' ProcesarCalculoAguinaldo, so it is computed in both runs.
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '15/Jun/2011. Cuando se llega a la tranformacion esto se debe de revisar.
                    .p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Retirement gratification and food compensation run after the 31A special
                    ' gratification.
                    .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_39_COMPENSACION_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Punctuality premium, 40A despensa and attendance premium run in that order,
                    ' before the savings fund step.
                    .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '12/Abr/2013
                    .p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The literal "N" passed here is also passed to fnAplicaPercepciones and
                    ' fnAplicaSaldoSyDeducciones. Keep the three in step when changing it.
                    .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    '10/Abr/2013
                    .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Incapacity subsidy 46 runs before its 46A to 46E variants.
                    .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '26/Mar/2013
                    .p_46A_INCAPACIDAD_AL_40(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '26/Mar/2013
                    .p_46B_INCAPACIDAD_AL_60(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '24/Oct/2011
                    .p_46C_INC_R_TRABAJO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '24/Oct/2011
                    .p_46D_INC_MATERNIDAD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '24/Oct/2011
                    .p_46E_INC_IMSS_60_N(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '***02/Sep/2013
                    .p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' From here to 50B are the last earnings-type steps. Note that 49 uses a c_
                    ' prefix while its neighbours use p_.
                    .p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_49Y_LIQ_CAJA_AHORRO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_49Z_LIQ_INTERESES_CAJA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The net-salary and inverted-tax adjustments run after every other earnings
                    ' step, so they come last among the earnings.
                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_50B_AJUSTE_ISPT_INVERTIDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '-------- Concepto 56
                    .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '---------------------------------------------------------------------------------------------------------------

                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' The earnings total is taken only after fnAplicaPercepciones has run on the
                    ' same collections. Any earnings step added after this line is missed by the
                    ' PERC total used in the test below.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Exempt amounts, then the deductible part, then the taxed earnings are
                    ' computed in that order, all after the PERC total.
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Taxed earnings is the last total before the deduction block; the tax steps
                    ' below run after it.
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '---------------------------------------------------------------------------------------------------------------
                    'MODIFICADO PARA PASAR PRIMERO LAS DEDUCCIONES ANTES QUE LOS IMPUESTOS
                    If mCONCEPTOS.Item("PERC").Total > 0 Then
                        ' Everything from here to the provision and net steps runs only when the
                        ' PERC total is above zero. A worker whose earnings total is 0, or
                        ' negative, gets no tax, no deductions, no provisions and no net amount.
                        ' Balances and deductions run before the tax step, with True and "N" as
                        ' flags.
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        'se calculan prestamos en el siguiente proceso

                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            'Agregando Ajuste Empresa
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case eProyectaPeriodo.ISPTSinProyeccion
                                    ' This dispatch runs only when the period's Tabla_Ispt, after
                                    ' trimming, equals "99". The global ISPTProyectaPeriodo
                                    ' setting chooses one of five tax methods. A setting that
                                    ' matches no Case computes no ISPT here.
                                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                                Case eProyectaPeriodo.ISPTProyectaPeriodo
                                    '24/Nov/2011. Por error en el ISPT del 2011
                                    .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case eProyectaPeriodo.ISPTProyectaPeriodoSobreMonto
                                    'Se cambia por error en el ISPT
                                    .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case eProyectaPeriodo.ISPTProyectaDiasFijos
                                    .d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case eProyectaPeriodo.ISPTProporcionInversa
                                    .d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            End Select
                        Else
                            ' Any other value of Tabla_Ispt, including an empty one, uses the
                            ' table-based tax and none of the projection options.
                            .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' Reglamento 86, credit, annual and subsidy adjustments always follow the
                        ' main tax step. They run even when no Case above matched.
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        '20/May/2011 Para el 2011
                        .d_51F_AjusteDeImpuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                        ' Social security and the other deductions come after every tax step.
                        .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '06/Nov/2007
                        .d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        '23/Abr/2013
                        .d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        '******09/Nov/2009
                        .d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        ' This fondo de ahorro deduction takes balances before annual concepts,
                        ' the reverse of the argument order in most steps.
                        .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The credit step and its 56A and 56C adjustments run in that order, and
                        ' 56B ran earlier among the earnings.
                        .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        '******05/May/2008
                        .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '******06/Nov/2007
                        .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        ' The union fee steps 58, 58A and 58B run together before the comedor and
                        ' insurance deductions.
                        .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '24/Abr/2013
                        .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Other deductions and the 65 series follow. Only 65A gets the balances
                        ' collection.
                        .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        '21/Feb/2013. Descuento del Retroactivo
                        .d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Housing insurance gets the annual concepts, unlike the short-signature
                        ' deductions around it.
                        .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        '***07/Oct/2013. Deudores Diversos
                        .d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Consumption notes and the EMME fee come before the card replacement
                        ' deductions that end the deduction list.
                        .d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '***07/Oct/2013
                        .d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '***08/Oct/2013
                        .d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' Provisions are computed after all deductions.
                        .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '26/Feb/2013
                        .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' The vacation, SAR and prima vacacional provisions follow the aguinaldo
                        ' provision.
                        .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' The deduction total comes after the earnings total is refreshed and
                        ' before the net step.
                        .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' The ordinary run uses the ELECTRONICA2 net step. The aguinaldo and fondo
                        ' runs call the variant without the 2.
                        .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' The last step of the run. It sits inside the PERC > 0 block, so it is
                        ' skipped along with the net step.
                        .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    '---------------------------------------------------------------------------------------------------------------
                End With
            Else
                ' Only the ordinary and aguinaldo runs have this fallback for workers with
                ' CalcularNomina off.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The message names ProcesarCalculo, not the full method name. The user must close the
            ' box before the calling loop can go on.
            MessageBox.Show("CLS_IXBEFEN.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Aguinaldo run. It computes only concept 30 as earnings and then takes the same totals, tax
    ''' and net steps as the ordinary run. There is no PERC &gt; 0 gate here.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
            , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        ' As in the ordinary run, an exception leaves the concepts already written and skips the
        ' rest.
        Try
            If mTRABAJADOR.CalcularNomina Then
                'Para sacar las percepcionesfijas y las deducciones fijas 9/Nov/2004
                With Me
                    ' The only earnings step in this run. The totals that follow see no other
                    ' earnings computed by this run.
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    '---------------------------------------------------------------------------------------------------------------
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' After the taxed amount, balances and deductions run with no check that the
                    ' earnings total is above zero. This differs from the ordinary run.
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Se calculan los prestamos de Aguinaldo


                    'se calculan prestamos en el siguiente proceso
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                    '------------------------------------------------------------------------------------------
                    If mCONCEPTOS.Item("30").Reglamento = 80 Then
                        'Agregando Ajuste Empresa
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            ' The tax method depends on concept 30's Reglamento and not on the
                            ' period table. A value of 80 uses the same five-way setting dispatch
                            ' as the ordinary run, 86 uses d_51x, and any other value computes no
                            ' ISPT step.
                            Case eProyectaPeriodo.ISPTSinProyeccion
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Case eProyectaPeriodo.ISPTProyectaPeriodo
                                '24/Nov/2011. Por error en el ISPT del 2011
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case eProyectaPeriodo.ISPTProyectaPeriodoSobreMonto
                                'Agregando Ajuste Empresa se cambia por error en el ISPT
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case eProyectaPeriodo.ISPTProyectaDiasFijos
                                .d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case eProyectaPeriodo.ISPTProporcionInversa
                                .d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        End Select

                    ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then
                        ' With Reglamento 86 only the reglamento tax step runs, without the
                        ' setting dispatch.
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' The annual adjustment and alimony run whatever the Reglamento value is,
                    ' after any tax step.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The earnings total is taken again after the tax and alimony steps, then
                    ' deductions and net.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Non-2 net variant, unlike the ordinary run.
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The run ends with the 2% step, as the ordinary run does.
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '---------------------------------------------------------------------------------------------------------------
                End With
            Else
                ' Same fallback as the ordinary run for workers with CalcularNomina off.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' Same handling as the ordinary run: the message is shown and the remaining steps are
            ' skipped.
            MessageBox.Show("CLS_IXBEFEN.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Savings-fund settlement run. It computes interest, the worker and company refunds and the
    ''' settlement, then the totals and net. It has no tax, deductions or 2% step.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
            , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try
            ' No Else branch here. A worker with CalcularNomina off gets nothing written, not even
            ' the fallback the other two runs call.
            If mTRABAJADOR.CalcularNomina Then
                'Para sacar las percepcionesfijas y las deducciones fijas 9/Nov/2004
                With Me
                    ' Interest comes first, before the two refund steps and the 44Z settlement.
                    .p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '--- (Fondo Ahorro) * 29 de junio de 2005 **
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The company refund follows the worker refund and precedes the 44Z
                    ' settlement.
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '---**
                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The earnings total is taken before the exempt and taxed amounts and again
                    ' after them, with no other step in between.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Second earnings total, right before the deduction total.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The run ends with the non-2 net step. No tax or deduction step runs first,
                    ' so the deduction total comes only from what mCONCEPTOS already holds.
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '---------------------------------------------------------------------------------------------------------------
                End With
            End If

        Catch ex As Exception
            ' As in the other runs, the message box is the only report of a failure.
            MessageBox.Show("CLS_IXBEFEN.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub
#End Region
End Class
