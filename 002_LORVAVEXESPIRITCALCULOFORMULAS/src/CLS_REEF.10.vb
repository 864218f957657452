' Implements the five I_FORMULARIO entry points, and each one runs a fixed sequence of step
' methods of this partial class for one worker and one period. Every step gets the same worker,
' period and concept collection, and some also get the balances, overtime and annual collections,
' so a later step can see whatever an earlier one leaves in them. Each entry point first tests
' mTRABAJADOR.CalcularNomina and runs its sequence only when that is True. The usual sequence
' computes perceptions first, then the exempt and taxable totals, then deductions, then the
' closing totals. Any exception ends the sequence at the failing step and is shown in a message
' box instead of being rethrown.
Partial Public Class CLS_REEF
    Implements I_FORMULARIO

#Region "MEMBERS FOR IMPLEMENTONG INTERFACE"

    ''' <summary>
    ''' Regular payroll run. The steps are grouped so that day counts come first, then individual
    ''' perceptions, then perception and exempt or taxable totals, then tax and other deductions,
    ''' then provisions and closing totals. Moving a step earlier than the steps it follows can hand
    ''' it a concept collection that is not yet filled in.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc, _
                                   mPERIODO As ESPIRIT.CLS_PERIODO, _
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   mSALDOS As CLS_SALDOS_COLLECTION, _
                                   mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                   mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        '********************************************************************************************************
        '*    MODIFICADO 27 ENERO 2011: TRABAJADOR NO CALCULADO
        '********************************************************************************************************
        Try

            ' Only an explicit True runs the full calculation. Any other value takes the Else
            ' branch instead.
            If mTRABAJADOR.CalcularNomina = True Then

                With Me
                    ' The day-count steps (incapacity, vacation, paternity leave, absences) run
                    ' before the worked-days and rest-days steps, which receive the same
                    ' collections afterwards.
                    .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' The perception steps start here, after every day-count step has run. Some
                    ' take only the worker, period and concepts, while others also take the
                    ' annual, balance and overtime collections.
                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' This is the only perception step in this run that receives the overtime
                    ' collection without also receiving the balances and annual collections.
                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '****************************************************************
                    .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_45A_COMPLEMENTO_VALES(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '******************************************************************************************
                    '***** APLICAR PERCEPCIONES AQUI
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    ' The perception total runs after fnAplicaPercepciones (called just above with
                    ' "N"), and the exempt, deductible and taxable steps follow it. It runs again
                    ' near the end, after the deductions and provisions.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '******************************************************************************************

                    .fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' The trimmed table code is compared with the literal "99", so a padded value
                    ' such as " 99 " also takes this branch. Within it,
                    ' gPARAMS02.ISPTProyectaPeriodo picks the tax step: 1 calls d_51_ISPT_, 2
                    ' calls d_51_ISPT_Proyecta and 3 calls d_51_ISPT_ProyectaSUBSMen. Any other
                    ' value matches no Case, so no d_51 tax step runs in this branch.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        ' Any table code other than "99", for example "01", uses
                        ' d_51_ISPT_SegunTabla and ignores ISPTProyectaPeriodo.
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' Runs after whichever tax variant was chosen above, and runs on both
                    ' branches.
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Runs after the tax steps. It is one of the deduction steps that receive the
                    ' balances collection.
                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    ' The remaining deductions follow in a fixed order. They run after
                    ' fnAplicaSaldoSyDeducciones, which was called with True and "N".
                    .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_53B_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_60_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65G_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' The provision steps run after all deductions and before the final perception
                    ' and deduction totals.
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The second perception total, followed by the deduction total, comes after
                    ' every perception, deduction and provision step.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Both closing steps run last, after the perception and deduction totals have
                    ' been recomputed.
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' A worker whose flag is not True skips every step and gets only
                ' c_NO_CALCULADO_INCAPACITADO.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The exception is shown and not rethrown. The caller goes on normally, and the steps
            ' after the failing one are not run for this worker.
            MessageBox.Show("CLS_REEF.ProcesarCalculo : " + ex.Message)
        End Try


    End Sub

    '*****************************************************************************
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As ESPIRIT.CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION, _
                                       mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                       mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        'ESTE PROCESO EL DETERMINAR EL IMPORTE DEBRUTO Y NETO DE AGUINALDO
        Try

            ' Same worker gate as the payroll run.
            If mTRABAJADOR.CalcularNomina = True Then

                With Me
                    ' Only the aguinaldo perception is computed, using the annual collection,
                    ' before the totals.
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    '-----------------------------------------------------------------------'
                    '-----------------------------------------------------------------------'
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The exempt, deductible and taxable steps follow the perception total, as in
                    ' the payroll run.
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' d_51D_AjusteAnualIspt replaces the period-tax selection used in the payroll
                    ' run and receives all six arguments.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The perception total runs a second time here, after the deductions, and
                    ' before the deduction total and the closing step.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' Non-calculated workers get only c_NO_CALCULADO_INCAPACITADO, as in the payroll
                ' run.
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' Shown and not rethrown, as in the other entry points.
            MessageBox.Show("CLS_REEF.ProcesarCalculoAguinaldo : " + ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Savings-fund run. It computes the three fund perceptions, then the totals, then the
    ''' salary-advance and fund-loan deductions, then the closing totals.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As ESPIRIT.CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, _
                                           mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try

            ' This entry point has no Else branch, so when the flag is not True no step runs at
            ' all.
            If mTRABAJADOR.CalcularNomina = True Then

                With Me

                    ' These three perception steps receive all six arguments, including balances
                    ' and annual data, before any total is computed.
                    .p_28_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' The totals run before the two deductions, so they see only the fund
                    ' perceptions computed above.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '******************************************************************************************
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The fund-loan deduction receives the balances collection after the
                    ' salary-advance deduction has run.
                    .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    ' The perception total runs again after the deductions, then the deduction
                    ' total and the closing step. c_DOS_POR_CIENTO_SN_ is not called in this run.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '******************************************************************************************
                End With


            End If


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " + ex.Message)
        End Try


    End Sub

    '*********************************************************************************************************
    '*
    '* PROCESAR CALCULO PTU PAGO
    '*
    '*********************************************************************************************************
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, _
                                  mPERIODO As ESPIRIT.CLS_PERIODO, _
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  mSALDOS As CLS_SALDOS_COLLECTION, _
                                  mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                  mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            '
            ' A MI NO ME GUSTA: ESTE PROCESO ES SIMILARMENTE AL PROCESOAGUINALDO
            '
            If mTRABAJADOR.CalcularNomina = True Then

                ' Profit-sharing run. d_51_ISPT_ is used whatever the period's table code is, and
                ' no c_PGR1 taxable step runs.
                With Me
                    ' The profit-sharing payment is the only perception step. It has no perception
                    ' total before the exempt steps.
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The tax step runs right after the exempt and deductible steps, and the
                    ' PTU-specific reglamento step follows it.
                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The perception total runs once, here, after the tax steps and before the
                    ' deduction total and the closing steps.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' Non-calculated workers get only c_NO_CALCULADO_INCAPACITADO.
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The message prefix differs from this class's name, so search for it as written when
            ' tracing it from the screen.
            MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " + ex.Message)
        End Try

    End Sub
    '*********************************************************************************************************
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, _
                                              mPERIODO As CLS_PERIODO, _
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              mSALDOS As CLS_SALDOS_COLLECTION, _
                                              mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                              mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            '
            ' A MI NO ME GUSTA: ESTE PROCESO ES SIMILARMENTE AL PROCESOAGUINALDO
            '
            If mTRABAJADOR.CalcularNomina = True Then

                ' Special-period run. It computes no perception or deduction steps itself, only
                ' the totals and the closing step, over whatever the concept collection already
                ' holds. When the flag is not True, nothing runs.
                With Me
                    ' The perception total comes first, so the exempt, deductible and taxable
                    ' steps after it run on that total.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The deduction total is computed without any deduction step before it, and
                    ' the closing step follows.
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If

        Catch ex As Exception
            ' Shown and not rethrown, and the remaining totals are skipped.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
        End Try
    End Sub

#End Region


End Class
