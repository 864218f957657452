' Calculates the vacation-related payroll concepts and a few fixed-amount concepts for one worker
' in one period, working on a shared collection of concepts keyed by code. Each method sets its
' concept's Total, splits it into Exento and Gravado so that Gravado always equals Total minus
' Exento, and usually adds the taxable part to the "PGR1" running total. Because the methods read
' each other's results ("20" and "20A" feed "21" and "20C", and "DVAC" is shared), they depend on
' call order. p_21_PRIMA_VACACIONAL_ hands the uncaptured vacation premium to one of three
' helpers, chosen by gPARAMS02.TipoPrimaVacacional. Every method catches its own exceptions, shows
' the message in a MessageBox and returns no value, so any updates made before a failure stay in
' the collection.
Imports System.Windows.Forms

Partial Public Class CLS_SOLTANEX

    Implements I_FORMULARIO

    ''' <summary>
    ''' Vacation pay ("20"), either from captured input or from the day count already in "DVAC".
    ''' Example: captured Cap1 = 6 and SueldoDiario = 350 give Total 2100, and DVAC gets 6 days;
    ''' when not captured with DVAC.Total = 6, the same 2100 is produced and Cap1 is set back to 6.
    ''' The result feeds PGR1 in full because Exento is forced to zero.
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDiasVac As Double, mDiasSep As Double
            Dim mI_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mI_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mI_Periodo As CLS_PERIODO = mPERIODO

            mDiasVac = 0
            mDiasSep = 0
            ' Captured with zero days and no amount clears the vacation pay and DVAC. Captured with days sets
            ' the pay to days × daily wage, and DVAC mirrors those days.
            If mI_Conceptos("20").Capturado Then
                If mI_Conceptos("20").Cap1 = 0 And mI_Conceptos("20").Cap2 = 0 Then
                    mI_Conceptos("20").Total = 0
                    mI_Conceptos("DVAC").Cap1 = 0
                    mI_Conceptos("DVAC").Total = 0
                ElseIf mI_Conceptos("20").Cap1 <> 0 Then
                    mI_Conceptos("20").Total = mI_Conceptos("20").Cap1 * mI_Trabajador.SueldoDiario
                    mI_Conceptos("DVAC").Cap1 = mI_Conceptos("20").Cap1
                    mI_Conceptos("DVAC").Total = mI_Conceptos("20").Cap1
                ElseIf mI_Conceptos("20").Cap2 <> 0 Then
                    mI_Conceptos("20").Total = mI_Conceptos("20").Cap2
                End If
            Else
                ' Uncaptured pay relies on DVAC.Total having been filled before this call (for
                ' example by p_20A_VAC_NO_DISF_, which adds its days to it); zero or negative days
                ' clear all three fields.
                If mI_Conceptos("DVAC").Total > 0 Then
                    mDiasVac = mI_Conceptos("DVAC").Total
                    ' Both category branches compute the same amount, and Cap2 ends at zero in
                    ' either one because mDiasSep is never changed from zero.
                    If Mid(mI_Periodo.Categoria, 1, 1) = "S" Then
                        mI_Conceptos("20").Total = mI_Trabajador.SueldoDiario * mDiasVac
                        mI_Conceptos("20").Cap1 = mDiasVac
                        mI_Conceptos("20").Cap2 = mDiasSep
                    Else
                        mDiasSep = 0
                        mI_Conceptos("20").Total = mI_Trabajador.SueldoDiario * mDiasVac
                        mI_Conceptos("20").Cap1 = mDiasVac
                        mI_Conceptos("20").Cap2 = mDiasSep
                    End If
                Else
                    mI_Conceptos("20").Total = 0
                    mI_Conceptos("20").Cap1 = 0
                    mI_Conceptos("20").Cap2 = 0
                End If
            End If
            ' Added rather than assigned, so calling this twice in one calculation counts the pay
            ' twice in PGR1.
            mI_Conceptos("PGR1").Total += mI_Conceptos("20").Total
            mI_Conceptos("20").Exento = 0
            mI_Conceptos("20").Gravado = mI_Conceptos("20").Total - mI_Conceptos("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pay for vacation days not taken ("20A"). A captured Cap1 sets the days, and the pay is those
    ''' days times the daily wage; the days are added to DVAC.Total but not to DVAC.Cap1. Captured
    ''' with Cap1 zero clears 20A and DVAC. When not captured, it pays DVAC.Total days at the daily
    ''' wage, so its result depends on whatever DVAC holds at call time.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mI_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mI_Conceptos("20A").Capturado Then
                If mI_Conceptos("20A").Cap1 = 0 Then
                    mI_Conceptos("20A").Total = 0
                    mI_Conceptos("DVAC").Cap1 = 0
                    mI_Conceptos("DVAC").Total = 0
                ElseIf mI_Conceptos("20A").Cap1 <> 0 Then
                    mI_Conceptos("20A").Total = mI_Conceptos("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    mI_Conceptos("DVAC").Total += mI_Conceptos("20A").Cap1
                Else
                    mI_Conceptos("20A").Total = 0
                    mI_Conceptos("DVAC").Total += mI_Conceptos("20A").Cap1
                End If
            Else
                ' Example: DVAC.Total = 4 and SueldoDiario = 350 give Total 1400 and Cap1 4.
                mI_Conceptos("20A").Total = mTRABAJADOR.SueldoDiario * mI_Conceptos("DVAC").Total
                mI_Conceptos("20A").Cap1 = mI_Conceptos("DVAC").Total
            End If
            mI_Conceptos("PGR1").Total += mI_Conceptos("20A").Total

            mI_Conceptos("20A").Exento = 0
            mI_Conceptos("20A").Gravado = mI_Conceptos("20A").Total - mI_Conceptos("20A").Exento
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation bonus ("20B"), reset to zero on every call so that only a captured Cap1 amount
    ''' survives. The whole amount is taxable and goes into PGR1.
    ''' </summary>
    Public Function p_20B_GRATIF_X_VACACIONES(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mI_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mI_Trabajador As CLS_TRABAJADORc = mTRABAJADOR

            mI_Conceptos("20B").Total = 0
            If mI_Conceptos("20B").Capturado Then
                mI_Conceptos("20B").Total = mI_Conceptos("20B").Cap1
            End If

            mI_Conceptos("PGR1").Total += mI_Conceptos("20B").Total
            mI_Conceptos("20B").Exento = 0
            mI_Conceptos("20B").Gravado = mI_Conceptos("20B").Total - mI_Conceptos("20B").Exento

        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day vacation pay ("20C"), computed only for period categories whose first character
    ''' is "S"; for any other category nothing changes, PGR1 included. It must run after
    ''' p_20_VACACIONES_ because it reads "20".Cap1.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mI_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mI_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mI_Periodo As CLS_PERIODO = mPERIODO

            If Mid(mI_Periodo.Categoria, 1, 1) = "S" Then
                Dim mNDia0 As Double
                If mI_Conceptos("20C").Capturado Then
                    ' A captured Cap1 is treated as an amount here, not as days.
                    mI_Conceptos("20C").Total = mI_Conceptos("20C").Cap1
                Else
                    ' Example: 20.Cap1 = 6 days at SueldoDiario 350 gives Total 2100, and
                    ' SEPD.Total grows by 6.
                    mNDia0 = mI_Conceptos("20").Cap1
                    mI_Conceptos("20C").Cap1 = mNDia0
                    mI_Conceptos("20C").Total = mNDia0 * mI_Trabajador.SueldoDiario
                    mI_Conceptos("SEPD").Total += mNDia0
                End If
                mI_Conceptos("PGR1").Total += mI_Conceptos("20C").Total
                mI_Conceptos("20C").Exento = 0
                mI_Conceptos("20C").Gravado = mI_Conceptos("20C").Total - mI_Conceptos("20C").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium ("21"). A captured value is resolved here, and otherwise the work goes to
    ''' the helper chosen by gPARAMS02.TipoPrimaVacacional; any other value leaves 21 unchanged.
    ''' After either path, DPVA takes 21.Cap1 whenever 21.Total is nonzero.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mI_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mI_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mI_Periodo As CLS_PERIODO = mPERIODO
            Dim mI_CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If mI_Conceptos("21").Capturado Then
                ' Captured inputs have a precedence: Cap1 is days at f_pvaca percent of the daily
                ' wage, Cap2 is a percent of the vacation pay already computed in 20 and 20A, and
                ' Cap3 is a fixed amount. Example: Cap1 = 6, wage 350, f_pvaca 25 give 525.
                If mI_Conceptos("21").Cap1 = 0 And mI_Conceptos("21").Cap2 = 0 And mI_Conceptos("21").Cap3 = 0 Then
                    mI_Conceptos("21").Total = 0
                ElseIf mI_Conceptos("21").Cap1 <> 0 Then
                    mI_Conceptos("21").Total = mI_Conceptos("21").Cap1 * mI_Trabajador.SueldoDiario * (mI_Trabajador.f_pvaca / 100)
                ElseIf mI_Conceptos("21").Cap2 <> 0 Then
                    ' Uses the current totals of 20 and 20A, so those concepts must be calculated
                    ' before this one.
                    mI_Conceptos("21").Total = (mI_Conceptos("20").Total + mI_Conceptos("20A").Total) * (mI_Conceptos("21").Cap2 / 100)
                Else
                    mI_Conceptos("21").Total = mI_Conceptos("21").Cap3
                End If

                Dim mExento As Double
                Dim mExento21 As Double
                ' Exemption cap of fifteen daily values, using UMA_Diario when the concept is
                ' flagged Exento_UMA and SalarioMinimoDf otherwise; a daily value of 100 gives
                ' 1500. IIf evaluates both arguments before choosing.
                mExento = IIf(mI_Conceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                mI_Conceptos("EX21").Total = 0
                ' A zero or negative premium skips the exemption logic and leaves EX21, Exento and
                ' Gravado as they were.
                If mI_Conceptos("21").Total > 0 Then
                    If Not mI_CONCEPTOSANUALES Is Nothing Then

                        Dim mAnualConcEx21 As CLS_CONCEPTO
                        mAnualConcEx21 = mI_CONCEPTOSANUALES("EX21")
                        ' With annual accumulations available, only the part of the cap not yet
                        ' used this fiscal year is exempt. At the first period of the year the
                        ' full cap applies.
                        If mI_Periodo.IsAnioInicio Then
                            mExento21 = mExento
                        Else
                            ' The cap and the annual EX21 accumulation are compared as text; when
                            ' they match, nothing is left to exempt, and otherwise the remainder
                            ' is their difference. Example: 1500 − 900 leaves 600.
                            If mExento.ToString = mAnualConcEx21.AcumuladoAnual.ToString Then
                                mExento21 = 0
                            Else
                                mExento21 = mExento - mAnualConcEx21.AcumuladoAnual
                            End If
                        End If

                        ' An accumulation above the cap would give a negative remainder, so it is
                        ' floored at zero.
                        If mExento21 < 0 Then mExento21 = 0

                        ' A premium smaller than the remaining exemption is entirely exempt and
                        ' adds nothing to PGR1.
                        If mExento21 > mI_Conceptos("21").Total Then
                            mI_Conceptos("EX21").Total = mI_Conceptos("21").Total
                            mI_Conceptos("21").Exento = mI_Conceptos("21").Total
                            mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                        Else
                            ' Example: remainder 600 and premium 2000 give Exento 600, Gravado
                            ' 1400, and PGR1 grows by 1400.
                            If mExento21 > 0 Then
                                mI_Conceptos("EX21").Total = mExento21
                                mI_Conceptos("PGR1").Total += (mI_Conceptos("21").Total - mExento21)
                                mI_Conceptos("21").Exento = mExento21
                                mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                            Else
                                mI_Conceptos("EX21").Total = 0
                                mI_Conceptos("21").Exento = 0
                                mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                            End If
                        End If
                    Else
                        ' Without annual data the full cap is applied to this period alone.
                        ' Example: cap 1500 and premium 2000 leave 500 taxable, which is added to
                        ' PGR1.
                        If mI_Conceptos("21").Total > mExento And mI_Conceptos("21").Total > 0 Then
                            mI_Conceptos("EX21").Total = mExento
                            mI_Conceptos("PGR1").Total += (mI_Conceptos("21").Total - mExento)
                            mI_Conceptos("21").Total = mI_Conceptos("21").Total
                            mI_Conceptos("21").Exento = mExento
                            mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                        Else
                            mI_Conceptos("EX21").Total = mI_Conceptos("21").Total
                            mI_Conceptos("21").Exento = mI_Conceptos("21").Total
                            mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                        End If
                    End If
                End If
            Else
                ' primar vacacional proporcional
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mI_Trabajador, mI_Periodo, mI_Conceptos, mI_CONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mI_Trabajador, mI_Periodo, mI_Conceptos, mI_CONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mI_Trabajador, mI_Periodo, mI_Conceptos, mI_CONCEPTOSANUALES)
                End If
            End If
            ' Under the Cap2 and Cap3 inputs, Cap1 is zero, so DPVA is set to zero even though a
            ' premium was paid.
            If mI_Conceptos("21").Total <> 0 Then
                mI_Conceptos("DPVA").Total = mI_Conceptos("21").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium: f_pvaca percent of the vacation days from 20 and 20A at the daily
    ''' wage, or of their amounts when no days were recorded. It then applies the same yearly
    ''' exemption split as the captured path, but it adds nothing to PGR1 or EXEN. It must run after
    ''' both vacation concepts.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mI_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mI_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mI_Periodo As CLS_PERIODO = mPERIODO
            Dim mI_CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim mDiasVac As Double, mExento As Double, mExento21 As Double

            mExento = IIf(mI_Conceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' dias vac ganados 20 + 20A
            mDiasVac = mI_Conceptos("20").Cap1 + mI_Conceptos("20A").Cap1
            If mDiasVac <> 0 Then
                ' Example: 6 + 2 days at wage 350 and f_pvaca 25 give 8 × 350 × 0.25 = 700, and
                ' Cap2 records the percent used.
                mI_Conceptos("21").Total = mDiasVac * mI_Trabajador.SueldoDiario * (mI_Trabajador.f_pvaca / 100)
                mI_Conceptos("21").Cap1 = mDiasVac
                mI_Conceptos("21").Cap2 = mI_Trabajador.f_pvaca
                mI_Conceptos("21").Cap3 = 0
            Else
                ' Amount-based fallback: with 20 and 20A totals of 1000 and 200 and f_pvaca 25,
                ' the premium is 300, and Cap3 keeps the 1200 base.
                mI_Conceptos("21").Total = (mI_Conceptos("20").Total + mI_Conceptos("20A").Total) * (mI_Trabajador.f_pvaca / 100)
                mI_Conceptos("21").Cap1 = 0
                mI_Conceptos("21").Cap2 = mI_Trabajador.f_pvaca
                mI_Conceptos("21").Cap3 = mI_Conceptos("20").Total + mI_Conceptos("20A").Total
            End If

            If Not mI_CONCEPTOSANUALES Is Nothing Then
                Dim mAnualConcEx21 As CLS_CONCEPTO
                mAnualConcEx21 = mI_CONCEPTOSANUALES("EX21")
                If mI_Periodo.IsAnioInicio Then
                    mExento21 = mExento
                Else
                    ' The accumulation is subtracted directly here, with no text comparison; a
                    ' negative result is floored at zero on the next step.
                    mExento21 = mExento - mAnualConcEx21.AcumuladoAnual
                End If

                If mExento21 < 0 Then mExento21 = 0

                If mExento21 > mI_Conceptos("21").Total Then
                    mI_Conceptos("EX21").Total = mI_Conceptos("21").Total
                    mI_Conceptos("21").Exento = mI_Conceptos("21").Total
                    mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                Else
                    If mExento21 > 0 Then
                        mI_Conceptos("EX21").Total = mExento21
                        mI_Conceptos("21").Exento = mExento21
                        mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                    Else
                        mI_Conceptos("EX21").Total = 0
                        mI_Conceptos("21").Exento = 0
                        mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                    End If
                End If
            Else
                If mI_Conceptos("21").Total > mExento And mI_Conceptos("21").Total > 0 Then
                    mI_Conceptos("EX21").Total = mExento
                    mI_Conceptos("21").Exento = mExento
                    mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                Else
                    mI_Conceptos("EX21").Total = mI_Conceptos("21").Total
                    mI_Conceptos("21").Exento = mI_Conceptos("21").Total
                    mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Anniversary premium, paid only when the worker's anniversary, moved into the period's fiscal
    ''' year, falls inside the window that gPARAMS02.Frecuencia_PrimaVac defines. The days and
    ''' percent come from the first dbTIPOSINTEGRACION row matching the worker type and years of
    ''' service. The exempt part EX21 is always added to EXEN at the end, whether or not a premium
    ''' was calculated.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mI_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mI_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mI_Periodo As CLS_PERIODO = mPERIODO
            Dim mI_CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim mFechaAniversario As Date
            Dim mDeterminaPrima As Boolean = False
            Dim mAntig As Double, mExento As Double, mExento21 As Double
            Dim mDiasVac As Integer = 0, mPorPrim As Integer = 0
            Dim mDsTipoIntrg() As DataRow
            Dim mStrFind As String
            Dim mFecPrimaVac As Date = Nothing, mFechaFinPrimaVac As Date = Nothing

            mDeterminaPrima = False
            mExento = IIf(mI_Conceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' An unset FechaIngreso compares equal to Nothing (the minimum Date), so FechaAlta is
            ' used instead.
            mFechaAniversario = IIf(mI_Trabajador.FechaIngreso = Nothing, mI_Trabajador.FechaAlta, mI_Trabajador.FechaIngreso)
            ' A 29 February anniversary moves to the 28th when the period's year is not a leap
            ' year, so the text parse below gets a valid date; the moved date is also the one used
            ' for years of service.
            If mI_Periodo.IsBisiesto = False And mFechaAniversario.Day.ToString = "29" And mFechaAniversario.Month.ToString = "2" Then mFechaAniversario = mFechaAniversario.AddDays(-1)
            ' Builds the anniversary in the period's fiscal year as day/month/year text, parsed
            ' with that exact pattern whatever the machine culture.
            mStrFind = mFechaAniversario.Day.ToString & "/" & mFechaAniversario.Month.ToString & "/" & mI_Periodo.Ejercicio.ToString.Trim

            ' "PA" uses the current period's own dates and always qualifies; any code other than
            ' "PA", "IM" or "FM" leaves mDeterminaPrima false, so no premium is calculated.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                mFecPrimaVac = mI_Periodo.FechaInicial
                mFechaFinPrimaVac = mI_Periodo.FechaFinal
                mDeterminaPrima = True
            End If

            ' "IM" and "FM" use the whole accumulation month, from day 1 to Dias_Mes, but qualify
            ' only in its first or last period respectively. A Dias_Mes past the month's real
            ' length makes the Date constructor throw, and the error ends in the MessageBox.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                mFecPrimaVac = New Date(CInt(mI_Periodo.Ejercicio), CInt(mI_Periodo.MesAcumula), 1)
                mFechaFinPrimaVac = New Date(CInt(mI_Periodo.Ejercicio), CInt(mI_Periodo.MesAcumula), CInt(mI_Periodo.Dias_Mes))
                If mI_Periodo.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then mDeterminaPrima = True
                If mI_Periodo.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then mDeterminaPrima = True
            End If

            ' primar vacacional aniversario
            Dim mFechaAnivEjercicio As Date = DateTime.ParseExact(mStrFind, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            ' The premium is calculated only when the hire date precedes the window and this
            ' year's anniversary lies within it. Otherwise 21 and EX21 keep their previous values,
            ' and that EX21 is still added to EXEN.
            If mDeterminaPrima = True And mFechaAniversario < mFecPrimaVac And mFecPrimaVac <= mFechaAnivEjercicio And mFechaFinPrimaVac >= mFechaAnivEjercicio Then
                ' Years of service are counted up to two months before the period start,
                ' truncated, plus one. Example: hired 10 Mar 2015, period from 1 Mar 2020,
                ' reference date 1 Jan 2020: 1758 days / 365 = 4.8, truncated to 4, giving 5.
                mAntig = (DateDiff(DateInterval.Day, mFechaAniversario, mI_Periodo.FechaInicial.AddMonths(-2))) / 365
                mAntig = Decimal.Truncate(mAntig)
                mAntig = mAntig + 1
                ' Quotes in the worker type are doubled for the DataTable filter, and antiguedad
                ' is matched against the text of mAntig. With no matching row, days and percent
                ' stay zero and the premium becomes zero.
                mDsTipoIntrg = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntig & "'")
                If mDsTipoIntrg.Length > 0 Then
                    mDiasVac = mDsTipoIntrg(0)("dias_vacaciones")
                    mPorPrim = mDsTipoIntrg(0)("porcentaje_prima")
                End If

                ' Example: 12 days at wage 350 with 25 percent give 1050.
                mI_Conceptos("21").Total = mDiasVac * mTRABAJADOR.SueldoDiario * (mPorPrim / 100)
                mI_Conceptos("21").Cap1 = mDiasVac
                If Not mI_CONCEPTOSANUALES Is Nothing Then

                    Dim mAnualConcEx21 As CLS_CONCEPTO
                    mAnualConcEx21 = mI_CONCEPTOSANUALES("EX21")
                    If mI_Periodo.IsAnioInicio Then
                        mExento21 = mExento
                    Else
                        If mExento.ToString.Trim = mAnualConcEx21.AcumuladoAnual.ToString.Trim Then
                            mExento21 = 0
                        Else
                            mExento21 = mExento - mAnualConcEx21.AcumuladoAnual
                        End If
                    End If
                    If mExento21 < 0 Then mExento21 = 0

                    If mExento21 > mI_Conceptos("21").Total Then
                        mI_Conceptos("EX21").Total = mI_Conceptos("21").Total
                        mI_Conceptos("21").Exento = mI_Conceptos("21").Total
                        mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                    Else
                        ' Because mExento21 was floored at zero, these two branches cover every
                        ' remaining case.
                        If mExento21 > 0 Then
                            mI_Conceptos("EX21").Total = mExento21
                            mI_Conceptos("21").Exento = mExento21
                            mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                        ElseIf mExento21 = 0 Then
                            mI_Conceptos("EX21").Total = 0
                            mI_Conceptos("21").Exento = 0
                            mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                        End If
                    End If

                Else
                    ' Only this branch, the one without annual data, adds the taxable excess to
                    ' PGR1.
                    If mI_Conceptos("21").Total > mExento And mI_Conceptos("21").Total > 0 Then
                        mI_Conceptos("EX21").Total = mExento
                        mI_Conceptos("PGR1").Total += (mI_Conceptos("21").Total - mExento)
                        mI_Conceptos("21").Exento = mExento
                        mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                    Else
                        mI_Conceptos("EX21").Total = mI_Conceptos("21").Total
                        mI_Conceptos("21").Exento = mI_Conceptos("21").Total
                        mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                    End If
                End If
            End If
            mI_Conceptos("EXEN").Total += mI_Conceptos("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium entered directly: 21.Total is expected to be set already, and only the exemption
    ''' split is done here. The exempt part is then added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mI_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mI_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mI_Periodo As CLS_PERIODO = mPERIODO
            Dim mI_CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim mExento As Double, mExento21 As Double
            mExento = IIf(mI_Conceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If Not mI_CONCEPTOSANUALES Is Nothing Then
                Dim mAnualConcEx21 As CLS_CONCEPTO
                mAnualConcEx21 = mI_CONCEPTOSANUALES("EX21")
                If mI_Periodo.IsAnioInicio Then
                    mExento21 = mExento
                Else
                    mExento21 = mExento - mAnualConcEx21.AcumuladoAnual
                End If
                If mExento21 < 0 Then mExento21 = 0

                ' When the remainder is zero, EX21 and Exento become zero and the whole total is
                ' taxable.
                If mExento21 > mI_Conceptos("21").Total Then
                    mI_Conceptos("EX21").Total = mI_Conceptos("21").Total
                    mI_Conceptos("21").Exento = mI_Conceptos("21").Total
                    mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                Else
                    mI_Conceptos("EX21").Total = mExento21
                    mI_Conceptos("21").Exento = mExento21
                    mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                End If
            Else
                ' A zero or negative total takes the else branch and is marked exempt in full.
                If mI_Conceptos("21").Total > mExento And mI_Conceptos("21").Total > 0 Then
                    mI_Conceptos("EX21").Total = mExento
                    mI_Conceptos("21").Exento = mExento
                    mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                Else
                    mI_Conceptos("EX21").Total = mI_Conceptos("21").Total
                    mI_Conceptos("21").Exento = mI_Conceptos("21").Total
                    mI_Conceptos("21").Gravado = mI_Conceptos("21").Total - mI_Conceptos("21").Exento
                End If
            End If
            mI_Conceptos("EXEN").Total += mI_Conceptos("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus ("22"): the first nonzero of Cap1, Cap2 and Cap3 becomes the total. When
    ''' all three are zero, Total is not reset, and whatever it already holds is still added to PGR1
    ''' as taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mI_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mI_Conceptos("22").Cap1 <> 0 Then
                mI_Conceptos("22").Total = mI_Conceptos("22").Cap1
            ElseIf mI_Conceptos("22").Cap2 <> 0 Then
                mI_Conceptos("22").Total = mI_Conceptos("22").Cap2
            ElseIf mI_Conceptos("22").Cap3 <> 0 Then
                mI_Conceptos("22").Total = mI_Conceptos("22").Cap3
            End If
            mI_Conceptos("PGR1").Total += mI_Conceptos("22").Total
            mI_Conceptos("22").Exento = 0
            mI_Conceptos("22").Gravado = mI_Conceptos("22").Total - mI_Conceptos("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compensation ("23"): Cap1 is a direct amount; otherwise Cap2 is a 30-day amount prorated by
    ''' the days in DNOM.Total. Example: 3000 / 30 × 15 = 1500. With both inputs zero, the existing
    ''' Total is kept and added to PGR1.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mI_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mI_Conceptos("23").Cap1 <> 0 Then
                mI_Conceptos("23").Total = mI_Conceptos("23").Cap1
            ElseIf mI_Conceptos("23").Cap2 <> 0 Then
                mI_Conceptos("23").Total = mI_Conceptos("23").Cap2 / 30 * mI_Conceptos("DNOM").Total
            End If

            mI_Conceptos("PGR1").Total += mI_Conceptos("23").Total
            mI_Conceptos("23").Exento = 0
            mI_Conceptos("23").Gravado = mI_Conceptos("23").Total - mI_Conceptos("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life-insurance concept ("23A"): a captured Cap1 replaces the total; otherwise the existing
    ''' total is kept. In both cases it goes to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_23A_SEGURO_DE_VIDA(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mI_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mI_Conceptos("23A").Capturado Then
                mI_Conceptos("23A").Total = mI_Conceptos("23A").Cap1
            End If

            mI_Conceptos("PGR1").Total += mI_Conceptos("23A").Total
            mI_Conceptos("23A").Exento = 0
            mI_Conceptos("23A").Gravado = mI_Conceptos("23A").Total - mI_Conceptos("23A").Exento

        Catch ex As Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed fund ("24"): the first nonzero of Cap1, Cap2 and Cap3 sets the total, which is not
    ''' added to PGR1.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mI_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mI_Conceptos("24").Cap1 <> 0 Then
                mI_Conceptos("24").Total = mI_Conceptos("24").Cap1
            ElseIf mI_Conceptos("24").Cap2 <> 0 Then
                mI_Conceptos("24").Total = mI_Conceptos("24").Cap2
            ElseIf mI_Conceptos("24").Cap3 <> 0 Then
                mI_Conceptos("24").Total = mI_Conceptos("24").Cap3
            End If

            ' Both Exento and Gravado are zeroed, so the total counts as neither exempt nor
            ' taxable, unlike the other concepts in this file.
            mI_Conceptos("24").Exento = 0
            mI_Conceptos("24").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

End Class
