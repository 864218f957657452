' Computes the settlement (finiquito) part of a payroll run by filling the Total, and in some
' branches Cap1, of the concepts keyed "32", "32A", "33", "49Y" and "49Z", and drives the full
' chain of payroll steps for a settlement. Each concept function looks up its concept in
' mCONCEPTOS and changes that object in place, so its result reaches later steps only through the
' shared collection. When the concept is marked Capturado, the first nonzero of Cap1, Cap2 and
' Cap3 decides the total. Otherwise the function derives the total from the CLS_FINIQUITO amounts
' or from a saldo entry. ProcesarCalculoFiniquito fixes the order: day counts, then percepciones,
' then the taxable and exempt split, then saldos, caja de ahorro, deductions, provisions and final
' payment totals.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_JALSARA_fin
    Inherits CLS_JALSARA


    ''' <summary>
    ''' Captured case: Cap1 counts days priced at the daily wage, while Cap2 and Cap3 are taken as
    ''' ready amounts, in that order of precedence. For example, Cap1 = 90 with SueldoDiario = 300
    ''' gives Total = 27000. Non-captured case: the Indemnizacion fields of the settlement are used
    ''' instead.
    ''' </summary>
    Public Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            ' The concept object is changed in place; nothing is returned, so callers read the
            ' result from mCONCEPTOS.
            mCONCEPTO = mCONCEPTOS.Item("32")
            If mCONCEPTO.Capturado = True Then
                '//aqui va si es capturado
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If

            Else
                ' A fixed amount wins over months and days, and Cap1 is back-derived as the
                ' equivalent number of days. For example, 27000 / 300 gives Cap1 = 90. If all
                ' three settlement fields are zero, neither Cap1 nor Total is touched, so any
                ' earlier values remain.
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTO.Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' Months are converted at 30 days each. For example, IndemnizacionMeses = 3
                    ' with SueldoDiario = 300 gives Cap1 = 90 and Total = 27000.
                    mCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If

            End If

        Catch ex As Exception
            ' The error is only displayed and the function returns normally, so the driver goes on
            ' to the next step. Cap1 may already have been written when Total was not.
            MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same structure and precedence as p_32_GratificacionRetiro, but the non-captured path reads
    ''' the Antiguedad amount, months and days of the settlement and writes concept "32A".
    ''' </summary>
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            mCONCEPTO = mCONCEPTOS.Item("32A")
            If mCONCEPTO.Capturado = True Then
                '//aqui va si es capturado
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If

            Else
                ' Precedence is amount, then months at 30 days, then days. For example,
                ' AntiguedadDias = 20 with SueldoDiario = 300 gives Cap1 = 20 and Total = 6000.
                ' With all three at zero, the concept is left as it was.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    mCONCEPTO.Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' The daily wage used for concept "33" is capped at twice the value returned by
    ''' GetSalarioMinimo_, in both the captured and the derived path.
    ''' </summary>
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim DosSalariosMinimos As Double
        Try

            mCONCEPTO = mCONCEPTOS.Item("33")
            ' The variable holds the single value from GetSalarioMinimo_, and every comparison
            ' below doubles it. With a return of 250 the cap is 500.
            DosSalariosMinimos = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTO.Capturado = True Then
                '//aqui va si es capturado
                If mCONCEPTO.Cap1 <> 0 Then
                    ' A captured Cap1 is priced at the capped wage. With cap 500 and SueldoDiario
                    ' 600, Cap1 = 15 gives 7500. A wage exactly equal to the cap takes the else
                    ' branch, which yields the same figure.
                    If mTRABAJADOR.SueldoDiario > (DosSalariosMinimos * 2) Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * (DosSalariosMinimos * 2)
                    Else
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If

            Else
                'validar si gana mas de dos salarios minimos
                If mTRABAJADOR.SueldoDiario > DosSalariosMinimos * 2 Then
                    ' Cap1 records PrimaAntiguedad, the multiplier, in both branches, not the
                    ' resulting total. With cap 500, PrimaAntiguedad 12 and Antiguedad 5, Total =
                    ' 500 * 12 * 5 = 30000.
                    mCONCEPTO.Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTO.Total = DosSalariosMinimos * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTO.Cap1 = mFINIQUITO.PrimaAntiguedad
                    ' Below the cap the real wage is used. For example, 400 * 12 * 5 = 24000.
                    mCONCEPTO.Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "49Y": captured values are taken as amounts directly, not multiplied by the wage.
    ''' Otherwise the total comes from the saldo keyed "64".
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim conceptosActuales As CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            mCONCEPTO = mCONCEPTOS.Item("49Y")
            conceptosActuales = mCONCEPTOS
            If mCONCEPTO.Capturado = True Then
                '//aqui va si es capturado
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If

            Else
                ' When no saldo "64" entry is found, Total keeps whatever value it already had.
                ' The driver calls this after fnAplicaSaldoSyDeducciones, so the balance read here
                ' is the one held after that call.
                If mSALDOS.Item("64") IsNot Nothing Then
                    mCONCEPTO.Total = mSALDOS.Item("64").Saldo
                End If

            End If

        Catch ex As Exception
            ' Errors from this method are reported under the text d_49Y_LiquidacionCajaAhorro.
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "49Z" is set only when captured, using the first nonzero of Cap1, Cap2 and Cap3 as
    ''' an amount. When it is not captured, Total is left untouched.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim conceptosActuales As CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            mCONCEPTO = mCONCEPTOS.Item("49Z")
            conceptosActuales = mCONCEPTOS
            If mCONCEPTO.Capturado = True Then
                '//aqui va si es capturado
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' All steps share state only through the objects passed in, chiefly the concepts in
    ''' mCONCEPTOS. Moving a call can change which totals it sees from the steps before it.
    ''' </summary>
    Public Overloads Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mFINIQUITO As CLS_FINIQUITO _
                                            , ByVal LiqPrestamos As Boolean _
                                            )
        Try

            With Me
                ' Day-count concepts run first, ahead of every percepcion calculation in this
                ' sequence.
                .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' The seventh-day concept applies only to periods whose trimmed Categoria is
                ' exactly "SEMANAL".
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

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

                ' Only 32, 32A and 33 receive mFINIQUITO, so these are the steps that bring the
                ' settlement's own figures into the concepts.
                .p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                ' This p_32B_GRATIF_RETIRO_ call comes after concepts 32 and 32A have their totals
                ' for this settlement.
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Prima de antigüedad runs after the indemnity concepts and before the
                ' percepciones are summed at c_PERC_PERCEPCIONES_.
                .p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The percepciones sum runs here, before the exempt and taxable split, and runs
                ' again in the provisions block after 49Y and 49Z are set.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Called on Me without the With prefix, passing the caller's LiqPrestamos flag and
                ' the literal "F". It must precede p_49Y, which reads saldo "64".
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' The caja de ahorro liquidation is placed after the taxable split and before the
                ' deductions block.
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

                '//DEDUCCIONES
                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' Deductions follow the tax step and depend on the percepcion and taxable totals
                ' set above.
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

                '//PROVISIONES DE NOMINA
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Provisions and the final percepcion and deduction sums come after every concept
                ' has been set.
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The payment totals, rounding and two-percent steps run last, once the sums above
                ' are final.
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With

        Catch ex As Exception
            ' An exception that reaches here ends the chain at the failing step. Totals written by
            ' earlier steps remain in mCONCEPTOS.
            MessageBox.Show("CLS_JALSARA_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
