' Runs a payroll calculation for one worker by calling the calculation routines of CLS_SOLRADOR in
' a fixed sequence. There are five I_FORMULARIO entry points: the full run and separate runs for
' concept 30, fund returns, PTU and a special period. Each entry point takes the same worker,
' period, concepts, balances, overtime and annual objects and passes them to its routines. Apart
' from the global gPARAMS02, those objects are the only state this file hands from one routine to
' the next. Every run is gated on mTRABAJADOR.CalcularNomina and wrapped in a Try that reports
' exceptions in a message box instead of rethrowing.
Imports LORVAVEX.ESPIRIT.MODELO
Imports Procnasa
Imports CONSOFT
Imports System.Windows.Forms

Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO

#Region "PROPIEDADES"
#End Region

#Region "ICBF"

    ''' <summary>
    ''' Full run in this order: the c_ routines, the p_ routines, a first totals pass, the tax
    ''' choice, the d_ routines, the provisions, then a final totals and payment pass. Each routine
    ''' runs after everything listed before it for the same mCONCEPTOS, so moving a call changes
    ''' what that routine finds there.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina


        ' An exception thrown by any step ends the run at that step. The steps after it are
        ' skipped, nothing done by earlier steps is undone here, and the caller gets no exception,
        ' only the message box in the Catch.
        Try

            ' When CalcularNomina is False, none of the calculation steps run and only
            ' c_NO_CALCULADO_INCAPACITADO is called for this worker.
            If mTRABAJADOR.CalcularNomina Then

                'DIAS DEL PERIODO
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Every c_ routine in this block takes only the worker, period and concepts, and
                ' the block finishes before any p_ or d_ routine is called.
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
                ' Categoria is trimmed before the comparison, so padded values still match. If
                ' Categoria is Nothing, Trim throws and the Catch ends the whole run here. The
                ' same SEMANAL test gates p_02_SeptimoDia further down.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'PERCEPCIONES Y DEDUCCIONES
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                    ' Mid(Modo_Operacion, 1, 1) takes the first character. With A, p_01_Sueldo
                    ' runs; with C, p_01A_AsimiladoSalario runs instead; with any other character
                    ' neither runs. The same A test later decides whether d_52_Imss and the
                    ' provision block run.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then

                    p_01A_AsimiladoSalario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                End If
                If mPERIODO.Categoria.Trim = "SEMANAL" Then p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' p_02A through p_02I and p_02P run for every period category, unlike
                ' p_02_SeptimoDia just above.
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
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' p_10_HORAS_EXTRAS_ receives the overtime collection but not mANUALES or mSALDOS,
                ' whereas p_10A_HorasDobles receives all six objects.
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' From here through p_32B_GRATIF_RETIRO_ the routines take only the worker, period
                ' and concepts. The exceptions are p_21 and p_30, which are also handed mANUALES.
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27B_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' fnAplicaPercepciones is called after every individual p_ routine and before the
                ' first totals pass, so any concept it sets is already in mCONCEPTOS when
                ' c_PERC_PERCEPCIONES_ runs next.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                ' First totals pass. c_PERC, both c_EXEN routines and c_PGR1 run in this order,
                ' before fnAplicaSaldoSyDeducciones and the tax routines, so those later steps
                ' follow every p_ step above.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")


                ' Tabla_Ispt is trimmed before the comparison; if it is Nothing, Trim throws. For
                ' 99, the global ISPTProyectaPeriodo picks the variant: 1 runs d_51_ISPT_, 2 runs
                ' d_51_ISPT_Proyecta and 3 runs d_51_ISPT_ProyectaSUBSMen. Any other value, such
                ' as 0, matches no Case, so no d_51 variant runs. Every Tabla_Ispt other than 99
                ' uses d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                ' d_51x_REGLAMENTO_86_ runs whichever tax branch was taken above, and d_51C, d_51D
                ' and d_51E follow in that order. In the separate run for concept 30, by contrast,
                ' this routine and the projected variants are alternatives.
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' Runs only when Modo_Operacion starts with A, so a run in C mode has no
                    ' d_52_Imss step.
                    d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                ' The remaining d_ routines all come after every tax step. Most take only the
                ' worker, period and concepts. d_54 also gets the balances and annual concepts,
                ' d_65A the balances, and d_56 and d_56C all six objects.
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_53B_CUOTA_SINDICAL_B_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53C_CUOTA_SINDICAL_C_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' d_99_SobreGiro_ is the last d_ routine called in this run, after all other
                ' deductions.
                d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' These six provision routines share the A test with p_01_Sueldo and
                    ' d_52_Imss, so a run whose mode starts with C produces none of them.
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
                ' c_AYDE_Deportes_ runs in every mode, just before the final totals.
                c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Second totals pass. c_PERC_PERCEPCIONES_ is repeated after all d_ and provision
                ' steps and is followed by c_DEDU_DEDUCCIONES_. The first pass ran before any d_
                ' routine.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' This run calls c_CHEQ_NOMINA_ELECTRONICA2_, while the other entry points call
                ' c_CHEQ_NOMINA_ELECTRONICA_. It comes after both totals routines of the final
                ' pass.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_REMA_REMANENTE_ and the five c_A routines after it run once the payment step
                ' is done, and c_DOS_POR_CIENTO_SN_ is the last call of the run.
                c_REMA_REMANENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_AEAD_APOYO_ACT_DEPORTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AEBE_APOYO_BECAS_ESTUDIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AEDE_APOYO_DESAYUNO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AERE_APOYO_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGMD_APOYO_GASTOS_MEDICOS_DENTALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


        Catch ex As Exception
            ' The text before the colon names the entry point. Only ex.Message is shown, without
            ' the stack trace or any inner exception.
            MessageBox.Show("CLS_SOLRADOR.ProcesarCalculo : " & ex.Message)
        End Try


    End Sub


    'Calculo de Aguinaldo por separado
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try
            If mTRABAJADOR.CalcularNomina Then

                ' Only p_30_AGUINALDO_ adds a concept in this run. The totals, tax and payment
                ' steps that follow mirror the full run but are applied to that result alone.
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax step is chosen from the Reglamento value of concept 30. A value of 80
                ' uses the same ISPTProyectaPeriodo choice (1, 2 or 3) as the full run, and 86
                ' uses d_51x_REGLAMENTO_86_. Any other value, for example 0, skips tax and goes
                ' straight to d_51D_AjusteAnualIspt. Tabla_Ispt is not consulted here.
                If mCONCEPTOS.Item("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select

                ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
                ' d_51D and d_55 run whatever Reglamento was; no other d_ routine of the full run
                ' is applied in this run.
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Totals are recomputed after the tax and d_55 steps; the c_PERC call before the
                ' tax choice ran before them.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Uses c_CHEQ_NOMINA_ELECTRONICA_ rather than the variant ending in 2 that the
                ' full run calls.
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_REMA_REMANENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_AEAD_APOYO_ACT_DEPORTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AEBE_APOYO_BECAS_ESTUDIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AEDE_APOYO_DESAYUNO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AERE_APOYO_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGMD_APOYO_GASTOS_MEDICOS_DENTALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            MessageBox.Show("CLS_SOLRADOR.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try

    End Sub

    'Calculo de Fondo de Ahorro por separado
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try
            ' There is no Else branch, so a worker with CalcularNomina False gets nothing here,
            ' not even c_NO_CALCULADO_INCAPACITADO, unlike the full, Aguinaldo and PTU runs.
            If mTRABAJADOR.CalcularNomina Then

                ' Only p_28, p_44, p_44A and p_44Z add concepts in this run. No d_ routine is
                ' called, so only the totals and payment steps follow.
                p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ runs a second time here, with only the exemption and c_PGR1
                ' steps since the first call. c_DEDU and c_CHEQ then close the run.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_SOLRADOR.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub

    'Calculo de Participacion a Utilidades
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            If mTRABAJADOR.CalcularNomina Then

                ' Only p_31_PTU_PAGO_ and p_31A_COMPENSACION_PTU_ add concepts in this run.
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' Unlike the other runs, no c_PERC call precedes the exemption steps, and
                ' c_PGR1_PERCEPCION_GRAVADA_ is not called at all.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax step here is always d_51x_REGLAMENTO_86_PTU_. Neither
                ' ISPTProyectaPeriodo nor Tabla_Ispt is consulted, and totals are built only after
                ' it.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_DOS_POR_CIENTO_SN_ ends this run as it does the full run, but
                ' c_REMA_REMANENTE_ and the five c_A routines are not called.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            MessageBox.Show("CLS_SOLRADOR.ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Calls no concept routine of its own. It totals mCONCEPTOS as passed in, calls
    ''' c_DEDU_DEDUCCIONES_ and c_CHEQ_NOMINA_ELECTRONICA_, and runs no tax step.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            ' There is no Else branch, so a worker with CalcularNomina False gets no call at all.
            If mTRABAJADOR.CalcularNomina Then

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            ' The message lacks the CLS_SOLRADOR prefix used by the other four handlers, so only
            ' the method name identifies where the failure happened.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try

    End Sub

#End Region

End Class
