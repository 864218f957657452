' Computes the amounts of an employee's final settlement (finiquito) on one shared collection of
' concepts keyed by short codes, and ProcesarCalculoFiniquito runs these steps in a fixed order.
' Each concept carries captured inputs (Cap1 to Cap3 and the Capturado flag) that, when present,
' replace the computed value, plus Total, Exento and Gravado fields. Exempt amounts are also
' written to EX-prefixed concepts and summed into EXEN, while taxable remainders are added to
' PGR1, or to PGR2 for the aguinaldo. Day counters such as DVIG, DAUS and DVAC are filled first
' because the pay, voucher and tax steps read them. Every method here catches its own exceptions
' and shows them in a message box, so a failure leaves whatever fields were already written and
' the caller carries on.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONCEPTOS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.PERIODOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_DISENO_fin
    Inherits CLS_DISENO

    Private OPERACION As String

    ''' <summary>
    ''' CÁLCULO DE HORAS EXTRAS PARA FINIQUITOS
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Período</param>
    ''' <param name="mCONCEPTOS">Conceptos</param>
    ''' <param name="mCONCEPTOSHrs">Tiempo extra</param>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)


        ' Concepts 10, 17 and 18 share one exemption cap of five minimum wages times mDB. Concept
        ' 17 may only use what 10 left of that cap, and 18 only what 10 and 17 left, so the three
        ' blocks depend on running in this order within one call.
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORcListwais As CLS_TRABAJADOR
        Dim miPERIODO As CLS_PERIODO
        Dim mDB As Integer
        Dim mSUELDO_MINIMO As Double
        Dim MTOPEHrs As Double

        Try

            mCOLECCION = mCONCEPTOS
            mTRABAJADORcListwais = mTRABAJADOR
            miPERIODO = mPERIODO

            ' Totals for 10, 11 and EX10 are zeroed up front. An uncaptured concept then reports
            ' zero, and neither the EXEN sum at the end nor the cap checks for 17 and 18 see an
            ' EX10 left from an earlier run.
            mCOLECCION.Item("10").Total = 0.0#
            mCOLECCION.Item("11").Total = 0.0#
            mCOLECCION.Item("EX10").Total = 0.0#

            ' A Cap1 below 9 gives a multiplier of 1, otherwise 2. With a minimum wage of 200 the
            ' cap is 1000 for 8 captured hours and 2000 for 9 or more. An amount-only capture
            ' (Cap1 zero) also gets 1, and the same multiplier is reused for 17 and 18.
            mDB = IIf(mCOLECCION.Item("10").Cap1 < 9, 1, 2)

            If mCOLECCION.Item("10").Capturado Then

                ' The minimum wage comes from GetSalarioMinimo_ for this worker and period, and is
                ' fetched again in the 17 and 18 blocks.
                mSUELDO_MINIMO = GetSalarioMinimo_(mTRABAJADORcListwais, miPERIODO)
                MTOPEHrs = mSUELDO_MINIMO * 5.0# * mDB

                If mCOLECCION.Item("10").Cap1 <> 0.0# Then
                    ' Cap1 is taken as hours paid at double the hourly rate, where the hourly rate
                    ' is the daily wage over 8. A daily wage of 400 and 3 hours give 400 / 8 = 50,
                    ' times 2 = 100, times 3 = 300.
                    mCOLECCION.Item("10").Total = mTRABAJADORcListwais.SueldoDiario / 8.0# * 2.0# * mCOLECCION.Item("10").Cap1
                Else
                    ' With no hours captured, Cap2 is taken as the ready amount.
                    mCOLECCION.Item("10").Total = mCOLECCION.Item("10").Cap2
                End If


                ' A worker earning no more than the minimum wage has the whole amount exempt, and
                ' nothing is added to PGR1. Otherwise half is exempt up to the cap and the taxable
                ' remainder goes to PGR1.
                If mTRABAJADORcListwais.SueldoDiario <= mSUELDO_MINIMO Then
                    mCOLECCION.Item("EX10").Total = mCOLECCION.Item("10").Total
                    mCOLECCION.Item("10").Exento = mCOLECCION.Item("10").Total
                    mCOLECCION.Item("10").Gravado = mCOLECCION.Item("10").Total - mCOLECCION.Item("10").Exento

                ElseIf (mCOLECCION.Item("10").Total / 2) <= MTOPEHrs Then
                    ' Half fits under the cap: a total of 1200 with a cap of 1000 puts 600 in EX10
                    ' and adds the other 600 to PGR1.
                    mCOLECCION.Item("EX10").Total = mCOLECCION.Item("10").Total / 2
                    Dim mCONCEPTO_PARA_EXENTO As CLS_CONCEPTO = mCOLECCION.Item("PGR1")
                    mCONCEPTO_PARA_EXENTO.Total += mCOLECCION.Item("10").Total / 2
                    mCOLECCION.Item("10").Exento = (mCOLECCION.Item("10").Total / 2)
                    mCOLECCION.Item("10").Gravado = mCOLECCION.Item("10").Total - mCOLECCION.Item("10").Exento

                Else

                    ' Half exceeds the cap, so only the cap is exempt: a total of 3000 with a cap
                    ' of 1000 gives EX10 = 1000, PGR1 += 2000 and Gravado 2000.
                    mCOLECCION.Item("EX10").Total = MTOPEHrs
                    Dim mCONCEPTO_PARA_EXENTO As CLS_CONCEPTO = mCOLECCION.Item("PGR1")
                    mCONCEPTO_PARA_EXENTO.Total += (mCOLECCION.Item("10").Total - MTOPEHrs)
                    mCOLECCION.Item("10").Exento = (MTOPEHrs)
                    mCOLECCION.Item("10").Gravado = mCOLECCION.Item("10").Total - mCOLECCION.Item("10").Exento

                End If
            End If


            ' Concept 11 pays three times the hourly rate per Cap1 hour and gets no exemption, so
            ' its whole total goes to PGR1: 400 / 8 × 3 × 2 hours = 300. It has no Cap2 fallback,
            ' so a zero Cap1 yields zero.
            If mCOLECCION.Item("11").Capturado Then


                mCOLECCION.Item("11").Total = mTRABAJADORcListwais.SueldoDiario / 8.0# * 3.0# * mCOLECCION.Item("11").Cap1
                Dim mCONCEPTO_PARA_EXENTO As CLS_CONCEPTO = mCOLECCION.Item("PGR1")
                mCONCEPTO_PARA_EXENTO.Total += mCOLECCION.Item("11").Total
                mCOLECCION.Item("11").Exento = 0.0#
                mCOLECCION.Item("11").Gravado = mCOLECCION.Item("11").Total - mCOLECCION.Item("11").Exento
            End If

            ' Concept 17 multiplies the full daily wage, not the hourly rate, by 2 and by Cap1.
            ' Cap2 is used as a ready amount when Cap1 is zero.
            If mCOLECCION.Item("17").Capturado Then

                mSUELDO_MINIMO = GetSalarioMinimo_(mTRABAJADORcListwais, miPERIODO)
                MTOPEHrs = mSUELDO_MINIMO * 5.0# * mDB

                If mCOLECCION.Item("17").Cap1 <> 0.0# Then
                    mCOLECCION.Item("17").Total = mTRABAJADORcListwais.SueldoDiario * 2.0# * mCOLECCION.Item("17").Cap1
                Else
                    mCOLECCION.Item("17").Total = mCOLECCION.Item("17").Cap2
                End If

                ' The cap test adds EX10, so half of 17 is exempt only if it fits in what 10 left
                ' of the shared cap.
                If mTRABAJADORcListwais.SueldoDiario <= mSUELDO_MINIMO Then
                    mCOLECCION.Item("EX17").Total = mCOLECCION.Item("17").Total
                    mCOLECCION.Item("17").Exento = mCOLECCION.Item("17").Total
                    mCOLECCION.Item("17").Gravado = mCOLECCION.Item("17").Total - mCOLECCION.Item("17").Exento
                ElseIf (mCOLECCION.Item("17").Total / 2) + mCOLECCION.Item("EX10").Total <= MTOPEHrs Then
                    mCOLECCION.Item("EX17").Total = mCOLECCION.Item("17").Total / 2
                    Dim mCONCEPTO_PARA_EXENTO As CLS_CONCEPTO = mCOLECCION.Item("PGR1")
                    mCONCEPTO_PARA_EXENTO.Total += (mCOLECCION.Item("17").Total / 2)
                    mCOLECCION.Item("17").Exento = mCOLECCION.Item("17").Total / 2
                    mCOLECCION.Item("17").Gravado = mCOLECCION.Item("17").Total - mCOLECCION.Item("17").Exento
                Else

                    ' Only the cap left after EX10 is exempt. Cap 1000, EX10 600 and a total of
                    ' 1000 give 500 + 600 = 1100, which is over the cap, so EX17 = 400 and 600
                    ' goes to PGR1. On this path EX10 is at most the cap, so the result is not
                    ' negative.
                    mCOLECCION.Item("EX17").Total = MTOPEHrs - mCOLECCION.Item("EX10").Total
                    Dim mCONCEPTO_PARA_EXENTO As CLS_CONCEPTO = mCOLECCION.Item("PGR1")
                    mCONCEPTO_PARA_EXENTO.Total += (mCOLECCION.Item("17").Total - mCOLECCION.Item("EX17").Total)
                    mCOLECCION.Item("17").Exento = MTOPEHrs - mCOLECCION.Item("EX10").Total
                    mCOLECCION.Item("17").Gravado = mCOLECCION.Item("17").Total - mCOLECCION.Item("17").Exento
                End If
            End If

            ' Concept 18 repeats the rule of 17, with the cap reduced by both EX10 and EX17.
            If mCOLECCION.Item("18").Capturado Then

                mSUELDO_MINIMO = GetSalarioMinimo_(mTRABAJADORcListwais, miPERIODO)
                MTOPEHrs = mSUELDO_MINIMO * 5.0# * mDB

                If mCOLECCION.Item("18").Cap1 <> 0.0# Then
                    mCOLECCION.Item("18").Total = mTRABAJADORcListwais.SueldoDiario * 2.0# * mCOLECCION.Item("18").Cap1
                Else
                    mCOLECCION.Item("18").Total = mCOLECCION.Item("18").Cap2
                End If

                If mTRABAJADORcListwais.SueldoDiario <= mSUELDO_MINIMO Then
                    mCOLECCION.Item("EX18").Total = mCOLECCION.Item("18").Total
                    mCOLECCION.Item("18").Exento = mCOLECCION.Item("18").Total
                    mCOLECCION.Item("18").Gravado = mCOLECCION.Item("18").Total - mCOLECCION.Item("18").Exento
                ElseIf (mCOLECCION.Item("18").Total / 2) + mCOLECCION.Item("EX10").Total + mCOLECCION.Item("EX17").Total <= MTOPEHrs Then
                    mCOLECCION.Item("EX18").Total = mCOLECCION.Item("18").Total / 2
                    Dim mCONCEPTO_PARA_EXENTO As CLS_CONCEPTO = mCOLECCION.Item("PGR1")
                    mCONCEPTO_PARA_EXENTO.Total += (mCOLECCION.Item("18").Total / 2)
                    mCOLECCION.Item("18").Exento = (mCOLECCION.Item("18").Total / 2)
                    mCOLECCION.Item("18").Gravado = mCOLECCION.Item("18").Total - mCOLECCION.Item("18").Exento

                Else

                    ' Cap 1000, EX10 600, EX17 300 and a total of 400 give 200 + 900 = 1100, which
                    ' is over the cap, so EX18 = 100 and 300 goes to PGR1.
                    mCOLECCION.Item("EX18").Total = MTOPEHrs - mCOLECCION.Item("EX10").Total - mCOLECCION.Item("EX17").Total
                    Dim mCONCEPTO_PARA_EXENTO As CLS_CONCEPTO = mCOLECCION.Item("PGR1")
                    mCONCEPTO_PARA_EXENTO.Total += (mCOLECCION.Item("18").Total - mCOLECCION.Item("EX18").Total)
                    mCOLECCION.Item("18").Exento = MTOPEHrs - mCOLECCION.Item("EX10").Total - mCOLECCION.Item("EX17").Total
                    mCOLECCION.Item("18").Gravado = mCOLECCION.Item("18").Total - mCOLECCION.Item("18").Exento


                End If
            End If


            ' EXEN is added to, not set, so it keeps the exemptions written by earlier steps. The
            ' three EX values are added as they stand, whichever blocks ran.
            mCOLECCION.Item("EXEN").Total += mCOLECCION.Item("EX10").Total
            mCOLECCION.Item("EXEN").Total += mCOLECCION.Item("EX17").Total
            mCOLECCION.Item("EXEN").Total += mCOLECCION.Item("EX18").Total
        Catch ex As Exception
            ' Fields written before a failure stay written; nothing is rolled back.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' CALCULO DE PRIMA DOMINICAL
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Período</param>
    ''' <param name="mCONCEPTOS">Conceptos</param>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mDiasTrabajados As Double
        Dim mSueldoMinimo As Double
        Dim miPERIODO As CLS_PERIODO
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORcListwais As CLS_TRABAJADORc

        Try

            mTRABAJADORcListwais = mTRABAJADOR
            miPERIODO = mPERIODO
            mCOLECCION = mCONCEPTOS

            mDiasTrabajados = mCOLECCION.Item("DVIG").Total - mCOLECCION.Item("DAUS").Total

            ' The premium is worked out when any captured field is set. Cap3 wins over Cap2, and
            ' Cap2 over Cap1. In every branch the exempt part is limited to the minimum wage times
            ' a count: Cap2 in the first two branches and Cap1 in the last.
            If (mCOLECCION.Item("19").Cap1 <> 0.0# Or _
                mCOLECCION.Item("19").Cap2 <> 0.0# Or _
                mCOLECCION.Item("19").Cap3 <> 0.0#) Or _
                mCOLECCION.Item("19").Capturado Then

                If mCOLECCION.Item("19").Cap3 <> 0.0# Then

                    ' Cap3 is the ready amount, but its exempt limit still uses Cap2. Cap3 500,
                    ' minimum wage 200 and Cap2 1 give EX19 = 200 and add 300 to PGR1. With Cap2
                    ' zero the limit is zero, so all of a positive amount goes to PGR1.
                    mCOLECCION.Item("19").Total = mCOLECCION.Item("19").Cap3
                    mSueldoMinimo = GetSalarioMinimo_(mTRABAJADORcListwais, miPERIODO)
                    If mCOLECCION.Item("19").Total > (mSueldoMinimo * mCOLECCION.Item("19").Cap2) Then
                        mCOLECCION.Item("EX19").Total = (mSueldoMinimo * mCOLECCION.Item("19").Cap2)
                        mCOLECCION.Item("PGR1").Total += (mCOLECCION.Item("19").Total - (mSueldoMinimo * mCOLECCION.Item("19").Cap2))
                        mCOLECCION.Item("19").Exento = (mSueldoMinimo * mCOLECCION.Item("19").Cap2)
                        mCOLECCION.Item("19").Gravado = mCOLECCION.Item("19").Total - mCOLECCION.Item("19").Exento

                    Else
                        mCOLECCION.Item("EX19").Total = mCOLECCION.Item("19").Total
                        mCOLECCION.Item("19").Exento = mCOLECCION.Item("19").Total
                        mCOLECCION.Item("19").Gravado = mCOLECCION.Item("19").Total - mCOLECCION.Item("19").Exento
                    End If

                ElseIf mCOLECCION.Item("19").Cap2 <> 0.0# Then

                    ' The amount is Cap2 times the daily wage times the PrimaDominical parameter.
                    ' For example, 2 × 400 × 0.25 = 200, which is under the limit of 2 × 200 =
                    ' 400, so all 200 is exempt.
                    mCOLECCION.Item("19").Total = mCOLECCION.Item("19").Cap2 * mTRABAJADORcListwais.SueldoDiario * gPARAMS02.PrimaDominical
                    mSueldoMinimo = GetSalarioMinimo_(mTRABAJADORcListwais, miPERIODO)
                    If mCOLECCION.Item("19").Total > (mSueldoMinimo * mCOLECCION.Item("19").Cap2) Then

                        mCOLECCION.Item("EX19").Total = (mSueldoMinimo * mCOLECCION.Item("19").Cap2)
                        mCOLECCION.Item("PGR1").Total += (mCOLECCION.Item("19").Total - (mSueldoMinimo * mCOLECCION.Item("19").Cap2))
                        mCOLECCION.Item("19").Exento = (mSueldoMinimo * mCOLECCION.Item("19").Cap2)
                        mCOLECCION.Item("19").Gravado = mCOLECCION.Item("19").Total - mCOLECCION.Item("19").Exento

                    Else
                        mCOLECCION.Item("EX19").Total = mCOLECCION.Item("19").Total
                        mCOLECCION.Item("19").Exento = mCOLECCION.Item("19").Total
                        mCOLECCION.Item("19").Gravado = mCOLECCION.Item("19").Total - mCOLECCION.Item("19").Exento
                    End If

                ElseIf mCOLECCION.Item("19").Cap1 <> 0.0# Then

                    ' The exclusion lists apply only on the Cap1 path. Only a whole listed key
                    ' counts as listed, and a blank key never does. Exit Function also skips
                    ' the EXEN update at the end of the method.
                    If mTRABAJADORcListwais.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADORcListwais.TipoTrabajador.Trim & ",") <> 0 Then
                        Exit Function
                    ElseIf mTRABAJADORcListwais.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADORcListwais.ClaveDepartamento.Trim & ",") <> 0 Then
                        Exit Function
                    ElseIf mTRABAJADORcListwais.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADORcListwais.ClavePuesto.Trim & ",") <> 0 Then
                        Exit Function
                    ElseIf mTRABAJADORcListwais.Descanso1.Trim = "DOMINGO" Or _
                           mTRABAJADORcListwais.Descanso2.Trim = "DOMINGO" Then
                        ' A worker whose first or second rest day is DOMINGO gets nothing from
                        ' this path, and concept 19 keeps its earlier fields.
                        Exit Function
                    Else
                        ' Same formula as the Cap2 branch, with Cap1 as the count for both the
                        ' amount and the exempt limit.
                        mCOLECCION.Item("19").Total = mCOLECCION.Item("19").Cap1 * mTRABAJADORcListwais.SueldoDiario * gPARAMS02.PrimaDominical
                        mSueldoMinimo = GetSalarioMinimo_(mTRABAJADORcListwais, miPERIODO)
                        ' Cap1 3, a daily wage of 1000 and a rate of 0.25 give 750 against a limit
                        ' of 3 × 200 = 600. EX19 is then 600 and 150 goes to PGR1.
                        If mCOLECCION.Item("19").Total > (mSueldoMinimo * mCOLECCION.Item("19").Cap1) Then

                            mCOLECCION.Item("EX19").Total = (mSueldoMinimo * mCOLECCION.Item("19").Cap1)
                            mCOLECCION.Item("PGR1").Total += (mCOLECCION.Item("19").Total - (mSueldoMinimo * mCOLECCION.Item("19").Cap1))
                            mCOLECCION.Item("19").Exento = (mSueldoMinimo * mCOLECCION.Item("19").Cap1)
                            mCOLECCION.Item("19").Gravado = mCOLECCION.Item("19").Total - mCOLECCION.Item("19").Exento

                        Else
                            mCOLECCION.Item("EX19").Total = mCOLECCION.Item("19").Total
                            mCOLECCION.Item("19").Exento = mCOLECCION.Item("19").Total
                            mCOLECCION.Item("19").Gravado = mCOLECCION.Item("19").Total - mCOLECCION.Item("19").Exento
                        End If

                    End If

                End If

            End If
            ' EX19 is added to EXEN as it stands, so this sum reflects whichever branch last set
            ' it.
            mCOLECCION.Item("EXEN").Total += mCOLECCION.Item("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets vacation concept 20A in one of three ways: from a capture, from a daily proportion
    ''' since the last anniversary, or, for settlement code F09, from a looked-up day count. It then
    ''' copies the day count to DVAC and seeds concept 21 with it. The pipeline calls this right
    ''' before p_21_PRIMA_VACACIONAL_, which reads the 21 fields set here.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim aniversarioocurrido As DateTime
        Dim mTrabajador1 As CLS_TRABAJADORc = mTRABAJADOR
        Dim mConceptos1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim dayscount As Integer
        Dim dayscount1 As Integer

        Try

            ' Captured days (Cap1) are paid at the daily wage, otherwise Cap2 is the amount.
            ' Either way the whole total is taxable.
            If mConceptos1.Item("20A").Capturado = True Then

                If mConceptos1.Item("20A").Cap1 <> 0.0# Then
                    mConceptos1.Item("20A").Total = mConceptos1.Item("20A").Cap1 * mTrabajador1.SueldoDiario
                Else
                    mConceptos1.Item("20A").Total = mConceptos1.Item("20A").Cap2
                End If

                mConceptos1.Item("20A").Exento = 0.0#
                mConceptos1.Item("20A").Gravado = mConceptos1.Item("20A").Total - mConceptos1.Item("20A").Exento
            Else
                Dim dato As Double
                Dim mporcprivac As Double
                ' Any settlement code other than F09, after trimming, takes the proportional path.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim daysprima As Integer
                    Dim prvacations As Double
                    Dim daysproporcion_2 As Double
                    Dim montovacaciones As Double

                    daysproporcion_2 = 0

                    ' If the exit date falls before the anniversary returned for the hire date,
                    ' the count starts from the anniversary one year earlier.
                    aniversarioocurrido = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If (mFINIQUITO.FechaBaja < aniversarioocurrido) Then
                        aniversarioocurrido = DateAdd(DateInterval.Year, -1, aniversarioocurrido)
                    End If

                    ' Days are counted inclusively: an anniversary on 1 March and an exit on 31
                    ' March give 30 + 1 = 31.
                    dayscount = DateDiff(DateInterval.Day, aniversarioocurrido, mFINIQUITO.FechaBaja)
                    dayscount += 1
                    ' Entitlement accrues per calendar day. Twelve days a year over 31 days is 12
                    ' / 365 × 31 ≈ 1.019 days, worth about 407.67 at a daily wage of 400.
                    prvacations = mTrabajador1.PrestacionVacaciones / 365
                    dato = daysproporcion_2
                    dato += prvacations * dayscount
                    montovacaciones = dato * mTrabajador1.SueldoDiario
                    mporcprivac = (montovacaciones + mCONCEPTOS.Item("20A").Total) * (mTrabajador1.PrestacionPrimaVacacional / 100)

                    ' Cap1 keeps the fractional day count, which later goes to DVAC and to 21's
                    ' Cap1.
                    mConceptos1.Item("20A").Cap1 = dato
                    mConceptos1.Item("20A").Total = montovacaciones
                    mConceptos1.Item("20A").Exento = 0.0#
                    mConceptos1.Item("20A").Gravado = mConceptos1.Item("20A").Total - mConceptos1.Item("20A").Exento
                    ' Clearing 21's Cap1 and Capturado here lets the block at the end copy the new
                    ' day count into 21, as long as 21 has no Cap3.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim dias As Double
                    Dim factorval As DataTable
                    Dim newval As DataRow
                    ' Whole years of service are the inclusive day span integer-divided by 365,
                    ' with a floor of 1: 800 days give 2 and 200 days give 1.
                    dayscount1 = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    dayscount1 = dayscount1 \ 365
                    dayscount1 = Convert.ToInt32(Decimal.Truncate(dayscount1))
                    dayscount1 = IIf(dayscount1 <= 0, 1, dayscount1)
                    dias = 0.0#

                    ' FactoresDiferentes is called with the company key, the literals "SAE" and
                    ' "SA" and the year count. Only the first row of the result is read, and a
                    ' null VACACIONES_DIF counts as 0. A table with no rows throws at Rows(0) and
                    ' ends in the Catch.
                    factorval = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dayscount1)

                    If Not (factorval Is Nothing) Then
                        newval = factorval.Rows(0)
                        dias = IIf(Not IsDBNull(newval.Item("VACACIONES_DIF")), newval.Item("VACACIONES_DIF"), 0)
                    End If

                    mConceptos1.Item("20A").Cap1 = dias
                    ' The looked-up days are paid at the daily wage, and the whole amount is
                    ' taxable.
                    mConceptos1.Item("20A").Total = dias * mTrabajador1.SueldoDiario

                    mConceptos1.Item("20A").Exento = 0.0#
                    mConceptos1.Item("20A").Gravado = mConceptos1.Item("20A").Total - mConceptos1.Item("20A").Exento

                End If

            End If
            ' DVAC receives 20A's Cap1 on every path, including a capture by amount where Cap1 may
            ' be zero.
            mCONCEPTOS.Item("DVAC").Total = mConceptos1.Item("20A").Cap1

            ' Concept 21 is seeded only when it has no Cap3, no Cap1 and no capture, so manual
            ' input is kept. Marking it Capturado makes p_21_PRIMA_VACACIONAL_FIN_ take its
            ' captured route.
            If mCONCEPTOS.Item("21").Cap3 = 0.0# And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0.0# And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = mConceptos1.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the captured and proportional prima vacacional routines and passes both the
    ''' same four arguments.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO1 As CLS_PERIODO
        Dim mCOLECANUALES As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR1 As CLS_TRABAJADORc

        Try
            mCOLECCION = mCONCEPTOS
            mTRABAJADOR1 = mTRABAJADOR
            mPERIODO1 = mPERIODO
            mCOLECANUALES = mCONCEPTOSANUALES

            ' Either the capture flag or a nonzero Cap3 counts as captured. Before the captured
            ' routine runs, Cap2 is overwritten with the worker's f_pvaca.
            If mCOLECCION.Item("21").Capturado = True Or _
                mCOLECCION.Item("21").Cap3 <> 0.0# Then

                mCOLECCION.Item("21").Cap2 = mTRABAJADOR1.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR1, mPERIODO1, mCOLECCION, mCOLECANUALES)

            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR1, mPERIODO1, mCOLECCION, mCOLECANUALES)

            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets aguinaldo concept 30 in one of three ways: from a capture, from days worked in the exit
    ''' year less absences, or, for F09, from a looked-up day count. It then splits the amount
    ''' against a yearly exemption of 30 minimum wages, and the taxable part goes to PGR2 rather
    ''' than PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim mColeccion_t1 As CLS_COLLECTION_CONCEPTOS
        Dim mTRAbajador_t1 As CLS_TRABAJADOR
        Dim StartDate_t1 As DateTime
        Dim CountAus_t1 As Integer
        Dim dias_t1 As Integer
        Dim AguDias_t1 As Double
        Dim miPERIODO_t1 As CLS_PERIODO
        Dim tablausentismos_t1 As DataTable
        Dim daysAus_t As Integer
        Dim sqlquery_t As String
        Dim dayscount1 As Integer
        Dim dayscount As Integer
        Dim factorval As DataTable
        Dim newval As DataRow

        Try
            mColeccion_t1 = mCONCEPTOS
            mTRAbajador_t1 = mTRABAJADOR
            miPERIODO_t1 = mPERIODO
            Dim mSueldoMinimo As Double
            ' Captured days (Cap1) are paid at the daily wage, else Cap2 is the amount, else the
            ' total is zero.
            If mColeccion_t1.Item("30").Capturado = True Then

                If mColeccion_t1.Item("30").Cap1 <> 0.0# Then
                    mColeccion_t1.Item("30").Total = mTRAbajador_t1.SueldoDiario * mColeccion_t1.Item("30").Cap1
                ElseIf mColeccion_t1.Item("30").Cap2 <> 0.0# Then
                    mColeccion_t1.Item("30").Total = mColeccion_t1.Item("30").Cap2
                Else
                    mColeccion_t1.Item("30").Total = 0.0#
                End If

            Else

                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The window starts on 1 January of the exit year.
                    StartDate_t1 = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    ' A hire date inside the exit year moves the start of the window to the hire
                    ' date.
                    If mFINIQUITO.FechaIngreso >= StartDate_t1 Then StartDate_t1 = mFINIQUITO.FechaIngreso
                    ' Without an absence table the absence count stays 0.
                    tablausentismos_t1 = mTRAbajador_t1.GetAusentismos()
                    If Not tablausentismos_t1 Is Nothing Then
                        ' Dates are written as MM/dd/yyyy between # signs, the literal form that
                        ' DataTable.Select expressions use.
                        sqlquery_t = "(fecha_ausentismo>=#" & Format(StartDate_t1, "MM/dd/yyyy") & "#) AND " & _
                                                               "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                                               "(tipo_ausentismo IN ('F','P','X','S'))"
                        ' Each absence row of type F, P, X or S dated within the window counts as
                        ' one day.
                        daysAus_t = tablausentismos_t1.Select(sqlquery_t).Length
                    End If
                    ' Worked days are the inclusive span less absences, or zero when the exit
                    ' comes before the window. From 1 January to 31 March is 89 days; minus 4
                    ' absences is 85, plus 1 is 86.
                    dias_t1 = DateDiff(DateInterval.Day, StartDate_t1, mFINIQUITO.FechaBaja)
                    dias_t1 -= daysAus_t
                    If mFINIQUITO.FechaBaja >= StartDate_t1 Then
                        dias_t1 = dias_t1 + 1
                    Else
                        dias_t1 = 0
                    End If
                    ' With 15 aguinaldo days a year, 86 days give 15 / 365 × 86 ≈ 3.534 days, or
                    ' about 1413.70 at a daily wage of 400.
                    AguDias_t1 = mTRAbajador_t1.PrestacionAguinaldo / 365.0#
                    CountAus_t1 = dias_t1
                    Dim mto As Double
                    mto = AguDias_t1 * CountAus_t1
                    mto = mto * mTRAbajador_t1.SueldoDiario
                    ' Cap1 keeps the fractional days and Total the amount.
                    mColeccion_t1.Item("30").Cap1 = AguDias_t1 * CountAus_t1
                    mColeccion_t1.Item("30").Total = mto

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' Same year count as in p_20A_VacacionesProporcion, here reading the
                    ' AGUINALDO_DIF column.
                    dayscount1 = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    dayscount1 = dayscount1 \ 365
                    dayscount1 = Convert.ToInt32(Decimal.Truncate(dayscount1))
                    dayscount1 = IIf(dayscount1 <= 0, 1, dayscount1)

                    dias_t1 = 0.0#
                    factorval = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dayscount1)

                    If Not (factorval Is Nothing) Then
                        newval = factorval.Rows(0)
                        ' dias_t1 is an Integer, so a fractional value from the table is rounded
                        ' on assignment.
                        dias_t1 = IIf(Not IsDBNull(newval.Item("AGUINALDO_DIF")), newval.Item("AGUINALDO_DIF"), 0)
                    End If

                    mColeccion_t1.Item("30").Cap1 = dias_t1
                    mColeccion_t1.Item("30").Total = dias_t1 * mTRAbajador_t1.SueldoDiario

                End If

            End If

            ' The remaining exemption is 30 minimum wages less the exempt aguinaldo already
            ' accumulated in the year, never below zero. For example, 200 × 30 = 6000, and 1000
            ' accumulated leaves 5000.
            mSueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            mSueldoMinimo -= mANUALES.Item("EX30").AcumuladoAnual
            If mSueldoMinimo < 0.0# Then mSueldoMinimo = 0.0#

            ' A total of 7000 against 5000 left gives EX30 = 5000 and adds 2000 to PGR2. A total
            ' within the limit is wholly exempt and adds zero.
            If mColeccion_t1.Item("30").Total > mSueldoMinimo Then
                mColeccion_t1.Item("EX30").Total = mSueldoMinimo
                mColeccion_t1.Item("PGR2").Total += (mColeccion_t1.Item("30").Total - mColeccion_t1.Item("EX30").Total)
                mColeccion_t1.Item("30").Exento = mSueldoMinimo
                mColeccion_t1.Item("30").Gravado = mColeccion_t1.Item("30").Total - mColeccion_t1.Item("30").Exento

            Else
                mColeccion_t1.Item("EX30").Total = mColeccion_t1.Item("30").Total
                mColeccion_t1.Item("PGR2").Total += (mColeccion_t1.Item("30").Total - mColeccion_t1.Item("EX30").Total)
                mColeccion_t1.Item("30").Exento = mColeccion_t1.Item("30").Total
                mColeccion_t1.Item("30").Gravado = mColeccion_t1.Item("30").Total - mColeccion_t1.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets indemnity concept 32 from a capture or from the settlement's own figures. Exento and
    ''' Gravado are left for c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim concepto_t As CLS_CONCEPTO

        Try

            concepto_t = mCONCEPTOS.Item("32")


            ' A capture is honoured only outside code F05. An F05 settlement always takes the
            ' computed route, paid at concept 32's Cap3 instead of the daily wage.
            If concepto_t.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then

                If concepto_t.Cap1 <> 0.0# Then
                    ' Captured days (Cap1) are paid at the daily wage, else Cap2 is the amount,
                    ' else the total is zero.
                    concepto_t.Total = concepto_t.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf concepto_t.Cap2 <> 0.0# Then
                    concepto_t.Total = concepto_t.Cap2
                Else
                    concepto_t.Total = 0.0#
                End If

            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Sources are tried in order: amount, months, days, then seniority days. When
                    ' all four are zero, concept 32 keeps whatever it held.
                    If mFINIQUITO.AntiguedadMonto <> 0.0# Then
                        ' A zero daily wage makes this Double division yield infinity rather than
                        ' throw.
                        concepto_t.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        concepto_t.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0.0# Then
                        ' Months become days at 30 per month: 3 months give Cap1 90 and a total of
                        ' 90 × 400 = 36000 at a daily wage of 400.
                        concepto_t.Cap1 = mFINIQUITO.IndemnizacionMeses * 30.0#
                        concepto_t.Total = mFINIQUITO.IndemnizacionMeses * 30.0# * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0.0# Then
                        concepto_t.Cap1 = mFINIQUITO.IndeminizacionDias
                        concepto_t.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0.0# Then
                        concepto_t.Cap1 = mFINIQUITO.AntiguedadDias
                        concepto_t.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0.0# Then
                        ' The F05 branch mirrors the one above, with Cap3 as the daily amount. A
                        ' zero Cap3 gives an infinite Cap1 on the first source.
                        concepto_t.Cap1 = mFINIQUITO.AntiguedadMonto / concepto_t.Cap3
                        concepto_t.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0.0# Then
                        concepto_t.Cap1 = mFINIQUITO.IndemnizacionMeses * 30.0#
                        concepto_t.Total = mFINIQUITO.IndemnizacionMeses * 30.0# * concepto_t.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0.0# Then
                        concepto_t.Cap1 = mFINIQUITO.IndeminizacionDias
                        concepto_t.Total = mFINIQUITO.IndeminizacionDias * concepto_t.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0.0# Then
                        concepto_t.Cap1 = mFINIQUITO.AntiguedadDias
                        concepto_t.Total = mFINIQUITO.AntiguedadDias * concepto_t.Cap3
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets concept 32A from a capture or, for code F03 or a seniority of 15 or more, from rounded
    ''' years of service. It stays wholly taxable until c_EXENTOS_INDEMNIZACION_ assigns its
    ''' exemption.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim mSueldoMinimo As Double
        Dim decimas As Double
        Try
            mCOLECCION = mCONCEPTOS
            mSueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS.Item("32A").Capturado = True Then

                If mCONCEPTOS.Item("32A").Cap1 <> 0.0# Then
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0.0# Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0.0#
                End If

            Else
                ' The F03 block and the seniority block apply the same formula, so running both
                ' gives the same result. When neither applies, 32A keeps its earlier total.
                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    decimas = mFINIQUITO.AntiguedadDias
                    decimas = decimas / 365
                    ' A fraction of 0.49 or more rounds up to the next whole year, otherwise the
                    ' fractional years are kept. For example, 1000 days give 2.74 years and become
                    ' 3, while 900 days stay 2.47.
                    If (decimas - Decimal.Truncate(decimas) >= 0.49) Then
                        decimas = Decimal.Truncate(decimas) + 1
                    Else
                        decimas = mFINIQUITO.AntiguedadDias / 365
                    End If
                    ' Cap1 multiplies those years by the worker's Antiguedad times 365, and Total
                    ' pays Cap1 at the daily wage.
                    mCONCEPTOS.Item("32A").Cap1 = decimas * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    decimas = mFINIQUITO.AntiguedadDias
                    decimas = decimas / 365
                    If (decimas - Decimal.Truncate(decimas) >= 0.49) Then
                        decimas = Decimal.Truncate(decimas) + 1
                    Else
                        decimas = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS.Item("32A").Cap1 = decimas * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If

            ' Exento is reset to zero on every path.
            mCONCEPTOS.Item("32A").Exento = 0.0#
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS

        Try

            mCOLECCION = mCONCEPTOS
            ' A capture puts Cap1 straight into the total; otherwise the existing total is kept.
            If mCONCEPTOS.Item("32B").Capturado = True Then
                mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
            End If

            ' The whole total is taxable, and this step adds nothing to PGR1.
            mCONCEPTOS.Item("32B").Exento = 0.0#
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function


    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim dato As Double
        Dim aniversarioocurrido As DateTime
        Dim SalMin_33 As Double
        Try
            ' Unlike most concepts here, the daily base for 33 uses the SalarioMinimoZona
            ' parameter, and is capped at twice that wage.
            SalMin_33 = gPARAMS02.SalarioMinimoZona
            If mCONCEPTOS.Item("33").Capturado = True Then

                If mCONCEPTOS.Item("33").Cap1 <> 0.0# Then
                    ' Captured days are paid at the lower of the daily wage and twice the minimum
                    ' wage. A minimum of 200 and a wage of 500 cap the rate at 400, so Cap1 12
                    ' gives 4800.
                    If mTRABAJADOR.SueldoDiario > (SalMin_33 * 2) Then
                        mCONCEPTOS.Item("33").Total = (mCONCEPTOS.Item("33").Cap1 * (SalMin_33 * 2))
                    Else
                        mCONCEPTOS.Item("33").Total = (mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario)
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0.0# Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0.0#
                End If

            Else
                ' Only code F03 computes 33: seniority times PrimaAntiguedad times the capped
                ' rate, for example 5 × 12 × 400 = 24000. Other codes leave 33 unchanged.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    dato = mFINIQUITO.Antiguedad
                    If mTRABAJADOR.SueldoDiario > (SalMin_33 * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = dato
                        mCONCEPTOS.Item("33").Total = ((SalMin_33 * 2) * mFINIQUITO.PrimaAntiguedad) * dato
                    Else
                        mCONCEPTOS.Item("33").Cap1 = dato
                        mCONCEPTOS.Item("33").Total = ((mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * dato)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mSueldoMinimo As Double
        Dim mColeccion As CLS_COLLECTION_CONCEPTOS
        Dim mTrabajador1 As CLS_TRABAJADORc

        Try
            mColeccion = mCONCEPTOS
            mTrabajador1 = mTRABAJADOR

            ' A captured Cap1 replaces the total. The whole total, captured or carried over, is
            ' added to PGR1 and is fully taxable.
            If mColeccion.Item("40B").Capturado Then
                mColeccion.Item("40B").Total = mColeccion.Item("40B").Cap1
            End If
            mColeccion.Item("PGR1").Total += mColeccion.Item("40B").Total
            mColeccion.Item("40B").Exento = 0.0#
            mColeccion.Item("40B").Gravado = mColeccion.Item("40B").Total - mColeccion.Item("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mColeccion As CLS_COLLECTION_CONCEPTOS
        Dim mTrabajador1 As CLS_TRABAJADORc

        Try
            mColeccion = mCONCEPTOS
            mTrabajador1 = mTRABAJADOR

            If mColeccion.Item("41A").Capturado Then

                ' Cap2 takes priority over Cap1, and the result is also copied into 53E.
                If mColeccion.Item("41A").Cap2 <> 0.0# Then
                    mColeccion.Item("41A").Total = mColeccion.Item("41A").Cap2
                Else
                    mColeccion.Item("41A").Total = mColeccion.Item("41A").Cap1
                End If
                mColeccion.Item("53E").Total = mColeccion.Item("41A").Total
            End If
            ' PGR1 receives 41A's total even when 41A was not captured in this run.
            mColeccion.Item("PGR1").Total += mColeccion.Item("41A").Total
            mColeccion.Item("41A").Exento = 0.0#
            mColeccion.Item("41A").Gravado = mColeccion.Item("41A").Total - mColeccion.Item("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mSueldoMinimo As Double
        Dim mColeccion As CLS_COLLECTION_CONCEPTOS
        Dim mTrabajador1 As CLS_TRABAJADORc

        Try
            mColeccion = mCONCEPTOS
            mTrabajador1 = mTRABAJADOR

            If mColeccion.Item("41C").Capturado Then
                ' Cap1 is a day count paid at the daily wage. The same amount overwrites 40B's
                ' total, exempt and taxable fields, but only 41C's total is added to PGR1 here.
                mColeccion.Item("41C").Total = (mColeccion.Item("41C").Cap1 * mTrabajador1.SueldoDiario)
                mColeccion.Item("40B").Total = mColeccion.Item("41C").Total
                mColeccion.Item("40B").Exento = 0.0#
                mColeccion.Item("40B").Gravado = mColeccion.Item("40B").Total - mColeccion.Item("40B").Exento
            End If

            mColeccion.Item("PGR1").Total += mColeccion.Item("41C").Total
            mColeccion.Item("41C").Exento = 0.0#
            mColeccion.Item("41C").Gravado = mColeccion.Item("41C").Total - mColeccion.Item("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim concepto_t1 As CLS_CONCEPTO

        Try
            concepto_t1 = mCONCEPTOS.Item("44")

            ' A capture takes the first nonzero of Cap1, Cap2 and Cap3 and makes it wholly exempt.
            ' EX44 is set rather than added to, so this step must come before
            ' p_44A_LiquidacionFondoAhorroEmpresa, which adds to it.
            If concepto_t1.Capturado Then
                If concepto_t1.Cap1 <> 0.0# Then
                    concepto_t1.Total = concepto_t1.Cap1
                ElseIf concepto_t1.Cap2 <> 0.0# Then
                    concepto_t1.Total = concepto_t1.Cap2
                ElseIf concepto_t1.Cap3 <> 0.0# Then
                    concepto_t1.Total = concepto_t1.Cap3
                Else
                    concepto_t1.Total = 0.0#
                End If
                concepto_t1.Exento = concepto_t1.Total
                mCONCEPTOS.Item("EX44").Total = concepto_t1.Exento
            Else
                ' Without a capture, the total is the balance of saldo 54 plus concept 42's total,
                ' all exempt: 5000 + 300 = 5300. When the saldo is missing, the existing total and
                ' exempt amount are kept and 42 is added to them.
                If Not mSALDOS.Item("54") Is Nothing Then
                    concepto_t1.Total = mSALDOS.Item("54").Saldo
                    concepto_t1.Exento = mSALDOS.Item("54").Saldo
                End If

                concepto_t1.Total += mCONCEPTOS.Item("42").Total
                concepto_t1.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = concepto_t1.Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim concepto_t1 As CLS_CONCEPTO

        Try
            concepto_t1 = mCONCEPTOS.Item("44A")

            ' Same capture rule as p_44_LiquidacionFondoAhorroTrabajador, but here a capture
            ' replaces EX44 outright.
            If concepto_t1.Capturado Then
                If concepto_t1.Cap1 <> 0.0# Then
                    concepto_t1.Total = concepto_t1.Cap1
                ElseIf concepto_t1.Cap2 <> 0.0# Then
                    concepto_t1.Total = concepto_t1.Cap2
                ElseIf concepto_t1.Cap3 <> 0.0# Then
                    concepto_t1.Total = concepto_t1.Cap3
                Else
                    concepto_t1.Total = 0.0#
                End If
                concepto_t1.Exento = concepto_t1.Total
                mCONCEPTOS.Item("EX44").Total = concepto_t1.Exento
            Else
                ' Saldo 54A is used in place of 54, and the exempt result is added onto the EX44
                ' left by p_44_LiquidacionFondoAhorroTrabajador.
                If Not mSALDOS.Item("54A") Is Nothing Then
                    concepto_t1.Total = mSALDOS.Item("54A").Saldo
                    concepto_t1.Exento = mSALDOS.Item("54A").Saldo
                End If

                concepto_t1.Total += mCONCEPTOS.Item("42").Total
                concepto_t1.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total += concepto_t1.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasTrabajadosMesA As Double
        Dim DiasTrabajadosMesA_1 As Integer
        Dim mLimiteDias As Double
        Dim mValesDespensa As Double
        Dim mColeccion As CLS_COLLECTION_CONCEPTOS
        Dim mColeccionAnuales As CLS_COLLECTION_CONCEPTOS
        Dim miPERIODO As CLS_PERIODO
        Dim mSueldoMinimo As Double


        Dim Year As Integer
        Dim Month As Integer
        Dim LastDayOfMonth As Integer

        Dim mTrabajadorc As CLS_TRABAJADORc
        Dim mValesDiario As Double
        Dim mTopeVales As Double

        Try
            miPERIODO = mPERIODO
            mTrabajadorc = mTRABAJADOR
            mColeccion = mCONCEPTOS
            mColeccionAnuales = mANUALES

            ' Two shared lookups by worker key, exercise and MesAcumula are summed into
            ' DiasTrabajadosMesA.
            DiasTrabajadosMesA = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTrabajadorc.Clave.Trim, miPERIODO.Ejercicio, miPERIODO.MesAcumula)
            DiasTrabajadosMesA += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTrabajadorc.Clave.Trim, miPERIODO.Ejercicio, miPERIODO.MesAcumula)

            ' The day count uses DNOM whenever it is nonzero, falls back to DVIG, and stays 0 when
            ' both are zero; SEPD and DPEND are then added. DVIG 10, DNOM 12, SEPD 2 and DPEND 1
            ' give 15. The variable is an Integer, so fractional days are rounded.
            If mColeccion.Item("DVIG").Total <> 0.0# And mColeccion.Item("DNOM").Total = 0.0# Then
                DiasTrabajadosMesA_1 = mColeccion.Item("DVIG").Total
            ElseIf mColeccion.Item("DVIG").Total = 0.0# And mColeccion.Item("DNOM").Total <> 0.0# Then
                DiasTrabajadosMesA_1 = mColeccion.Item("DNOM").Total
            ElseIf mColeccion.Item("DVIG").Total <> 0.0# And mColeccion.Item("DNOM").Total <> 0.0# Then
                DiasTrabajadosMesA_1 = mColeccion.Item("DNOM").Total
            End If
            DiasTrabajadosMesA_1 += mColeccion.Item("SEPD").Total + mColeccion.Item("DPEND").Total

            mValesDespensa = 0.0#

            mSueldoMinimo = gPARAMS02.SalarioMinimoZona
            ' The cap reduces to the zone minimum wage times the day count: 200 × 30 / 30 × 15 =
            ' 3000.
            mTopeVales = mSueldoMinimo * 30.0#
            mTopeVales = (mTopeVales / 30.0#) * DiasTrabajadosMesA_1

            mLimiteDias = 0.0#
            mColeccion.Item("45").Total = mLimiteDias

            ' A capture uses Cap1 as the amount. Otherwise the amount is the daily wage times the
            ' days times a voucher rate, for example 400 × 15 × 0.1 = 600.
            If mColeccion.Item("45").Capturado Then
                mLimiteDias = mColeccion.Item("45").Cap1
            Else
                ' Only the first character of the trimmed type decides: S picks ValesDespensaSp,
                ' and anything else, including an empty type, picks ValesDespensaCp.
                If Mid$(mTrabajadorc.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mValesDiario = gPARAMS02.ValesDespensaSp
                Else
                    mValesDiario = gPARAMS02.ValesDespensaCp
                End If
                mLimiteDias = mTrabajadorc.SueldoDiario * DiasTrabajadosMesA_1 * mValesDiario
            End If
            ' From here on, mLimiteDias is capped and rounded, while the exempt amount below is
            ' taken from concept 45's Total as stored at this line.
            mColeccion.Item("45").Total = mLimiteDias

            ' The exemption split runs only for a nonzero amount with no Cap2.
            If mLimiteDias <> 0.0# And mColeccion.Item("45").Cap2 = 0.0# Then
                If mTopeVales > 0.0# Then
                    ' The cap test counts this run's amount plus the month's accumulated 45.
                    If (mLimiteDias + mANUALES.Item("45").AcumuladoMensual) > mTopeVales Then
                        mLimiteDias = mTopeVales
                    End If
                End If

                ' A fraction above 0.5 rounds up and anything else rounds down, so 600.6 becomes
                ' 601 and 600.5 becomes 600.
                If (mLimiteDias - Decimal.Truncate(mLimiteDias)) > 0.5 Then
                    mLimiteDias = Decimal.Truncate(mLimiteDias) + 1
                Else
                    mLimiteDias = Decimal.Truncate(mLimiteDias)
                End If

                ' The whole total is exempt while it and the month's accumulated 45 stay within
                ' the cap. For example, 600 plus 1000 accumulated is within 3000, so 600 is exempt
                ' and PGR1 gains 0.
                mValesDespensa = IIf((mColeccion.Item("45").Total + mANUALES.Item("45").AcumuladoMensual) <= mTopeVales, mColeccion.Item("45").Total, mTopeVales)
                ' The exemption is recorded under 49 and EX49, not under 45, and EX49 is also
                ' added to EXEN.
                mColeccion.Item("EX49").Total = mValesDespensa
                mColeccion.Item("EXEN").Total += mColeccion.Item("EX49").Total
                mColeccion.Item("PGR1").Total += mColeccion.Item("45").Total - mColeccion.Item("EX49").Total
                mColeccion.Item("49").Exento = mValesDespensa
                mColeccion.Item("49").Gravado = mColeccion.Item("49").Total - mColeccion.Item("49").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTrabajadorc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasTrabajadosMesA As Double
        Dim DiasTrabajadosAnual As Double
        Dim DiasTrabajadosTotal As Double
        Dim miPERIODO As CLS_PERIODO


        Dim mDiasMes As Double

        Try
            'Inicializa
            miPERIODO = mPERIODO
            Dim mTrabajadorc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mColeccion As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mColeccionAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTopeVales As Double
            Dim mSueldoMinimo As Double

            ' Reset so that an uncaptured 45A reports zero.
            mColeccion.Item("45A").Total = 0.0#

            mTrabajadorc.LoadKardexBasico()
            mDiasMes = DateTime.DaysInMonth(Year(miPERIODO.FechaInicial), Month(miPERIODO.FechaInicial))
            ' Month days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, for example 10 + 2 + 2 + 0
            ' − 1 + 0 = 13.
            DiasTrabajadosMesA = mColeccion.Item("DVIG").Total + mColeccion.Item("DVAC").Total + mColeccion.Item("SEPD").Total + mColeccion.Item("DPEND").Total
            DiasTrabajadosMesA -= mColeccion.Item("DAUS").Total
            DiasTrabajadosMesA = DiasTrabajadosMesA + mColeccion.Item("DIASO").Total

            DiasTrabajadosAnual = (mColeccionAnuales.Item("DVIG").AcumuladoMensual + mColeccionAnuales.Item("DVAC").AcumuladoMensual + mColeccionAnuales.Item("SEPD").AcumuladoMensual + mColeccionAnuales.Item("DPEND").AcumuladoMensual)
            DiasTrabajadosAnual -= mColeccionAnuales.Item("DAUS").AcumuladoMensual
            DiasTrabajadosAnual += mColeccionAnuales.Item("DIASO").AcumuladoMensual
            DiasTrabajadosTotal = DiasTrabajadosMesA + DiasTrabajadosAnual

            ' The cap is 30 minimum wages rounded to a whole amount: 200 × 30 = 6000.
            mSueldoMinimo = GetSalarioMinimo_(mTrabajadorc, miPERIODO)
            mTopeVales = mSueldoMinimo * 30.0#
            mTopeVales = Math.Round(mTopeVales, 0)

            If mColeccion.Item("45A").Capturado Then
                If mColeccion.Item("45A").Cap2 <> 0.0# Then
                    mColeccion.Item("45A").Total = mColeccion.Item("45A").Cap2
                Else
                    ' Cap1 is a monthly amount prorated over 30 days: 1500 / 30 × 13 = 650, then
                    ' capped at 6000. A Cap2, when set, is taken as it is and never capped.
                    mColeccion.Item("45A").Total = ((mColeccion.Item("45A").Cap1 / 30.0#) * DiasTrabajadosMesA)
                    If mColeccion.Item("45A").Total > mTopeVales Then
                        mColeccion.Item("45A").Total = mTopeVales
                    End If
                End If
            End If

            ' 45A is fully taxable, and its total, which is zero when not captured, is always
            ' added to PGR1.
            mColeccion.Item("PGR1").Total += mColeccion.Item("45A").Total
            mColeccion.Item("45A").Exento = 0.0#
            mColeccion.Item("45A").Gravado = mColeccion.Item("45A").Total - mColeccion.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTO_t1 As CLS_CONCEPTO

        Try
            CONCEPTO_t1 = mCONCEPTOS.Item("49Y")
            mCOLECCION = mCONCEPTOS
            ' A capture takes Cap1. Otherwise saldo 64's balance replaces the total when present,
            ' and the total is left as it is when absent. No exempt or taxable split is made.
            If CONCEPTO_t1.Capturado = True Then
                CONCEPTO_t1.Total = CONCEPTO_t1.Cap1
            Else
                If Not mSALDOS.Item("64") Is Nothing Then

                    CONCEPTO_t1.Total = mSALDOS.Item("64").Saldo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTO_t1 As CLS_CONCEPTO

        Try
            CONCEPTO_t1 = mCONCEPTOS.Item("49Z")
            mCOLECCION = mCONCEPTOS
            ' Only a capture changes 49Z; otherwise its total is left as it is.
            If CONCEPTO_t1.Capturado = True Then
                CONCEPTO_t1.Total = CONCEPTO_t1.Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out the month-to-date income tax on PGR1 and the credit. It stores either a tax in 51
    ''' or, when the credit exceeds the tax, a prorated negative amount in 51A. Captures on PGR1,
    ''' IMP1, CRED, 51 and 51A override their stages.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLECANUALES As CLS_COLLECTION_CONCEPTOS
        Dim mBASE As Double
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim mSUELDO_DIARIO As Double
        Dim mCREDITO_TOTAL As Double
        Dim mISPT As Double
        Dim mSUBSIDIO As Double
        Dim mFACTOR As Double
        Dim mLIMITE_INFERIOR As Double
        Dim mTablasdeImpuestos As CLS_TABLAS_IMPUESTOS
        Dim mTablasdeSubsidios As CLS_TABLAS_IMPUESTOS
        Dim mTablasdeCreditos As CLS_TABLAS_IMPUESTOS
        Dim miPERIODO As CLS_PERIODO
        Dim mMESES_A_TRABAJAR As Integer
        Dim mISPT_PROYECTADO As Double
        Dim mTrabajadorc As CLS_TRABAJADORc
        Try
            mTrabajadorc = mTRABAJADOR
            mCOLECCION = mCONCEPTOS
            miPERIODO = mPERIODO
            mCOLECANUALES = mANUALES
            mMESES_A_TRABAJAR = miPERIODO.SecuenciasMes - miPERIODO.SecuenciaActual + 1
            ' mSUELDO_DIARIO holds the day sum DVIG + DVAC + SEPD + DPEND, which is used below to
            ' prorate a negative result.
            mSUELDO_DIARIO = mCOLECCION.Item("DVIG").Total + mCOLECCION.Item("DVAC").Total + mCOLECCION.Item("SEPD").Total + mCOLECCION.Item("DPEND").Total

            If mMESES_A_TRABAJAR <= 0 Then
                mMESES_A_TRABAJAR = 1
            End If

            ' A captured PGR1 replaces both the concept total and the base. Otherwise the base
            ' adds this run's PGR1 to the month's accumulated PGR1.
            If mCOLECCION.Item("PGR1").Capturado Then
                mCOLECCION.Item("PGR1").Total = mCOLECCION.Item("PGR1").Cap1
                mBASE = mCOLECCION.Item("PGR1").Total
            Else
                mBASE = mCOLECCION.Item("PGR1").Total + mCOLECANUALES.Item("PGR1").AcumuladoMensual
            End If

            ' The three tables are each looked up with the same base.
            mTablasdeImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBASE)
            mTablasdeSubsidios = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBASE)
            mTablasdeCreditos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBASE)

            If mCOLECCION.Item("IMP1").Capturado Then
                mCOLECCION.Item("IMP1").Total = mCOLECCION.Item("IMP1").Cap1
            Else
                mLIMITE_INFERIOR = mTablasdeImpuestos.LimiteInferior
                mCREDITO_TOTAL = mTablasdeImpuestos.CuotaFija
                mFACTOR = mTablasdeImpuestos.Excedente / 100.0#
                ' Tax is the excess over the bracket's lower limit times its percentage, plus the
                ' fixed fee, less tax already accumulated in the month. Base 10000, limit 8000,
                ' 20% and a fee of 700 give 400 + 700 = 1100; with 300 accumulated, IMP1 is 800.
                mISPT = (((mBASE - mLIMITE_INFERIOR) * mFACTOR) + mCREDITO_TOTAL)
                mCOLECCION.Item("IMP1").Total = mISPT - mCOLECANUALES.Item("IMP1").AcumuladoMensual
            End If

            If mCOLECCION.Item("CRED").Capturado Then
                mCOLECCION.Item("CRED").Total = mCOLECCION.Item("CRED").Cap1
            Else
                ' The credit is the fixed fee of the table from GetTablaImpuestos115, less credit
                ' already accumulated in the month.
                mSUBSIDIO = mTablasdeCreditos.CuotaFija
                mCOLECCION.Item("CRED").Total = mSUBSIDIO - mCOLECANUALES.Item("CRED").AcumuladoMensual
            End If

            ' A positive net goes to 51 and clears 51A. Otherwise 51 is zero and 51A gets the net
            ' over 30 times the day sum, so −150 with 15 days gives −75.
            mISPT_PROYECTADO = mCOLECCION.Item("IMP1").Total - mCOLECCION.Item("CRED").Total
            If mISPT_PROYECTADO > 0.0# Then
                mCOLECCION.Item("51").Total = (mISPT_PROYECTADO)
                mCOLECCION.Item("51A").Total = 0.0#
            Else
                mCOLECCION.Item("51").Total = 0.0#

                mISPT_PROYECTADO = ((mISPT_PROYECTADO / 30.0#) * mSUELDO_DIARIO)
                mCOLECCION.Item("51A").Total = mISPT_PROYECTADO
            End If
            ' Captures are applied last. If both 51 and 51A are captured, 51A wins because it runs
            ' second and zeroes 51.
            If mCOLECCION.Item("51").Capturado Then
                mCOLECCION.Item("51").Total = mCOLECCION.Item("51").Cap1
                mCOLECCION.Item("51A").Total = 0.0#
            End If
            If mCOLECCION.Item("51A").Capturado Then
                mCOLECCION.Item("51A").Total = mCOLECCION.Item("51A").Cap1
                mCOLECCION.Item("51").Total = 0.0#
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTrabajadorc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS

        Try

            mCOLECCION = mCONCEPTOS
            ' Without a capture, 53 copies 45's total, with negatives turned into zero, so
            ' p_45_ValesDespensa_FIN must run first.
            If mCOLECCION.Item("53").Capturado Then
                mCOLECCION.Item("53").Total = mCOLECCION.Item("53").Cap1
            Else
                If mCOLECCION.Item("45").Total < 0.0# Then
                    mCOLECCION.Item("53").Total = 0.0#
                Else
                    mCOLECCION.Item("53").Total = mCOLECCION.Item("45").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim mAcumuladoAnual As Double
        Dim CONCEPTO_t1 As CLS_CONCEPTO

        Try
            mAcumuladoAnual = mANUALES.Item("54B").AcumuladoAnual
            CONCEPTO_t1 = mCONCEPTOS.Item("54B")
            mCOLECCION = mCONCEPTOS

            ' A capture takes the first nonzero of Cap1, Cap2 and Cap3, or zero.
            If CONCEPTO_t1.Capturado Then
                If CONCEPTO_t1.Cap1 <> 0.0# Then
                    CONCEPTO_t1.Total = CONCEPTO_t1.Cap1
                ElseIf CONCEPTO_t1.Cap2 <> 0.0# Then
                    CONCEPTO_t1.Total = CONCEPTO_t1.Cap2
                ElseIf CONCEPTO_t1.Cap3 <> 0.0# Then
                    CONCEPTO_t1.Total = CONCEPTO_t1.Cap3
                Else
                    CONCEPTO_t1.Total = 0.0#
                End If
            Else
                ' Otherwise, when saldo 54 exists, the total is both fund balances plus twice
                ' concept 42, less what 54B has accumulated in the year: 5000 + 5000 + 2 × 300 −
                ' 1000 = 9600.
                If Not mSALDOS.Item("54") Is Nothing Then
                    CONCEPTO_t1.Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + mCOLECCION.Item("42").Total * 2 - mAcumuladoAnual
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mSueldoMinimo As Double
        Dim mColeccion As CLS_COLLECTION_CONCEPTOS
        Dim mPeriodo_t As CLS_PERIODO
        Dim mTrabajador_t As CLS_TRABAJADORc
        Dim mDias_Trabajados_t As Double
        Dim mColeccionAnuales_t As CLS_COLLECTION_CONCEPTOS

        Try

            mColeccion = mCONCEPTOS
            mPeriodo_t = mPERIODO
            mTrabajador_t = mTRABAJADOR
            mColeccionAnuales_t = mANUALES
            mSueldoMinimo = gPARAMS02.SalarioMinimoZona

            ' Reset so that workers who match no rule get zero.
            mColeccion.Item("58").Total = 0.0#

            If mColeccion.Item("58").Capturado Then
                mColeccion.Item("58").Total = mColeccion.Item("58").Cap1
            Else

                ' Only workers with DVIG days and CategoriaFactor S are charged. The charge is a
                ' fixed CuotaSindicalMonto when set, else 3% of the daily wage per day of DVIG +
                ' DPEND − DAUS, for example 400 × 0.03 × 14 = 168.
                If mColeccion.Item("DVIG").Total <> 0.0# Then
                    If mTrabajador_t.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0.0 Then
                        mColeccion.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTrabajador_t.CategoriaFactor.Trim = "S" Then
                        mDias_Trabajados_t = (mColeccion.Item("DVIG").Total + mColeccion.Item("DPEND").Total) - mColeccion.Item("DAUS").Total
                        mColeccion.Item("58").Total = ((mTrabajador_t.SueldoDiario * 0.03) * mDias_Trabajados_t)
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mColeccion As CLS_COLLECTION_CONCEPTOS
        Dim mColeccionAnuales As CLS_COLLECTION_CONCEPTOS
        Dim miPERIODO As CLS_PERIODO
        Dim mTrabajadorc As CLS_TRABAJADORc
        Try

            mColeccion = mCONCEPTOS
            mColeccionAnuales = mANUALES
            miPERIODO = mPERIODO
            mTrabajadorc = mTRABAJADOR
            ' Only companies 009 and 012, for category S workers with at least one DNOM day, are
            ' charged. The uncaptured amount tops the month's accumulated 58A up to 69, so 40
            ' already taken gives 29. Once the accumulation reaches 69, the total is left
            ' untouched.
            If mTrabajadorc.ClaveCompania.Trim = "009" Or _
               mTrabajadorc.ClaveCompania.Trim = "012" Then
                If mTrabajadorc.CategoriaFactor.Trim = "S" And _
                   mColeccion.Item("DNOM").Total >= 1 Then
                    If mColeccion.Item("58A").Capturado Then
                        mColeccion.Item("58A").Total = mColeccion.Item("58A").Cap1
                    Else
                        If mColeccionAnuales.Item("58A").AcumuladoMensual < 69.0# Then
                            mColeccion.Item("58A").Total = 69.0# - mColeccionAnuales.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mColeccion As CLS_COLLECTION_CONCEPTOS
        Dim mColeccionAnuales As CLS_COLLECTION_CONCEPTOS
        Dim miPERIODO As CLS_PERIODO
        Dim mTrabajadorc As CLS_TRABAJADORc


        Try

            mColeccion = mCONCEPTOS
            mColeccionAnuales = mANUALES
            miPERIODO = mPERIODO
            mTrabajadorc = mTRABAJADOR
            ' Same rule as 58A, here topping 58B up to 5 for the month.
            If mTrabajadorc.ClaveCompania.Trim = "009" Or _
               mTrabajadorc.ClaveCompania.Trim = "012" Then
                If mTrabajadorc.CategoriaFactor.Trim = "S" And _
                   mColeccion.Item("DNOM").Total >= 1 Then
                    If mColeccion.Item("58B").Capturado Then
                        mColeccion.Item("58B").Total = mColeccion.Item("58B").Cap1
                    Else
                        If mColeccionAnuales.Item("58B").AcumuladoMensual < 5.0# Then
                            mColeccion.Item("58B").Total = 5.0# - mColeccionAnuales.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function


    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mColeccion As CLS_COLLECTION_CONCEPTOS
        Dim mColeccionAnuales As CLS_COLLECTION_CONCEPTOS
        Dim miPERIODO As CLS_PERIODO
        Dim mTrabajadorc As CLS_TRABAJADORc

        Try
            mTrabajadorc = mTRABAJADOR
            miPERIODO = mPERIODO
            mColeccion = mCONCEPTOS
            mColeccionAnuales = mANUALES

            ' Concept 66 is charged only when concept 56 has a total. A capture takes Cap1;
            ' otherwise the bimonthly accumulation is topped up to PolizaSeguroInfonavit. In every
            ' other case 66 is zeroed, and the pipeline calls this only when DVIG is positive.
            If mColeccion.Item("56").Total <> 0.0# Then
                If mColeccion.Item("66").Capturado Then
                    mColeccion.Item("66").Total = mColeccion.Item("66").Cap1
                Else
                    If (mColeccionAnuales.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit) Then
                        mColeccion.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mColeccionAnuales.Item("66").AcumuladoBimestral
                    Else
                        mColeccion.Item("66").Total = 0.0#
                    End If
                End If
            Else
                mColeccion.Item("66").Total = 0.0#
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mColeccion As CLS_COLLECTION_CONCEPTOS
        Dim mTablaAusentismos As DataTable
        Dim mStartDate As DateTime
        Dim mEndDate As DateTime
        Dim mDiasIncapacidad As Integer
        Dim miPERIODO As CLS_PERIODO
        Dim mArrayAusentismos() As DataRow
        Dim mstrQuery As String
        Dim mCOUNTERMES As Integer, mCOUNTERDIAS As Integer, mCOUNTERDIAS2 As Integer
        Dim mTrabajadorc As CLS_TRABAJADORc
        Try
            mTrabajadorc = mTRABAJADOR
            mColeccion = mCONCEPTOS
            miPERIODO = mPERIODO
            mCOUNTERMES = 0
            mCOUNTERDIAS2 = 0
            mCOUNTERDIAS = 0

            ' A captured Cap1 is used as the day count as it is.
            If mColeccion.Item("DINCAP").Capturado Then
                mColeccion.Item("DINCAP").Total = mColeccion.Item("DINCAP").Cap1
            Else

                ' The window comes from the period's cut-off dates when TipoCorteIncapacidades is
                ' A, otherwise from the period's own dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mStartDate = miPERIODO.FechaCorteInicial
                    mEndDate = miPERIODO.FechaCorteFinal
                Else
                    mStartDate = miPERIODO.FechaInicial
                    mEndDate = miPERIODO.FechaFinal
                End If

                ' A last movement date inside the window moves the window's start forward to that
                ' date.
                If mTrabajadorc.FechaUltimoMov >= mStartDate And mTrabajadorc.FechaUltimoMov <= mEndDate Then
                    mStartDate = mTrabajadorc.FechaUltimoMov
                End If
                ' Each I-type absence row in the window counts as one day. With no absence table
                ' the count stays at its default of 0.
                mTablaAusentismos = mTrabajadorc.GetAusentismos()
                If Not mTablaAusentismos Is Nothing Then
                    mstrQuery = "(fecha_ausentismo>=#" & Format(mStartDate, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & Format(mEndDate, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('I'))"

                    mArrayAusentismos = mTablaAusentismos.Select(mstrQuery)
                    mDiasIncapacidad = mArrayAusentismos.Length
                End If

                mColeccion.Item("DINCAP").Total = mDiasIncapacidad


            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function


    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mColeccion As CLS_COLLECTION_CONCEPTOS
        Dim mStartDate As DateTime
        Dim mEndDate As DateTime
        Dim mDiasIncapacidad As Integer
        Dim miPERIODO As CLS_PERIODO
        Dim mArrayAusentismos() As DataRow
        Dim mstrQuery As String
        Dim mTrabajadorc As CLS_TRABAJADORc
        Try
            mTrabajadorc = mTRABAJADOR
            mColeccion = mCONCEPTOS
            miPERIODO = mPERIODO
            mDiasIncapacidad = 0

            ' Without a capture, absences are counted only when PagoVigencia is NO; otherwise
            ' DIASF keeps its earlier values.
            If mColeccion.Item("DIASF").Capturado Then
                mColeccion.Item("DIASF").Total = mColeccion.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' The window follows the same cut-off choice as the incapacity count, here
                    ' driven by TipoCorteAusentismo.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mStartDate = miPERIODO.FechaCorteInicial
                        mEndDate = miPERIODO.FechaCorteFinal
                    Else
                        mStartDate = miPERIODO.FechaInicial
                        mEndDate = miPERIODO.FechaFinal
                    End If
                    If mTrabajadorc.FechaUltimoMov >= mStartDate And mTrabajadorc.FechaUltimoMov <= mEndDate Then
                        mStartDate = mTrabajadorc.FechaUltimoMov
                    End If

                    ' The count is the number of rows in the global gdtFALTAS whose cve146 equals
                    ' the trimmed worker key.
                    mstrQuery = "(cve146='" & mTrabajadorc.Clave.Trim & "')"
                    mArrayAusentismos = gdtFALTAS.Select(mstrQuery)
                    mDiasIncapacidad = mArrayAusentismos.Length
                    'Cuando tiene Nomina 1 solo considerar 6 dias faltas
                    If mTrabajadorc.ClaveTipoNomina.Trim = "1" And mDiasIncapacidad > 6 Then mDiasIncapacidad = 6

                    ' The count is stored in both Cap1 and Total.
                    mColeccion.Item("DIASF").Cap1 = mDiasIncapacidad
                    mColeccion.Item("DIASF").Total = mDiasIncapacidad

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try

    End Function

    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mColeccion As CLS_COLLECTION_CONCEPTOS
        Dim diastrabaj As Integer = 0
        Dim miPERIODO As CLS_PERIODO
        Dim mTrabajadorc As CLS_TRABAJADORc

        Try
            mTrabajadorc = mTRABAJADOR
            miPERIODO = mPERIODO
            mColeccion = mCONCEPTOS
            ' A nonzero Cap1 counts as a capture even without the flag.
            If mColeccion.Item("DVIG").Cap1 <> 0.0# Or _
               mColeccion.Item("DVIG").Capturado Then
                mColeccion.Item("DVIG").Total = mColeccion.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    ' Under PagoConfianza, workers whose type is not SA are limited to 15 days in
                    ' a month-end period of at least 15 days. In every other case, worked days
                    ' less vacation days are used. For example, 16 worked days and 3 vacation days
                    ' give 15 − 3 = 12 in the limited case and 13 otherwise.
                    If mTrabajadorc.TipoTrabajador.Trim <> "SA" And miPERIODO.IsMesFin Then
                        If miPERIODO.Dias >= 15 And mTrabajadorc.DiasTrabajados > 15 Then
                            mColeccion.Item("DVIG").Total = 15 - mColeccion.Item("DVAC").Total
                        Else
                            mColeccion.Item("DVIG").Total = mTrabajadorc.DiasTrabajados - mColeccion.Item("DVAC").Total
                        End If
                    Else
                        mColeccion.Item("DVIG").Total = mTrabajadorc.DiasTrabajados - mColeccion.Item("DVAC").Total
                    End If
                Else
                    mColeccion.Item("DVIG").Total = mTrabajadorc.DiasTrabajados - mColeccion.Item("DVAC").Total
                End If
            End If
            ' Negative results, such as more vacation days than worked days, are floored at zero.
            If mColeccion.Item("DVIG").Total < 0.0# Then mColeccion.Item("DVIG").Total = 0.0#
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTrabajadorc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mColeccion As CLS_COLLECTION_CONCEPTOS
        Dim mTablaAusentismos As DataTable
        Dim mStartDate As DateTime
        Dim mEndDate As DateTime
        Dim Mes As Integer
        Dim mDiasAusentismos As Integer
        Dim miPERIODO As CLS_PERIODO
        Dim mArrayAusentismos() As DataRow
        Dim mstrQuery As String
        Dim mAño As Integer
        Dim mTrabajadorc As CLS_TRABAJADORc

        Try
            mTrabajadorc = mTRABAJADOR
            mColeccion = mCONCEPTOS
            miPERIODO = mPERIODO

            ' This takes the month before the cut-off end, with January wrapping to month 12 of
            ' the previous year.
            Mes = CInt(miPERIODO.FechaCorteFinal.Month.ToString) - 1
            mAño = miPERIODO.FechaCorteFinal.Year.ToString

            If Mes <= 0 Then
                Mes = 12
                mAño -= 1
            End If

            ' These day/month/year strings become dates by implicit conversion, which follows the
            ' current culture's date order. The absence query below uses the period's cut-off
            ' dates.
            mEndDate = "23/" & Mes & "/" & mAño
            mStartDate = "22/" & miPERIODO.FechaCorteFinal.Month.ToString & "/" & miPERIODO.FechaCorteFinal.Year.ToString

            mTablaAusentismos = mTrabajadorc.GetAusentismos()
            If Not mTablaAusentismos Is Nothing Then
                ' Absence types F, I, O, P, R, S and PE between the cut-off dates each count as
                ' one day.
                mstrQuery = "(fecha_ausentismo>=#" & Format(miPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                            "(fecha_ausentismo<=#" & Format(miPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                            "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mArrayAusentismos = mTablaAusentismos.Select(mstrQuery)
                mDiasAusentismos = mArrayAusentismos.Length
            End If

            ' DAUS is set and then subtracted from DVIG, which is floored at zero. DVIG must
            ' therefore be computed first, and running this twice would subtract the absences
            ' twice.
            mColeccion.Item("DAUS").Total = 0.0#
            mColeccion.Item("DAUS").Total = (mDiasAusentismos)
            mColeccion.Item("DVIG").Total -= mColeccion.Item("DAUS").Total

            If mColeccion.Item("DVIG").Total < 0.0# Then mColeccion.Item("DVIG").Total = 0.0#

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mColeccion As CLS_COLLECTION_CONCEPTOS
        Dim mO As Double
        Dim rDecimales As Double
        Try
            mColeccion = mCONCEPTOS
            ' Net pay is rounded to a whole amount, and the difference goes to REDO and into DEDU,
            ' keeping PERC − DEDU equal to the rounded TOTA. For example, 1234.56 rounds to 1235,
            ' so REDO is −0.44 and DEDU drops by 0.44. Math.Round rounds halves to even, so
            ' 1234.50 becomes 1234 with REDO 0.50.
            mColeccion.Item("TOTA").Total = mColeccion.Item("PERC").Total - mColeccion.Item("DEDU").Total

            mO = Math.Round(mColeccion.Item("TOTA").Total, 0)
            rDecimales = mColeccion.Item("TOTA").Total - mO
            rDecimales = Math.Round(rDecimales, 2)

            mColeccion.Item("REDO").Total = rDecimales
            mColeccion.Item("TOTA").Total = mO
            mColeccion.Item("DEDU").Total += mColeccion.Item("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mAntiguedad As Integer
        Dim mSueldoMinimo As Double
        Dim mLimiteExcento As Double
        Dim mValorConceptos As Double
        Dim mValor32 As Double
        Dim mValor32A As Double
        Dim mValor33 As Double
        Dim mExento32 As Double
        Dim mExento32A As Double
        Dim mExento33 As Double

        Try

            '_33_PRIMA_ANTIGUEDAD_90_DIAS_SALARIOS_MINIMOS
            mAntiguedad = Math.Round(mTRABAJADOR.Antiguedad, 0)
            ' Seniority is rounded with Math.Round, which sends halves to even, so 2.5 years count
            ' as 2. The minimum wage here is the SalarioMinimoDf parameter, so with 200 and 3
            ' years the limit is 200 × 90 × 3 = 54000.
            mSueldoMinimo = gPARAMS02.SalarioMinimoDf

            'LIMITE EXENTO
            mLimiteExcento = mSueldoMinimo * 90 * mAntiguedad

            'SUMAR LOS VALORES
            mValorConceptos = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total

            mValor32 = mCONCEPTOS.Item("32").Total
            mValor32A = mCONCEPTOS.Item("32A").Total
            mValor33 = mCONCEPTOS.Item("33").Total

            mExento32 = 0.0#
            mExento32A = 0.0#
            mExento33 = 0.0#

            ' The limit is used up in the fixed order 32, 32A, 33. Totals of 40000, 20000 and
            ' 10000 against 54000 exempt all 40000 of 32, the remaining 14000 of 32A, and nothing
            ' of 33. With a rounded seniority of 0 the limit is 0 and nothing is exempt.
            If mValorConceptos > 0.0# Then
                If mValorConceptos <= mLimiteExcento Then
                    mExento32 = mValor32
                    mExento32A = mValor32A
                    mExento33 = mValor33
                Else
                    If mValor32 >= mLimiteExcento Then
                        mExento32 = mLimiteExcento
                    Else
                        mExento32 = mValor32
                        If mValor32A >= mLimiteExcento - mExento32 Then
                            mExento32A = mLimiteExcento - mExento32
                        Else
                            mExento32A = mValor32A
                            If mValor33 >= mLimiteExcento - mExento32 - mExento32A Then
                                mExento33 = mLimiteExcento - mExento32 - mExento32A
                            Else
                                mExento33 = mValor33
                            End If
                        End If
                    End If
                End If
            Else
                mExento32 = 0.0#
                mExento32A = 0.0#
                mExento33 = 0.0#
            End If

            ' Results go both to the EX concepts and to each concept's Exento and Gravado; nothing
            ' is added to EXEN or PGR1 here.
            mCONCEPTOS.Item("EX32").Total = mExento32
            mCONCEPTOS.Item("EX32A").Total = mExento32A
            mCONCEPTOS.Item("EX33").Total = mExento33

            mCONCEPTOS.Item("32").Exento = mExento32
            mCONCEPTOS.Item("32A").Exento = mExento32A
            mCONCEPTOS.Item("33").Exento = mExento33

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the whole settlement in a fixed order: day counters, then perceptions and their
    ''' exemptions and totals, then taxes and deductions, provisions and the final totals. Later
    ''' steps read fields that earlier ones write, so moving a call can change the results.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, _
                                        ByVal LiqPrestamos As Boolean)

        Try
            With Me
                ' Day counters come first because DVIG, DAUS, DVAC, DNOM and SEPD feed the pay,
                ' voucher and tax steps.
                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'Dias Faltas
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)           'Dias incapacidades
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)                  'Dias vacaciones Finiquito
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      'Dias Trabajados
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Seventh-day counting runs only for a period category of SEMANAL.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                    'Sueldo Nominal
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                'Séptimo Días
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                 'Días Incapacidad
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                'Comisiones
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)            'Cuartos Extras
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'Días Pendientes
                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)        'Rembolso Infonavit
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)                               'Horas Extras
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                            'Turnos Dobles
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          'Prima Dominical
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The vacation proportion runs after p_20_VACACIONES_ and before the prima
                ' vacacional, which reads the 21 fields it seeds.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                               'Prima Vacacional
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     'Premio de Productividad
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                       'Otras Percepciones
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)                   'Aguinaldo
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)                                 'Indemnizacion
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)                             'Prima Antigüedad
                ' The indemnity exemption must follow 32, 32A and 33, whose totals it splits.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)       'Premio Puntualidad
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)        'Premio Asistencia
                ' The worker fund runs before the company fund, because the first sets EX44 and
                ' the second, on its computed path, adds to it.
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                 'Fondo Ahorro Trabajador
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                   'Fondo Ahorro Empresa
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)        'Vales Despensa
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                         'Previsión Social Exenta
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)              'Liquidacion por Saldos Intereses de Caja
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)                 'Liquidacion por Saldos Caja d Ahorro
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' fnAplicaPercepciones is called with the flag "F" after all individual
                ' perceptions and before the totals that read them.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                                 'Totales de Percepciones
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                         'Exentos Percepciones
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                              'Exentos Dedeucibles
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Saldos and deductions are applied the same way, passing LiqPrestamos through,
                ' ahead of the tax step.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                'Impuesto Sobre la Renta

                Select Case gPARAMS02.ISPTProyectaPeriodo
                    ' ISPTProyectaPeriodo values 1 and 3 both use d_51_ISPT_ProyectaSUBSMen_FIN,
                    ' value 2 uses d_51_ISPT_Proyecta, and any other value skips income tax.
                    Case 1
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select

                ' The two adjustments run after the tax concepts are set, so they see the 51
                ' result of this run.
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The Infonavit credit, like the housing insurance below, runs only when DVIG days
                ' remain after absences.
                If mCONCEPTOS.Item("DVIG").Total > 0.0# Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)    'Credito Infonavit
                End If

                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mCONCEPTOS.Item("DVIG").Total > 0.0# Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If

                ' Provisions are worked out after all perceptions and deductions of the run are in
                ' place.
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Perceptions are totalled again after deductions and provisions, and then
                ' deductions and the CHEQ concept are worked out from those totals.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                                 'Totales de Percepciones
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                            'Final incorporando ISN
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With

        Catch ex As Exception
            ' An exception from a called method that does not catch it ends the remaining steps
            ' here. The methods in this class catch their own exceptions and let the sequence
            ' continue.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
