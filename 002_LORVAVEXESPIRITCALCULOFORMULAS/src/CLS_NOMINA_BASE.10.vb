' Drives one worker's payroll calculation through fixed sequences of calls to this class's own
' concept methods, with one public entry point for each kind of run: regular payroll, aguinaldo,
' savings-fund payout, PTU and special period. Every entry point takes the same six arguments and
' passes the worker, the period and the concepts collection on to each step, and passes the
' annual, balance and overtime collections only where a step takes them. The concepts collection
' is the shared state that this code reads back by key, such as "PERC", "DNOM", "30" or "29", to
' choose later branches. The calls run in a set order: day counts or earnings first, then the
' exempt and taxable summaries, then tax and deductions, then the final sums. Every entry point
' first checks the worker's CalcularNomina flag, and each one catches any exception and shows its
' message in a message box instead of rethrowing it.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO
    '========================================================================================
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Dim ua As Integer
        ' Any exception raised by a step ends the whole run for this worker at that step, and the
        ' later steps are skipped. The caller returns normally, with only a message box shown.
        Try
            ' A worker whose flag is False gets only the c_NO_CALCULADO_INCAPACITADO call, so none
            ' of the day, earnings or deduction steps below touch that worker's concepts.
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    '-- CAPA 01 =======================================================================================================
                    .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The day-count steps all take only the worker, the period and the concepts
                    ' collection, and they run before any earnings step, in the order written
                    ' here.
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This is the one day-count step that also receives the annual, balance and
                    ' overtime collections.
                    .c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The vigent-days and payroll-days counts come after all the absence, leave
                    ' and rest counts in this sequence.
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The comparison is exact and case-sensitive after trimming, so "SEMANAL "
                    ' still matches but "Semanal" does not. The same test gates the earnings step
                    ' for that concept further down.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    '============================================================================================================
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                        '-- CAPA 01 =======================================================================================================
                        .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        '-- CAPA 02 ================================================================================================
                        If mPERIODO.Categoria.Trim = "SEMANAL" Then
                            ' The earnings steps from here through the provisions run only when
                            ' the first character of the operation mode is "A". In any other mode,
                            ' only the day counts above and the final sums at the end are
                            ' computed.
                            .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        End If
                        ' Each absence and leave earnings step runs after p_01_Sueldo and gets all
                        ' six collections, in a fixed letter order with P last.
                        .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '-- CAPA 03 ================================================================================================
                        .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        '-- CAPA 04 ================================================================================================
                        .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The steps up to p_50 run one after another with no condition between
                        ' them.
                        .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        '-- CAPA 06 ================================================================================================
                        .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        '-- CAPA 10 =======================================================================================================
                        .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                        '-- CAPA 15 =======================================================================================================
                        .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '-- CAPA 19 =======================================================================================================
                        .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '-- CAPA 20 =======================================================================================================
                        .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '-- CAPA 21 =======================================================================================================
                        .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        ' This step and the other upper-layer earnings steps receive only the
                        ' worker, the period and the concepts, except p_21, which also gets the
                        ' annual collection.
                        .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '-- CAPA 29 =======================================================================================================
                        .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '-- CAPA 40 ===================================================================================================
                        .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The literal "N" here is the same flag value that is passed to
                        ' fnAplicaPercepciones and fnAplicaSaldoSyDeducciones below.
                        .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        '-- CAPA 45 ===================================================================================================
                        .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        '-- CAPA 46 ==============================================================================
                        .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '-------------------------------------------------------------------------------------------
                        .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' The net-salary adjustment is the last earnings step before
                        ' fnAplicaPercepciones and the summaries, so it runs after every other
                        ' earnings layer.
                        .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '-- CAPA 84 ===================================================================================================
                        '-- AQUI DEBEN APLICARSE LOS REEMBOLSOS UNA VEZ CALCULADOS Y ANTES DE LAS DEDUCCIONES; CAPA 89
                        fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        '-- SUMARIOS ================================================================================================
                        .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' The exempt, deductible and taxable summaries follow c_PERC in this
                        ' order, so they run after the earnings total has been built.
                        .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The deductions block runs only when PERC is nonzero and at least one of
                        ' DNOM or DVAC is nonzero. For example, PERC 1500, DNOM 0 and DVAC 7
                        ' enters the block, while PERC 0 skips it whatever the day counts are.
                        ' VB's And and Or evaluate both sides, so all three concept lookups always
                        ' happen.
                        If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then
                            '-- CAPA 11 =======================================================================================================
                            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                            ' A trimmed tax table code of "99" selects the mode-driven ISR
                            ' variant. Any other code uses the table-based step.
                            If mPERIODO.Tabla_Ispt.Trim = "99" Then
                                ' Only the values 1, 2 and 3 run an ISR step. Any other value of
                                ' ISPTProyectaPeriodo skips ISR in this branch and lets the steps
                                ' after it run.
                                Select Case gPARAMS02.ISPTProyectaPeriodo
                                    Case 1
                                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 2 '--- Proyeccion de ISR considerando Percepciones Gravadas
                                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 3 '--- Proyeccion de ISR considerando Percepciones Gravadas y Subs al Empleo de esta N y Prior Del Mes
                                        .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                End Select
                            Else
                                .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            End If
                            ' The indemnity and annual-adjustment ISR steps run after the regular
                            ' ISR, whichever variant was chosen above.
                            .d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            '--- Subsidio al Empleo Reglamento #86
                            .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            '-- El Ajuste Anual se calcula con reglamento 86 (ISP copndicaiones Ajuste)
                            .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                            ' IMSS runs after all the ISR and employment-subsidy steps and before
                            ' the credit deductions.
                            .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            '-- DEDUCCIONES POR CREDITOS =============================================
                            .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            ' This deduction takes the balance collection before the annual
                            ' collection, which is the reverse of the argument order used by the
                            ' other six-argument steps.
                            .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                            .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            ' The Infonavit adjustment is called right after the credit step, so
                            ' it runs after the credit has been computed in this pass.
                            .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            ' The deductions from here through the administrative ones each run
                            ' once, in the order of their concept numbers.
                            .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            .d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            '-- DEDUCCIONES DE CARACTER ADMVO 
                            '-- ult mov 8 mar 18
                            .d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            ' These administrative deductions are the last calls inside the
                            ' deductions block.
                            .d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        End If
                        ' The provisions run in operation mode "A" even when the deductions block
                        ' was skipped, because they sit outside that If.
                        .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' c_PERC runs again after all the deductions. In operation mode "A" this is
                    ' its second call, and in any other mode it is the only earnings total.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The deductions total and CHEQ run in both operation modes, and CHEQ is
                    ' called only after both totals in this pass.
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                ' This is the only step called for a worker whose CalcularNomina flag is False.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub
    '========================================================================================
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Dim ua As Integer
        ' The aguinaldo run computes only concept 30 as earnings and then builds the summaries
        ' from it. Its ISR, pension, savings-box and totals steps are a subset of the ones in the
        ' regular payroll.
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    ' Concept 30 is computed first because the sums and the rule check below read
                    ' it.
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    '==== Suma Objetivo AGUI ya que el Proceso Aguinaldo solo lo calcula
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The exempt, deductible and taxable summaries must follow c_PERC, in the same
                    ' order as in the regular payroll.
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The branch is chosen by concept 30's Reglamento value. A value of 80 uses
                    ' the mode-driven ISR variant with no tax-table check, 86 uses the rule-86
                    ' step, and any other value runs neither.
                    If mCONCEPTOS("30").Reglamento = 80 Then
                        ' Values of ISPTProyectaPeriodo other than 1, 2 or 3 leave this run with
                        ' no ISR step.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 '--- Proyeccion de ISR considerando Percepciones Gravadas
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 '--- Proyeccion de ISR considerando Percepciones Gravadas y Subs al Empleo de esta N y Prior Del Mes
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                        '--- Subsidio al Empleo Reglamento #86
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    '-- Esto x las dudas q surgieron NOV 29-2006
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    ' Pension and the savings-box loan are the only deductions in this run, and
                    ' the savings-box loan step is called only here.
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '-- SUMARIOS ================================================================================================
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The final sums repeat c_PERC, presumably so the total reflects the state
                    ' after the deduction steps, and then build the deductions total and CHEQ.
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Unlike the regular payroll, c_DOS_POR_CIENTO_SN_ runs here after CHEQ rather
                    ' than before the final sums.
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '==============================================================================
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '==============================================================================
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The savings-fund run pays out the worker and employer savings-fund amounts and then only
    ''' totals them. It calls no ISR or deduction steps apart from the deductions total.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro       ' 05 FEB 18

        Try
            ' There is no Else branch here, so a worker whose flag is False is left untouched and
            ' c_NO_CALCULADO_INCAPACITADO is not called.
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    '' Resta fondo trabajador - a traves de concepto objetivo
                    '' Calculo Fondo Ahorro
                    '' Resta fondo ahorro empresa - a traves de concepto objetivo
                    '' Suma FATRAB, FAEMPR a Objetivo
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The employer payout follows the worker payout, and p_44Z runs after both,
                    ' with only the worker, the period and the concepts.
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '' Calculo Fondo Ahorro  - DIC 2013
                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' 20 ene 14

                    ' c_PERC is called here and again after the summaries, with no earnings step
                    ' in between.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The PTU run computes the PTU payment, the earnings and exemption sums, the PTU-specific
    ''' rule-86 tax step and pension, and then the totals.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            ' A worker whose flag is False gets c_NO_CALCULADO_INCAPACITADO, as in the regular and
            ' aguinaldo runs.
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' No c_PGR1 taxable summary is called in this run. The PTU tax step follows
                    ' the exemption summaries directly.
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This PTU variant is the only tax step in the run. It is called regardless of
                    ' any Reglamento value or tax table code.
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' As in the aguinaldo run, c_DOS_POR_CIENTO_SN_ runs last, after CHEQ.
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The special-period run computes only concept 29 as earnings and then chooses its tax step
    ''' from concept 29's Reglamento and the period's tax table.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Dim ua As Integer
        Try
            ' There is no Else branch here, so a worker whose flag is False gets no calls at all.
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    '-- AQUI DEBEN APLICARSE LOS REEMBOLSOS UNA VEZ CALCULADOS Y ANTES DE LAS DEDUCCIONES; CAPA 89
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '-- SUMARIOS ===============================================================================================
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The taxable summary is complete before concept 29's rule is checked below,
                    ' in the same order as in the aguinaldo run.
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' A Reglamento of 80 goes through the same tax-table test and mode switch as
                    ' the regular payroll, 86 runs the rule-86 step, and any other value computes
                    ' no tax.
                    If mCONCEPTOS("29").Reglamento = 80 Then
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' An ISPTProyectaPeriodo value outside 1 to 3 skips ISR when the table
                            ' is "99".
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2 '--- Proyeccion de ISR considerando Percepciones Gravadas
                                    .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3 '--- Proyeccion de ISR considerando Percepciones Gravadas y Subs al Empleo de esta N y Prior Del Mes
                                    .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else
                            .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                    ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                        '--- Subsidio al Empleo Reglamento #86
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    '-- DEDUCCIONES POR CREDITOS ==============================================
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_PERC is not repeated after the deductions in this run. It ran once before
                    ' the tax step, and only the deductions total and CHEQ follow.
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '==============================================================================
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '==============================================================================
                End With
            End If
        Catch ex As Exception
            ' Unlike the other entry points, this message carries only the method name, without
            ' the class prefix.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

End Class
