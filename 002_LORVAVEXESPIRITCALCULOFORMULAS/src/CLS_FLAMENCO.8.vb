' Computes one worker's payroll for one period by calling a fixed sequence of concept routines,
' with one sequence for each run kind: regular payroll, year-end bonus, savings fund, profit
' sharing and special period. Every routine receives the same worker, period and collection
' objects, so a value one routine writes into a concept is visible to every routine called after
' it, and the order of calls is part of the logic. Each sequence computes perceptions first, then
' perception totals and the exempt and taxable split, then deductions, and then the net-pay
' totals. Each entry point catches any exception, shows it in a message box and returns, so an
' error skips every later step in that sequence.
Imports System.Windows.Forms
Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Settles the deduction concepts after the taxable amounts are known. Only concepts whose
    ''' TipoConcepto, trimmed and upper-cased, equals "D" are touched, so " d" also counts. A
    ''' captured concept takes the first nonzero of Cap1, Cap2 and Cap3 as its Total. A concept that
    ''' is not captured is handed to fnCALCULaSALDoCONCEPTo with the balances and the operation
    ''' code, but only when AplicaSaldos is True and the concept manages a balance. The worker,
    ''' period, annual and overtime arguments are accepted but not read here.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
         ByVal AplicaSaldos As Boolean, _
         ByVal Operacion As String)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            For Each CONCEPTO In mCONCEPTOS
                ' Trim and ToUpper make the match tolerant of padding and case. A concept of any
                ' other type is left exactly as it was.
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If CONCEPTO.Capturado Then
                        ' The captured fields are checked in priority order. For example, Cap1 =
                        ' 0, Cap2 = 150 and Cap3 = 80 gives Total = 150, and Cap3 is never read.
                        ' When all three are zero, Total is forced to 0 rather than left at any
                        ' earlier value.
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        Else
                            If CONCEPTO.Cap2 <> 0 Then
                                CONCEPTO.Total = CONCEPTO.Cap2
                            Else
                                If CONCEPTO.Cap3 <> 0 Then
                                    CONCEPTO.Total = CONCEPTO.Cap3
                                Else
                                    CONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' A balance is applied only to concepts that were not captured. A captured
                        ' amount always wins, even when the concept also manages a balance.
                        If AplicaSaldos Then
                            If CONCEPTO.IsManejaSaldo Then
                                Call fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' This runs for every deduction, captured or not. It clears any exempt and
                    ' taxable amounts, so deductions never carry a tax split.
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            ' The exception is not rethrown. Concepts processed before the failure keep their new
            ' values, and later ones in the loop are left untouched. The caller then continues
            ' with its next step.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Regular payroll sequence, run only when the worker's CalcularNomina flag is True. The order
    ''' is: day counts, individual perceptions, applying the perceptions, perception totals with the
    ''' exempt and taxable split, settling deductions, income-tax withholding, the remaining
    ''' deductions, employer provisions, and finally the totals, net-pay, rounding and percentage
    ''' steps.
    ''' </summary>
    Public Sub ProcesarCalculoNomina _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' The day-count routines come first because they are the only calls before the
                    ' perception routines that use the same arguments. Moving a perception above
                    ' them would run it before the day figures for this period are set.
                    .c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Each perception routine receives the shared concept collection. Only those
                    ' that also take the annual concepts, balances or overtime collection can use
                    ' those sources.
                    .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_06_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_13A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_21A_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_24_LIDER_DE_SERVICIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_24A_LIDER_DE_CALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The "N" operation code is also passed to fnAplicaSaldoSyDeducciones below.
                    .fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' c_PERC_PERCEPCIONES_ is called here and again after the provisions. This
                    ' first call comes before the exempt, deductible and taxable steps, which run
                    ' in that fixed order.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Deductions are settled after the taxable amount and before any withholding
                    ' routine. Balances are enabled with True, and the operation code is "N". Each
                    ' deduction's exempt and taxable amounts are zeroed here.
                    .fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                    ' The table code is trimmed before the comparison, so "99" with padding still
                    ' selects d_51_ISPT_. That routine also receives the annual concepts. Any
                    ' other code uses d_51_ISPT_SegunTabla, which receives only the worker, period
                    ' and concepts.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' The regulation and adjustment routines run after whichever tax routine was
                    ' chosen above, in this fixed order, with the profit-sharing variant last.
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51E_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_58B_CUOTA_SIND_EXT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Routines from here on that take mSALDOS work with the same balance
                    ' collection that fnAplicaSaldoSyDeducciones was given.
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    .d_64A_CAJA_DE_AHORRO_DIC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65D_CLASES_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65E_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65G_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65H_POBLADO_APOYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65I_CxC_HERRAMIENTAS_TRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_65J_CxC_TURIBONOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_66A_CURSO_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_66B_CURSO_FRANCES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_66C_DESC_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The employer provision routines run after all deductions and before the
                    ' final totals.
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This second totals pass comes after every perception, deduction and
                    ' provision routine. The net-pay routines below follow it.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Rounding runs after the net-pay routines, and the percentage routine is the
                    ' last step of the sequence.
                    .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' A worker with CalcularNomina set to False skips the whole sequence, and only
                ' c_NO_CALCULADO_INCAPACITADO runs for them.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The message names the class and the method, unlike the messages in the other entry
            ' points.
            MessageBox.Show("CLS_FLAMENCO.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Year-end bonus sequence. It computes the annual bonus and the aguinaldo, runs the net
    ''' adjustment and then the perception totals with the exempt and taxable split. It then runs
    ''' regulation 86 and the annual tax adjustment d_51D_AjusteAnualIspt, which receives every
    ''' collection. fnAplicaPercepciones and fnAplicaSaldoSyDeducciones are not called, so captured
    ''' deduction amounts and balances are not applied in this run.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_03_BONIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Perception totals are computed a second time after the deductions, and the
                    ' net-pay routine follows.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' As in regular payroll, a worker who is not to be calculated gets only
                ' c_NO_CALCULADO_INCAPACITADO.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Savings-fund sequence: interest, then the worker's refund, then the company's refund, each
    ''' given every collection. The perception totals and the exempt and taxable split follow. No
    ''' deduction routine other than the totals step runs.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' c_PERC_PERCEPCIONES_ runs twice, with only the exempt, deductible and
                    ' taxable steps between the two calls.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This sequence has no Else branch, so a worker with CalcularNomina set to
                    ' False is left completely untouched. The percentage routine that closes the
                    ' other sequences is not called either.
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Profit-sharing sequence: annual bonus, the payment, the guarantee and the compensation, then
    ''' totals, the profit-sharing variant of regulation 86, pension and advance deductions, and the
    ''' net-pay and percentage routines.
    ''' </summary>
    Public Sub ProcesarCalculoPTU _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_03_BONIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_31B_GARANTIA_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_31C_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Unlike the other sequences, c_PGR1_PERCEPCION_GRAVADA_ runs before
                    ' c_PERC_PERCEPCIONES_ and before the exempt and deductible steps. Any routine
                    ' whose input depends on those steps sees their values from before this run.
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                ' Not-calculated workers get c_NO_CALCULADO_INCAPACITADO here as well.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Special-period sequence: only the 28I concept is computed, followed by the perception
    ''' totals, the exempt and taxable split, the deduction totals and the net-pay routine. No
    ''' individual deduction routine runs, and there is no Else branch for workers who are not
    ''' calculated.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    Call .p_28I_Concepto28I_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

End Class
