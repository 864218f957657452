' Computes a worker's settlement pay run by filling in concepts of a shared collection keyed by
' short codes, which the methods read and update in place. ProcesarCalculoFiniquito drives a fixed
' order: first the day counts such as DIASF, DAUS, DVAC and DVIG, then the perceptions that price
' those days, then exempt and taxable totals, income tax, deductions, provisions and the final net
' amount. Many perception methods split an amount into Exento and Gravado. They add the exempt
' part to an EX-prefixed concept or to EXEN, and the taxable part to PGR1 (PGR2 for the Christmas
' bonus), which the tax step later reads. Limits come from the global gPARAMS02, using the UMA or
' the minimum wage per concept, and monthly or yearly accumulations come from the annual
' collection, so the order of calls decides what each step sees.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CALCULO.FINIQUITOS
Imports MINETRA.CORE
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    ''' <summary>
    ''' Settlement (finiquito) variants of the CLS_PELRIRIO formulas. Every method reads and writes
    ''' concepts by key in the collection it is given. A captured concept (Capturado or a nonzero
    ''' Cap field) replaces the computed value. Errors are caught per method and shown in a message
    ''' box, never rethrown, so later steps run on whatever values were left. The methods are
    ''' Functions but return no value.
    ''' </summary>
    Public Class CLS_PELRIRIO_fin
        Inherits CLS_PELRIRIO

        '**************************************************************************
        Private OPERACION As String

        ''' <summary>
        ''' Prices overtime and related concepts 10, 11, 17 and 18 from captured values; an
        ''' uncaptured 17 or 18 keeps the total it already had. For 10, 17 and 18 the exempt part
        ''' comes from one shared cap of five base days times a factor. The tests for 17 and 18
        ''' count what EX10 and EX17 already claimed, so the order 10, 17, 18 matters. Each concept
        ''' takes its cap base from its own Exento_UMA flag but uses the factor derived from concept
        ''' 10.
        ''' </summary>
        Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                Dim mTRABAJADORr As CLS_TRABAJADOR = mTRABAJADOR
                Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODOr As CLS_PERIODO = mPERIODO
                Dim mHORAS_EXTRAS As Double
                Dim mEXENTOHORAS_EXTRAS As Double

                ' Clearing these first means an uncaptured 10 leaves EX10 at zero, so the
                ' exemption tests for 17 and 18 count nothing for it. PGR1 is not cleared, so it
                ' keeps what earlier steps accumulated.
                mCONCEPTOSr.Item("10").Total = 0
                mCONCEPTOSr.Item("11").Total = 0
                mCONCEPTOSr.Item("EX10").Total = 0


                ' The factor doubles the exempt cap once the captured hours of concept 10 reach
                ' nine. Example: Cap1 of 6 gives 1, Cap1 of 12 gives 2. The same factor is reused
                ' for 17 and 18, whatever their own captures hold.
                Dim mFactor As Integer = IIf(mCONCEPTOSr.Item("10").Cap1 < 9, 1, 2)

                If mCONCEPTOSr.Item("10").Capturado Then
                    ' Cap1 holds hours and Cap2 an amount, and only one of them may be set; hours
                    ' are priced at the daily wage over an eight-hour day, doubled. Example: wage
                    ' 400 and 6 hours give 400 / 8 * 2 * 6 = 600. When both or neither are set,
                    ' neither branch runs and the total stays at the zero set above.
                    If mCONCEPTOSr.Item("10").Cap1 <> 0 And mCONCEPTOSr.Item("10").Cap2 = 0 Then
                        mCONCEPTOSr.Item("10").Total = mTRABAJADORr.SueldoDiario / 8 * 2 * mCONCEPTOSr.Item("10").Cap1
                    End If
                    If mCONCEPTOSr.Item("10").Cap1 = 0 And mCONCEPTOSr.Item("10").Cap2 <> 0 Then
                        mCONCEPTOSr.Item("10").Total = mCONCEPTOSr.Item("10").Cap2
                    End If
                    ' The cap base is the daily UMA or the minimum wage, chosen per concept by
                    ' Exento_UMA, and the exempt cap is five of those days times the factor.
                    ' Example: base 200 and factor 1 give 1000; factor 2 gives 2000.
                    Dim mSALARIO_MINIMO As Double = IIf(mCONCEPTOSr.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mEXENTOHORAS_EXTRAS_10 As Double = mSALARIO_MINIMO * 5 * mFactor
                    ' A worker whose daily wage is no more than the base gets the whole amount
                    ' exempt, so Gravado is zero and nothing is added to PGR1. The test compares
                    ' the daily wage, not the overtime amount.
                    If mTRABAJADORr.SueldoDiario <= mSALARIO_MINIMO Then
                        mCONCEPTOSr.Item("EX10").Total = mCONCEPTOSr.Item("10").Total
                        mCONCEPTOSr.Item("10").Exento = mCONCEPTOSr.Item("10").Total
                        mCONCEPTOSr.Item("10").Gravado = mCONCEPTOSr.Item("10").Total - mCONCEPTOSr.Item("10").Exento
                    Else
                        'cuando son pocas, todas son exentas
                        If mCONCEPTOSr.Item("10").Total / 2 <= mEXENTOHORAS_EXTRAS_10 Then
                            ' Half of the total is exempt when that half fits under the cap, and
                            ' the other half is added to PGR1 as taxable. Example: total 600 and
                            ' cap 1000 give 300 exempt and 300 taxable.
                            mCONCEPTOSr.Item("EX10").Total = mCONCEPTOSr.Item("10").Total / 2
                            mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + mCONCEPTOSr.Item("10").Total / 2
                            mCONCEPTOSr.Item("10").Exento = mCONCEPTOSr.Item("10").Total / 2
                            mCONCEPTOSr.Item("10").Gravado = mCONCEPTOSr.Item("10").Total - mCONCEPTOSr.Item("10").Exento
                        Else
                            'cuando son mas de 9 semanales
                            mCONCEPTOSr.Item("EX10").Total = mEXENTOHORAS_EXTRAS_10
                            ' Past the cap only the cap is exempt and all the rest is taxable.
                            ' Example: total 2400 and cap 1000: half is 1200, over the cap, so
                            ' EX10 is 1000 and PGR1 grows by 1400.
                            mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + (mCONCEPTOSr.Item("10").Total - mEXENTOHORAS_EXTRAS_10)
                            mCONCEPTOSr.Item("10").Exento = mEXENTOHORAS_EXTRAS_10
                            mCONCEPTOSr.Item("10").Gravado = mCONCEPTOSr.Item("10").Total - mCONCEPTOSr.Item("10").Exento
                        End If
                    End If
                End If
                ' Concept 11 triples the hourly rate and is wholly taxable; only Cap1 is read.
                ' Example: wage 400 and 2 hours give 400 / 8 * 3 * 2 = 300, all added to PGR1.
                If mCONCEPTOSr.Item("11").Capturado Then
                    mCONCEPTOSr.Item("11").Total = mTRABAJADORr.SueldoDiario / 8 * 3 * mCONCEPTOSr.Item("11").Cap1
                    mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + mCONCEPTOSr.Item("11").Total
                    mCONCEPTOSr.Item("11").Exento = 0
                    mCONCEPTOSr.Item("11").Gravado = mCONCEPTOSr.Item("11").Total - mCONCEPTOSr.Item("11").Exento
                End If

                ' Concept 17 follows the pattern of 10 but prices Cap1 as days at twice the daily
                ' wage, with no division by eight. Example: wage 400 and 1 day give 800.
                If mCONCEPTOSr.Item("17").Capturado Then
                    If mCONCEPTOSr.Item("17").Cap1 <> 0 And mCONCEPTOSr.Item("17").Cap2 = 0 Then
                        mCONCEPTOSr.Item("17").Total = mTRABAJADORr.SueldoDiario * 2 * mCONCEPTOSr.Item("17").Cap1
                    End If
                    If mCONCEPTOSr.Item("17").Cap1 = 0 And mCONCEPTOSr.Item("17").Cap2 <> 0 Then
                        mCONCEPTOSr.Item("17").Total = mCONCEPTOSr.Item("17").Cap2
                    End If
                    Dim mSALARIO_MINIMO As Double = IIf(mCONCEPTOSr.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mEXENTOHORAS_EXTRAS_17 As Double = mSALARIO_MINIMO * 5 * mFactor
                    If mTRABAJADORr.SueldoDiario <= mSALARIO_MINIMO Then
                        mCONCEPTOSr.Item("EX17").Total = mCONCEPTOSr.Item("17").Total
                        mCONCEPTOSr.Item("17").Exento = mCONCEPTOSr.Item("17").Total
                        mCONCEPTOSr.Item("17").Gravado = mCONCEPTOSr.Item("17").Total - mCONCEPTOSr.Item("17").Exento
                    Else
                        'cuando son pocas, todas son exentas
                        If mCONCEPTOSr.Item("17").Total / 2 + mCONCEPTOSr.Item("EX10").Total <= mEXENTOHORAS_EXTRAS_17 Then
                            ' The half of 17 plus the exemption already given to 10 must fit in
                            ' the cap. Example: EX10 300, total 800 and cap 1000 give 400 + 300 =
                            ' 700, within the cap, so 400 is exempt and 400 taxable.
                            mCONCEPTOSr.Item("EX17").Total = mCONCEPTOSr.Item("17").Total / 2
                            mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + mCONCEPTOSr.Item("17").Total / 2
                            mCONCEPTOSr.Item("17").Exento = mCONCEPTOSr.Item("17").Total / 2
                            mCONCEPTOSr.Item("17").Gravado = mCONCEPTOSr.Item("17").Total - mCONCEPTOSr.Item("17").Exento
                        Else
                            'cuando son mas de 9 semanales
                            mCONCEPTOSr.Item("EX17").Total = mEXENTOHORAS_EXTRAS_17 - mCONCEPTOSr.Item("EX10").Total
                            ' Over the cap, 17 gets only what 10 left of it. Example: EX10 900,
                            ' total 800 and cap 1000: 400 + 900 exceeds 1000, so EX17 is 100 and
                            ' PGR1 grows by 700.
                            mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + (mCONCEPTOSr.Item("17").Total - mCONCEPTOSr.Item("EX17").Total)
                            mCONCEPTOSr.Item("17").Exento = mEXENTOHORAS_EXTRAS_17 - mCONCEPTOSr.Item("EX10").Total
                            mCONCEPTOSr.Item("17").Gravado = mCONCEPTOSr.Item("17").Total - mCONCEPTOSr.Item("17").Exento
                        End If
                    End If
                End If
                ' Concept 18 repeats the rules of 17, and its cap share is reduced by both EX10
                ' and EX17.
                If mCONCEPTOSr.Item("18").Capturado Then
                    If mCONCEPTOSr.Item("18").Cap1 <> 0 And mCONCEPTOSr.Item("18").Cap2 = 0 Then
                        mCONCEPTOSr.Item("18").Total = mTRABAJADORr.SueldoDiario * 2 * mCONCEPTOSr.Item("18").Cap1
                    End If
                    If mCONCEPTOSr.Item("18").Cap1 = 0 And mCONCEPTOSr.Item("18").Cap2 <> 0 Then
                        mCONCEPTOSr.Item("18").Total = mCONCEPTOSr.Item("18").Cap2
                    End If
                    Dim mSALARIO_MINIMO As Double = IIf(mCONCEPTOSr.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mEXENTOHORAS_EXTRAS_18 As Double = mSALARIO_MINIMO * 5 * mFactor
                    If mTRABAJADORr.SueldoDiario <= mSALARIO_MINIMO Then
                        mCONCEPTOSr.Item("EX18").Total = mCONCEPTOSr.Item("18").Total
                        mCONCEPTOSr.Item("18").Exento = mCONCEPTOSr.Item("18").Total
                        mCONCEPTOSr.Item("18").Gravado = mCONCEPTOSr.Item("18").Total - mCONCEPTOSr.Item("18").Exento
                    Else
                        'cuando son pocas, todas son exentas
                        If mCONCEPTOSr.Item("18").Total / 2 + mCONCEPTOSr.Item("EX10").Total + mCONCEPTOSr.Item("EX17").Total <= mEXENTOHORAS_EXTRAS_18 Then
                            mCONCEPTOSr.Item("EX18").Total = mCONCEPTOSr.Item("18").Total / 2
                            mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + mCONCEPTOSr.Item("18").Total / 2
                            mCONCEPTOSr.Item("18").Exento = mCONCEPTOSr.Item("18").Total / 2
                            mCONCEPTOSr.Item("18").Gravado = mCONCEPTOSr.Item("18").Total - mCONCEPTOSr.Item("18").Exento
                        Else
                            'cuando son mas de 9 semanales
                            mCONCEPTOSr.Item("EX18").Total = mEXENTOHORAS_EXTRAS_18 - mCONCEPTOSr.Item("EX10").Total - mCONCEPTOSr.Item("EX17").Total
                            ' Example: cap 1000, EX10 600, EX17 300 and total 400: 200 + 900
                            ' exceeds the cap, so EX18 is 100 and PGR1 grows by 300.
                            mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + (mCONCEPTOSr.Item("18").Total - mCONCEPTOSr.Item("EX18").Total)
                            mCONCEPTOSr.Item("18").Exento = mEXENTOHORAS_EXTRAS_18 - mCONCEPTOSr.Item("EX10").Total - mCONCEPTOSr.Item("EX17").Total
                            mCONCEPTOSr.Item("18").Gravado = mCONCEPTOSr.Item("18").Total - mCONCEPTOSr.Item("18").Exento
                        End If
                        ' Runs after either branch for workers above the base: a zero or negative
                        ' EX18 becomes 0.01, while Exento of 18 keeps the value computed above.
                        ' Example: EX10 700 and EX17 300 against a cap of 1000 leave 0, stored as
                        ' 0.01.
                        If mCONCEPTOSr.Item("EX18").Total <= 0 Then mCONCEPTOSr.Item("EX18").Total = 0.01
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Prices the Sunday premium, concept 19, from whichever capture is set, in the priority
        ''' Cap3, then Cap2, then Cap1. The exempt limit is one base day per Sunday, counted from
        ''' Cap2 or Cap1, and the excess goes to PGR1. EX19 is added to EXEN at the end whichever
        ''' branch ran, so EX19 must hold this period's value or zero when this starts.
        ''' </summary>
        Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOr As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mSALARIO_mINIMO As Double
                Dim mDVIG_menos_DAUS As Double = mCONCEPTOSr.Item("DVIG").Total - mCONCEPTOSr.Item("DAUS").Total

                ' The block runs if any capture field is nonzero or Capturado is set; otherwise
                ' concept 19 and EX19 keep their earlier values.
                If mCONCEPTOSr.Item("19").Cap1 <> 0 Or mCONCEPTOSr.Item("19").Cap2 <> 0 Or mCONCEPTOSr.Item("19").Cap3 <> 0 Or mCONCEPTOSr.Item("19").Capturado Then
                    If mCONCEPTOSr.Item("19").Cap3 <> 0 Then
                        ' Cap3 is the amount itself, but the Sunday count for the limit still
                        ' comes from Cap2. Example: Cap3 500, Cap2 2 and base 200 give a limit of
                        ' 400, so EX19 is 400 and PGR1 grows by 100; with Cap2 zero the limit is
                        ' zero and all 500 is taxable.
                        mCONCEPTOSr.Item("19").Total = mCONCEPTOSr.Item("19").Cap3
                        mSALARIO_mINIMO = IIf(mCONCEPTOSr.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If mCONCEPTOSr.Item("19").Total > (mSALARIO_mINIMO * mCONCEPTOSr.Item("19").Cap2) Then
                            mCONCEPTOSr.Item("EX19").Total = mSALARIO_mINIMO * mCONCEPTOSr.Item("19").Cap2
                            mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + (mCONCEPTOSr.Item("19").Total - (mSALARIO_mINIMO * mCONCEPTOSr.Item("19").Cap2))
                            mCONCEPTOSr.Item("19").Exento = mSALARIO_mINIMO * mCONCEPTOSr.Item("19").Cap2
                            mCONCEPTOSr.Item("19").Gravado = mCONCEPTOSr.Item("19").Total - mCONCEPTOSr.Item("19").Exento
                        Else
                            mCONCEPTOSr.Item("EX19").Total = mCONCEPTOSr.Item("19").Total
                            mCONCEPTOSr.Item("19").Exento = mCONCEPTOSr.Item("19").Total
                            mCONCEPTOSr.Item("19").Gravado = mCONCEPTOSr.Item("19").Total - mCONCEPTOSr.Item("19").Exento
                        End If
                    Else
                        If mCONCEPTOSr.Item("19").Cap2 <> 0 Then
                            ' Cap2 is a count of Sundays priced at the daily wage times the
                            ' PrimaDominical parameter. Example: 2 Sundays, wage 400 and a
                            ' parameter of 0.25 give 200, under the limit of 2 * 200 = 400, so all
                            ' 200 is exempt.
                            mCONCEPTOSr.Item("19").Total = mCONCEPTOSr.Item("19").Cap2 * mTRABAJADORr.SueldoDiario * gPARAMS02.PrimaDominical
                            mSALARIO_mINIMO = IIf(mCONCEPTOSr.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If mCONCEPTOSr.Item("19").Total > (mSALARIO_mINIMO * mCONCEPTOSr.Item("19").Cap2) Then
                                mCONCEPTOSr.Item("EX19").Total = mSALARIO_mINIMO * mCONCEPTOSr.Item("19").Cap2
                                mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + (mCONCEPTOSr.Item("19").Total - (mSALARIO_mINIMO * mCONCEPTOSr.Item("19").Cap2))
                                mCONCEPTOSr.Item("19").Exento = mSALARIO_mINIMO * mCONCEPTOSr.Item("19").Cap2
                                mCONCEPTOSr.Item("19").Gravado = mCONCEPTOSr.Item("19").Total - mCONCEPTOSr.Item("19").Exento
                            Else
                                mCONCEPTOSr.Item("EX19").Total = mCONCEPTOSr.Item("19").Total
                                mCONCEPTOSr.Item("19").Exento = mCONCEPTOSr.Item("19").Total
                                mCONCEPTOSr.Item("19").Gravado = mCONCEPTOSr.Item("19").Total - mCONCEPTOSr.Item("19").Exento
                            End If
                        Else
                            If mCONCEPTOSr.Item("19").Cap1 <> 0 Then
                                ' Each exclusion leaves through Exit Function, which also skips
                                ' the EXEN update at the end. InStr does a substring search in the
                                ' parameter text, so a code is excluded when it appears anywhere
                                ' inside that text, including inside a longer code.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADORr.TipoTrabajador.Trim) <> 0 Then Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADORr.ClaveDepartamento.Trim) <> 0 Then Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADORr.ClavePuesto.Trim) <> 0 Then Exit Function
                                ' Workers whose first or second rest day is DOMINGO get no premium
                                ' from Cap1.
                                If mTRABAJADORr.Descanso1.Trim = "DOMINGO" Or mTRABAJADORr.Descanso2.Trim = "DOMINGO" Then Exit Function

                                ' Same pricing and limit as the Cap2 path, with Cap1 as the Sunday
                                ' count.
                                mCONCEPTOSr.Item("19").Total = mCONCEPTOSr.Item("19").Cap1 * mTRABAJADORr.SueldoDiario * gPARAMS02.PrimaDominical
                                mSALARIO_mINIMO = IIf(mCONCEPTOSr.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                If mCONCEPTOSr.Item("19").Total > (mSALARIO_mINIMO * mCONCEPTOSr.Item("19").Cap1) Then
                                    mCONCEPTOSr.Item("EX19").Total = mSALARIO_mINIMO * mCONCEPTOSr.Item("19").Cap1
                                    mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + (mCONCEPTOSr.Item("19").Total - (mSALARIO_mINIMO * mCONCEPTOSr.Item("19").Cap1))
                                    mCONCEPTOSr.Item("19").Exento = mSALARIO_mINIMO * mCONCEPTOSr.Item("19").Cap1
                                    mCONCEPTOSr.Item("19").Gravado = mCONCEPTOSr.Item("19").Total - mCONCEPTOSr.Item("19").Exento
                                Else
                                    mCONCEPTOSr.Item("EX19").Total = mCONCEPTOSr.Item("19").Total
                                    mCONCEPTOSr.Item("19").Exento = mCONCEPTOSr.Item("19").Total
                                    mCONCEPTOSr.Item("19").Gravado = mCONCEPTOSr.Item("19").Total - mCONCEPTOSr.Item("19").Exento
                                End If
                            End If

                        End If
                    End If
                End If
                ' Reached by every path that does not exit early, including when no capture is
                ' set, so EXEN takes whatever EX19 holds at that point.
                mCONCEPTOSr.Item("EXEN").Total = mCONCEPTOSr.Item("EXEN").Total + mCONCEPTOSr.Item("EX19").Total

            Catch ex As Exception
                MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Prices proportional vacation, concept 20A, and records the days in 20A Cap1. A captured
        ''' concept takes Cap1 days at the daily wage, or the Cap2 amount when Cap1 is zero.
        ''' Otherwise the settlement key decides: keys other than F09 accrue the yearly entitlement
        ''' over the days since the last anniversary, and F09 reads a day count from the factor
        ''' table by years of service. Afterwards the days go to DVAC and, when concept 21 is free,
        ''' to 21 so the vacation premium uses the same days. All of 20A is taxable.
        ''' </summary>
        Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
            Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mResTD As DialogResult
            Try
                If mCONCEPTOSr.Item("20A").Capturado Then
                    If mCONCEPTOSr.Item("20A").Cap1 <> 0 Then
                        mCONCEPTOSr.Item("20A").Total = mCONCEPTOSr.Item("20A").Cap1 * mTRABAJADORr.SueldoDiario
                    Else
                        mCONCEPTOSr.Item("20A").Total = mCONCEPTOSr.Item("20A").Cap2
                    End If

                    mCONCEPTOSr.Item("20A").Exento = 0
                    mCONCEPTOSr.Item("20A").Gravado = mCONCEPTOSr.Item("20A").Total - mCONCEPTOSr.Item("20A").Exento
                Else
                    Dim mFECHA_ultimoAniversario As Date
                    Dim mDIAS As Integer
                    Dim mVACACIONES_xDIA As Double
                    Dim mVACACIONES As Double
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        'RENUNCIA LA PERSONA SE SALE DE LA EMPRESA
                        Dim mDIAS_INCAPACIDAD_DE As Double = 0
                        ' The accrual starts at the last anniversary of FechaIngreso; when
                        ' FechaBaja falls before it, the start moves back one year so the span
                        ' begins at the anniversary preceding the termination.
                        mFECHA_ultimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < mFECHA_ultimoAniversario Then mFECHA_ultimoAniversario = DateAdd(DateInterval.Year, -1, mFECHA_ultimoAniversario)
                        ' DateDiff counts whole days and the +1 includes the termination day.
                        ' Example: yearly entitlement 12 and 73 days give 12 / 365 * 73 = 2.4
                        ' days, which at wage 400 is 960.
                        mDIAS = DateDiff(DateInterval.Day, mFECHA_ultimoAniversario, mFINIQUITO.FechaBaja) + 1
                        mVACACIONES_xDIA = mTRABAJADORr.PrestacionVacaciones / 365
                        mVACACIONES = mDIAS_INCAPACIDAD_DE
                        mVACACIONES = mVACACIONES + (mVACACIONES_xDIA * mDIAS)
                        Dim mSueldoNeto As Double = mVACACIONES * mTRABAJADORr.SueldoDiario
                        Dim mPrimaVacacional_xVacaciones As Double = (mSueldoNeto + mCONCEPTOSr.Item("20A").Total) * (mTRABAJADORr.PrestacionPrimaVacacional / 100)
                        ' Cap1 keeps the accrued days, which DVAC and concept 21 read later in
                        ' this method.
                        mCONCEPTOSr.Item("20A").Cap1 = mVACACIONES
                        mCONCEPTOSr.Item("20A").Total = mSueldoNeto
                        mCONCEPTOSr.Item("20A").Exento = 0
                        mCONCEPTOSr.Item("20A").Gravado = mCONCEPTOSr.Item("20A").Total - mCONCEPTOSr.Item("20A").Exento
                        'que el concepto 21 este bloqueado...
                        mCONCEPTOS.Item("21").Cap1 = 0
                        ' Clearing Cap1 and Capturado of concept 21 lets the check at the end of
                        ' this method seed 21 with the days just computed.
                        mCONCEPTOS.Item("21").Capturado = False
                    Else 'FINIQUITOS APP
                        If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            mDIAS = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            ' Integer division drops the fraction, so the Truncate that follows
                            ' sees an integer. Example: 400 days give 1.096, which becomes 1. 200
                            ' days give 0.548, which becomes 0.
                            mDIAS = mDIAS \ 365
                            mDIAS = Convert.ToInt32(Decimal.Truncate(mDIAS)) 'CUANTOS AÑOS
                            ' Zero years becomes 1, so a worker with under a year of service still
                            ' gets the first row of the factor table. Example: 200 days give 0,
                            ' stored as 1.
                            mDIAS = IIf(mDIAS <= 0, 1, mDIAS)
                            Dim vDiasVacaciones As Double = 0

                            ' The lookup passes the company key, the fixed codes "SAE" and "SA",
                            ' and the years. Only the first row's VACACIONES_DIF is read; a DBNull
                            ' gives 0 days and a Nothing table leaves the days at 0. An empty
                            ' table makes Rows(0) throw, which the handler below reports, leaving
                            ' 20A unchanged and skipping DVAC.
                            Dim dtFactoresDiferentes As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDIAS)
                            If dtFactoresDiferentes IsNot Nothing Then
                                Dim drFactor As DataRow = dtFactoresDiferentes.Rows(0)
                                vDiasVacaciones = IIf(Not IsDBNull(drFactor("VACACIONES_DIF")), drFactor("VACACIONES_DIF"), 0)
                            End If

                            mCONCEPTOSr.Item("20A").Cap1 = vDiasVacaciones
                            mCONCEPTOSr.Item("20A").Total = vDiasVacaciones * mTRABAJADORr.SueldoDiario
                            mCONCEPTOSr.Item("20A").Exento = 0
                            mCONCEPTOSr.Item("20A").Gravado = mCONCEPTOSr.Item("20A").Total - mCONCEPTOSr.Item("20A").Exento
                        End If
                    End If
                End If
                ' DVAC takes the vacation days from Cap1; a capture given as a Cap2 amount leaves
                ' Cap1 as it was, and DVAC gets that value. Later steps such as the voucher
                ' complement and worked days read DVAC.
                mCONCEPTOS.Item("DVAC").Total = mCONCEPTOSr.Item("20A").Cap1
                ' Concept 21 is seeded only when it has no Cap3 amount, no Cap1 days and is not
                ' captured; setting Capturado makes p_21_PRIMA_VACACIONAL_FIN_ take its captured
                ' path with these days. Example: 2.4 vacation days become 21 Cap1 = 2.4.
                If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                        mCONCEPTOS.Item("21").Cap1 = mCONCEPTOSr.Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Only chooses the routine: a captured concept 21, or one with a Cap3 amount, first gets
        ''' f_pvaca in Cap2 and goes to the captured routine; any other goes to the proportional
        ''' one. Both routines are inherited from CLS_PELRIRIO.
        ''' </summary>
        Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOr As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mCONCEPTOSANUALESR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                If mCONCEPTOSr.Item("21").Capturado Or mCONCEPTOSr.Item("21").Cap3 <> 0 Then
                    mCONCEPTOSr.Item("21").Cap2 = mTRABAJADORr.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADORr, mPERIODOr, mCONCEPTOSr, mCONCEPTOSANUALESR)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADORr, mPERIODOr, mCONCEPTOSr, mCONCEPTOSANUALESR)
                End If

            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Prices the proportional Christmas bonus, concept 30, then splits it against a yearly
        ''' exempt limit. A captured concept takes Cap1 days at the daily wage, else the Cap2
        ''' amount, else zero. Uncaptured keys other than F09 accrue the yearly entitlement over the
        ''' days of this calendar year up to termination, less certain absences; F09 reads
        ''' AGUINALDO_DIF days from the factor table. The split at the end applies to every path and
        ''' adds the taxable part to PGR2.
        ''' </summary>
        Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
            Try
                Dim mTRABAJADORr As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPERIODOr As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mFecA As Date
                Dim mDIAS As Integer
                Dim mAGUINALDO_xDIAS As Double
                ' Declared Integer, so a fractional AGUINALDO_DIF is rounded to a whole number of
                ' days when stored here.
                Dim mAGUINALDO As Integer
                Dim mEXENTO As Double
                If mCONCEPTOSr.Item("30").Capturado Then
                    If mCONCEPTOSr.Item("30").Cap1 <> 0 Then
                        mCONCEPTOSr.Item("30").Total = mTRABAJADORr.SueldoDiario * mCONCEPTOSr.Item("30").Cap1
                    ElseIf mCONCEPTOSr.Item("30").Cap2 <> 0 Then
                        mCONCEPTOSr.Item("30").Total = mCONCEPTOSr.Item("30").Cap2
                    Else
                        mCONCEPTOSr.Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' The year comes from FechaBaja.
                        mFecA = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        ' The accrual starts at the later of the first of January of the
                        ' termination year and the hiring date.
                        If mFINIQUITO.FechaIngreso >= mFecA Then mFecA = mFINIQUITO.FechaIngreso


                        ' Absences of types F, P, X and S in the accrual span are counted, one row
                        ' per day, and subtracted from the days; with no table the count stays
                        ' zero. The dates are written as MM/dd/yyyy between # signs, the date
                        ' literal form of DataTable filter expressions.
                        Dim dtAusentismos As DataTable = mTRABAJADORr.GetAusentismos
                        Dim drFiltro() As DataRow
                        Dim mFiltro As String
                        Dim nIncapacidadDias As Integer
                        If dtAusentismos IsNot Nothing Then
                            mFiltro = "(fecha_ausentismo>=#" +
                                        Format(mFecA, "MM/dd/yyyy") +
                                        "#) AND (fecha_ausentismo<=#" +
                                        Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") +
                                        "#) AND (tipo_ausentismo IN ('F','P','X','S'))"

                            drFiltro = dtAusentismos.Select(mFiltro)
                            nIncapacidadDias = drFiltro.Length
                        End If

                        mDIAS = DateDiff(DateInterval.Day, mFecA, mFINIQUITO.FechaBaja)
                        'restar dias de incapacidad aca...
                        mDIAS = mDIAS - nIncapacidadDias
                        ' The +1 below makes the span inclusive. Example: a 72-day span with 2
                        ' absences gives 70, then 71.
                        If mFINIQUITO.FechaBaja >= mFecA Then
                            mDIAS = mDIAS + 1
                        Else
                            ' A termination before the start date gives zero days and so a zero
                            ' bonus.
                            mDIAS = 0
                        End If

                        ' Example: entitlement 15 and 71 days give 15 / 365 * 71 = 2.918 days in
                        ' Cap1, and at wage 400 a total of 1167.12.
                        mAGUINALDO_xDIAS = mTRABAJADORr.PrestacionAguinaldo / 365
                        mAGUINALDO = mDIAS
                        mEXENTO = mAGUINALDO_xDIAS * mAGUINALDO * mTRABAJADORr.SueldoDiario
                        mCONCEPTOSr.Item("30").Cap1 = mAGUINALDO_xDIAS * mAGUINALDO
                        mCONCEPTOSr.Item("30").Total = mEXENTO
                    Else
                        If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            mDIAS = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            mDIAS = mDIAS \ 365
                            mDIAS = Convert.ToInt32(Decimal.Truncate(mDIAS)) 'CUANTOS AÑOS
                            mDIAS = IIf(mDIAS <= 0, 1, mDIAS)

                            mAGUINALDO = 0
                            Dim dtFactoresDiferentes As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDIAS)
                            If dtFactoresDiferentes IsNot Nothing Then
                                Dim drFactor As DataRow = dtFactoresDiferentes.Rows(0)
                                mAGUINALDO = IIf(Not IsDBNull(drFactor("AGUINALDO_DIF")), drFactor("AGUINALDO_DIF"), 0)
                            End If

                            mCONCEPTOSr.Item("30").Cap1 = mAGUINALDO
                            mCONCEPTOSr.Item("30").Total = mAGUINALDO * mTRABAJADORr.SueldoDiario
                        End If
                    End If
                End If
                ' The exempt limit is 30 base days, less what EX30 already accumulated this year,
                ' and not below zero. Example: base 200 gives 6000; with 1000 accumulated the
                ' limit is 5000, so 1167.12 is fully exempt. With 6500 accumulated the limit is 0
                ' and the whole total is taxable.
                Dim mSALARIO_MINIMO As Double = IIf(mCONCEPTOSr.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                mSALARIO_MINIMO = mSALARIO_MINIMO - mANUALES.Item("EX30").AcumuladoAnual
                mSALARIO_MINIMO = IIf(mSALARIO_MINIMO < 0, 0, mSALARIO_MINIMO)
                If mCONCEPTOSr.Item("30").Total > mSALARIO_MINIMO Then
                    mCONCEPTOSr.Item("EX30").Total = mSALARIO_MINIMO
                    mCONCEPTOSr.Item("PGR2").Total = mCONCEPTOSr.Item("PGR2").Total + (mCONCEPTOSr.Item("30").Total - mCONCEPTOSr.Item("EX30").Total)
                    mCONCEPTOSr.Item("30").Exento = mSALARIO_MINIMO
                    mCONCEPTOSr.Item("30").Gravado = mCONCEPTOSr.Item("30").Total - mCONCEPTOSr.Item("30").Exento
                Else
                    mCONCEPTOSr.Item("EX30").Total = mCONCEPTOSr.Item("30").Total
                    ' The difference added here is zero, since EX30 equals the total in this
                    ' branch.
                    mCONCEPTOSr.Item("PGR2").Total = mCONCEPTOSr.Item("PGR2").Total + (mCONCEPTOSr.Item("30").Total - mCONCEPTOSr.Item("EX30").Total)
                    mCONCEPTOSr.Item("30").Exento = mCONCEPTOSr.Item("30").Total
                    mCONCEPTOSr.Item("30").Gravado = mCONCEPTOSr.Item("30").Total - mCONCEPTOSr.Item("30").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Prices the indemnity, concept 32, without splitting it into exempt and taxable parts.
        ''' Outside key F05 a captured concept takes Cap1 days at the daily wage or the Cap2 amount;
        ''' otherwise the first nonzero of AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias
        ''' and AntiguedadDias decides. Key F05 ignores Capturado and uses the same sources with
        ''' Cap3 as the daily rate instead of SueldoDiario. When no source is nonzero, the concept
        ''' keeps its earlier values.
        ''' </summary>
        Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
            Try
                Dim mCONCEPTOSr As CLS_CONCEPTO

                mCONCEPTOSr = mCONCEPTOS.Item("32")
                If mCONCEPTOSr.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mCONCEPTOSr.Cap1 <> 0 Then
                        mCONCEPTOSr.Total = mCONCEPTOSr.Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCONCEPTOSr.Cap2 <> 0 Then
                        mCONCEPTOSr.Total = mCONCEPTOSr.Cap2
                    Else
                        mCONCEPTOSr.Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' An amount is stored as is, and Cap1 gets the equivalent days.
                            ' Example: 12000 at wage 400 gives Cap1 30.
                            mCONCEPTOSr.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            mCONCEPTOSr.Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days. Example: 3 months give 90 days, and at wage
                            ' 400 a total of 36000.
                            mCONCEPTOSr.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                            mCONCEPTOSr.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            mCONCEPTOSr.Cap1 = mFINIQUITO.IndeminizacionDias
                            mCONCEPTOSr.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            mCONCEPTOSr.Cap1 = mFINIQUITO.AntiguedadDias
                            mCONCEPTOSr.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Same order of sources, priced with Cap3. Example: 3 months with Cap3
                            ' 500 give 90 days and 45000.
                            mCONCEPTOSr.Cap1 = mFINIQUITO.AntiguedadMonto / mCONCEPTOSr.Cap3
                            mCONCEPTOSr.Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            mCONCEPTOSr.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                            mCONCEPTOSr.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mCONCEPTOSr.Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            mCONCEPTOSr.Cap1 = mFINIQUITO.IndeminizacionDias
                            mCONCEPTOSr.Total = mFINIQUITO.IndeminizacionDias * mCONCEPTOSr.Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            mCONCEPTOSr.Cap1 = mFINIQUITO.AntiguedadDias
                            mCONCEPTOSr.Total = mFINIQUITO.AntiguedadDias * mCONCEPTOSr.Cap3
                        End If
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Prices concept 32A and marks all of it taxable. A captured concept takes Cap1 days at
        ''' the daily wage or the Cap2 amount. Otherwise days are computed for key F03 and,
        ''' separately, for workers with Antiguedad of 15 or more, both with the same formula, so
        ''' the second block repeats the first when both hold. When neither holds, Total keeps its
        ''' earlier value.
        ''' </summary>
        Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
            Try
                Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mDias As Double
                Dim mSALARIO_mINIMO As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDias_Deb As Double
                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    'CALCULO NUEVO**************************************
                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        'dias a pagar
                        mDias = mFINIQUITO.AntiguedadDias
                        ' AntiguedadDias is turned into a fraction of a year; a fractional part of
                        ' 0.49 or more rounds up to the next whole year, and a smaller one leaves
                        ' the fraction as it is.
                        mDias = mDias / 365
                        If mDias - Decimal.Truncate(mDias) >= 0.49 Then
                            mDias = Decimal.Truncate(mDias) + 1
                        Else
                            mDias = mFINIQUITO.AntiguedadDias / 365
                        End If
                        ' Cap1 multiplies that fraction by Antiguedad in days. Example:
                        ' AntiguedadDias 20 and Antiguedad 5 give 20 / 365 = 0.0548, kept, times
                        ' 1825 = 100 days, and at wage 400 a total of 40000. AntiguedadDias 200
                        ' gives 0.548, rounded to 1, times 1825 = 1825 days.
                        mCONCEPTOS.Item("32A").Cap1 = mDias * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If

                    ' This test does not look at the settlement key, so any key reaches it when
                    ' Antiguedad is 15 or more.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        'dias a pagar
                        mDias = mFINIQUITO.AntiguedadDias
                        mDias = mDias / 365
                        If mDias - Decimal.Truncate(mDias) >= 0.49 Then
                            mDias = Decimal.Truncate(mDias) + 1
                        Else
                            mDias = mFINIQUITO.AntiguedadDias / 365
                        End If
                        mCONCEPTOS.Item("32A").Cap1 = mDias * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                    End If
                End If
                ' Runs for every path, including the captured one.
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            Catch ex As Exception
                MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' A captured retirement bonus, concept 32B, takes Cap1 as its amount; otherwise it keeps
        ''' its earlier total. No exempt or taxable split is set here.
        ''' </summary>
        Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If mCONCEPTOSr.Item("32B").Capturado Then
                    mCONCEPTOSr.Item("32B").Total = mCONCEPTOSr.Item("32B").Cap1
                End If
            Catch ex As Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Prices the seniority premium, concept 33, with the daily wage capped at twice the base,
        ''' the UMA or the minimum wage chosen by AplicaUma equal to "SI". A captured Cap1 counts
        ''' days at that capped wage, and Cap2 is an amount. Uncaptured, only key F03 computes it,
        ''' from the settlement's years of service times PrimaAntiguedad. No exempt split is set
        ''' here.
        ''' </summary>
        Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
            Dim mFec As Date
            Try
                Dim mSALARIO_MINIMO As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If mCONCEPTOS.Item("33").Capturado Then
                    If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                        If mTRABAJADOR.SueldoDiario > mSALARIO_MINIMO * 2 Then
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mSALARIO_MINIMO * 2)
                        Else
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        Dim mAnios_antiguedad As Double = mFINIQUITO.Antiguedad
                        If mTRABAJADOR.SueldoDiario > mSALARIO_MINIMO * 2 Then
                            mCONCEPTOS.Item("33").Cap1 = mAnios_antiguedad
                            ' Example: base 200 and wage 500 exceed 400, so the rate is 400; with
                            ' PrimaAntiguedad 12 and 5 years the total is 400 * 12 * 5 = 24000,
                            ' and Cap1 keeps the 5 years.
                            mCONCEPTOS.Item("33").Total = mSALARIO_MINIMO * 2 * mFINIQUITO.PrimaAntiguedad * mAnios_antiguedad
                        Else
                            mCONCEPTOS.Item("33").Cap1 = mAnios_antiguedad
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAnios_antiguedad
                        End If
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets 40B from Cap1 when captured, then adds whatever 40B holds to PGR1 as wholly
        ''' taxable, including a value left by an earlier step such as
        ''' p_41C_PREMIO_ASISTENCIA_CC_FIN_.
        ''' </summary>
        Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
                If mCONCEPTOSr.Item("40B").Capturado Then
                    mCONCEPTOSr.Item("40B").Total = mCONCEPTOSr.Item("40B").Cap1
                End If

                mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + mCONCEPTOSr.Item("40B").Total
                mCONCEPTOSr.Item("40B").Exento = 0
                mCONCEPTOSr.Item("40B").Gravado = mCONCEPTOSr.Item("40B").Total - mCONCEPTOSr.Item("40B").Exento
            Catch ex As Exception
                MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' A captured 41A takes Cap2 when nonzero, else Cap1, and the same amount is copied into
        ''' 53E. Whatever 41A holds, captured or not, is added to PGR1 and marked taxable.
        ''' </summary>
        Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
                If mCONCEPTOSr.Item("41A").Capturado Then
                    If mCONCEPTOSr.Item("41A").Cap2 <> 0 Then
                        mCONCEPTOSr.Item("41A").Total = mCONCEPTOSr.Item("41A").Cap2
                    Else
                        mCONCEPTOSr.Item("41A").Total = mCONCEPTOSr.Item("41A").Cap1
                    End If
                    mCONCEPTOSr.Item("53E").Total = mCONCEPTOSr.Item("41A").Total
                End If
                mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + mCONCEPTOSr.Item("41A").Total
                mCONCEPTOSr.Item("41A").Exento = 0
                mCONCEPTOSr.Item("41A").Gravado = mCONCEPTOSr.Item("41A").Total - mCONCEPTOSr.Item("41A").Exento
            Catch ex As Exception
                MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' A captured 41C prices Cap1 days at the daily wage and copies the amount into 40B, marked
        ''' taxable. Only 41C is added to PGR1 here. Example: 2 days at 400 give 800 in both
        ''' concepts.
        ''' </summary>
        Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
                If mCONCEPTOSr.Item("41C").Capturado Then
                    mCONCEPTOSr.Item("41C").Total = mCONCEPTOSr.Item("41C").Cap1 * mTRABAJADORr.SueldoDiario
                    mCONCEPTOSr.Item("40B").Total = mCONCEPTOSr.Item("41C").Total
                    mCONCEPTOSr.Item("40B").Exento = 0
                    mCONCEPTOSr.Item("40B").Gravado = mCONCEPTOSr.Item("40B").Total - mCONCEPTOSr.Item("40B").Exento
                End If
                mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + mCONCEPTOSr.Item("41C").Total
                mCONCEPTOSr.Item("41C").Exento = 0
                mCONCEPTOSr.Item("41C").Gravado = mCONCEPTOSr.Item("41C").Total - mCONCEPTOSr.Item("41C").Exento
            Catch ex As Exception
                MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Settles the worker's savings fund, concept 44, as wholly exempt and sets EX44 to it. A
        ''' capture takes the first nonzero of Cap1, Cap2 and Cap3. Otherwise the fund is saldo 54
        ''' plus this period's contribution in concept 42. EX44 is overwritten here and added to by
        ''' p_44A_LiquidacionFondoAhorroEmpresa, so this must run first.
        ''' </summary>
        Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                Dim mCONCEPTOSr As CLS_CONCEPTO = mCONCEPTOS.Item("44")
                If mCONCEPTOSr.Capturado Then
                    If mCONCEPTOSr.Cap1 <> 0 Then
                        mCONCEPTOSr.Total = mCONCEPTOSr.Cap1
                    ElseIf mCONCEPTOSr.Cap2 <> 0 Then
                        mCONCEPTOSr.Total = mCONCEPTOSr.Cap2
                    ElseIf mCONCEPTOSr.Cap3 <> 0 Then
                        mCONCEPTOSr.Total = mCONCEPTOSr.Cap3
                    Else
                        mCONCEPTOSr.Total = 0
                    End If
                    mCONCEPTOSr.Exento = mCONCEPTOSr.Total
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOSr.Exento
                Else
                    ' With no saldo 54, Total and Exento keep their earlier values and concept 42
                    ' is added on top. Example: saldo 5000 and contribution 200 give 5200, all
                    ' exempt.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        mCONCEPTOSr.Total = mSALDOS.Item("54").Saldo
                        mCONCEPTOSr.Exento = mSALDOS.Item("54").Saldo
                    End If
                    mCONCEPTOSr.Total = mCONCEPTOSr.Total + mCONCEPTOS.Item("42").Total
                    mCONCEPTOSr.Exento = mCONCEPTOSr.Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOSr.Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Company side of the savings fund, concept 44A, built like concept 44 but from saldo 54A
        ''' plus concept 42, with EX44 accumulated rather than overwritten. Example: 44 at 5200 and
        ''' 44A at 5200 leave EX44 at 10400.
        ''' </summary>
        Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                Dim mCONCEPTOSr As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
                If mCONCEPTOSr.Capturado Then
                    If mCONCEPTOSr.Cap1 <> 0 Then
                        mCONCEPTOSr.Total = mCONCEPTOSr.Cap1
                    ElseIf mCONCEPTOSr.Cap2 <> 0 Then
                        mCONCEPTOSr.Total = mCONCEPTOSr.Cap2
                    ElseIf mCONCEPTOSr.Cap3 <> 0 Then
                        mCONCEPTOSr.Total = mCONCEPTOSr.Cap3
                    Else
                        mCONCEPTOSr.Total = 0
                    End If
                    mCONCEPTOSr.Exento = mCONCEPTOSr.Total
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + mCONCEPTOSr.Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        mCONCEPTOSr.Total = mSALDOS.Item("54A").Saldo
                        mCONCEPTOSr.Exento = mSALDOS.Item("54A").Saldo
                    End If
                    mCONCEPTOSr.Total = mCONCEPTOSr.Total + mCONCEPTOS.Item("42").Total
                    mCONCEPTOSr.Exento = mCONCEPTOSr.Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + mCONCEPTOSr.Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Prices food vouchers, concept 45, and splits it against a limit of one base day per paid
        ''' day. Paid days come from DNOM when nonzero, else DVIG, plus SEPD and DPEND. A capture
        ''' gives the amount in Cap1; otherwise it is the daily wage times the days times a factor
        ''' chosen by the first letter of TipoTrabajador. The exempt part goes to EX49 and EXEN, the
        ''' taxable part to PGR1.
        ''' </summary>
        Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODOr As CLS_PERIODO = mPERIODO
                Dim mANUALESr As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim mACUMULADO_DVIG As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADORr.Clave.Trim, mPERIODOr.Ejercicio, mPERIODOr.MesAcumula)
                mACUMULADO_DVIG = mACUMULADO_DVIG + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADORr.Clave.Trim, mPERIODOr.Ejercicio, mPERIODOr.MesAcumula)

                Dim mDVIG As Integer
                ' DNOM wins whenever it is nonzero; DVIG is used only when DNOM is zero, and both
                ' zero leave 0. mDVIG is Integer, so fractional days are rounded. Example: DVIG 15
                ' and DNOM 14 give 14; with SEPD 2 and DPEND 0 the days are 16.
                If mCONCEPTOSr.Item("DVIG").Total <> 0 And mCONCEPTOSr.Item("DNOM").Total = 0 Then
                    mDVIG = mCONCEPTOSr.Item("DVIG").Total
                ElseIf mCONCEPTOSr.Item("DVIG").Total = 0 And mCONCEPTOSr.Item("DNOM").Total <> 0 Then
                    mDVIG = mCONCEPTOSr.Item("DNOM").Total
                ElseIf mCONCEPTOSr.Item("DVIG").Total <> 0 And mCONCEPTOSr.Item("DNOM").Total <> 0 Then
                    mDVIG = mCONCEPTOSr.Item("DNOM").Total
                End If
                mDVIG = mDVIG + mCONCEPTOSr.Item("SEPD").Total + mCONCEPTOSr.Item("DPEND").Total

                Dim mUMA As Double = IIf(mCONCEPTOSr.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mSALARIO_MINIMO As Double = mUMA * 30
                ' mSALARIO_MINIMO / 30 gives back the daily base, so the limit is the base per
                ' paid day. Example: base 200 and 16 days give 3200.
                Dim mDIAS_VALES As Double = (mSALARIO_MINIMO / 30) * mDVIG

                Dim mCUOTA_VALES As Double
                Dim mFACTOR_VALES As Double
                Dim mSALARIO_MINIMO_VALES_G As Double
                Dim mSALARIO_MINIMO_EXentos_G As Double
                Dim mDiasExentos As Integer

                mCUOTA_VALES = 0
                mCONCEPTOSr.Item("45").Total = mCUOTA_VALES
                If mCONCEPTOSr.Item("45").Capturado Then
                    mCUOTA_VALES = mCONCEPTOSr.Item("45").Cap1
                Else
                    If Mid(mTRABAJADORr.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mFACTOR_VALES = gPARAMS02.ValesDespensaSp
                    Else
                        mFACTOR_VALES = gPARAMS02.ValesDespensaCp
                    End If
                    ' Example: wage 400, 16 days and a factor of 0.1 give 640.
                    mCUOTA_VALES = mTRABAJADORr.SueldoDiario * mDVIG * mFACTOR_VALES
                End If
                mCONCEPTOSr.Item("45").Total = mCUOTA_VALES
                ' With a nonzero Cap2 or a zero amount nothing below runs, so Exento, Gravado,
                ' EX49, EXEN and PGR1 keep their earlier values.
                If mCUOTA_VALES <> 0 And mCONCEPTOSr.Item("45").Cap2 = 0 Then
                    If mDIAS_VALES > 0 Then
                        'ESTO DETERMINARA LOS EXENTOS PASADOS POR MES VIGENTE ****************
                        If mCUOTA_VALES + mANUALESr.Item("45").AcumuladoMensual > mDIAS_VALES Then
                            mCUOTA_VALES = mDIAS_VALES
                        End If
                        '*********************************************************************
                    End If

                    If mCUOTA_VALES - Decimal.Truncate(mCUOTA_VALES) > 0.5 Then
                        mCUOTA_VALES = Decimal.Truncate(mCUOTA_VALES) + 1
                    Else
                        mCUOTA_VALES = Decimal.Truncate(mCUOTA_VALES)
                    End If
                    ' The exempt part is the full Total when this month's accumulation plus Total
                    ' stays within the limit, otherwise what remains of the limit after this
                    ' month's accumulation. Example: 600 with nothing accumulated, against 1500,
                    ' is fully exempt.
                    mSALARIO_MINIMO_EXentos_G = IIf(mCONCEPTOSr.Item("45").Total + mANUALESr.Item("45").AcumuladoMensual <= mDIAS_VALES, _
                                                                              mCONCEPTOSr.Item("45").Total, Math.Max(mDIAS_VALES - mANUALESr.Item("45").AcumuladoMensual, 0))
                    ' The exempt part is recorded in EX49 and added to EXEN; the rest of 45 goes
                    ' to PGR1. Example: total 640 with 3000 already accumulated this month against
                    ' a limit of 3200 leaves 200 exempt and 440 taxable.
                    mCONCEPTOSr.Item("EX49").Total = mSALARIO_MINIMO_EXentos_G
                    mCONCEPTOSr.Item("EXEN").Total = mCONCEPTOSr.Item("EXEN").Total + mCONCEPTOSr.Item("EX49").Total
                    mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + (mCONCEPTOSr.Item("45").Total - mCONCEPTOSr.Item("EX49").Total)
                    mCONCEPTOSr.Item("45").Exento = mSALARIO_MINIMO_EXentos_G
                    mCONCEPTOSr.Item("45").Gravado = mCONCEPTOSr.Item("45").Total - mCONCEPTOSr.Item("45").Exento

                End If

            Catch ex As Exception
                MessageBox.Show("p_45_ValesDespensa_FIN " + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Prices the voucher complement, concept 45A, which is cleared first and gets a value only
        ''' when captured: Cap2 as an amount, or Cap1 as a monthly amount prorated over this
        ''' period's days and capped at 30 base days. The whole amount is taxable and added to PGR1,
        ''' so an uncaptured 45A adds zero.
        ''' </summary>
        Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUALESr As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODOr As CLS_PERIODO = mPERIODO
                mCONCEPTOSr.Item("45A").Total = 0
                Dim mDIAS_DE_MES As Double
                mTRABAJADORr.LoadKardexBasico()
                mDIAS_DE_MES = DateTime.DaysInMonth(Year(mPERIODOr.FechaInicial), Month(mPERIODOr.FechaInicial))
                Dim mDIASs As Double
                Dim mDIAS_App As Double
                Dim mDIASs_mes_vigente As Double
                ' The period's days are DVIG plus DVAC, SEPD and DPEND, less DAUS, plus DIASO, so
                ' DVAC from p_20A_VacacionesProporcion must already be set.
                mDIASs = mCONCEPTOSr.Item("DVIG").Total + mCONCEPTOSr.Item("DVAC").Total + mCONCEPTOSr.Item("SEPD").Total + mCONCEPTOSr.Item("DPEND").Total
                mDIASs = mDIASs - mCONCEPTOSr.Item("DAUS").Total
                mDIASs = mDIASs + mCONCEPTOSr.Item("DIASO").Total

                mDIAS_App = mANUALESr.Item("DVIG").AcumuladoMensual + mANUALESr.Item("DVAC").AcumuladoMensual + mANUALESr.Item("SEPD").AcumuladoMensual + mANUALESr.Item("DPEND").AcumuladoMensual
                mDIAS_App = mDIAS_App - mANUALESr.Item("DAUS").AcumuladoMensual
                mDIAS_App = mDIAS_App + mANUALESr.Item("DIASO").AcumuladoMensual

                mDIASs_mes_vigente = mDIASs + mDIAS_App

                Dim mSALARIO_MINIMO As Double = IIf(mCONCEPTOSr.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap is 30 base days rounded to a whole unit with Math.Round, which rounds
                ' halves to even.
                Dim mEXENTO_de_MES_vigente As Double = mSALARIO_MINIMO * 30
                mEXENTO_de_MES_vigente = Math.Round(mEXENTO_de_MES_vigente)

                If mCONCEPTOSr.Item("45A").Capturado Then
                    If mCONCEPTOSr.Item("45A").Cap2 <> 0 Then
                        mCONCEPTOSr.Item("45A").Total = mCONCEPTOSr.Item("45A").Cap2
                    Else
                        ' Example: Cap1 3000 and 15 days give 3000 / 30 * 15 = 1500, under a cap
                        ' of 6000 for base 200.
                        mCONCEPTOSr.Item("45A").Total = (mCONCEPTOSr.Item("45A").Cap1 / 30) * mDIASs

                        If mCONCEPTOSr.Item("45A").Total > mEXENTO_de_MES_vigente Then
                            mCONCEPTOSr.Item("45A").Total = mEXENTO_de_MES_vigente
                        End If

                    End If
                Else
                End If
                mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Total + mCONCEPTOSr.Item("45A").Total
                mCONCEPTOSr.Item("45A").Exento = 0
                mCONCEPTOSr.Item("45A").Gravado = mCONCEPTOSr.Item("45A").Total - mCONCEPTOSr.Item("45A").Exento
            Catch ex As Exception
                MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Settles the savings box, concept 49Y: Cap1 when captured, else saldo 64; with no saldo
        ''' 64 it keeps its earlier total. No exempt split is set.
        ''' </summary>
        Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                Dim mCONCEPTOSr As CLS_CONCEPTO = mCONCEPTOS.Item("49Y")
                Dim mCOLLECTIONr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If mCONCEPTOSr.Capturado Then
                    mCONCEPTOSr.Total = mCONCEPTOSr.Cap1
                Else
                    If mSALDOS.Item("64") IsNot Nothing Then
                        mCONCEPTOSr.Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Interest on the savings box, concept 49Z, gets a value only from a capture; otherwise
        ''' its earlier total stays.
        ''' </summary>
        Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                Dim mCONCEPTOSr As CLS_CONCEPTO = mCONCEPTOS.Item("49Z")
                Dim mCOLLECTIONr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If mCONCEPTOSr.Capturado Then
                    mCONCEPTOSr.Total = mCONCEPTOSr.Cap1
                End If
            Catch ex As Exception
                MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Computes the monthly income tax for the settlement. The taxable base is this period's
        ''' PGR1 plus the PGR1 already accumulated this month, or Cap1 of PGR1 when captured. Tax
        ''' and credit come from table rows picked by that base, each less what was already applied
        ''' this month; their difference goes to 51 when positive or, prorated by days, to 51A when
        ''' not. A negative tax goes to 800, and captures of 51 or 51A replace the result last.
        ''' Overridable, so a subclass may replace the whole calculation.
        ''' </summary>
        Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            'ISPT MENSUAL PROYECTADO AL ANO****************
            Dim mTRABAJADORr As CLS_TRABAJADORc
            Try
                mTRABAJADORr = mTRABAJADOR
                Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODOr As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALESR As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mLI As Double
                Dim mCF As Double
                Dim mEXC As Double
                Dim mSUBS As Double
                Dim mISR As Double
                Dim mTotalReal As Double
                Dim mSumaDMesSemana As Double

                Dim vTablaISPT As CLS_TABLAS_IMPUESTOS
                Dim vTablaSubsidio As CLS_TABLAS_IMPUESTOS
                Dim vCredito As CLS_TABLAS_IMPUESTOS
                'Obtiene el periodo restante
                Dim mINT As Integer = mPERIODOr.SecuenciasMes - mPERIODOr.SecuenciaActual + 1

                ' Days of the period used to prorate a negative result: DVIG, DVAC, SEPD and
                ' DPEND.
                mSumaDMesSemana = mCONCEPTOSr.Item("DVIG").Total + mCONCEPTOSr.Item("DVAC").Total + mCONCEPTOSr.Item("SEPD").Total + mCONCEPTOSr.Item("DPEND").Total
                If mINT <= 0 Then mINT = 1

                If mCONCEPTOSr.Item("PGR1").Capturado Then
                    mCONCEPTOSr.Item("PGR1").Total = mCONCEPTOSr.Item("PGR1").Cap1
                    mTotalReal = mCONCEPTOSr.Item("PGR1").Total
                Else
                    ' Example: 5000 this period and 4000 already this month give a base of 9000.
                    mTotalReal = mCONCEPTOSr.Item("PGR1").Total + mCONCEPTOSANUALESR.Item("PGR1").AcumuladoMensual
                End If

                'BUSCA LA TABLA ISPT A APLICAR
                '******************************
                vTablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mTotalReal)
                vTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mTotalReal)
                ' The credit row is looked up by the same monthly base as the tax row.
                vCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mTotalReal)

                'GENERAR EL ISPT
                If mCONCEPTOSr.Item("IMP1").Capturado Then
                    mCONCEPTOSr.Item("IMP1").Total = mCONCEPTOSr.Item("IMP1").Cap1
                Else
                    mLI = vTablaISPT.LimiteInferior
                    mCF = vTablaISPT.CuotaFija
                    mEXC = vTablaISPT.Excedente / 100
                    ' The tax is the excess over the lower limit times the rate, plus the fixed
                    ' fee. Example: with a row of limit 7500, fixed fee 600 and rate 21.36, a base
                    ' of 9000 gives 1500 * 0.2136 + 600 = 920.4; 500 already withheld this month
                    ' leaves 420.4.
                    mISR = ((mTotalReal - mLI) * mEXC) + mCF
                    mCONCEPTOSr.Item("IMP1").Total = mISR - mCONCEPTOSANUALESR.Item("IMP1").AcumuladoMensual 'OBTIENE EL AJUSTE AL MES
                End If

                'GENERAR EL CREDITO
                If mCONCEPTOSr.Item("CRED").Capturado Then
                    mCONCEPTOSr.Item("CRED").Total = mCONCEPTOSr.Item("CRED").Cap1
                Else
                    ' The credit is the fixed amount of its row, less credit already given this
                    ' month. Example: 300 with 100 given leaves 200.
                    mSUBS = vCredito.CuotaFija
                    mCONCEPTOSr.Item("CRED").Total = mSUBS - mCONCEPTOSANUALESR.Item("CRED").AcumuladoMensual 'OBTIENE EL AJUSTE AL MES
                End If

                'Actualiza Credito NUMP1 con el ISPT teniendn el subsidio Proyectado
                Dim mImpuesto, mResultado As Double
                ' Example: IMP1 420.4 and CRED 0 put 420.4 in 51. IMP1 100 and CRED 300 give -200;
                ' with 15 days 51A gets -200 / 30 * 15 = -100, kept negative.
                mImpuesto = mCONCEPTOSr.Item("IMP1").Total - mCONCEPTOSr.Item("CRED").Total
                If mImpuesto > 0 Then
                    mCONCEPTOSr.Item("51").Total = mImpuesto
                    mCONCEPTOSr.Item("51A").Total = 0
                Else
                    mCONCEPTOSr.Item("51").Total = 0
                    mResultado = mImpuesto / 30 * mSumaDMesSemana
                    mCONCEPTOSr.Item("51A").Total = mResultado
                End If
                ' When the month's tax is below what was already withheld, 800 gets the difference
                ' as a positive amount and 51 and 51A are cleared. Example: IMP1 of -150 gives 800
                ' = 150.
                If mCONCEPTOSr.Item("IMP1").Total < 0 Then
                    mCONCEPTOSr.Item("800").Total = (mCONCEPTOSr.Item("IMP1").Total) * -1
                    mCONCEPTOSr.Item("51").Total = 0
                    mCONCEPTOSr.Item("51A").Total = 0
                End If

                ' Captures are applied last; with both captured, 51A wins because it is checked
                ' second and clears 51.
                If mCONCEPTOSr.Item("51").Capturado Then
                    mCONCEPTOSr.Item("51").Total = mCONCEPTOSr.Item("51").Cap1
                    mCONCEPTOSr.Item("51A").Total = 0
                End If
                If mCONCEPTOSr.Item("51A").Capturado Then
                    mCONCEPTOSr.Item("51A").Total = mCONCEPTOSr.Item("51A").Cap1
                    mCONCEPTOSr.Item("51").Total = 0
                End If
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" + mTRABAJADORr.Clave.Trim + "): " + ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Deduction 53 takes Cap1 when captured, else mirrors voucher concept 45, with a negative
        ''' 45 giving 0, so the voucher perception must be computed first.
        ''' </summary>
        Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If mCONCEPTOSr.Item("53").Capturado Then
                    mCONCEPTOSr.Item("53").Total = mCONCEPTOSr.Item("53").Cap1
                Else
                    If mCONCEPTOSr.Item("45").Total < 0 Then
                        mCONCEPTOSr.Item("53").Total = 0
                    Else
                        mCONCEPTOSr.Item("53").Total = mCONCEPTOSr.Item("45").Total
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Returns the savings fund as deduction 54B: a capture takes the first nonzero of Cap1,
        ''' Cap2 and Cap3; otherwise saldos 54 and 54A plus this period's contributions, less what
        ''' 54B returned earlier this year. With no saldo 54 the total keeps its earlier value, even
        ''' if 54A exists.
        ''' </summary>
        Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                Dim mCONCEPTOSr As CLS_CONCEPTO
                Dim mtotal As Double = mANUALES.Item("54B").AcumuladoAnual
                mCONCEPTOSr = mCONCEPTOS.Item("54B")
                Dim mCOLLECTIONr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If mCONCEPTOSr.Capturado Then
                    If mCONCEPTOSr.Cap1 <> 0 Then
                        mCONCEPTOSr.Total = mCONCEPTOSr.Cap1
                    ElseIf mCONCEPTOSr.Cap2 <> 0 Then
                        mCONCEPTOSr.Total = mCONCEPTOSr.Cap2
                    ElseIf mCONCEPTOSr.Cap3 <> 0 Then
                        mCONCEPTOSr.Total = mCONCEPTOSr.Cap3
                    Else
                        mCONCEPTOSr.Total = 0
                    End If
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' Concept 42 is counted twice because it is added once to the worker fund
                        ' (44) and once to the company fund (44A). A missing saldo 54A adds
                        ' nothing. Example: 5000 + 5000 + 200 * 2 = 10400.
                        mCONCEPTOSr.Total = mSALDOS.Item("54").Saldo + mCOLLECTIONr.Item("42").Total * 2
                        If mSALDOS.Item("54A") IsNot Nothing Then mCONCEPTOSr.Total = mCONCEPTOSr.Total + mSALDOS.Item("54A").Saldo
                        ' The yearly accumulation read at the start is subtracted so only the part
                        ' not yet returned is deducted. Example: 10400 with 3000 returned this
                        ' year gives 7400.
                        mCONCEPTOSr.Total = mCONCEPTOSr.Total - mtotal
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Union dues, concept 58, cleared first so a worker who does not qualify ends at zero. A
        ''' capture takes Cap1. Otherwise only workers with nonzero DVIG and CategoriaFactor "S"
        ''' pay: the fixed CuotaSindicalMonto when it is nonzero, else 3 percent of the daily wage
        ''' per day of DVIG plus DPEND less DAUS.
        ''' </summary>
        Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mPERIODOr As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUALESr As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mSALARIO_MINIMO As Double = IIf(mCONCEPTOSr.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDIAS As Double = 0

                mCONCEPTOSr.Item("58").Total = 0
                If mCONCEPTOSr.Item("58").Capturado Then
                    mCONCEPTOSr.Item("58").Total = mCONCEPTOSr.Item("58").Cap1
                Else
                    If mCONCEPTOSr.Item("DVIG").Total <> 0 Then
                        If mTRABAJADORr.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                            mCONCEPTOSr.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else
                            If mTRABAJADORr.CategoriaFactor.Trim = "S" Then
                                mDIAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                                ' Example: wage 400, DVIG 15, DPEND 1 and DAUS 2 give 400 * 0.03 *
                                ' 14 = 168.
                                mCONCEPTOSr.Item("58").Total = mTRABAJADORr.SueldoDiario * 0.03 * mDIAS
                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Applies only to companies with key 009 or 012, CategoriaFactor "S" and at least one DNOM
        ''' day. A capture takes Cap1; otherwise the deduction tops this month's total up to 69.
        ''' Example: 40 already deducted gives 29; with 69 or more nothing is set and the concept
        ''' keeps its earlier total.
        ''' </summary>
        Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTOSR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALESr As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODOr As CLS_PERIODO = mPERIODO
                Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR

                If mTRABAJADORr.ClaveCompania.Trim = "009" Or mTRABAJADORr.ClaveCompania.Trim = "012" Then
                    If mTRABAJADORr.CategoriaFactor.Trim = "S" And mCONCEPTOSr.Item("DNOM").Total >= 1 Then
                        If mCONCEPTOSr.Item("58A").Capturado Then
                            mCONCEPTOSr.Item("58A").Total = mCONCEPTOSr.Item("58A").Cap1
                        Else
                            If mANUALESr.Item("58A").AcumuladoMensual < 69 Then
                                mCONCEPTOSr.Item("58A").Total = 69 - mANUALESr.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same rules as the 58A deduction, with a monthly amount of 5. Example: 2 already deducted
        ''' gives 3.
        ''' </summary>
        Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTOSR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALESr As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODOr As CLS_PERIODO = mPERIODO
                Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR

                If mTRABAJADORr.ClaveCompania.Trim = "009" Or mTRABAJADORr.ClaveCompania.Trim = "012" Then
                    If mTRABAJADORr.CategoriaFactor.Trim = "S" And mCONCEPTOSr.Item("DNOM").Total >= 1 Then
                        If mCONCEPTOSr.Item("58B").Capturado Then
                            mCONCEPTOSr.Item("58B").Total = mCONCEPTOSr.Item("58B").Cap1
                        Else
                            If mANUALESr.Item("58B").AcumuladoMensual < 5 Then
                                mCONCEPTOSr.Item("58B").Total = 5 - mANUALESr.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If


            Catch ex As Exception
                MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' The housing insurance deduction, concept 66, applies only when concept 56 is nonzero, so
        ''' 56 must be set first; otherwise 66 is zero. A capture takes Cap1; otherwise it tops the
        ''' bimonthly total up to PolizaSeguroInfonavit. Example: policy 15 with 0 accumulated gives
        ''' 15; with 15 accumulated it gives 0.
        ''' </summary>
        Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Dim mPERIODOr As CLS_PERIODO
            Dim mTRABAJADORr As CLS_TRABAJADORc
            Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS
            Dim mANUALESr As CLS_COLLECTION_CONCEPTOS
            Try
                mTRABAJADORr = mTRABAJADOR
                mPERIODOr = mPERIODO
                mCONCEPTOSr = mCONCEPTOS
                mANUALESr = mANUALES
                If mCONCEPTOSr.Item("56").Total <> 0 Then
                    If mCONCEPTOSr.Item("66").Capturado Then
                        mCONCEPTOSr.Item("66").Total = mCONCEPTOSr.Item("66").Cap1
                    Else
                        If mANUALESr.Item("66").AcumuladoBimestral < (gPARAMS02.PolizaSeguroInfonavit) Then
                            mCONCEPTOSr.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALESr.Item("66").AcumuladoBimestral
                        Else
                            mCONCEPTOSr.Item("66").Total = 0
                        End If
                    End If
                Else
                    mCONCEPTOSr.Item("66").Total = 0
                End If
            Catch ex As Exception
                MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
            End Try
        End Function

        Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOr As CLS_PERIODO = mPERIODO
            Dim mFepeA, mFepeB As Date
            Dim mIncapacidadDias As Integer = 0
            Dim mPermisoSSueldoDias As Integer = 0
            Dim mFiltro As String
            Dim drFiltro() As DataRow
            Try 'No se debe usar el GetDiasDeIncapacidadEG porque  include NO LABORADOS "DE" DE LA RECEPCION DE INCAPACIDADES
                If mCONCEPTOSr.Item("DINCAP").Capturado Then
                    mCONCEPTOSr.Item("DINCAP").Total = mCONCEPTOSr.Item("DINCAP").Cap1
                Else
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFepeA = mPERIODOr.FechaCorteInicial
                        mFepeB = mPERIODOr.FechaCorteFinal
                    Else
                        mFepeA = mPERIODOr.FechaInicial
                        mFepeB = mPERIODOr.FechaFinal

                    End If
                    'determinar dias traslapados
                    If mTRABAJADORr.FechaUltimoMov >= mFepeA And mTRABAJADORr.FechaUltimoMov <= mFepeB Then
                        ' A last movement date inside the window moves the start to it, so days
                        ' before that movement are not counted.
                        mFepeA = mTRABAJADORr.FechaUltimoMov
                    End If

                    Dim dtAusentismos As DataTable = mTRABAJADORr.GetAusentismos()

                    If dtAusentismos IsNot Nothing Then
                        mFiltro = "(fecha_ausentismo>=#" +
                                        Format(mFepeA, "MM/dd/yyyy") +
                                        "#) AND (fecha_ausentismo<=#" +
                                        Format(mFepeB, "MM/dd/yyyy") +
                                         "#) AND (tipo_ausentismo IN ('I'))"

                        drFiltro = dtAusentismos.Select(mFiltro)
                        mIncapacidadDias = drFiltro.Length
                    End If


                    mCONCEPTOSr.Item("DINCAP").Total = mIncapacidadDias
                End If

            Catch ex As Exception
                MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Counts DIASF days. A capture takes Cap1. Otherwise, only when PagoVigencia is "NO", it
        ''' counts the rows of the global gdtFALTAS table whose cve146 matches the worker key,
        ''' limits them to 6 for payroll type "1" and stores the count in Cap1 and Total. Other
        ''' PagoVigencia values leave DIASF as it was.
        ''' </summary>
        Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOr As CLS_PERIODO = mPERIODO

            Dim mFALTAS As Integer = 0
            Try
                If mCONCEPTOSr.Item("DIASF").Capturado Then
                    mCONCEPTOSr.Item("DIASF").Total = mCONCEPTOSr.Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mFILTRO As String
                        Dim drFILTROS() As DataRow
                        '*****************************************************************
                        'CUANDO EL TIPO DE CORTE ES POR ANIVERSARIO
                        Dim mFECHA_inicio, mFecha_De_corte As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFECHA_inicio = mPERIODOr.FechaCorteInicial
                            mFecha_De_corte = mPERIODOr.FechaCorteFinal
                        Else
                            mFECHA_inicio = mPERIODOr.FechaInicial
                            mFecha_De_corte = mPERIODOr.FechaFinal
                        End If
                        'AQUI FALTO DE DETERMINAR PARA QUE CUANDO CAMBIA DE FECHA INICIAL USE LA FECHA REAL PARA INICIAR A CALCULAR
                        If mTRABAJADORr.FechaUltimoMov >= mFECHA_inicio And mTRABAJADORr.FechaUltimoMov <= mFecha_De_corte Then
                            mFECHA_inicio = mTRABAJADORr.FechaUltimoMov
                        End If
                        ' Single quotes in the key are doubled so the key stays a valid literal in
                        ' the filter expression.
                        mFILTRO = "(cve146='" + mTRABAJADORr.Clave.Trim.Replace("'", "''") + "')"
                        drFILTROS = MOD_TABLAS.gdtFALTAS.Select(mFILTRO)
                        mFALTAS = drFILTROS.Length

                        ' Example: 8 rows for payroll type 1 give 6; other types keep 8.
                        If mTRABAJADORr.ClaveTipoNomina.Trim = "1" And mFALTAS > 6 Then
                            mFALTAS = 6
                        End If

                        mCONCEPTOSr.Item("DIASF").Cap1 = mFALTAS
                        mCONCEPTOSr.Item("DIASF").Total = mFALTAS

                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Sets worked days, DVIG. A capture, or any nonzero Cap1, takes Cap1. Otherwise it is the
        ''' worker's DiasTrabajados less DVAC, so DVAC must be computed first; under PagoConfianza,
        ''' workers not of type "SA" at month end are limited to 15 days less DVAC when the period
        ''' has at least 15 days and DiasTrabajados exceeds 15. A negative result becomes 0.
        ''' </summary>
        Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim mTRABAJADORr As CLS_TRABAJADORc
            Dim mPERIODOr As CLS_PERIODO
            Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS
            Dim mDIASv As Integer = 0
            Try

                mTRABAJADORr = mTRABAJADOR
                mPERIODOr = mPERIODO
                mCONCEPTOSr = mCONCEPTOS

                If mCONCEPTOSr.Item("DVIG").Cap1 <> 0 Or mCONCEPTOSr.Item("DVIG").Capturado Then
                    mCONCEPTOSr.Item("DVIG").Total = mCONCEPTOSr.Item("DVIG").Cap1
                Else

                    If gPARAMS02.PagoConfianza Then
                        If mTRABAJADORr.TipoTrabajador.Trim <> "SA" And mPERIODOr.IsMesFin Then
                            ' Example: a 16-day period, DiasTrabajados 17 and DVAC 3 give 15 - 3 =
                            ' 12; with DiasTrabajados 14 the result is 14 - 3 = 11.
                            If mPERIODOr.Dias >= 15 And mTRABAJADORr.DiasTrabajados > 15 Then
                                mCONCEPTOSr.Item("DVIG").Total = 15 - mCONCEPTOSr.Item("DVAC").Total
                            Else
                                mCONCEPTOSr.Item("DVIG").Total = (mTRABAJADORr.DiasTrabajados) - mCONCEPTOSr.Item("DVAC").Total
                            End If
                        Else
                            mCONCEPTOSr.Item("DVIG").Total = (mTRABAJADORr.DiasTrabajados) - mCONCEPTOSr.Item("DVAC").Total
                        End If
                    Else
                        mCONCEPTOSr.Item("DVIG").Total = (mTRABAJADORr.DiasTrabajados) - mCONCEPTOSr.Item("DVAC").Total
                    End If
                End If

                If mCONCEPTOSr.Item("DVIG").Total < 0 Then
                    mCONCEPTOSr.Item("DVIG").Total = 0
                End If
            Catch ex As Exception
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADORr.Clave.Trim + "): " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Counts DAUS days as absence rows of types F, I, O, P, R, S and PE between the period's
        ''' cut dates, one row per day, and subtracts them from DVIG, which must already hold the
        ''' worked days. DVIG is not allowed below zero.
        ''' </summary>
        Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            '******** CUALQUIER CAMBIO VER EN PERIODOS ANTERIORES***********************************
            Dim mTRABAJADORr As CLS_TRABAJADORc
            Dim mPERIODOr As CLS_PERIODO
            Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS
            Dim dtAusentismos As DataTable
            Dim drFiltro() As DataRow
            Dim mFiltro As String
            Dim mDIAS As Integer
            Try
                mTRABAJADORr = mTRABAJADOR
                mCONCEPTOSr = mCONCEPTOS
                mPERIODOr = mPERIODO
                Dim mFechaDecorteFinalMesAnterior As Date
                Dim ultimoMesMas1 As Integer = CInt(mPERIODOr.FechaCorteFinal.Month.ToString) - 1
                Dim ultimoAnoMas1 As Integer = CInt(mPERIODOr.FechaCorteFinal.Year.ToString)
                If ultimoMesMas1 <= 0 Then
                    ultimoMesMas1 = 12
                    ultimoAnoMas1 = ultimoAnoMas1 - 1
                End If
                mFechaDecorteFinalMesAnterior = "23/" & ultimoMesMas1 & "/" & ultimoAnoMas1
                Dim mFechaDecorteFinalMesCongelado As Date = "22/" + mPERIODOr.FechaCorteFinal.Month.ToString + "/" + mPERIODOr.FechaCorteFinal.Year.ToString

                dtAusentismos = mTRABAJADORr.GetAusentismos

                If dtAusentismos IsNot Nothing Then
                    mFiltro = "(fecha_ausentismo>=#" +
                                    Format(mPERIODOr.FechaCorteInicial, "MM/dd/yyyy") +
                                    "#) AND (fecha_ausentismo<=#" +
                                    Format(mPERIODOr.FechaCorteFinal, "MM/dd/yyyy") +
                                    "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                    drFiltro = dtAusentismos.Select(mFiltro)
                    mDIAS = drFiltro.Length
                End If

                ' With no absence table mDIAS keeps its default of 0, so DAUS becomes 0 and DVIG
                ' is unchanged. Example: DVIG 15 and 3 rows give DAUS 3 and DVIG 12.
                mCONCEPTOSr.Item("DAUS").Total = 0
                mCONCEPTOSr.Item("DAUS").Total = mDIAS
                mCONCEPTOSr.Item("DVIG").Total = mCONCEPTOSr.Item("DVIG").Total - mCONCEPTOSr.Item("DAUS").Total
                If mCONCEPTOSr.Item("DVIG").Total < 0 Then
                    mCONCEPTOSr.Item("DVIG").Total = 0
                End If

            Catch ex As Exception
                MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Rounds the net pay, TOTA, to a whole unit and books the cents in REDO, which is added to
        ''' DEDU so that PERC - DEDU still equals TOTA. Example: PERC 10000.37 and DEDU 1500 give
        ''' 8500.37, so TOTA 8500, REDO 0.37 and DEDU 1500.37; a net of 8500.62 gives TOTA 8501 and
        ''' REDO -0.38. Math.Round rounds halves to even, so 8500.5 becomes 8500.
        ''' </summary>
        Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '****************************************************************************
            '* PERCEPCIONES MENOS DEDUCCIONES = TOTA                                      *
            '*                                                                            *
            '*                                                                            *
            '****************************************************************************
            Try
                Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                mCONCEPTOSr.Item("TOTA").Total = mCONCEPTOSr.Item("PERC").Total - mCONCEPTOSr.Item("DEDU").Total
                Dim mCENTAVOS As Double = Math.Round(mCONCEPTOSr.Item("TOTA").Total, 0)
                Dim mDifCentavos As Double = mCONCEPTOSr.Item("TOTA").Total - mCENTAVOS
                mDifCentavos = Math.Round(mDifCentavos, 2)
                mCONCEPTOSr.Item("REDO").Total = mDifCentavos
                mCONCEPTOSr.Item("TOTA").Total = mCENTAVOS
                mCONCEPTOSr.Item("DEDU").Total = mCONCEPTOSr.Item("DEDU").Total + mCONCEPTOSr.Item("REDO").Total
            Catch ex As Exception
                MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
            End Try
        End Function

        Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                ' Delegates to the inherited EXENTOS_INDEMNIZACION_G_ and reports its errors under
                ' this method's name.
                EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Catch ex As Exception
                MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Runs the settlement calculation in a fixed order, mixing methods of this class with
        ''' inherited ones. Each step reads concepts written by earlier steps, so moving a call can
        ''' change results: day counts come first, then perceptions, then the perception totals,
        ''' tax, deductions, provisions and the final totals. The steps defined in this class catch
        ''' their own errors, so a failure there leaves that step's concepts as they were and the
        ''' run continues.
        ''' </summary>
        Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
            Try
                ' Day counts run first, since the perception steps price DVIG, DVAC, DAUS and the
                ' other day concepts.
                c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The seventh-day count is added only for SEMANAL periods.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                ' Overtime runs before the totals and the tax step because it adds to PGR1.
                p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS) 'CONCEPTO 10 CON DIVISOR 8
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Proportional vacation runs after regular vacation and before the vacation
                ' premium, so DVAC and the seeded concept 21 are in place when the premium is
                ' computed.
                p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The settlement payments run before c_EXENTOS_INDEMNIZACION_, which works on the
                ' totals they leave.
                p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                '*****CALCULAR EL TOTAL DE PERCEPCIONES Y EXENTOS PARA TRABAJAR CON EL NUEVO CALCULO DDEL AGUINALDO EN FINIQUITOS
                c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                ' Concept 44 runs before 44A because it overwrites EX44 and 44A then adds to it.
                p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The remaining perceptions are applied before PERC, EXEN and PGR1 are totaled,
                ' and those totals come before the tax step that reads PGR1.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' ISPTProyectaPeriodo values 1 and 3 both use the monthly settlement tax, 2 uses
                ' d_51_ISPT_Proyecta, and any other value computes no tax at this step.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select

                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' d_66_SEGURO_VIVIENDA_FIN_ reads concept 56, so any step that sets it must come
                ' first; both deductions are skipped when DVIG is zero.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If

                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is totaled again after the deductions and provisions, then DEDU, before the
                ' final steps read them.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Catch ex As Exception
                MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
            End Try

        End Sub


    End Class
End Namespace
