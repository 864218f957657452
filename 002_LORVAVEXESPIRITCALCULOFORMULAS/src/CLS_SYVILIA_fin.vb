''' <summary>
''' Fills in the settlement pay concepts on top of the base CLS_SYVILIA payroll rules. Each p_ and
''' d_ method takes one or more concepts from mCONCEPTOS by code ("32", "32A", "33", "49Y", "49Z",
''' "51" and others) and sets Total, and sometimes Cap1, on the object it gets back; nothing is
''' returned. ProcesarCalculoFiniquito runs the whole sequence in a fixed order: day counts,
''' ordinary perceptions, settlement perceptions fed by mFINIQUITO, perception and taxable-base
''' totals, balances and savings liquidation, tax, deductions, then net-pay totals. Each method
''' catches its own exceptions and shows them in a message box, so a failing concept does not stop
''' the others.
''' </summary>
Public Class CLS_SYVILIA_fin
    Inherits CLS_SYVILIA

    '///////////////////////////////////////

    Public Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim mt As CLS_CONCEPTO
        Try
            ' The "32" concept object is updated directly; its captured Cap fields, when Capturado
            ' is set, take priority over the values computed from mFINIQUITO.
            mt = mCONCEPTOS("32")

            ' Cap1 is read as a number of days and paid at the daily wage; Cap2 or Cap3 is taken
            ' as a flat amount. The first non-zero field wins. Example: Cap1 = 10 and SueldoDiario
            ' = 300 give Total 3000, and Cap2 is then ignored.
            If mt.Capturado Then
                If mt.Cap1 <> 0 Then
                    mt.Total = mt.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mt.Cap2 <> 0 Then
                    mt.Total = mt.Cap2
                ElseIf mt.Cap3 <> 0 Then
                    mt.Total = mt.Cap3
                Else
                    mt.Total = 0
                End If
            Else
                ' The settlement fields are tried in order: amount, then months counted as 30 days
                ' each, then days. Cap1 always ends up holding the day count. If all three are
                ' zero, neither Cap1 nor Total is written, so their earlier values stay.
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    ' Cap1 is worked back from the amount as days of wage. Example: an amount of
                    ' 9000 with SueldoDiario 300 gives Cap1 = 30.
                    mt.Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mt.Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mt.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    ' Example: IndemnizacionMeses = 3 and SueldoDiario = 300 give Cap1 = 90 and
                    ' Total = 27000.
                    mt.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mt.Cap1 = mFINIQUITO.IndeminizacionDias
                    mt.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            ' Only the message is shown; Total keeps whatever it held when the exception was
            ' thrown.
            MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)
        End Try
    End Function

    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim mConc As CLS_CONCEPTO
        Try
            mConc = mCONCEPTOS("32A")

            ' Same precedence as concept 32: a captured Cap1 counts days at the daily wage, and
            ' Cap2 or Cap3 counts as a direct amount.
            If mConc.Capturado Then
                If mConc.Cap1 <> 0 Then
                    mConc.Total = mConc.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mConc.Cap2 <> 0 Then
                    mConc.Total = mConc.Cap2
                ElseIf mConc.Cap3 <> 0 Then
                    mConc.Total = mConc.Cap3
                Else
                    mConc.Total = 0
                End If
            Else
                ' The same amount, months and days cascade as concept 32, but read from the
                ' Antiguedad fields of mFINIQUITO. Example: AntiguedadDias = 45 at 300 a day gives
                ' Cap1 = 45 and Total = 13500.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mConc.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mConc.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                    mConc.Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    mConc.Total = (mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mConc.Cap1 = mFINIQUITO.AntiguedadDias
                    mConc.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try
    End Function

    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim mt As CLS_CONCEPTO
        Dim ValorSalarioMinimoZona As Double

        Try
            mt = mCONCEPTOS("33")
            ' The zone minimum wage is fetched once here and used to cap the daily wage in both
            ' branches below.
            ValorSalarioMinimoZona = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mt.Capturado Then
                If mt.Cap1 <> 0 Then
                    ' The daily wage is capped at twice the minimum. Example: minimum 200 and
                    ' SueldoDiario 500 make the cap 400, so a captured Cap1 of 12 gives Total
                    ' 4800, not 6000.
                    If mTRABAJADOR.SueldoDiario > (ValorSalarioMinimoZona * 2) Then
                        mt.Total = mt.Cap1 * (ValorSalarioMinimoZona * 2)
                    Else
                        mt.Total = mt.Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mt.Cap2 <> 0 Then
                    mt.Total = mt.Cap2
                ElseIf mt.Cap3 <> 0 Then
                    mt.Total = mt.Cap3
                Else
                    mt.Total = 0
                End If
            Else
                ' Without captured values there is no zero check as in 32 and 32A, so Cap1 and
                ' Total are always overwritten. Total is the capped wage times PrimaAntiguedad
                ' times Antiguedad. Example: capped wage 400, PrimaAntiguedad 12 and Antiguedad 5
                ' give 24000.
                If mTRABAJADOR.SueldoDiario > (ValorSalarioMinimoZona * 2) Then
                    mt.Cap1 = mFINIQUITO.PrimaAntiguedad
                    mt.Total = (ValorSalarioMinimoZona * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mt.Cap1 = mFINIQUITO.PrimaAntiguedad
                    mt.Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try
    End Function

    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mt As CLS_CONCEPTO
        Try
            mt = mCONCEPTOS("49Y")
            CONCEPTOS = mCONCEPTOS
            ' Unlike the 32 and 33 concepts, all three captured fields are taken as direct amounts
            ' here, and none is multiplied by the wage.
            If mt.Capturado Then
                If mt.Cap1 <> 0 Then
                    mt.Total = mt.Cap1
                ElseIf mt.Cap2 <> 0 Then
                    mt.Total = mt.Cap2
                ElseIf mt.Cap3 <> 0 Then
                    mt.Total = mt.Cap3
                Else
                    mt.Total = 0
                End If
            Else

                ' The total is the full balance of saldo "64" when that entry exists. When it does
                ' not, Total is left unchanged.
                If Not mSALDOS("64") Is Nothing Then
                    mt.Total = mSALDOS("64").Saldo
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mt As CLS_CONCEPTO
        Try
            mt = mCONCEPTOS("49Z")
            CONCEPTOS = mCONCEPTOS
            ' Only captured values set this concept. When Capturado is false, Total keeps whatever
            ' value it already held.
            If mt.Capturado Then
                If mt.Cap1 <> 0 Then
                    mt.Total = mt.Cap1
                ElseIf mt.Cap2 <> 0 Then
                    mt.Total = mt.Cap2
                ElseIf mt.Cap3 <> 0 Then
                    mt.Total = mt.Cap3
                Else
                    mt.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANT As CLS_COLLECTION_CONCEPTOS
        Dim LimiteInferior As Double
        Dim Excedente As Double
        Dim CuotaFija As Double
        Dim ISPT As Double
        Dim Credito As Double
        Dim BaseISPT As Double
        Dim mTablaImpuestos113 As CLS_TABLAS_IMPUESTOS
        Dim mTablaImpuestos114 As CLS_TABLAS_IMPUESTOS
        Dim mTablaImpuestos115 As CLS_TABLAS_IMPUESTOS
        Dim mPER As CLS_PERIODO
        Dim ExcedenteXPorciento As Double
        Dim ISPT_SUJETO_A_CREDITO As Double
        Dim IspNeg As Double
        Dim CANTIDAD As Double

        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            mPER = mPERIODO
            ANT = mANUALES

            ' IMP1, CRED, SUBS and SUBN are zeroed first. SUBS and SUBN are not set again in this
            ' method, so they stay zero.
            CONCEPTOS("IMP1").Total = 0
            CONCEPTOS("CRED").Total = 0

            CONCEPTOS("SUBS").Total = 0
            CONCEPTOS("SUBN").Total = 0

            ' The base is the month-to-date taxable income: this run's PGR1 total plus the PGR1
            ' amount already accumulated in the month from mANUALES. The tax is therefore computed
            ' on the whole month, and the tax already withheld is subtracted below.
            BaseISPT = CONCEPTOS("PGR1").Total + ANT("PGR1").AcumuladoMensual 'PERCEPCION GRAVADA
            ' A non-zero PGR1 Cap1 replaces the whole base, including the accumulated part, and
            ' also overwrites the PGR1 total.
            If CONCEPTOS("PGR1").Cap1 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                BaseISPT = CONCEPTOS("PGR1").Cap1
            End If

            mTablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseISPT)
            mTablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseISPT)
            mTablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseISPT)

            LimiteInferior = mTablaImpuestos113.LimiteInferior
            CuotaFija = mTablaImpuestos113.CuotaFija
            ExcedenteXPorciento = mTablaImpuestos113.Excedente / 100
            ' Tax for the bracket is (base − lower limit) × rate + fixed fee, with the rate given
            ' as a percent. Example: base 10000, lower limit 8000, Excedente 20 and CuotaFija 1000
            ' give 2000 × 0.20 + 1000 = 1400.
            ISPT = ((BaseISPT - LimiteInferior) * (ExcedenteXPorciento)) + CuotaFija

            ' The IMP1 already accumulated this month is subtracted so that only the difference is
            ' charged. Example: 1400 − 900 = 500. A captured IMP1 replaces this result with Cap1.
            CONCEPTOS("IMP1").Total = ISPT - ANT("IMP1").AcumuladoMensual
            If CONCEPTOS("IMP1").Capturado Then CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1

            ' The credit is the fixed fee of the table 115 row found for the same base. Like the
            ' tax, it is reduced by the amount already accumulated in the month.
            Credito = mTablaImpuestos115.CuotaFija

            CONCEPTOS("CRED").Total = Credito - ANT("CRED").AcumuladoMensual
            If CONCEPTOS("CRED").Capturado Then CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1

            ' The net tax uses the IMP1 and CRED totals after any captured overrides. Example: 500
            ' − 200 = 300 goes to concept 51. A zero or negative result leaves 51 at zero.
            ISPT_SUJETO_A_CREDITO = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            If ISPT_SUJETO_A_CREDITO > 0 Then
                CONCEPTOS("51").Total = ISPT_SUJETO_A_CREDITO
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = 0
            End If

            ' Both 51 and 51A take their Cap1 values when 51 is flagged as captured; 51A's own
            ' flag is not checked.
            If CONCEPTOS("51").Capturado Then CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
            If CONCEPTOS("51").Capturado Then CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1


        Catch ex As Exception
            ' The worker's Clave is added to the message so the failing employee can be told apart
            ' in batch runs.
            MessageBox.Show("d_51_ISPT_FIN_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs every calculation for one worker's settlement, in order, against the same collections.
    ''' Later steps depend on totals set by earlier ones, so moving a call can change the results.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            With Me
                '***** dias ********
                .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Calculos para el finiquito
                .p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perceptions are totaled, then the exempt and deductible amounts, then the PGR1
                ' taxable base, which d_51_ISPT_FIN_ later reads as its base.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' This call has no leading dot and passes LiqPrestamos together with the literal
                ' "F". It runs after the taxable base is built and before the savings liquidation
                ' concepts.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' The savings fund liquidation concepts are set only here, after the first
                ' perception total has been taken.
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

                ' Tax runs after PGR1 is built and before the tax adjustments that follow.
                .d_51_ISPT_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ runs a second time so that perception totals include the
                ' concepts set after the first call, such as 49Y and 49Z. Deductions are totaled
                ' after all the d_ steps above.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The payment and rounding steps come after the perception and deduction totals
                ' have both been recomputed.
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            ' This catch only sees exceptions that escape a step's own handler. When it fires, the
            ' remaining steps in the sequence are skipped for this worker.
            MessageBox.Show("CLS_SYVILIA_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
