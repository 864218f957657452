' Computes a worker's settlement by running concept formulas, most of them overrides or additions
' to CLS_OBBEREN, on one shared concept collection keyed by code strings. ProcesarCalculoFiniquito
' calls them in a fixed order. Each formula writes a concept's Total and often Cap1. Taxable items
' are split into Exento and Gravado, with exempt amounts written to EX* concepts and taxable
' shares added to PGR1 or PGR2. Later steps read earlier results: 21 reads 20 and 20A, the
' severance exemption split reads 32, 32A and 33, the tax reads PGR1, and the rounding reads TOTA.
' Most formulas catch their own exceptions and show a message box, so one failure does not stop
' the sequence, and later steps see whatever values were already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement overrides of the CLS_OBBEREN formulas. Each method writes Total, Exento and Gravado
''' into the concept collection and adds taxable shares to PGR1 or PGR2.
''' </summary>
Public Class CLS_OBBEREN_fin
    Inherits CLS_OBBEREN
    ''' <summary>
    ''' Handles overtime concepts 10 (double-paid hours), 11 (triple-paid hours), 17 and 18
    ''' (day-based, at twice daily pay). Concepts 10, 17 and 18 share one exemption ceiling of
    ''' GetSalarioMinimo_ × 5 × DOBLES. If daily pay is at or below the base, the whole amount is
    ''' exempt. Otherwise half is exempt up to whatever ceiling earlier concepts left, and the rest
    ''' goes to PGR1.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CCHR As CLS_COLLECTION_CONCEPTOS
        Dim DOBLES As Integer
        Dim SALMIN15VECES As Double, SALMIN5VECES As Double
        Dim MES As CLS_PERIODO
        Dim TR As CLS_TRABAJADOR
        Dim ex As System.Exception
        Try
            CCHR = mCONCEPTOS
            TR = mTRABAJADOR
            MES = mPERIODO

            ' Only 10, 11 and EX10 are reset here, so an uncaptured 17 or 18 keeps whatever Total
            ' the collection already held.
            CCHR("10").Total = 0
            CCHR("11").Total = 0
            CCHR("EX10").Total = 0

            ' Cap1 is the hour count. Below 9 hours the ceiling multiplier is 1, and at 9 or more
            ' it is 2, so Cap1 = 8 gives 1 and Cap1 = 9 gives 2.
            DOBLES = IIf(CCHR("10").Cap1 < 9, 1, 2)

            '--EXENTOS 25% SALARIO MINIMO GENERAL 
            If CCHR("10").Capturado = True Then
                SALMIN15VECES = GetSalarioMinimo_(TR, MES)
                SALMIN5VECES = SALMIN15VECES * 5 * DOBLES  '--- EXENTO POR 5 VECES UMA
                ' The hourly rate is daily pay / 8, doubled. Example: SueldoDiario 400 and Cap1 6
                ' gives 50 × 2 × 6 = 600.
                CCHR("10").Total = (((TR.SueldoDiario / 8) * 2) * CCHR("10").Cap1)
                If TR.SueldoDiario <= SALMIN15VECES Then
                    CCHR("EX10").Total = CCHR("10").Total
                    CCHR("10").Exento = CCHR("10").Total
                    CCHR("10").Gravado = CCHR("10").Total - CCHR("10").Exento
                Else
                    ' Example with base 100 and DOBLES 1, so the ceiling is 500. A total of 600
                    ' has half 300 ≤ 500, giving Exento 300 and PGR1 +300. A total of 1200 has
                    ' half 600 > 500, giving Exento 500 and PGR1 +700.
                    If CCHR("10").Total / 2 <= SALMIN5VECES Then
                        CCHR("EX10").Total = CCHR("10").Total / 2
                        CCHR("PGR1").Total += CCHR("10").Total / 2
                        CCHR("10").Exento = CCHR("10").Total / 2
                        CCHR("10").Gravado = CCHR("10").Total - CCHR("10").Exento
                    Else
                        CCHR("EX10").Total = SALMIN5VECES
                        CCHR("PGR1").Total += CCHR("10").Total - SALMIN5VECES
                        CCHR("10").Exento = SALMIN5VECES
                        CCHR("10").Gravado = CCHR("10").Total - CCHR("10").Exento
                    End If
                End If
            End If

            If CCHR("11").Capturado = True Then
                ' Triple-paid hours get no exemption, and their whole amount goes to PGR1.
                CCHR("11").Total = (((TR.SueldoDiario / 8) * 3) * CCHR("11").Cap1)
                CCHR("PGR1").Total += CCHR("11").Total
                CCHR("11").Exento = 0
                CCHR("11").Gravado = CCHR("11").Total - CCHR("11").Exento
            End If

            If CCHR("17").Capturado Then
                SALMIN15VECES = GetSalarioMinimo_(TR, MES)
                SALMIN5VECES = SALMIN15VECES * 5 * DOBLES  '--- EXENTO POR 5 VECES UMA
                CCHR("17").Total = ((TR.SueldoDiario * 2) * CCHR("17").Cap1)
                If TR.SueldoDiario <= SALMIN15VECES Then
                    CCHR("EX17").Total = CCHR("17").Total
                    CCHR("17").Exento = CCHR("17").Total
                    CCHR("17").Gravado = CCHR("17").Total - CCHR("17").Exento
                Else
                    ' Half of 17 is tested against the ceiling still left after EX10. Example:
                    ' ceiling 500, EX10 300 and a 17 total of 800 give 400 + 300 = 700 > 500, so
                    ' EX17 = 200 and PGR1 +600.
                    If CCHR("17").Total / 2 + CCHR("EX10").Total <= SALMIN5VECES Then
                        CCHR("EX17").Total = CCHR("17").Total / 2
                        CCHR("PGR1").Total += CCHR("17").Total / 2
                        CCHR("17").Exento = CCHR("17").Total / 2
                        CCHR("17").Gravado = CCHR("17").Total - CCHR("17").Exento
                    Else
                        CCHR("EX17").Total = SALMIN5VECES - CCHR("EX10").Total
                        CCHR("PGR1").Total += CCHR("17").Total - CCHR("EX17").Total
                        CCHR("17").Exento = SALMIN5VECES - CCHR("EX10").Total
                        CCHR("17").Gravado = CCHR("17").Total - CCHR("17").Exento
                    End If
                End If
            End If

            If CCHR("18").Capturado Then
                SALMIN15VECES = GetSalarioMinimo_(TR, MES)
                SALMIN5VECES = SALMIN15VECES * 5 * DOBLES  '--- EXENTO POR 5 VECES UMA
                CCHR("18").Total = ((TR.SueldoDiario * 2) * CCHR("18").Cap1)
                If TR.SueldoDiario <= SALMIN15VECES Then
                    CCHR("EX18").Total = CCHR("18").Total
                    CCHR("18").Exento = CCHR("18").Total
                    CCHR("18").Gravado = CCHR("18").Total - CCHR("18").Exento
                Else
                    ' Reads EX17 as it stands in the collection, which this method sets only when
                    ' 17 is captured.
                    If CCHR("18").Total / 2 + CCHR("EX10").Total + CCHR("EX17").Total <= SALMIN5VECES Then
                        CCHR("EX18").Total = CCHR("18").Total / 2
                        CCHR("PGR1").Total += CCHR("18").Total / 2
                        CCHR("18").Exento = CCHR("18").Total / 2
                        CCHR("18").Gravado = CCHR("18").Total - CCHR("18").Exento
                    Else
                        CCHR("EX18").Total = SALMIN5VECES - CCHR("EX10").Total - CCHR("EX17").Total
                        CCHR("PGR1").Total += CCHR("18").Total - CCHR("EX18").Total
                        CCHR("18").Exento = SALMIN5VECES - CCHR("EX10").Total - CCHR("EX17").Total
                        CCHR("18").Gravado = CCHR("18").Total - CCHR("18").Exento
                    End If
                End If
            End If

            ' EXEN is added to, not reset, so it also holds exempt amounts written by other
            ' formulas.
            CCHR("EXEN").Total += CCHR("EX10").Total
            CCHR("EXEN").Total += CCHR("EX17").Total
            CCHR("EXEN").Total += CCHR("EX18").Total
        Catch ex
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation pay (20A). A captured Cap1 is taken as days × daily pay. Otherwise it
    ''' prorates the yearly vacation days over the days since the last anniversary and adds the full
    ''' amount to PGR1. It is fully taxable in both branches, but only the computed branch adds to
    ''' PGR1.
    ''' </summary>
    Function p_20A_VACACIONES_prop_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasVacACTuales As Double
        Dim TOTAL As Integer, BASE As Double
        Dim TOTA As Double, ausentismos As DataTable
        Dim i As Integer
        Try
            If mCONCEPTOS("20A").Capturado Then
                If Not mCONCEPTOS("20A").Cap1 = 0 Then
                    mCONCEPTOS("20A").Total = mCONCEPTOS("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("20A").Exento = 0
                    mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento
                Else
                    mCONCEPTOS("20A").Total = 0
                End If
            Else
                Dim FECHA As Date
                ' The anniversary is taken relative to the current clock date, not the termination
                ' date.
                FECHA = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)

                ausentismos = mTRABAJADOR.GetAusentismos
                If Not ausentismos Is Nothing Then
                    ' The DataTable.Select filter needs date literals inside # delimiters in
                    ' month/day/year form. It counts absence rows of types F, P, X and S between
                    ' the anniversary and the termination date.
                    Dim s = "(fecha_ausentismo>=#" & Format(FECHA, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    Dim rows() As DataRow = ausentismos.Select(s)
                    i = rows.Length
                End If

                ' If termination falls before this anniversary, the start moves back one year so
                ' the range ends at termination.
                If mTRABAJADOR.FechaBaja < FECHA Then
                    FECHA = DateAdd(DateInterval.Year, -1, FECHA)
                End If

                ' Inclusive day count. Example: start Mar 1 and termination Mar 10 gives DateDiff
                ' 9, plus 1 = 10 days.
                TOTAL = DateDiff(DateInterval.Day, FECHA, mTRABAJADOR.FechaBaja) + 1

                ' Yearly entitlement spread per calendar day. Example: 12 days/year over 73 days
                ' gives 2.4 days, which at daily pay 400 is 960.
                DiasVacACTuales = mTRABAJADOR.PrestacionVacaciones / 365
                BASE = DiasVacACTuales * TOTAL  ' FALTA DESCONTAR AUSENTISMOS

                TOTA = BASE * mTRABAJADOR.SueldoDiario
                Dim PrimaVacacional As Double = (TOTA + mCONCEPTOS("20").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                ' Cap1 keeps the computed day count next to the amount.
                mCONCEPTOS("20A").Cap1 = BASE
                mCONCEPTOS("20A").Total = TOTA
                mCONCEPTOS("PGR1").Total += TOTA
                mCONCEPTOS("20A").Exento = 0
                mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_OBBEREN_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium (21). It reads 20 and 20A, so it must run after both. For a captured
    ''' concept, the first non-zero of these wins: Cap1 (days at 25% of daily pay), Cap2 (a fixed
    ''' amount) or Cap3 (a percentage of 20 + 20A). If all three are zero, the Total is 0.
    ''' </summary>
    Public Overrides Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CCHR As CLS_COLLECTION_CONCEPTOS, CCHRA As CLS_COLLECTION_CONCEPTOS
        Dim SALMIN As Double
        Dim MES As CLS_PERIODO
        Dim TR As CLS_TRABAJADOR
        Dim ValorEx As Double 'BASE EXENTA,
        Dim oEx As CLS_CONCEPTO
        Try
            CCHR = mCONCEPTOS
            TR = mTRABAJADOR
            MES = mPERIODO
            CCHRA = mCONCEPTOSANUALES
            ' The exemption ceiling for this concept is 15 × the GetSalarioMinimo_ base.
            SALMIN = GetSalarioMinimo_(TR, MES) * 15
            '---PRIMA VACIONAL

            ' PARA IMPORTAR
            If CCHR("21").Capturado Then
                If Not CCHR("21").Cap1 = 0 Then
                    CCHR("21").Total = CCHR("21").Cap1 * TR.SueldoDiario * 0.25
                ElseIf Not CCHR("21").Cap2 = 0 Then
                    CCHR("21").Total = CCHR("21").Cap2
                ElseIf Not CCHR("21").Cap3 = 0 Then
                    CCHR("21").Total = (CCHR("20A").Total + CCHR("20").Total) * (CCHR("21").Cap3 / 100)
                Else
                    CCHR("21").Total = 0
                End If
            Else
                ' The default is 25% of both vacation amounts, with Cap1 recording the 25.
                ' Example: 20 = 1000 and 20A = 960 gives 490.
                CCHR("21").Total = (CCHR("20").Total + CCHR("20A").Total) * 0.25
                CCHR("21").Cap1 = 25
            End If

            ' With annual data, the ceiling left is SALMIN minus EX21 already accumulated this
            ' year, floored at 0. Example: 1500 − 1200 = 300 against a total of 490 gives Exento
            ' 300 and PGR1 +190.
            If Not CCHRA Is Nothing Then
                oEx = CCHRA("EX21")
                ValorEx = SALMIN - oEx.AcumuladoAnual
                If ValorEx < 0 Then ValorEx = 0
                ' The test is strict, so when ValorEx equals Total the else branch runs and adds 0
                ' to PGR1.
                If ValorEx > CCHR("21").Total Then
                    CCHR("EX21").Total = CCHR("21").Total
                    CCHR("21").Exento = CCHR("21").Total
                    CCHR("21").Gravado = CCHR("21").Total - CCHR("21").Exento
                Else
                    CCHR("EX21").Total = ValorEx
                    CCHR("PGR1").Total += CCHR("21").Total - ValorEx
                    CCHR("21").Exento = ValorEx
                    CCHR("21").Gravado = CCHR("21").Total - CCHR("21").Exento
                End If
            Else
                ' Without annual data, the full SALMIN is the ceiling. A zero or negative Total
                ' takes the else branch and is marked wholly exempt.
                If SALMIN < CCHR("21").Total And CCHR("21").Total > 0 Then
                    CCHR("EX21").Total = SALMIN
                    CCHR("PGR1").Total += CCHR("21").Total - SALMIN
                    CCHR("21").Exento = SALMIN
                    CCHR("21").Gravado = CCHR("21").Total - CCHR("21").Exento
                Else
                    CCHR("EX21").Total = CCHR("21").Total
                    CCHR("21").Exento = CCHR("21").Total
                    CCHR("21").Gravado = CCHR("21").Total - CCHR("21").Exento
                End If
            End If

            CCHR("EXEN").Total += CCHR("EX21").Total
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("PVACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Year-end bonus (30). A captured Cap1 is taken directly as the amount, not as days. Otherwise
    ''' the bonus is prorated from 1 January of the termination year, or from the hire date if that
    ''' is later, minus absence rows. Either way, the amount is then split against a 30 × base
    ''' ceiling.
    ''' </summary>
    Public Overrides Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasAguinaldo As Double, BASE As Double, TOTAL As Integer
        Dim FECHA As Date
        Dim ausentismos As DataTable
        Dim NumDAusentismos As Integer
        Try
            '-- aguinaldo proporcional
            If mCONCEPTOS("30").Capturado Then
                If Not mCONCEPTOS("30").Cap1 = 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else

            ' 1 January of the termination year.
            FECHA = New Date(mTRABAJADOR.FechaBaja.Year, 1, 1)
            ' When the hire date falls within the termination year, counting starts at hire.
            If mTRABAJADOR.FechaIngreso >= FECHA Then
                FECHA = mTRABAJADOR.FechaIngreso
            End If

            ausentismos = mTRABAJADOR.GetAusentismos
            If Not ausentismos Is Nothing Then
                    Dim s = "(fecha_ausentismo>=#" & Format(FECHA, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    Dim rows() As DataRow = ausentismos.Select(s)
                    NumDAusentismos = rows.Length
            End If

                ' Example: start Jan 1 and termination Mar 31 give DateDiff 89. Minus 4 absences
                ' that is 85, plus 1 is 86 days. At 15 bonus days/year that is 15/365 × 86 ≈ 3.53
                ' days of pay.
                TOTAL = DateDiff(DateInterval.Day, FECHA, mTRABAJADOR.FechaBaja)
                TOTAL = TOTAL - NumDAusentismos

                ' A termination before the start date yields zero days.
                If mTRABAJADOR.FechaBaja >= FECHA Then
                    TOTAL += 1
                Else
                    TOTAL = 0
                End If

                DiasAguinaldo = mTRABAJADOR.PrestacionAguinaldo / 365
                Dim tmp = TOTAL
                BASE = DiasAguinaldo * tmp * mTRABAJADOR.SueldoDiario
                mCONCEPTOS("30").Cap1 = DiasAguinaldo * tmp
                mCONCEPTOS("30").Total = BASE
            End If
            ' The ceiling applies to captured and computed amounts alike. The taxable excess goes
            ' to PGR2, and d_51_ISPT_ in this class reads only PGR1.
            Dim SALARIOMIN As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            If mCONCEPTOS("30").Total > SALARIOMIN Then
                mCONCEPTOS("EX30").Total = SALARIOMIN
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total  ' MODIFICADO
                mCONCEPTOS("30").Exento = SALARIOMIN
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' In this branch the PGR2 addition is 0, because EX30 equals the Total.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total  ' MODIFICADO
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_FLAMENCO_fin.p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retirement bonus (32). A captured Cap1 means days × daily pay. Otherwise the first non-zero
    ''' settlement field wins: amount, months (× 30 days) or days. If all are zero, Total is left as
    ''' it was. The exempt split is done later, in c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Function p_32_GRATIFICACION_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            If mCONCEPTOS("32").Capturado Then
                If Not mCONCEPTOS("32").Cap1 = 0 Then
                    mCONCEPTOS("32").Total = mCONCEPTOS("32").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    mCONCEPTOS("32").Total = 0
                End If
            Else
                If Not mFINIQUITO.IndemnizacionMonto = 0 Then
                    ' Days are back-computed from the amount. With Double division, a zero
                    ' SueldoDiario yields Infinity or NaN rather than an exception.
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf Not mFINIQUITO.IndemnizacionMeses = 0 Then
                    ' Example: 3 months gives 90 days, which at daily pay 400 is 36000.
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTOS("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf Not mFINIQUITO.IndeminizacionDias = 0 Then
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_FLAMENCO_fin.p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same precedence as 32, using the Antiguedad fields of the settlement.
    ''' </summary>
    Function p_32A_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            If mCONCEPTOS("32A").Capturado Then
                If Not mCONCEPTOS("32A").Cap1 = 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else
                If Not mFINIQUITO.AntiguedadMonto = 0 Then
                    mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("32A").Total = mFINIQUITO.AntiguedadMonto
                ElseIf Not mFINIQUITO.AntiguedadMeses = 0 Then
                    mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    mCONCEPTOS("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf Not mFINIQUITO.AntiguedadDias = 0 Then
                    mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTOS("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_FLAMENCO_fin.p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority premium (33). Daily pay is capped at twice the GetSalarioMinimo_ base. Computed
    ''' totals multiply the capped pay by PrimaAntiguedad and by Antiguedad. Example: base 100 gives
    ''' a cap of 200, so daily pay 400 becomes 200, and 200 × 12 × 5 = 12000.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim SALMIN15VECES As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS("33").Capturado Then
                If Not mCONCEPTOS("33").Cap1 = 0 Then
                    If mTRABAJADOR.SueldoDiario > (SALMIN15VECES * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (SALMIN15VECES * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                If mTRABAJADOR.SueldoDiario > (SALMIN15VECES * 2) Then
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = (SALMIN15VECES * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad

                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_FLAMENCO_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sums 32, 32A and 33 into a local value next to a local ceiling of 90 × base × rounded years.
    ''' Nothing is written to the collection.
    ''' </summary>
    Function c_EX32_EXENTOS_INDEMINZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim CCHR As CLS_COLLECTION_CONCEPTOS, CCTR As CLS_TRABAJADORc, ValorEx As Double
        Dim SALMIN As Double
        CCHR = mCONCEPTOS
        CCTR = mTRABAJADOR
        SALMIN = GetSalarioMinimo_(CCTR, mPERIODO) * 90 * Math.Round(CCTR.Antiguedad, 0)
        Try
            ValorEx = CCHR("32").Total + CCHR("32A").Total + CCHR("33").Total
        Catch ex As Exception
            MessageBox.Show("c_EX32_EXENTOS_INDEMINZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund (42). A captured concept or non-zero Cap1 is used as the amount. Otherwise,
    ''' listed departments exit before any concept is written. The rest pay daily pay × percentage ×
    ''' days, capped per day by a monthly limit. The whole fund is exempt, and the same amount is
    ''' copied to 67 and 67A.
    ''' </summary>
    Public Overrides Function p_42_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DEPTO As String
        Dim UMA As Double
        Dim DIAS As Integer
        Dim B_FONDO_PORC As Double
        Dim LIMITE As Double
        Dim TOTAL_FONDO_MES As Double
        Dim CCHR As CLS_COLLECTION_CONCEPTOS, MES As CLS_PERIODO, TR As CLS_TRABAJADOR
        Dim DiasMes As Integer, FONDO As Double
        MES = mPERIODO
        TR = mTRABAJADOR
        CCHR = mCONCEPTOS
        Try
            If CCHR("42").Cap1 <> 0 Or CCHR("42").Capturado = True Then
                FONDO = CCHR("42").Cap1
            Else
                For Each DEPTO In gPARAMS02.NoPagaFondoDepto
                    If DEPTO = TR.ClaveDepartamento.Trim Then Exit Function
                Next
                UMA = GetSalarioMinimo_(TR, MES)
                ' The monthly limit is base × 30 × 10 × 0.13, spread over the days of the period's
                ' starting month. Example: base 100 gives 3900, which over April's 30 days is
                ' 130/day.
                LIMITE = (UMA * 30 * 10) * 0.13
                DiasMes = Date.DaysInMonth(Year(MES.FechaInicial), Month(MES.FechaInicial))
                TOTAL_FONDO_MES = LIMITE / DiasMes
                If TR.TipoTrabajador.Trim = "SA" Then
                    B_FONDO_PORC = gPARAMS02.FondoAhorroSp
                Else
                    B_FONDO_PORC = gPARAMS02.FondoAhorroCp
                End If

                ' Departments 2001 and 2002 get a zero rate, so their fund is 0 but the concepts
                ' are still written.
                If TR.ClaveDepartamento.Trim = "2001" Or TR.ClaveDepartamento.Trim = "2002" Then B_FONDO_PORC = 0

                ' DIAS is an Integer, so the Double sum is rounded on assignment.
                DIAS = CCHR("DVIG").Total + CCHR("DIAS").Total + CCHR("DPEND").Total
                FONDO = TR.SueldoDiario * B_FONDO_PORC * DIAS

                ' Example: daily pay 1200 at 0.13 is 156/day, which exceeds 130, so 15 days give
                ' 130 × 15 = 1950.
                If TR.SueldoDiario * B_FONDO_PORC > TOTAL_FONDO_MES Then
                    FONDO = TOTAL_FONDO_MES * DIAS
                End If
            End If
            ' Concept 67 is read later by d_71_DEVOLUCION_FONDO_AHORRO_. Since EX42 equals the
            ' Total, the PGR1 addition below is always 0.
            CCHR("42").Total = FONDO
            CCHR("67").Total = FONDO
            CCHR("67A").Total = FONDO
            CCHR("EX42").Total = FONDO
            CCHR("EXEN").Total += CCHR("EX42").Total
            CCHR("PGR1").Total += CCHR("42").Total - CCHR("EX42").Total
            CCHR("42").Exento = FONDO
            CCHR("42").Gravado = CCHR("42").Total - CCHR("42").Exento
        Catch ex As Exception
            MessageBox.Show("FONDOAHORRO_ (" & TR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The amount comes only from Cap1. Capturado is not consulted, and a zero Cap1 sets Total to
    ''' 0.
    ''' </summary>
    Public Overrides Function p_47_DEVOLUCION_INTERESES_FONDO_AHORRO_EMPRESA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MES As CLS_PERIODO, CCHR As CLS_COLLECTION_CONCEPTOS
        Dim TR As CLS_TRABAJADORc
        Try
            MES = mPERIODO
            TR = mTRABAJADOR
            CCHR = mCONCEPTOS
            'su monto es mensual, ya que depende de lo que se le devolvio de aguinaldo
            If Not CCHR("47").Cap1 = 0 Then
                CCHR("47").Total = CCHR("47").Cap1
            Else
                CCHR("47").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("p_47_DEVOLUCION_INTERESES_FONDO_AHORRO_EMPRESA_ (" & TR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 47, applied to 47A.
    ''' </summary>
    Public Overrides Function p_47A_DEVOLUCION_INTERESES_FONDO_AHORRO_TRABAJADOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MES As CLS_PERIODO, CCHR As CLS_COLLECTION_CONCEPTOS
        Dim TR As CLS_TRABAJADORc
        Try
            MES = mPERIODO
            TR = mTRABAJADOR
            CCHR = mCONCEPTOS
            'su monto es mensual, ya que depende de lo que se le devolvio de aguinaldo
            If Not CCHR("47A").Cap1 = 0 Then
                CCHR("47A").Total = CCHR("47A").Cap1
            Else
                CCHR("47A").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("p_47A_DEVOLUCION_INTERESES_FONDO_AHORRO_TRABAJADOR_ (" & TR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund refund (71). If Cap1 is non-zero or the concept is captured, Cap1 is used, so a
    ''' captured zero gives 0. Otherwise Cap2 or Cap3 is used if non-zero. Failing those, the refund
    ''' is twice this year's accumulated 67, minus 71 already refunded, plus twice this run's 67.
    ''' Example: 3000 × 2 − 1000 + 500 × 2 = 6000.
    ''' </summary>
    Function d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADOR, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Dim CCHR As CLS_COLLECTION_CONCEPTOS, CCACUM As CLS_COLLECTION_CONCEPTOS, TRC As CLS_TRABAJADOR
        Try
            TRC = mTRABAJADOR
            CCHR = mCONCEPTOS
            CCACUM = mACUMULADOS
            If Not CCHR("71").Cap1 = 0 Or CCHR("71").Capturado Then
                CCHR("71").Total = CCHR("71").Cap1
            ElseIf Not CCHR("71").Cap2 = 0 Then
                CCHR("71").Total = CCHR("71").Cap2
            ElseIf Not CCHR("71").Cap3 = 0 Then
                CCHR("71").Total = CCHR("71").Cap3
            Else
                CCHR("71").Total = CCACUM("67").AcumuladoAnual * 2 - CCACUM("71").AcumuladoAnual
                CCHR("71").Total += CCHR("67").Total * 2
            End If
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Advance year-end bonus (76). Total is written only when the concept is captured; otherwise
    ''' it is left unchanged.
    ''' </summary>
    Function d_76_AGUINALDO_ANTICIPADO_(mTRABAJADOR As CLS_TRABAJADOR, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRC As CLS_TRABAJADOR
        Dim CCHR As CLS_COLLECTION_CONCEPTOS
        Try
            TRC = mTRABAJADOR
            CCHR = mCONCEPTOS

            If CCHR("76").Capturado Then
                If Not CCHR("76").Cap1 = 0 Then
                    CCHR("76").Total = CCHR("76").Cap1
                Else
                    CCHR("76").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_76_AGUINALDO_ANTICIPADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds TOTA to whole units and books the difference in REDO, which is then added to DEDU.
    ''' Math.Round rounds halves to even. Example: 1234.56 becomes 1235 with REDO −0.44, while
    ''' 1234.5 becomes 1234 with REDO 0.5.
    ''' </summary>
    Public Overrides Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CCHR As CLS_COLLECTION_CONCEPTOS, TOTA As Double, DECs As Double
        Try
            CCHR = mCONCEPTOS
            CCHR("REDO").Total = 0
            DECs = Math.Round(CCHR("TOTA").Total, 0)
            TOTA = CCHR("TOTA").Total - DECs
            TOTA = Math.Round(TOTA, 2)
            CCHR("REDO").Total = TOTA
            CCHR("TOTA").Total = DECs
            CCHR("DEDU").Total += CCHR("REDO").Total
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Income tax (51). A captured concept takes Cap1 as its Total. Otherwise the monthly taxable
    ''' base is this run's PGR1 plus PGR1 already accumulated this month. The first non-zero PGR1
    ''' Cap value instead replaces PGR1, and that amount is scaled per day to a month of 30.4166
    ''' days. The tax table row gives lower limit, fixed fee and rate. Tax already withheld this
    ''' month (IMP1) is subtracted, and any result at or below zero clears 51, 51A and IMP1.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CCHR As CLS_COLLECTION_CONCEPTOS
        Dim DIAS As Double '*******==== ULTIMA MODIFICACION ==== 20130925
        Dim ACUMULADO As Double, TRC As CLS_TRABAJADORc
        Dim MES As CLS_PERIODO
        Dim LimiteInferior As Double, CuotaFija As Double
        Dim TablaIsptA As CLS_TABLAS_IMPUESTOS
        Dim IspTotal As Double 'este es el total que hay que retener durante un ejercicio completo (12 meses)
        Dim Excedente As Double
        Dim PorIsp As Double 'ISPT proporcional de acuerdo a caso
        Dim CCACUM As CLS_COLLECTION_CONCEPTOS, DTOTAL As Double

        TRC = mTRABAJADOR
        MES = mPERIODO
        CCHR = mCONCEPTOS
        CCACUM = mANUALES

        Try
            If CCHR("51").Capturado = True Then
                If CCHR("51").Cap1 < 0 Or CCHR("51").Cap1 > 0 Or CCHR("51").Cap1 = 0 Then
                    CCHR("51").Total = CCHR("51").Cap1
                End If
            Else

                ' DIAS is the divisor for the Cap-based bases. A zero DIAS makes those bases
                ' Infinity or NaN.
                DIAS = CCHR("DVIG").Total + CCHR("DIAS").Total + CCHR("DPEND").Total
                DTOTAL = CCACUM("DVIG").AcumuladoMensual + CCACUM("DPEND").AcumuladoMensual + CCACUM("DIAS").AcumuladoMensual

                ACUMULADO = CCHR("PGR1").Total + CCACUM("PGR1").AcumuladoMensual

                If CCHR("PGR1").Cap1 <> 0 Then
                    CCHR("PGR1").Total = CCHR("PGR1").Cap1
                    ACUMULADO = (CCHR("PGR1").Total / DIAS) * 30.4166
                ElseIf CCHR("PGR1").Cap2 <> 0 Then
                    CCHR("PGR1").Total = CCHR("PGR1").Cap2
                    ACUMULADO = (CCHR("PGR1").Total / DIAS) * 30.4166
                ElseIf CCHR("PGR1").Cap3 <> 0 Then
                    CCHR("PGR1").Total = CCHR("PGR1").Cap3
                    ACUMULADO = (CCHR("PGR1").Total / DIAS) * 30.4166
                End If

                TablaIsptA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ACUMULADO)
                LimiteInferior = TablaIsptA.LimiteInferior
                CuotaFija = TablaIsptA.CuotaFija
                Excedente = TablaIsptA.Excedente / 100
                ' Example: base 10000, lower limit 8000, rate 20 and fixed fee 500 give 2000 × 0.2
                ' + 500 = 900. With 300 already withheld, 51 = 600.
                IspTotal = ((ACUMULADO - LimiteInferior) * Excedente) + CuotaFija
                CCHR("IMP1").Total = IspTotal - CCACUM("IMP1").AcumuladoMensual
                PorIsp = CCHR("IMP1").Total

                If PorIsp > 0 Then
                    CCHR("51").Total = PorIsp
                    CCHR("51A").Total = 0
                Else
                    CCHR("51").Total = 0
                    CCHR("51A").Total = 0
                    CCHR("IMP1").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & TRC.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked days (DVIG) come from Cap1 when it is non-zero or captured; otherwise they come from
    ''' the worker's DiasTrabajados.
    ''' </summary>
    Public Overrides Function c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MES As CLS_PERIODO, CCHR As CLS_COLLECTION_CONCEPTOS, TRC As CLS_TRABAJADOR
        Try
            TRC = mTRABAJADOR
            MES = mPERIODO
            CCHR = mCONCEPTOS
            If Not CCHR("DVIG").Cap1 = 0 Or CCHR("DVIG").Capturado Then
                CCHR("DVIG").Total = CCHR("DVIG").Cap1
            Else
                CCHR("DVIG").Total = TRC.DiasTrabajados
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRC.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits one exemption ceiling of base × 90 × rounded years across 32, then 32A, then 33. Each
    ''' concept takes what is left, and the remainder becomes Gravado. Math.Round rounds halves to
    ''' even, so 2.5 years counts as 2. Example: base 100 and 5 years give 45000. Against 30000,
    ''' 20000 and 10000, that exempts 30000, then 15000, then 0.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim A As Integer
        Dim IND32 As Double, IND32A As Double
        Dim IND33 As Double, TOTDESC As Double
        Dim SALMIN As Double
        Dim R32 As Double, R32A As Double, R33 As Double, VASI As Double

        Try
            A = Math.Round(mTRABAJADOR.Antiguedad, 0)
            SALMIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            VASI = SALMIN * 90 * A

            IND32 = mCONCEPTOS("32").Total
            IND32A = mCONCEPTOS("32A").Total
            IND33 = mCONCEPTOS("33").Total
            TOTDESC = IND32 + IND32A + IND33
            R32 = 0
            R32A = 0
            R33 = 0
            ' If the three together fit under the ceiling, all are exempt. If 32 alone reaches it,
            ' 32 takes it all and the others stay 0.
            If TOTDESC <= VASI Then
                R32 = IND32
                R32A = IND32A
                R33 = IND33
            ElseIf IND32 >= VASI Then
                R32 = VASI
            Else
                R32 = IND32
                VASI = VASI - IND32
                If IND32A >= VASI Then
                    R32A = VASI
                Else
                    R32A = IND32A
                    VASI = VASI - IND32A
                    If IND33 >= VASI Then
                        R33 = VASI
                    Else
                        R33 = IND33
                    End If
                End If
            End If

            ' Only the EX* concepts and the Exento/Gravado fields are set here; PGR1 and EXEN are
            ' not touched.
            mCONCEPTOS("EX32").Total = R32
            mCONCEPTOS("EX32A").Total = R32A
            mCONCEPTOS("EX33").Total = R33

            mCONCEPTOS("32").Exento = R32
            mCONCEPTOS("32A").Exento = R32A
            mCONCEPTOS("33").Exento = R33

            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' CHEQ = PERC − DEDU, but only for pay types TARJETA or CHEQUE (trimmed and case-insensitive).
    ''' For other pay types CHEQ is left unchanged.
    ''' </summary>
    Public Overrides Function c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CCHR As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                CCHR = mCONCEPTOS
                CCHR("CHEQ").Total = CCHR("PERC").Total - CCHR("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Returns the most recent hire-date anniversary before today, using the current clock date. It
    ''' builds a day/month/year string and parses it with Convert.ToDateTime, so the parse follows
    ''' the current culture's date order. A 29 February hire becomes the 28th in non-leap years.
    ''' </summary>
    Private Function fnUltimoAniversario(FechaIngreso As Date) As Date
        Dim fenero29 As Integer
        Dim DATESTRING As String
        Dim FECHA_FINAL As Date
        Dim DIAS_ENTRE As Integer
        Dim MES As Integer
        Dim DIA As Integer

        MES = FechaIngreso.Month
        DIA = FechaIngreso.Day

        ' fenero29 is an Integer tested as a Boolean, so 1 means true.
        fenero29 = If(MES = 2 And DIA = 29 AndAlso DateTime.IsLeapYear(DateTime.Now.Year) = False, 1, 0)

        If fenero29 Then
            DATESTRING = CStr(DIA - 1) + "/" + CStr(MES) + "/" + DateTime.Now.Year.ToString
        Else
            DATESTRING = CStr(DIA) + "/" + CStr(MES) + "/" + DateTime.Now.Year.ToString
        End If

        FECHA_FINAL = Convert.ToDateTime(DATESTRING)

        ' DateDiff counts day boundaries, so when the anniversary is today the result is 0 and the
        ' previous year's date is returned. Example: hired 15 June and today is 1 March gives last
        ' year's 15 June.
        DIAS_ENTRE = DateDiff(DateInterval.Day, FECHA_FINAL, DateTime.Now)

        If DIAS_ENTRE > 0 Then
            Return FECHA_FINAL
        Else
            If MES = 2 And DIA = 29 AndAlso DateTime.IsLeapYear(DateTime.Now.Year - 1) = False Then
                fenero29 = 1
            Else
                fenero29 = 0
            End If

            If fenero29 Then
                DATESTRING = CStr(DIA - 1) + "/" + CStr(MES) + "/" + CStr(DateTime.Now.Year - 1)
            Else
                DATESTRING = CStr(DIA) + "/" + CStr(MES) + "/" + CStr(DateTime.Now.Year - 1)
            End If

            FECHA_FINAL = Convert.ToDateTime(DATESTRING)
            Return FECHA_FINAL
        End If

    End Function

    ''' <summary>
    ''' Runs the settlement in dependency order: day counts, then perceptions, then exemptions, then
    ''' the taxable total and tax, then deductions, and finally totals and rounding. Concept codes
    ''' are shared across steps, so moving a call changes what later steps read.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, _
    mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)

        Try
            With Me


                'PRESTACIONES
                .c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERCEPCIONES
                .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '**********---Se cambio nuevamente para que este despues del dvig 20130923
                .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Must follow 20 and 20A, whose Totals it reads.
                .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_BONOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_GRATIFICACION_POR_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Must follow 32, 32A and 33, whose Totals it splits.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_47_DEVOLUCION_INTERESES_FONDO_AHORRO_EMPRESA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_47A_DEVOLUCION_INTERESES_FONDO_AHORRO_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is computed here, before exemptions and tax, and again after all
                ' deductions.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' EXENTOS
                .c_EXEN_ExentosNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'GRAVADOS
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Reads PGR1 as accumulated by the formulas above and by
                ' c_PGR1_PERCEPCION_GRAVADA_.
                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_51B_REGLAMENTO_86(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51C_REGLAMENTO_79(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_52_IMSS_01_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_53A_POLIZA_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_55_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_ANTICIPO_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_57_ANTICIPO_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_64_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65_PRESTAMOS_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_69_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_70_CXC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_70A_DEDUCCION_BLANCOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_70B_DEDUCCION_MOBILIARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_70C_DEDUCCION_ROPERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_70D_DEDUCCION_EQUIPO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_70E_DEDUCCION_CERRAJERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_70F_DESCUENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' The annual collection serves as the accumulated values, and 67 is already set by
                ' p_42_FONDO_AHORRO_.
                .d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_72_DESC_TELEFONOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_73_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_74_FALTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_76_AGUINALDO_ANTICIPADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' This second pass picks up every perception written since the first.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' CHEQ and TOTA are taken before rounding, so the later REDO adjustment to DEDU is
                ' not reflected in CHEQ.
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Must follow c_TOTA_NOMINA_EN_EFECTIVO_, whose Total it rounds.
                .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_2pSn_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_OBBEREN_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
