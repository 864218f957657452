' Runs one worker's calculation formulas for each kind of run that I_FORMULARIO asks for: a
' regular run, a year-end bonus run, a savings fund run, a profit-sharing run and a special
' period. Each entry point first checks mTRABAJADOR.CalcularNomina, then calls formula methods of
' this class in a fixed order over the same collections, so later steps follow whatever earlier
' steps wrote into mCONCEPTOS. Every run that calculates ends with the percepciones and
' deducciones totals and then the cheque step, so those totals come after all other formulas of
' that run. An exception anywhere stops the remaining steps and is shown in a message box instead
' of reaching the caller.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO
    ''' <summary>
    ''' Regular run, whose order matters: day counts, then each percepcion, then saldos, then exempt
    ''' and taxable totals, then deducciones with the tax step first, then provisions. The grand
    ''' totals, cheque and 2 % steps come last.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' A failure in any step skips every later step for this worker, and nothing already
        ' written into mCONCEPTOS is undone here.
        Try

            'INICIO - Si no se calcula al trabajador
            If mTRABAJADOR.CalcularNomina Then
                ' Each call below is a member of this class, and its position in the list is its
                ' order of execution.
                With Me
                    '********************************
                    'CALCULOS PRELIMINARES.
                    .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Vacation days are counted right after incapacity days and before absences,
                    ' worked days and rest days, all ahead of any percepcion.
                    .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Unlike its neighbours, this count receives only the worker, period and
                    ' concepts, not the annual, saldo or overtime collections.
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Worked days are counted after incapacity, vacation, paternity and absence
                    ' days, so it sits below all of them.
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Rest days are the last preliminary count, the final step before the
                    ' percepciones begin.
                    .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '*********************************
                    'PERCEPCIONES
                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Paternity leave pay runs right after the base salary, ahead of every other
                    ' percepcion.
                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Overtime pay gets the mHORAsEXTRAS collection directly but not the saldos or
                    ' annual collections.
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
                    ' Vacation premium and year-end bonus are the percepciones here that receive
                    ' mANUALES along with the period concepts.
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Punctuality and attendance awards, savings fund and food vouchers all
                    ' receive the full set of collections.
                    .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_45A_COMPLEMENTO_VALES(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Net-salary adjustment is the last percepcion formula, so it runs after every
                    ' other percepcion and before fnAplicaPercepciones applies saldos with the "N"
                    ' flag.
                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '*********************************
                    'APLICA SALDO.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    ''**************************************************
                    ''INCIDENCIAS Y EFECTOS EN PERCEPCIONES
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Exempt amounts are computed after the first percepciones total, which itself
                    ' follows the saldo application.
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The taxable percepcion is fixed here, before any deduccion, and the tax
                    ' branch below runs after it.
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '**********************************************
                    'DEDUCCIONES
                    'APLICA SALDO. Y PRIORIDAD DE DEDUCCIONES
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' Trim makes a padded table code such as " 99 " take the projection branch,
                    ' and any other code, for example "01", uses the fixed table.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' The global parameter picks one of three tax methods, and a value other
                        ' than 1, 2 or 3 matches no Case, so no tax deduction is calculated in
                        ' this run.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        ' The table-driven tax step takes no mANUALES, unlike the three variants
                        ' above.
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If


                    ' This step follows whichever tax branch ran, and both the aguinaldo and
                    ' regular runs call it after the taxable total.
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The credit adjustment gets mSALDOS as well, and it is the last tax-related
                    ' step before the social security deduction.
                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_53B_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The savings fund deduction receives both saldos and annual concepts, and its
                    ' argument order differs from the other calls.
                    .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The housing credit runs before its own adjustment step on the next line.
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The registration fee is the union deduction that also receives mANUALES.
                    .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_60_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Employee receivables get mSALDOS, like the savings fund and credit
                    ' adjustment steps.
                    .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65G_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Unworked hours are the last deduccion formula before the provisions.
                    .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '****************************************************
                    'APORTACIONES
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Employer provisions run after all deducciones and do not take part in them.
                    ' They are placed before the final totals.
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '****************************************************
                    ' CONCEPTOS 3 a 4000
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ULTIMO PARA TOMAR EN CUENTA LOS EFECTOS ADICIONADOS POR TODAS LAS FORMULAS
                    ' The percepciones total on the previous line and this deducciones total are
                    ' repeated last so they include amounts that formulas added after the first
                    ' total.
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ULTIMO PARA TOMAR EN CUENTA LOS EFECTOS ADICIONADOS POR TODAS LAS FORMULAS
                    'CHEQUES
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'CHEQUES
                    '****************************************************
                    '2 %.
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' A worker who is not to be calculated still goes through this step instead of the
                ' formula sequence.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The prefix names the regular run so the message tells which entry point failed.
            MessageBox.Show("CLS_SELTERA.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Year-end bonus run: only the bonus percepcion, its totals, the annual tax adjustment and a
    ''' few deducciones.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try

            'Si no se calcula al trabajador
            If mTRABAJADOR.CalcularNomina Then

                With Me

                    ' The bonus is the only percepcion formula in this run, and it gets mANUALES.
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    '**************************************************
                    'INCIDENCIAS Y EFECTOS EN PERCEPCIONES
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The annual tax adjustment replaces the period tax step that the regular run
                    ' uses, and it follows the exempt and taxable totals.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Salary advance recovery appears in this run and the savings fund run, but
                    ' not in the regular run.
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '********************************************************
                    ' CONCEPTOS 3 a 4000
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ULTIMO PARA TOMAR EN CUENTA LOS EFECTOS ADICIONADOS POR TODAS LAS FORMULAS
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ULTIMO PARA TOMAR EN CUENTA LOS EFECTOS ADICIONADOS POR TODAS LAS FORMULAS
                    ' The cheque step comes after both final totals, the same as in every other
                    ' run.
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'CHEQUES

                    '****************************************************
                    '2 %.
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End With
            Else
                ' This step is the same fallback used by the regular and profit-sharing runs.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The message includes the class and run name, as the regular run does.
            MessageBox.Show("CLS_SELTERA.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Savings fund run. It has no Else branch, so a worker with CalcularNomina False gets no step
    ''' at all, and it has no 2 % step.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try

            'Si no se calcula al trabajador
            If mTRABAJADOR.CalcularNomina Then

                With Me

                    ' Interest comes before the worker and company refunds, all ahead of the first
                    ' percepciones total.
                    .p_28_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '**************************************************
                    'INCIDENCIAS Y EFECTOS EN PERCEPCIONES
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '**********************************************
                    'DEDUCCIONES
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The fund loan discount receives mSALDOS, and it is the last deduccion before
                    ' the final totals.
                    .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    '********************************************************
                    ' CONCEPTOS 3 a 4000
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ULTIMO PARA TOMAR EN CUENTA LOS EFECTOS ADICIONADOS POR TODAS LAS FORMULAS
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ULTIMO PARA TOMAR EN CUENTA LOS EFECTOS ADICIONADOS POR TODAS LAS FORMULAS
                    ' The run ends at the cheque step.
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'CHEQUES

                End With
            End If
        Catch ex As Exception
            ' Unlike the regular and bonus runs, the message names only the method.
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Profit-sharing run, which calls the basic tax method directly whatever the period's table
    ''' code or the global parameter.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            'Si no se calcula al trabajador
            If mTRABAJADOR.CalcularNomina Then

                With Me
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Exempt amounts are computed straight after the payment, with no percepciones
                    ' total before them and no taxable total step in this run.
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This tax call ignores Tabla_Ispt and ISPTProyectaPeriodo and always uses the
                    ' same method.
                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    ' This run calls a profit-sharing version of the regulation step instead of
                    ' the one used by the regular and bonus runs.
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '********************************************************
                    ' CONCEPTOS 3 a 4000
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ULTIMO PARA TOMAR EN CUENTA LOS EFECTOS ADICIONADOS POR TODAS LAS FORMULAS
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ULTIMO PARA TOMAR EN CUENTA LOS EFECTOS ADICIONADOS POR TODAS LAS FORMULAS
                    ' The 2 % step after the cheque step matches the regular and bonus runs.
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'CHEQUES
                    '****************************************************
                    '2 %.
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                ' Workers not to be calculated get the same fallback step as in the regular run.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Special period run. It calls no percepcion or deduccion formula and only rebuilds totals,
    ''' exempt and taxable amounts and the cheque.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' Without an Else, workers flagged not to calculate are left untouched in this run.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' The percepciones total runs only once here, before the exempt and taxable
                    ' steps, since no formula adds concepts afterwards.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Cheque is the last step, and this run has no 2 % step.
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            End If
        Catch ex As Exception
            ' The message names only the method, and the exception is not raised further.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

End Class
