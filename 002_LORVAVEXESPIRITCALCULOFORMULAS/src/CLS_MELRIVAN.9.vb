' Implements the I_FORMULARIO payroll entry points for one worker, with one entry per run type:
' regular payroll, aguinaldo, savings fund, PTU and special period. Each entry first checks
' mTRABAJADOR.CalcularNomina and then calls this instance's concept routines in a fixed sequence.
' The routines share no fields here; they pass work along only through the collections given in,
' mainly mCONCEPTOS. The order of calls matters, as the note on d_79_HorasNoLaboradas shows. Every
' entry catches any exception and shows it in a MessageBox instead of rethrowing it, so a failed
' run returns normally with only the concepts computed before the failure.
Imports LORVAVEX.ESPIRIT.CALCULOS
Imports LORVAVEX.NEGOCIO
Imports System.Windows.Forms

Partial Public Class CLS_MELRIVAN

    Implements I_FORMULARIO


    ''' <summary>
    ''' Regular payroll run and the longest sequence. It calls the c_D day-count routines first,
    ''' then d_79, then the p_ routines, fnAplicaPercepciones, totals, exempt and taxable splits,
    ''' tax, the d_ routines, provisions, and finally the totals again. Routines take different
    ''' argument sets; only some of them receive mANUALES, mSALDOS or mHORAsEXTRAS.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' The Try covers the whole sequence. An exception thrown by any step skips all later
        ' steps. The caller receives no error, only the message box, and mCONCEPTOS keeps whatever
        ' earlier steps already wrote.
        Try
            ' When this flag is False, no concept routine runs and the else branch handles the
            ' worker.
            If mTRABAJADOR.CalcularNomina Then
                ' Villas is only a second reference to Me. Calls through it reach this same
                ' instance and its state, so Villas.x behaves exactly like Me.x.
                Dim Villas As CLS_MELRIVAN
                Villas = Me

                ' The day-count routines run before any amount routine in this sequence. Most of
                ' them receive the full argument set, but c_DPXP_DiasPermisoPaternidad receives
                ' only worker, period and concepts.
                Villas.c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Villas.c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Villas.c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Villas.c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Villas.c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'Recalcular las Horas No Laboradas
                Villas.d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'debe estar antes del sueldo normal

                ' Runs after d_79 and before every other p_ routine. The later p_ routines
                ' therefore execute with the sueldo step already done.
                Villas.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Villas.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Villas.p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Villas.p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Villas.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Villas.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Villas.p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' From here through p_50, most routines receive only worker, period and concepts.
                ' p_10 also gets the overtime collection, and p_21 and p_30 also get mANUALES.
                Villas.p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                Villas.p_10A_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Villas.p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Villas.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Villas.p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Villas.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Villas.p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Villas.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Villas.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Villas.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Villas.p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                Villas.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Villas.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Called without the Villas prefix, but it still runs on this instance. It comes
                ' after every p_ routine and before the first totals pass. It receives the same
                ' "N" flag as the fnAplicaPercepciones and fnAplicaSaldoSyDeducciones calls.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                ' First pass of the percepciones total. It runs before the exempt, taxable and tax
                ' steps. It is called again near the end, after every deduction and provision
                ' step, so the total is rebuilt from the final state of mCONCEPTOS.
                Villas.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The exempt and deductible steps come before c_PGR1_PERCEPCION_GRAVADA_, which
                ' comes before the tax step.
                Villas.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Villas.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Runs after the taxable total and before the tax branch. The True argument is
                ' passed only here; the "N" flag matches the fnAplicaPercepciones call.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                ' Selects the tax routine by the period's table code after trimming spaces. For
                ' example, " 99 " trims to "99" and takes d_51_ISPT_SA_, the only branch that also
                ' receives mANUALES. A code of "9" or "099" takes d_51_ISPT_SegunTabla. If
                ' Tabla_Ispt is Nothing, Trim throws, the Catch shows the error, and no later step
                ' runs.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    Villas.d_51_ISPT_SA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Else
                    Villas.d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Both reglamento steps and the crédito adjustment run after whichever tax branch
                ' was chosen.
                Villas.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Villas.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Villas.d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                Villas.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'usa sdi no solo sueldo
                Villas.d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                Villas.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Villas.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Villas.d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                Villas.d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                Villas.d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Villas.d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Villas.d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Villas.d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                Villas.d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Second call to d_79_HorasNoLaboradas with the same arguments as the first. This
                ' one runs after all the other d_ deductions and before the provisions.
                Villas.d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                ' The provision routines run after every deduction and before the final totals
                ' pass.
                Villas.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Villas.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                Villas.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_DEDU_DEDUCCIONES_ is called only here, after every deduction step.
                ' c_CHEQ_NOMINA_ELECTRONICA2_ and c_DOS_POR_CIENTO_SN_ follow it.
                Villas.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Villas.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Villas.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Clears only the local alias. The instance stays alive because the caller still
                ' holds it.
                Villas = Nothing

            Else
                ' Regular payroll, aguinaldo and PTU all use this routine when CalcularNomina is
                ' False.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The message starts with the class and method name, so the user can tell which run
            ' type failed.
            MessageBox.Show("CLS_MELRIVAN.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Aguinaldo run. It computes a single p_ concept, p_30_AGUINALDO_, then runs the same totals,
    ''' exempt and taxable chain as regular payroll. For tax it uses d_51D_AjusteAnualIspt instead
    ''' of the Tabla_Ispt branch, with d_51x_REGLAMENTO_86_ before it. d_55 is the only other
    ''' deduction step.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then

                With Me

                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    ' First totals pass, after p_30 and before the exempt steps. It is repeated
                    ' once the deduction steps are done.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Runs before d_51D_AjusteAnualIspt, the reverse of the regular run, where the
                    ' reglamento step follows the tax step.
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_MELRIVAN.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Savings-fund run. It computes three p_ concepts and then the totals chain. It has no tax
    ''' step and no c_DOS_POR_CIENTO_SN_ call. Unlike the other run types except the special period,
    ''' it has no else branch, so nothing happens when CalcularNomina is False.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try

            If mTRABAJADOR.CalcularNomina Then
                With Me

                    ' The interest step runs before the worker and company refund steps. All three
                    ' receive the full argument set.
                    .p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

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
            ' Unlike the regular, aguinaldo and PTU messages, this one carries only the method
            ' name.
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' PTU run. It computes p_31_PTU_PAGO_, then the exempt and deductible steps, then d_51_ISPT_
    ''' with no Tabla_Ispt check, then d_51x_REGLAMENTO_86_PTU_. Unlike the other runs, there is no
    ''' percepciones total before the exempt steps and no c_PGR1_PERCEPCION_GRAVADA_ call.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The tax step here receives only worker, period and concepts. It is the plain
                    ' d_51_ISPT_ routine, not either of the regular run's table branches.
                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_MELRIVAN.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Special-period run. It calls no p_ or d_ routine, so it only recomputes totals, the exempt,
    ''' deductible and taxable figures, and c_CHEQ_NOMINA_ELECTRONICA2_ from whatever mCONCEPTOS
    ''' already holds.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me


                    ' This is the only totals pass in this run, before the exempt steps. The other
                    ' runs repeat it at the end.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If

        Catch ex As Exception
            ' When CalcularNomina is False this run does nothing, and on error it shows only the
            ' method name.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub


End Class
