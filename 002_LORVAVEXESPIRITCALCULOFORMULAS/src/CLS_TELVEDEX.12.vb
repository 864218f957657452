' Runs the three payroll calculations this class exposes through I_FORMULARIO: the regular
' payroll, the aguinaldo run and the fondo-de-ahorro run. Each one takes one worker and one period
' and calls a fixed sequence of per-concept routines on the same CLS_COLLECTION_CONCEPTOS, which
' is the only state passed between them, so each routine sees what the earlier ones left there.
' The regular run counts days first, then computes earnings and totals, then runs deductions and
' tax only when the earnings total is positive, and always finishes with provisions and closing
' totals. Each entry point catches any exception and shows it in a message box rather than passing
' it to the caller.
Option Strict Off
Option Explicit On


Imports LORVAVEX.Data

Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Writes every result into mCONCEPTOS. The other collections are only passed through, and each
    ''' routine receives the subset its signature takes; some take only the worker, the period and
    ''' the concepts. The order of the calls below is the contract. A routine can only see values
    ''' that routines called before it have already written into mCONCEPTOS, so moving a call
    ''' changes its inputs.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            ' When CalcularNomina is False, none of the sequence runs and only
            ' c_NO_CALCULADO_INCAPACITADO is applied, through the Else branch at the end.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' The day-count routines run first and take only the worker, the period and
                    ' the concepts. Every value they leave in mCONCEPTOS is therefore in place
                    ' before any of the amount routines starting at p_01_Sueldo is called.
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

                    ' c_DVIG and c_DNOM are called after every absence, leave and vacation count
                    ' above. Moving them earlier would change what those counts hold in mCONCEPTOS
                    ' at the time these two run.
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The category is trimmed but compared case-sensitively. "SEMANAL " still
                    ' matches, while "Semanal" or any other category skips c_SEPD_SeptimoDia
                    ' entirely.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    ' p_02_SeptimoDia is the only routine in this sequence whose call depends on
                    ' the IsVigente flag of its concept, here concept "02". Every other routine is
                    ' called regardless of its concept's state, so any such check happens inside
                    ' the routine itself.
                    If mCONCEPTOS.Item("02").IsVigente Then .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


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

                    .p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' p_10_HORAS_EXTRAS_ and p_10C_HORAS_EXTRAS_FIJAS_ receive mHORAsEXTRAS but
                    ' not mANUALES or mSALDOS, unlike p_10A and p_10B around them.
                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_10B_HorasDoblesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    .p_11A_HorasTriplesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_26_RembolsoResponsabilidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The literal "N" passed here is the same value given to fnAplicaPercepciones
                    ' and fnAplicaSaldoSyDeducciones below.
                    .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_46A_INCAPACIDAD_AL_40(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_46B_INCAPACIDAD_AL_60(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_46C_INC_R_TRABAJO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_46D_INC_MATERNIDAD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_46E_INC_IMSS_60_N(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    .p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_49Y_LIQ_CAJA_AHORRO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_49Z_LIQ_INTERESES_CAJA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_50B_AJUSTE_ISPT_INVERTIDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' fnAplicaPercepciones is called without the With prefix, so it binds to a
                    ' member of this class or to an accessible module. It runs after every fixed
                    ' earnings routine and before the first c_PERC_PERCEPCIONES_, so whatever it
                    ' adds is included in the total that c_PERC_PERCEPCIONES_ produces.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' c_PERC_PERCEPCIONES_ is called here and again near the end. This first call
                    ' comes before the exempt and taxable routines and before the check of
                    ' mCONCEPTOS("PERC").Total below.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_PGR1_PERCEPCION_GRAVADA_ is called after both c_EXEN routines, so any
                    ' value they write is already in mCONCEPTOS when it runs.
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The whole deduction and tax block runs only when the "PERC" total is
                    ' strictly positive. With a total of 0 or less, execution jumps straight to
                    ' the provision routines: no ISPT, IMSS, union dues, Infonavit or other
                    ' deduction routine runs, but the provisions and closing totals still do.
                    If mCONCEPTOS("PERC").Total > 0 Then

                        ' fnAplicaSaldoSyDeducciones runs before any tax routine, with True and
                        ' the same "N" literal used for the earnings call.
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")


                        ' A trimmed Tabla_Ispt of "99" chooses a tax routine from the global
                        ' gPARAMS02.ISPTProyectaPeriodo setting. Any other table value uses
                        ' d_51_ISPT_SegunTabla. If the setting matches none of the five cases, no
                        ' d_51 tax routine runs for this worker, and there is no Case Else to
                        ' report it.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case MOD_COMUNES.TiposProyeccion.TRADICIONAL
                                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case MOD_COMUNES.TiposProyeccion.proyecta
                                    .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case MOD_COMUNES.TiposProyeccion.PROYECTARCONSUBSIDIOMENO
                                    .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case MOD_COMUNES.TiposProyeccion.PROYECTARDIASFIJOS
                                    .d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case MOD_COMUNES.TiposProyeccion.PROPORCIONINVERSA
                                    .d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else

                            .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        End If
                        ' d_51x_REGLAMENTO_86_ is called unconditionally here, after whichever tax
                        ' routine ran. In the aguinaldo run it is called only when concept "30"
                        ' has Reglamento 86.
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' d_51C_AJUSTE_CREDITO_ is one of the few deduction routines here that
                        ' receives mSALDOS.
                        .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                        ' The annual tax adjustment and the employment-subsidy complement follow
                        ' the period tax and the two adjustments above, in that order.
                        .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The remaining deductions run in a fixed sequence after all tax routines,
                        ' still inside the positive-earnings branch.
                        .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' d_54_FONDO_AHORRO_ takes its arguments in a different order from most
                        ' routines here: mSALDOS before mANUALES.
                        .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                        .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_58C_CUOTA_POR_PORCENTAJE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)



                        .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        .d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    End If

                    ' The provision routines are outside the "PERC" check. They run for every
                    ' worker with CalcularNomina set, including those whose earnings total is zero
                    ' or negative.
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' "PERC" is recomputed after every deduction and provision routine, then
                    ' followed by c_DEDU_DEDUCCIONES_. The regular run then calls
                    ' c_CHEQ_NOMINA_ELECTRONICA2_, whereas the aguinaldo and fondo-de-ahorro runs
                    ' call c_CHEQ_NOMINA_ELECTRONICA_.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' c_DOS_POR_CIENTO_SN_ is the last step, after the closing totals.
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' A worker excluded from calculation gets only this routine, with the worker, the
                ' period and the concepts.
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The exception is not rethrown, so the caller cannot tell the run stopped early.
            ' Routines called before the failing one keep their results in mCONCEPTOS, and every
            ' routine after it is skipped for this worker.
            MessageBox.Show("CLS_TELVEDEX.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The aguinaldo run computes one earnings concept, "30", then the totals and the tax chosen by
    ''' that concept's Reglamento, then the annual adjustment, one pension deduction and the closing
    ''' totals. Unlike the regular run, it does not check the "PERC" total and does not read
    ''' Tabla_Ispt.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            If mTRABAJADOR.CalcularNomina Then
                With Me

                    ' p_30_AGUINALDO_ is the only earnings routine in this run, so the totals
                    ' computed next cover only what it wrote and any values already held in
                    ' mCONCEPTOS.
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    ' Me. and the bare With prefix call the same members, so these four lines
                    ' behave like the dotted calls around them.
                    Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Reglamento 80 selects a tax routine through the same ISPTProyectaPeriodo
                    ' switch as the regular run. Reglamento 86 runs only d_51x_REGLAMENTO_86_. Any
                    ' other value, for example 0, runs no tax routine at all, and the code goes
                    ' straight to d_51D_AjusteAnualIspt.
                    If mCONCEPTOS("30").Reglamento = 80 Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case MOD_COMUNES.TiposProyeccion.TRADICIONAL
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case MOD_COMUNES.TiposProyeccion.proyecta
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case MOD_COMUNES.TiposProyeccion.PROYECTARCONSUBSIDIOMENO
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case MOD_COMUNES.TiposProyeccion.PROYECTARDIASFIJOS
                                .d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case MOD_COMUNES.TiposProyeccion.PROPORCIONINVERSA
                                .d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        If mCONCEPTOS("30").Reglamento = 86 Then
                            .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                    End If

                    ' d_51D_AjusteAnualIspt and d_55_PENSION_ALIMENTICIA_ run whatever the
                    ' Reglamento value is.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' "PERC" is recomputed after the deductions. The closing sequence ends with
                    ' c_DOS_POR_CIENTO_SN_, just as in the regular run.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' As in the regular run, a worker excluded from calculation gets only
                ' c_NO_CALCULADO_INCAPACITADO.
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_TELVEDEX.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The fondo-de-ahorro run computes interest and the two refund concepts, then
    ''' p_44Z_LIQFAEMPTRAB_, then the totals. It calls no tax or deduction routine other than
    ''' c_DEDU_DEDUCCIONES_, and it has no Else branch. A worker with CalcularNomina False therefore
    ''' gets nothing written, not even c_NO_CALCULADO_INCAPACITADO, and c_DOS_POR_CIENTO_SN_ is not
    ''' called.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try

            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_PERC_PERCEPCIONES_ is called here and again four lines later, with only
                    ' the exempt and taxable routines between the two calls.
                    Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            ' As in the other runs, the error is shown and swallowed, leaving the concepts
            ' computed before the failure in place.
            MessageBox.Show("CLS_TELVEDEX.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

End Class
