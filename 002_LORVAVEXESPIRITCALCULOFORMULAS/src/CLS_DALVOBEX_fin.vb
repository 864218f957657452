' Computes a leaving worker's final settlement by adding settlement-specific concept calculations
' to CLS_DALVOBEX and running them, with inherited ones, in a fixed sequence. Every step reads and
' writes the same concept collection, keyed by concept code, so a step sees the totals left by
' earlier steps. Proportional vacations feed the vacation premium, and the indemnity and seniority
' premium feed the shared exemption split. The year-end bonus and vacation premium limit their
' exempt parts with annual accumulations, and the whole sequence depends on call order. Most of
' the settlement methods catch their own errors and show a message box, so one failed step does
' not stop the later ones.
Imports System.Windows.Forms


Public Class CLS_DALVOBEX_fin

    Inherits CLS_DALVOBEX

#Region "Sobre Escritura del dalvobex"
    ''' <summary>
    ''' Proportional vacation pay (concept 20A). A captured value wins over the computed one, and
    ''' Cap1 holds days while Cap2 holds an amount. When nothing is captured, the days from the last
    ''' anniversary to the leave date, inclusive, are paid at PrestacionVacaciones days per 365 days
    ''' of service. The whole amount is left taxable.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lmTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim lmCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            ' Cap1 is checked before Cap2, so when both are set only Cap1 counts (days ×
            ' SueldoDiario). If both are zero the total is 0.
            If lmCONCEPTOS("20A").Capturado Then
                If lmCONCEPTOS("20A").Cap1 <> 0 Then
                    lmCONCEPTOS("20A").Total = lmCONCEPTOS("20A").Cap1 * lmTRABAJADOR.SueldoDiario
                ElseIf lmCONCEPTOS("20A").Cap2 <> 0 Then
                    lmCONCEPTOS("20A").Total = lmCONCEPTOS("20A").Cap2
                Else
                    lmCONCEPTOS("20A").Total = 0

                End If
                '--------------------------------------------------------------------------
                ' 1.2 PERCEPCIONES  
                '     Acumulado de Percepciones
                '-------------------------------------------------------------------------- 
                With lmCONCEPTOS("PGR1")
                    ' PGR1 is accumulated with +=, so it has to start from its earlier value in
                    ' this pass, and running this method twice in one pass would add 20A twice.
                    .Total += lmCONCEPTOS("20A").Total
                End With
                ' Vacation pay gets no exemption here: Exento is forced to 0, so Gravado always
                ' equals Total.
                lmCONCEPTOS("20A").Exento = 0
                lmCONCEPTOS("20A").Gravado = lmCONCEPTOS("20A").Total - lmCONCEPTOS("20A").Exento
            Else
                '-----------------------------------
                'VACACIONES A PROPORCIONAL                         
                'Comparamos la fecha de baja  VS. el ultimo aniversario
                'para saber si tiene derecho a vacaciones                        
                Dim mAniversario As Date
                ' The span starts at the anniversary returned by fnUltimoAniversario for the hire
                ' date, and the next check keeps that start on or before the leave date.
                mAniversario = fnUltimoAniversario(lmTRABAJADOR.FechaIngreso)
                ' A leave date before that anniversary means the current service year began on the
                ' anniversary a year earlier, so the start moves back one year.
                If lmTRABAJADOR.FechaBaja < mAniversario Then
                    'Si es menor, quiere decir que todavia no cumple un año, por lo cual le damos el Aniversario 
                    'del año anterior.

                    mAniversario = DateAdd(DateInterval.Year, -1, mAniversario)
                End If
                ' The +1 counts both the anniversary and the leave date, so leaving on the
                ' anniversary itself gives 1 day, not 0. The week arguments have no effect on a
                ' day interval.
                Dim mDiasProporcionales As Integer = DateDiff(DateInterval.Day, mAniversario, lmTRABAJADOR.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

                ' Example: PrestacionVacaciones 12 and 73 proportional days give 12/365 × 73 = 2.4
                ' days, and at SueldoDiario 500 the base is 1200.
                Dim mFactor As Double = lmTRABAJADOR.PrestacionVacaciones / 365
                Dim mNumeroDiasLaborados As Double = mFactor * mDiasProporcionales

                Dim mBaseVacaciones As Double = mNumeroDiasLaborados * lmTRABAJADOR.SueldoDiario
                '---------------------------------------------
                'calculo de la prima vacacional
                '---------------------------------------------

                Dim mPrima As Double = (mBaseVacaciones + lmCONCEPTOS("20A").Total) * (lmTRABAJADOR.PrestacionPrimaVacacional / 100)
                '//////////////////////////////////////////////////////////////
                'INICIALIZAMOS LOS MONTOS CALCULADOS PARA VACACIONES
                'DESPUES SOLO LOS REPARTIREMOS DE ACUERDO AL RESULTADO 
                '/////////////////////////////////////////////////////////////                            
                lmCONCEPTOS("20A").Cap1 = mNumeroDiasLaborados
                ' Cap1 is overwritten with the computed fractional days just above, so the concept
                ' shows the proportional days next to the amount. Total is replaced with the base
                ' rather than added to it.
                lmCONCEPTOS("20A").Total = mBaseVacaciones
                With lmCONCEPTOS("PGR1")
                    ' The computed base is added to the PGR1 accumulator, the same as in the
                    ' captured branch.
                    .Total += mBaseVacaciones
                End With
                lmCONCEPTOS("20A").Exento = 0
                lmCONCEPTOS("20A").Gravado = lmCONCEPTOS("20A").Total - lmCONCEPTOS("20A").Exento
            End If
        Catch ex As Exception
            ' On an error the concept may be left partly updated. The message names this method,
            ' and the caller goes on with the next step.
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium for the settlement (concept 21). Despite its variable name, ConceptoAnual
    ''' is concept 21 of the period collection, and the annual collection is used only for the EX21
    ''' accumulation. The exempt part is limited to 15 minimum wages less what EX21 already
    ''' accumulated in the year, and the amount over that limit is taxable.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOsANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mFACTOR_DOMINICAL As Double

            With mCONCEPTOsANUALES
                Dim ConceptoAnual As CLS_CONCEPTO = mCONCEPTOS("21")
                ' The exemption limit is 15 times the minimum wage returned by GetSalarioMinimo_.
                ' Example: a wage of 100 gives 1500.
                Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If ConceptoAnual.Capturado Then
                    If ConceptoAnual.Cap1 <> 0 Then
                        ' The daily factor is the sum of the totals of concepts 01, 40, 41, 23 and
                        ' 24 divided by the DVIG total, so DVIG must be nonzero and these concepts
                        ' must already be computed. Example: 3000+200+200+100+0 = 3500 over DVIG 7
                        ' gives 500, and Cap1 2 gives 1000.
                        mFACTOR_DOMINICAL = (mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total + mCONCEPTOS("23").Total + mCONCEPTOS("24").Total) / mCONCEPTOS("DVIG").Total
                        ConceptoAnual.Total = ConceptoAnual.Cap1 * mFACTOR_DOMINICAL * 1.0


                    ElseIf ConceptoAnual.Cap2 <> 0 Then
                        ' Cap2 is taken as a ready amount.
                        ConceptoAnual.Total = ConceptoAnual.Cap2

                    ElseIf ConceptoAnual.Cap3 <> 0 Then
                        Dim mVeces As Double
                        mVeces = ConceptoAnual.Cap3
                        mFACTOR_DOMINICAL = (mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total + mCONCEPTOS("23").Total + mCONCEPTOS("24").Total) / mCONCEPTOS("DVIG").Total
                        ' Cap3 is a multiplier on the vacation days that p_20A left in 20A.Cap1.
                        ' Example: 2.4 days × factor 500 × Cap3 0.25 = 300.
                        ConceptoAnual.Total = mCONCEPTOS("20A").Cap1 * mFACTOR_DOMINICAL * mVeces

                    Else
                        ConceptoAnual.Total = 0

                    End If

                Else
                    mFACTOR_DOMINICAL = (mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total + mCONCEPTOS("23").Total + mCONCEPTOS("24").Total) / mCONCEPTOS("DVIG").Total
                    ' The uncaptured premium is a percentage of the 20A vacation total, so p_20A
                    ' must run first. Example: 1200 × 25/100 = 300.
                    ConceptoAnual.Total = mCONCEPTOS("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                End If

                ' With an annual collection, the limit is the full 15 minimum wages in the period
                ' that starts the year (IsAnioInicio). Otherwise it is what is left after the EX21
                ' annual accumulation. Example: 1500 − 1000 = 500, so a premium of 800 splits into
                ' 500 exempt and 300 taxable.
                If Not mCONCEPTOsANUALES Is Nothing Then

                    Dim ConceptoEXANUAL As CLS_CONCEPTO = .Item("EX21")
                    Dim mExentoAnual As Double = IIf(mPERIODO.IsAnioInicio, mSalarioMinimo, mSalarioMinimo - ConceptoEXANUAL.AcumuladoAnual)
                    ' The remaining exemption is floored at zero, so a limit already used up
                    ' leaves the whole premium taxable instead of giving a negative exemption.
                    mExentoAnual = IIf(mExentoAnual > 0, mExentoAnual, 0)
                    ' When the premium is below the remaining limit, all of it is exempt. When the
                    ' premium equals the limit, the Else branch gives the same result.
                    If mExentoAnual > ConceptoAnual.Total Then
                        ConceptoAnual.Exento = ConceptoAnual.Total
                        ConceptoAnual.Gravado = ConceptoAnual.Total - ConceptoAnual.Exento
                    Else
                        ConceptoAnual.Exento = mExentoAnual
                        ConceptoAnual.Gravado = ConceptoAnual.Total - ConceptoAnual.Exento
                    End If
                Else

                    ' Without an annual collection, the full 15 minimum wages are compared with
                    ' the premium, with no earlier accumulation subtracted.
                    If mSalarioMinimo > ConceptoAnual.Total Then
                        ConceptoAnual.Exento = ConceptoAnual.Total
                        ConceptoAnual.Gravado = ConceptoAnual.Total - ConceptoAnual.Exento
                    Else
                        ConceptoAnual.Exento = mSalarioMinimo
                        ConceptoAnual.Gravado = ConceptoAnual.Total - ConceptoAnual.Exento
                    End If

                End If

                ' The exempt part is copied into the EX21 concept of the period collection,
                ' separate from the annual EX21 read above.
                mCONCEPTOS("EX21").Total = ConceptoAnual.Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Year-end bonus. Captured Cap1 and Cap2 are both taken as amounts here, not as days.
    ''' Otherwise the bonus is prorated from January 1st of the leaving year, or from the
    ''' hire date if that is later.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try and set only in the proportional branch. A captured bonus never
        ' uses it.
        Dim mBaseAguinaldo As Double

        Try
            Dim lmCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lmTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim lmPERIODO As CLS_PERIODO = mPERIODO

            ' Both the captured and the proportional branches fall through to the same exemption
            ' split below.
            If lmCONCEPTOS("30").Capturado Then
                If lmCONCEPTOS("30").Cap1 <> 0 Then
                    lmCONCEPTOS("30").Total = lmCONCEPTOS("30").Cap1
                ElseIf lmCONCEPTOS("30").Cap2 <> 0 Then
                    lmCONCEPTOS("30").Total = lmCONCEPTOS("30").Cap2
                Else
                    lmCONCEPTOS("30").Total = 0

                End If
            Else
                '-----------------------------------
                'AGUINALDO A PROPORCIONAL                         
                '-----------------------------------                

                Dim mFechaComparacion As Date = New Date(lmTRABAJADOR.FechaBaja.Year, 1, 1)
                'Comparar Fecha de Ingreso VS. Fecha de Baja
                If lmTRABAJADOR.FechaIngreso >= mFechaComparacion Then mFechaComparacion = lmTRABAJADOR.FechaIngreso
                ' Each matching absence row counts as one day off the proportional days. Without
                ' an absence table the count stays 0.
                Dim mAusentismos As DataTable = lmTRABAJADOR.GetAusentismos
                Dim drAusentismos() As DataRow
                Dim mFilter As String
                Dim mDiasAusentismo As Integer
                If Not mAusentismos Is Nothing Then
                    ' DataTable expressions take dates as #MM/dd/yyyy# literals, so the format is
                    ' fixed regardless of culture. Both ends of the range are inclusive, and only
                    ' absence types F, P, X and S are counted.
                    mFilter = "(fecha_ausentismo>=#" & Format(mFechaComparacion, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(lmTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    drAusentismos = mAusentismos.Select(mFilter)
                    mDiasAusentismo = drAusentismos.Length
                End If
                ' DateDiff gives the days between the start and the leave date, absences are
                ' subtracted, and the +1 below makes the range inclusive. Example: Jan 1 to Mar 31
                ' of a non-leap year gives 89, less 4 absences is 85, plus 1 is 86.
                Dim mDiasProporcionales As Integer = DateDiff(DateInterval.Day, mFechaComparacion, lmTRABAJADOR.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                mDiasProporcionales -= mDiasAusentismo
                ' A leave date before the start date (hire after the leave date) gives zero days,
                ' not a negative count.
                If lmTRABAJADOR.FechaBaja >= mFechaComparacion Then
                    mDiasProporcionales += 1
                Else
                    mDiasProporcionales = 0
                End If
                Dim mFactor As Double

                ' Example: PrestacionAguinaldo 15 gives a factor of 15/365, and 86 days × 15/365 ≈
                ' 3.534 days, which at SueldoDiario 500 is about 1767.12.
                mFactor = CDbl(lmTRABAJADOR.PrestacionAguinaldo / 365)

                Dim mNumeroDiasLaborados As Integer
                mNumeroDiasLaborados = mDiasProporcionales

                mBaseAguinaldo = (mFactor * mNumeroDiasLaborados) * (lmTRABAJADOR.SueldoDiario)
                ' Cap1 receives the fractional bonus days, not the calendar days counted above.
                lmCONCEPTOS("30").Cap1 = mFactor * mNumeroDiasLaborados

                lmCONCEPTOS("30").Total = mBaseAguinaldo

            End If
            ' The exempt limit is 30 minimum wages less the EX30 annual accumulation, floored at
            ' zero. Unlike p_21, there is no check for a missing annual collection, so mANUALES
            ' must be supplied. Example: 3000 − 2000 = 1000.
            Dim mAguinaldoExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            mAguinaldoExento -= mANUALES("EX30").AcumuladoAnual
            mAguinaldoExento = IIf(mAguinaldoExento < 0, 0, mAguinaldoExento)
            ' Example: a bonus of 1767.12 against a limit of 1000 puts 1000 in EX30 and Exento,
            ' and adds the taxable 767.12 to PGR2 and Gravado.
            If lmCONCEPTOS("30").Total > mAguinaldoExento Then
                lmCONCEPTOS("EX30").Total = mAguinaldoExento
                With lmCONCEPTOS("PGR2")
                    .Total += lmCONCEPTOS("30").Total - lmCONCEPTOS("EX30").Total
                End With
                lmCONCEPTOS("30").Exento = mAguinaldoExento
                lmCONCEPTOS("30").Gravado = lmCONCEPTOS("30").Total - lmCONCEPTOS("30").Exento
            Else
                ' A bonus at or below the limit is fully exempt, so PGR2 gains nothing.
                lmCONCEPTOS("EX30").Total = lmCONCEPTOS("30").Total
                With lmCONCEPTOS("PGR2")
                    .Total += lmCONCEPTOS("30").Total - lmCONCEPTOS("EX30").Total
                End With
                lmCONCEPTOS("30").Exento = lmCONCEPTOS("30").Total
                lmCONCEPTOS("30").Gravado = lmCONCEPTOS("30").Total - lmCONCEPTOS("30").Exento
            End If


        Catch ex As Exception
            ' On an error the message names this method, and the split between EX30, PGR2, Exento
            ' and Gravado may be incomplete.
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function

    '************2007****************
    '----------------------------------------------------
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS("32")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    Else
                        .Total = 0

                    End If
                Else

                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' From a ready amount, Cap1 is derived as amount / SueldoDiario, so that
                        ' Cap1 still reads as days.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then

                        ' A month counts as 30 days. Example: 3 months at SueldoDiario 500 give
                        ' Cap1 90 and Total 45000.
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario

                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then

                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seniority premium (concept 33). The daily base is the lower of SueldoDiario and twice the
    ''' minimum wage from GetSalarioMinimo_. Cap1 holds days (captured) or the settlement's
    ''' PrimaAntiguedad (computed), and Cap2 is an amount.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            Dim mSalario As Double
            mSalario = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            'Se compara SE VS. 2 veces salario minimo
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Example: with a minimum wage of 100 and SueldoDiario 500, the base is capped
                    ' at 200, and captured Cap1 20 gives 4000.
                    If mTRABAJADOR.SueldoDiario > (mSalario * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (mSalario * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2

                Else
                    mCONCEPTOS("33").Total = 0

                End If
            Else
                ' prima de antiguedad

                If mTRABAJADOR.SueldoDiario > (mSalario * 2) Then
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    ' Total is base × PrimaAntiguedad × Antiguedad. Example: 200 × 12 × 5 = 12000,
                    ' and a SueldoDiario of 150 (under the cap) gives 150 × 12 × 5 = 9000.
                    mCONCEPTOS("33").Total = ((mSalario * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                End If

            End If
        Catch ex As Exception
            ' On an error the message names this method with a different class name, and concept
            ' 33 may keep an old or partial value.
            MessageBox.Show("CLS_FLAMENCO_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits a shared exemption across indemnity 32, 32A and seniority premium 33, filling them in
    ''' that order. The limit is 90 times gPARAMS02.SalarioMinimoDf for each whole year of
    ''' Antiguedad. This must run after all three concepts have their totals.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'VARIABLES
            '--------------------------------------------------------------------------
            Dim mAntiguedad As Integer = CType(Math.Round(CDbl(mTRABAJADOR.Antiguedad), 0), Integer)
            Dim mSalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
            ' Example: SalarioMinimoDf 100 and 5 years give 45000. An Antiguedad that rounds to 0
            ' gives a limit of 0, so nothing is exempt.
            Dim mExentoDelAno As Double = (mSalarioMinimo * 90) * mAntiguedad

            Dim mTOTAL As Double = mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total
            Dim mAux32 As Double = mCONCEPTOS("32").Total
            Dim mAux32A As Double = mCONCEPTOS("32A").Total
            Dim mAux33 As Double = mCONCEPTOS("33").Total

            Dim mEXENTO32, mEXENTO32A, mEXENTO33 As Double
            mEXENTO32 = 0
            mEXENTO32A = 0
            mEXENTO33 = 0
            ' A combined total of zero or less leaves every exemption at 0.
            If mTOTAL > 0 Then
                If mTOTAL <= mExentoDelAno Then
                    mEXENTO32 = mAux32
                    mEXENTO32A = mAux32A
                    mEXENTO33 = mAux33

                Else
                    ' Whatever 32 leaves of the limit goes to 32A, and the rest goes to 33.
                    ' Example: with a limit of 45000, 32 = 30000, 32A = 0 and 33 = 20000 give
                    ' exemptions of 30000, 0 and 15000, so 5000 of 33 is taxed.
                    If mAux32 >= mExentoDelAno Then
                        mEXENTO32 = mExentoDelAno
                    Else
                        mEXENTO32 = mAux32
                        If mAux32A >= mExentoDelAno - mEXENTO32 Then
                            mEXENTO32A = mExentoDelAno - mEXENTO32
                        Else
                            mEXENTO32A = mAux32A
                            If mAux33 >= mExentoDelAno - mEXENTO32 - mEXENTO32A Then
                                mEXENTO33 = mExentoDelAno - mEXENTO32 - mEXENTO32A
                            Else
                                mEXENTO33 = mAux33
                            End If
                        End If
                    End If
                End If
            Else
                mEXENTO32 = 0
                mEXENTO32A = 0
                mEXENTO33 = 0
            End If

            ' The EX concepts mirror the exempt parts so they can be read by concept code.
            mCONCEPTOS("EX32").Total = mEXENTO32
            mCONCEPTOS("EX32A").Total = mEXENTO32A
            mCONCEPTOS("EX33").Total = mEXENTO33

            mCONCEPTOS("32").Exento = mEXENTO32
            mCONCEPTOS("32A").Exento = mEXENTO32A
            mCONCEPTOS("33").Exento = mEXENTO33


            ' Gravado is always Total − Exento, so the taxable parts of the three concepts add up
            ' to the combined total minus the limit used.
            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the whole settlement calculation on one concept collection, and the order is required.
    ''' The day-count steps come first because p_21 later divides by the DVIG total. Sueldo, bonuses
    ''' and premiums 01, 23, 24, 40 and 41 precede p_21, which adds them up. p_20A precedes p_21,
    ''' which reads 20A's total and days. 32 and 33 precede c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            With Me
                .c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '------------------------------------------------------------
                '   1.1 PERCEPCIONES
                '------------------------------------------------------------
                .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Bonuses 23 and 24 must be computed here, before p_21 reads their totals.
                .p_22_BONoEFICIENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_BONoCUMPLIMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_BONoEXITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_BENEFICIo2009_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Se requiere en la NOM el premio de puntuali y asistencia
                .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Premiums 40 and 41 are also part of the p_21 daily factor.
                .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Agregamos para vacaciones
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' Year-end bonus, computed from hire or January 1 to the leave date, with its
                ' exemption limited by the annual EX30 accumulation from mANUALES.
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The exemption split waits until 32 and 33 are both set, so
                ' c_EXENTOS_INDEMNIZACION_ sees final totals.
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Called with the "F" flag after every settlement perception is computed.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '-----------------------------------------------------------------------------
                '  1.3 EXENTOS POR NOMINA
                '------------------------------------------------------------------------------
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '------------------------------------------------------------
                '  1.3 DEDUCIBLE al impuesto
                '------------------------------------------------------------
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------------------------------------
                ' 1.4 Percepcion Gravada
                '--------------------------------------------------------------------------
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' LiqPrestamos is passed only to this step, together with the "F" flag.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                'Parece ser q el ISPT lo calculan al final de todas las DEDUCCIONES
                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                '2007 agregamos prima que por calculo sale en negativo
                .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                '2007 agregamos flete que por calculo sale en negativo
                .d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ' The deductions run in this fixed sequence after the tax step above.
                .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_59_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65A_ANTICIPO_DE_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65B_LLEGADAS_TARDE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65C_AYUDA_FUNERAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65D_LLEGADA_TARDE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_66_DESCUENTO_HORAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_69_CONSUMO_RESTAURANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_79_TINTORERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '------------------------------------------------------------
                '   10.2 PERCEPCIONES
                '------------------------------------------------------------
                .d_AJUS_AJUSTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ runs a second time after the adjustments step, so the
                ' perceptions total is recomputed after d_AJUS_AJUSTES_.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '------------------------------------------------------------
                '   10.3 DEDUCCIONES
                '------------------------------------------------------------
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '------------------------------------'
                '   10.4 Cheque nomina electronica   '
                '------------------------------------'
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-----------------------------------------------------------
                '  Calculo de 2 % NOMINA
                '-----------------------------------------------------------
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-----------------------------------------------------------
                '  Calculo de Provisiones
                '-----------------------------------------------------------
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The provision steps run last, after the deduction and cheque totals.
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            ' Only errors not caught inside a step reach here, and they stop the remaining steps
            ' in this sequence.
            MessageBox.Show("CLS_DALVOBEX_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
