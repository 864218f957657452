' Computes payroll concept amounts for one worker and period and splits each into an exempt part
' (Exento) and a taxable part (Gravado), writing the results into the concept collection keyed by
' codes such as "10C", "13", "17" and "19". Each p_ method reads its concept's captured inputs
' (Capturado, Cap1, Cap2, Cap3), derives Total, and either adds to shared accumulator items
' ("PGR1", "EX10", "EXEN") with += or overwrites per-concept ones ("EX17", "EX18", "EX19"), so the
' += methods must run once per calculation or the accumulators count twice. Exemption caps come
' from gPARAMS02, choosing UMA_Diario or SalarioMinimoDf from the concept's AplicaUma or
' Exento_UMA flag. p_10C reads the exempt amounts of "10", "17" and "18", so those must be set
' before it runs. The two private helpers return a five-slot array of total, exempt, taxable and
' running exempt sum, and every method reports exceptions in a message box instead of rethrowing.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns a five-element array: slot 0 double pay for the days, slot 1 exempt, slot 2 taxable,
    ''' slot 3 exempt accumulated so far including this amount, slot 4 never written and left 0.
    ''' Example with SueldoDiario 300, Dias 1, base 100, nExentos 1: total 600, cap 500, half 300
    ''' fits, so 300 exempt and 300 taxable; with AcumEx 400, 400+300 exceeds 500, so exempt drops
    ''' to 100, taxable becomes 500 and slot 3 is 500. When Dias is 0 or less every slot is 0, so
    ''' AcumEx is not carried into slot 3. If an exception occurs the function value is never
    ''' assigned and the caller receives Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mTEMP() As Double
        Dim mTRABAJADORr As CLS_TRABAJADORc
        Dim mPERIODOr As CLS_PERIODO
        Dim mUMAxExc As Double
        Dim mTOPEXCENTO As Double
        ReDim mTEMP(4)              'retornar

        Try
            mTRABAJADORr = mTRABAJADOR
            mPERIODOr = mPERIODO
            If Dias > 0 Then

                ' = Dias DESCANSO x SUELDO DIARIO
                mUMAxExc = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Cap is five times the daily base per exempt day; base 100 and nExentos 2 give
                ' 1000.
                mTOPEXCENTO = (mUMAxExc * 5) * nExentos
                ' The paid amount is double the daily wage for each day.
                mTEMP(0) = mTRABAJADORr.SueldoDiario * 2 * Dias
                ' This test always uses SalarioMinimoDf, whatever ExentoUMA chose for the cap; at
                ' or below it the whole amount goes to exempt and slot 2 stays 0.
                If mTRABAJADORr.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mTEMP(1) = mTEMP(0)
                    mTEMP(3) = mTEMP(0)
                Else

                    'reparte a Exento y Gravado segun el caso

                    If mTEMP(0) / 2 <= mTOPEXCENTO Then
                        mTEMP(1) = mTEMP(0) / 2
                        mTEMP(2) = mTEMP(0) / 2
                        mTEMP(3) = mTEMP(0) / 2
                    Else
                        mTEMP(1) = mTOPEXCENTO
                        mTEMP(2) = mTEMP(0) - mTOPEXCENTO
                        mTEMP(3) = mTOPEXCENTO
                    End If
                End If

                'Valida monto acumulado del exento contra el tope
                If AcumEx + mTEMP(3) > mTOPEXCENTO Then
                    mTEMP(1) = mTOPEXCENTO - AcumEx
                    ' When AcumEx already exceeds the cap, the difference is negative; it is
                    ' floored at 0 so the whole total becomes taxable.
                    If mTEMP(1) < 0 Then mTEMP(1) = 0
                    mTEMP(2) = mTEMP(0) - mTEMP(1)
                    mTEMP(3) = mTOPEXCENTO
                Else
                    mTEMP(3) = AcumEx + mTEMP(3)
                End If
            End If

            SUB_DESCANSO_ = mTEMP
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except the nExentos argument is ignored and replaced by the day
    ''' count rounded up, so the cap grows with the days paid. The array layout, the zero result for
    ''' Dias of 0 or less and the Nothing result on an exception are the same.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mTEMP() As Double
        Dim mTRABAJADORr As CLS_TRABAJADORc
        Dim mPERIODOr As CLS_PERIODO
        Dim mUMAxExc As Double
        Dim mTOPEXCENTO As Double
        ReDim mTEMP(4)              'retornar

        Try
            mTRABAJADORr = mTRABAJADOR
            mPERIODOr = mPERIODO
            If Dias > 0 Then

                ' = Dias DESCANSO x SUELDO DIARIO
                mUMAxExc = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Rounds partial days up: Dias 2.5 truncates to 2 with fraction 0.5, giving 3
                ' exempt days; Dias 2 stays 2.
                nExentos = IIf((Dias - Convert.ToDouble(Decimal.Truncate(Dias))) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                mTOPEXCENTO = (mUMAxExc * 5) * nExentos
                mTEMP(0) = mTRABAJADORr.SueldoDiario * 2 * Dias
                If mTRABAJADORr.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mTEMP(1) = mTEMP(0)
                    mTEMP(3) = mTEMP(0)
                Else

                    'reparte a Exento y Gravado segun el caso

                    If mTEMP(0) / 2 <= mTOPEXCENTO Then
                        mTEMP(1) = mTEMP(0) / 2
                        mTEMP(2) = mTEMP(0) / 2
                        mTEMP(3) = mTEMP(0) / 2
                    Else
                        mTEMP(1) = mTOPEXCENTO
                        mTEMP(2) = mTEMP(0) - mTOPEXCENTO
                        mTEMP(3) = mTOPEXCENTO
                    End If
                End If

                'Valida monto acumulado del exento contra el tope
                If AcumEx + mTEMP(3) > mTOPEXCENTO Then
                    mTEMP(1) = mTOPEXCENTO - AcumEx
                    If mTEMP(1) < 0 Then mTEMP(1) = 0
                    mTEMP(2) = mTEMP(0) - mTEMP(1)
                    mTEMP(3) = mTOPEXCENTO
                Else
                    mTEMP(3) = AcumEx + mTEMP(3)
                End If
            End If

            SUB_FESTIVO_ = mTEMP
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured Cap1 replaces Total; when not captured the existing Total is kept. Either way it is
    ''' added to "PGR1" and is fully taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays captured fixed overtime hours at double the hourly rate, taken as SueldoDiario / 7;
    ''' Cap1 3 with SueldoDiario 700 gives 3 × 100 × 2 = 600. When not captured the item is left
    ''' untouched.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("10C").Capturado Then
                            .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                            .Item("10C").Exento = 0
                            .Item("10C").Gravado = 0
                            ' AplicaUma "SI" selects UMA_Diario as the base, any other value
                            ' SalarioMinimoDf; the cap is five bases and is not scaled by hours or
                            ' days.
                            Dim mUMAxExc As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim mTOPEXCENTO As Double = (mUMAxExc * 5)
                            If .Item("10C").Total <> 0 Then
                                ' The low-wage test here compares against the chosen base, and a
                                ' wage at or below it makes the whole amount exempt.
                                If mTRABAJADOR.SueldoDiario <= mUMAxExc Then
                                    .Item("10C").Exento = .Item("10C").Total
                                    .Item("10C").Gravado = 0
                                Else
                                    'reparte a Exento y Gravado segun el caso

                                    If .Item("10C").Total / 2 <= mTOPEXCENTO Then
                                        .Item("10C").Exento = .Item("10C").Total / 2
                                        .Item("10C").Gravado = .Item("10C").Total / 2
                                    Else
                                        .Item("10C").Exento = mTOPEXCENTO
                                        .Item("10C").Gravado = .Item("10C").Total - mTOPEXCENTO
                                    End If

                                    Dim mEXTRAS_EXENTO As Double
                                    ' Exempt amounts already computed for overtime "10" and worked
                                    ' days "17" and "18" count against the same cap; if their sum
                                    ' exceeds it, all of "10C" becomes taxable.
                                    mEXTRAS_EXENTO = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento

                                    If mEXTRAS_EXENTO > mTOPEXCENTO Then
                                        .Item("10C").Exento = 0
                                        .Item("10C").Gravado = .Item("10C").Total
                                    End If

                                End If
                                ' Both exempt accumulators are increased in the low-wage branch as
                                ' well as the split branch, but only when Total is non-zero.
                                .Item("EX10").Total += .Item("10C").Exento
                                .Item("EXEN").Total += .Item("10C").Exento
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 replaces Total, otherwise the prior Total stands. The amount is added to
    ''' "PGR1" and is fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("12").Capturado Then
                        .Item("12").Total = .Item("12").Cap1
                    End If
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the executive compensation only for the company keys listed below. For any other
    ''' company, Total is reset to 0 and Exento and Gravado are not touched. For listed companies, a
    ''' non-zero captured Cap1 is used directly, while a captured Cap3 of 1 with Cap1 zero, or no
    ''' capture at all, triggers the calculation. Any other capture pays 0. Unlike most concepts
    ''' here, the result is not added to "PGR1".
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mUMA As Double
            Dim mTotalDV As Double
            Dim mTotalDaus As Double
            Dim mTotalDiasVig As Double

            Dim mPERIODOr As CLS_PERIODO
            Dim mTRABAJADORr As CLS_TRABAJADORc
            Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS
            mPERIODOr = mPERIODO
            mTRABAJADORr = mTRABAJADOR
            mCONCEPTOSr = mCONCEPTOS
            mUMA = IIf(mCONCEPTOSr.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim mFactor As Double
            Dim mDiasVig As Double
            Dim mPorc As Double
            Dim mFact As Integer
            Dim mDias As Double
            Dim mTopeMensual As Double
            Dim mExento As Double
            mFact = mPERIODOr.Dias
            Dim mTEMP As Double = 0
            ' Total is cleared before any branch, so every path that does not set it ends with 0.
            mCONCEPTOSr.Item("13").Total = mTEMP

            'COMPANIAS CON AJUSTE DEL CALCULO
            If mTRABAJADORr.ClaveCompania.Trim = "001" Or mTRABAJADORr.ClaveCompania.Trim = "002" Or mTRABAJADORr.ClaveCompania.Trim = "003" Or mTRABAJADORr.ClaveCompania.Trim = "004" Or mTRABAJADORr.ClaveCompania.Trim = "005" Then
                Dim mLLAMADA As Boolean = False
                If mCONCEPTOS.Item("13").Capturado() Then
                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1

                        mTEMP = mCONCEPTOS.Item("13").Total
                    ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                        mLLAMADA = True
                    Else
                        mTEMP = 0
                        mCONCEPTOS.Item("13").Total = mTEMP
                    End If
                Else
                    mLLAMADA = True
                End If
                If mLLAMADA Then
                    Dim rw() As DataRow
                    Dim mAPLICA As Boolean = False
                    ' Apostrophes in the worker key are doubled so the key stays one string
                    ' literal inside the DataTable.Select filter.
                    rw = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    If rw.Length > 0 Then
                        ' A missing row or a DBNull in COMP_EJECUTIVA counts as not eligible,
                        ' which leaves mTEMP and Total at 0.
                        mAPLICA = IIf(IsDBNull(rw(0).Item("COMP_EJECUTIVA")) = False, rw(0).Item("COMP_EJECUTIVA"), False)
                    End If
                    If mAPLICA Then
                        ' InStr returns the match position, which is read as True when non-zero;
                        ' the test is a plain substring search of the parameter string. On a match
                        ' the function exits before Exento and Gravado are assigned.
                        If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADORr.ClaveDepartamento.Trim) Then Exit Function
                        If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADORr.ClavePuesto.Trim) Then Exit Function

                        mTotalDiasVig = mCONCEPTOSr.Item("DVIG").Total + mCONCEPTOSr.Item("DVAC").Total + mCONCEPTOSr.Item("SEPD").Total
                        mTotalDV = mCONCEPTOSr.Item("DVAC").Total + mCONCEPTOSr.Item("DIASC").Total + mCONCEPTOSr.Item("DPEND").Total
                        mTotalDaus = mCONCEPTOSr.Item("DAUS").Total
                        ' Days paid = DVIG + DVAC + DIASC + DPEND − DAUS + DIASO, floored at 0 so
                        ' absences never give a negative amount.
                        mDiasVig = mCONCEPTOSr.Item("DVIG").Total + mTotalDV - mTotalDaus
                        mDiasVig += mCONCEPTOSr.Item("DIASO").Total
                        If mDiasVig <= 0 Then mDiasVig = 0

                        mFactor = 0.13
                        ' The cap simplifies to base × 1.3 × days; with base 100 and 15 days it is
                        ' 1950.
                        mTopeMensual = mUMA * 10 * 30 * 0.13 / 30 * (mDiasVig)
                        ' The amount is 13% of daily wage per day: SueldoDiario 1200 for 15 days
                        ' gives 2340, which the cap cuts to 1950. The result is stored in Cap2 as
                        ' well as Total.
                        mTEMP = mTRABAJADORr.SueldoDiario * 0.13 * mDiasVig
                        If mTEMP > mTopeMensual Then mTEMP = mTopeMensual
                        mCONCEPTOSr.Item("13").Cap2 = mTEMP
                        mCONCEPTOSr.Item("13").Total = mTEMP
                    End If
                End If
                ' The whole result is taxable; on the captured path mTEMP holds Cap1, so Gravado
                ' matches Total on every branch that reaches here.
                mCONCEPTOSr.Item("13").Exento = 0
                mCONCEPTOSr.Item("13").Gravado = mTEMP
            End If

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 replaces Total, otherwise the prior Total stands. The amount is added to
    ''' "PGR1" and is fully taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("13A").Capturado Then
                        .Item("13A").Total = .Item("13A").Cap1
                    End If
                    .Item("PGR1").Total += .Item("13A").Total
                    .Item("13A").Exento = 0
                    .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A non-zero Cap1 replaces Total whether or not Capturado is set, and a zero Cap1 keeps the
    ''' prior Total. The amount is added to "PGR1" and is fully taxable.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("14").Cap1 <> 0 Then
                        .Item("14").Total = .Item("14").Cap1
                    End If
                    .Item("PGR1").Total += .Item("14").Total
                    .Item("14").Exento = 0
                    .Item("14").Gravado = .Item("14").Total - .Item("14").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays Cap1 double shifts at twice the daily wage, plus Cap2 as a direct amount; Cap1 1 with
    ''' SueldoDiario 400 and Cap2 50 gives 850. Captured and non-captured cases use the same
    ''' formula, so a zero Cap1 yields 0 before Cap2 is added.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Total += .Item("15").Cap2

                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 days × SueldoDiario sets Total, or Cap2 does when Cap1 is zero; when not
    ''' captured the prior Total stands. The whole amount is exempt, and it is not added to "PGR1".
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap2 is added to whatever Total holds, so when not captured the earlier Total is kept and
    ''' increased by Cap2. The result is added to "PGR1" and is fully taxable.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("16A").Capturado Then
                        .Item("16A").Total = .Item("16A").Cap1
                    End If
                    .Item("16A").Total += .Item("16A").Cap2
                    .Item("PGR1").Total += .Item("16A").Total

                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as "16A": captured Cap1 replaces Total, Cap2 is always added on top, and the
    ''' sum goes to "PGR1" as fully taxable.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("16B").Capturado Then
                        .Item("16B").Total = .Item("16B").Cap1
                    End If
                    .Item("16B").Total += .Item("16B").Cap2
                    .Item("PGR1").Total += .Item("16B").Total
                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as "16A": captured Cap1 replaces Total, Cap2 is always added, and the sum goes
    ''' to "PGR1" as fully taxable.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("17B").Capturado Then
                        .Item("17B").Total = .Item("17B").Cap1
                    End If
                    .Item("17B").Total += .Item("17B").Cap2
                    .Item("PGR1").Total += .Item("17B").Total
                    .Item("17B").Exento = 0
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is always recomputed as Cap1 days × SueldoDiario × 2 plus Cap2, with no Capturado
    ''' check. Half of it is exempt up to five bases when Cap1 is below 2, or up to ten bases
    ''' otherwise. With SueldoDiario 500, base 100 and Cap1 3, Total is 3000 and the half of 1500 is
    ''' cut to 1000 exempt, leaving 2000 taxable. "EX17" is overwritten, not accumulated.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mUMA As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario) * 2 + .Item("17").Cap2
                        .Item("PGR1").Total += .Item("17").Total
                        .Item("17").Exento = 0

                        If .Item("17").Cap1 < 2 Then
                            If .Item("17").Total / 2 > mUMA * 5 Then
                                .Item("17").Exento = mUMA * 5
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        Else
                            If .Item("17").Total / 2 > mUMA * 10 Then
                                .Item("17").Exento = mUMA * 10
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        End If
                        .Item("EX17").Total = .Item("17").Exento
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as p_17: Total is Cap1 × SueldoDiario × 2 + Cap2, and half of it is exempt up to
    ''' five bases below 2 days or ten bases from 2 days. "EX18" is overwritten with the exempt
    ''' part.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mUMA As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                        .Item("PGR1").Total += .Item("18").Total
                        .Item("18").Exento = 0
                        If .Item("18").Cap1 < 2 Then
                            If .Item("18").Total / 2 > mUMA * 5 Then
                                .Item("18").Exento = mUMA * 5
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        Else
                            If .Item("18").Total / 2 > mUMA * 10 Then
                                .Item("18").Exento = mUMA * 10
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        End If
                        .Item("EX18").Total = .Item("18").Exento
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only when Cap1 or Cap2 is non-zero or the item is captured, so a captured item with
    ''' both zero changes nothing. Cap2, a count of Sundays, takes precedence and is paid without
    ''' the exclusion checks. The Cap1 path first drops the worker when the worker's type,
    ''' department or position is in the no-pay lists, or when either rest day is "DOMINGO". The
    ''' result is not added to "PGR1".
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORr As CLS_TRABAJADORc
            Dim mPERIODOr As CLS_PERIODO
            Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS
            mTRABAJADORr = mTRABAJADOR
            mPERIODOr = mPERIODO
            mCONCEPTOSr = mCONCEPTOS

            If mCONCEPTOSr.Item("19").Cap1 <> 0 Or mCONCEPTOSr.Item("19").Cap2 <> 0 Or mCONCEPTOSr.Item("19").Capturado Then
                If mCONCEPTOSr.Item("19").Cap2 <> 0 Then
                    ' Premium = Sundays × SueldoDiario × PrimaDominical; exempt up to one base per
                    ' Sunday. Example: 2 Sundays, SueldoDiario 500, PrimaDominical 0.25 gives 250,
                    ' while the cap is 200, so 200 is exempt and 50 taxable.
                    mCONCEPTOSr.Item("19").Total = mCONCEPTOSr.Item("19").Cap2 * mTRABAJADORr.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim mUMA As Double = IIf(mCONCEPTOSr.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mCONCEPTOSr.Item("19").Total > mUMA * mCONCEPTOSr.Item("19").Cap2 Then
                        mCONCEPTOSr.Item("EX19").Total = mUMA * mCONCEPTOSr.Item("19").Cap2
                        mCONCEPTOSr.Item("19").Exento = mUMA * mCONCEPTOSr.Item("19").Cap2
                        mCONCEPTOSr.Item("19").Gravado = mCONCEPTOSr.Item("19").Total - mCONCEPTOSr.Item("19").Exento
                    Else
                        mCONCEPTOSr.Item("EX19").Total = mCONCEPTOSr.Item("19").Total
                        mCONCEPTOSr.Item("19").Exento = mCONCEPTOSr.Item("19").Total
                        mCONCEPTOSr.Item("19").Gravado = mCONCEPTOSr.Item("19").Total - mCONCEPTOSr.Item("19").Exento
                    End If
                Else
                    If mCONCEPTOSr.Item("19").Cap1 <> 0 Then
                        ' The worker's value is wrapped in commas, so only a whole comma-delimited
                        ' entry of the parameter list matches, not a fragment of another entry.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADORr.TipoTrabajador.Trim & ",") Then
                            ' On exclusion Capturado is cleared and the function exits, leaving
                            ' Total, Exento, Gravado and "EX19" as they were.
                            mCONCEPTOSr.Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADORr.ClaveDepartamento.Trim & ",") Then
                            mCONCEPTOSr.Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADORr.ClavePuesto.Trim & ",") Then
                            mCONCEPTOSr.Item("19").Capturado = False
                            Exit Function
                        End If
                        If mTRABAJADORr.Descanso1.Trim = "DOMINGO" Or mTRABAJADORr.Descanso2.Trim = "DOMINGO" Then
                            mCONCEPTOSr.Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Same calculation as the Cap2 branch, using Cap1 as the Sunday count for
                        ' both the amount and the exemption cap.
                        mCONCEPTOSr.Item("19").Total = mCONCEPTOSr.Item("19").Cap1 * mTRABAJADORr.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim mUMA As Double = IIf(mCONCEPTOSr.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If mCONCEPTOSr.Item("19").Total > mUMA * mCONCEPTOSr.Item("19").Cap1 Then
                            mCONCEPTOSr.Item("EX19").Total = mUMA * mCONCEPTOSr.Item("19").Cap1
                            mCONCEPTOSr.Item("19").Exento = mUMA * mCONCEPTOSr.Item("19").Cap1
                            mCONCEPTOSr.Item("19").Gravado = mCONCEPTOSr.Item("19").Total - mCONCEPTOSr.Item("19").Exento
                        Else
                            mCONCEPTOSr.Item("EX19").Total = mCONCEPTOSr.Item("19").Total
                            mCONCEPTOSr.Item("19").Exento = mCONCEPTOSr.Item("19").Total
                            mCONCEPTOSr.Item("19").Gravado = mCONCEPTOSr.Item("19").Total - mCONCEPTOSr.Item("19").Exento
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

End Class
