' Computes the amount and the exempt and taxable split of a set of payroll concepts for one worker
' and period. Each method reads the captured inputs Cap1, Cap2, Cap3 and the Capturado flag of one
' entry in the concept collection. It writes that entry's Total, Exento and Gravado in place, and
' adds its result into shared total entries such as PGR1, EX17, EXEN or EX19. Exempt caps come
' from GetSalarioMinimo_ and switches come from the global gPARAMS02, so both must be loaded
' before any call. Order matters: the vacation premium reads the totals of "20" and "20A", and
' "20"/"20A" read DIAS.Total. An exception is only shown in a message box, so any writes made
' before it stay in the collection.
Imports CLS_DAO
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_PTU
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_PROPIEDADES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_WELREVO.MOD_VARIABLES_INTERNAS

Partial Public Class CLS_WELREVO
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "       CLKSF de la n&#243;mina ordinaria"


    ''' <summary>
    ''' Total is Cap1 days at double the daily wage. For example, Cap1 = 3 and SueldoDiario = 200
    ''' gives 3 × 400 = 1200. Both branches give the same figure, including 0 when Cap1 is 0.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            pCONCEPTOS = mCONCEPTOS
            ' Compares (Capturado = True) with True, which has the same truth value as Capturado
            ' itself.
            If pCONCEPTOS.Item("15").Capturado = True = True Then
                If pCONCEPTOS.Item("15").Cap1 <> 0 Then
                    pCONCEPTOS.Item("15").Total = pCONCEPTOS.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    pCONCEPTOS.Item("15").Total = 0
                End If
            Else
                pCONCEPTOS.Item("15").Total = pCONCEPTOS.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            ' PGR1 is added to rather than assigned, so a second call on the same collection
            ' counts this concept twice.
            pCONCEPTOS.Item("PGR1").Total += pCONCEPTOS.Item("15").Total

            ' This concept has no exempt part; Gravado always ends up equal to Total.
            pCONCEPTOS.Item("15").Exento = 0
            pCONCEPTOS.Item("15").Gravado = pCONCEPTOS.Item("15").Total - pCONCEPTOS.Item("15").Exento
        Catch ex As Exception
            ' The error is only reported. The method then returns, and Total may already be
            ' written while PGR1 is not.
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2, Cap3, each used as a plain amount; for example
    ''' Cap1 = 0 and Cap2 = 500 gives 500. If all three are zero, Total is not reset and keeps
    ''' whatever it already held, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            pCONCEPTOS = mCONCEPTOS
            If pCONCEPTOS.Item("16").Cap1 <> 0 Then
                pCONCEPTOS.Item("16").Total = pCONCEPTOS.Item("16").Cap1
            ElseIf pCONCEPTOS.Item("16").Cap2 <> 0 Then
                pCONCEPTOS.Item("16").Total = pCONCEPTOS.Item("16").Cap2
            ElseIf pCONCEPTOS.Item("16").Cap3 <> 0 Then
                pCONCEPTOS.Item("16").Total = pCONCEPTOS.Item("16").Cap3
            End If
            pCONCEPTOS.Item("PGR1").Total += pCONCEPTOS.Item("16").Total

            pCONCEPTOS.Item("16").Exento = 0
            pCONCEPTOS.Item("16").Gravado = pCONCEPTOS.Item("16").Total - pCONCEPTOS.Item("16").Exento

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured entry sets Total (straight from Cap1) and feeds PGR1. The exempt part is
    ''' half the total, capped at five minimum wages when Cap1 is below 2 and at ten otherwise.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pSalMinFe As Double = 0
        Dim pPERIODO As CLS_PERIODO
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Try
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            ' Daily minimum wage for this worker and period; it scales the exemption caps below.
            pSalMinFe = GetSalarioMinimo_(pTRABAJADOR, pPERIODO)
            If pCONCEPTOS.Item("17B").Capturado = True Then
                pCONCEPTOS.Item("17B").Total = pCONCEPTOS.Item("17B").Cap1
                pCONCEPTOS.Item("PGR1").Total += pCONCEPTOS.Item("17B").Total
            End If

            ' Reset first so that a zero Total leaves both parts at zero.
            pCONCEPTOS.Item("17B").Exento = 0
            pCONCEPTOS.Item("17B").Gravado = 0

            ' The Double is converted to Boolean, so any nonzero Total enters, negatives included.
            ' When not captured, a Total left over from before is still split here but was never
            ' added to PGR1.
            If pCONCEPTOS.Item("17B").Total Then
                ' Example with a minimum wage of 250 and Cap1 = 6000: half is 3000, which exceeds
                ' the cap of 10 × 250 = 2500, so Exento = 2500 and Gravado = 3500. With Cap1 =
                ' 3000, half is 1500 and stays under the cap, so 1500 and 1500.
                If pCONCEPTOS.Item("17B").Cap1 < 2 Then
                    If (pCONCEPTOS.Item("17B").Total / 2 > pSalMinFe * 5) Then
                        pCONCEPTOS.Item("17B").Exento = pSalMinFe * 5
                    Else
                        pCONCEPTOS.Item("17B").Exento = pCONCEPTOS.Item("17B").Total / 2
                    End If
                Else
                    If (pCONCEPTOS.Item("17B").Total / 2 > pSalMinFe * 10) Then
                        pCONCEPTOS.Item("17B").Exento = pSalMinFe * 10
                    Else
                        pCONCEPTOS.Item("17B").Exento = pCONCEPTOS.Item("17B").Total / 2
                    End If
                End If
                ' EX17 accumulates the exempt part across calls.
                pCONCEPTOS.Item("EX17").Total += pCONCEPTOS.Item("17B").Exento
                pCONCEPTOS.Item("17B").Gravado = pCONCEPTOS.Item("17B").Total - pCONCEPTOS.Item("17B").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The entry is entered when either day count is nonzero or it is captured. Cap2 wins over
    ''' Cap1. If it is captured with both counts zero, nothing is written. The Or operator does not
    ''' short-circuit, so all three Item lookups always run.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO
        Dim pSalMinFe As Double
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Try
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO
            pCONCEPTOS = mCONCEPTOS
            If pCONCEPTOS.Item("19").Cap1 <> 0 Or pCONCEPTOS.Item("19").Cap2 <> 0 Or pCONCEPTOS.Item("19").Capturado = True Then
                If pCONCEPTOS.Item("19").Cap2 <> 0 Then
                    ' The Cap2 path skips the exclusion lists that the Cap1 path checks below. The
                    ' amount is days × SueldoDiario × the PrimaDominical factor.
                    pCONCEPTOS.Item("19").Total = pCONCEPTOS.Item("19").Cap2 * pTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    pSalMinFe = GetSalarioMinimo_(pTRABAJADOR, pPERIODO)
                    ' The exemption is one minimum wage per day. For example, 2 days at 400 with a
                    ' factor of 0.25 gives 200 against a cap of 2 × 250 = 500, so all 200 is
                    ' exempt.
                    If pCONCEPTOS.Item("19").Total > pSalMinFe * pCONCEPTOS.Item("19").Cap2 Then
                        ' EX19 is assigned, not accumulated, and this concept adds nothing to
                        ' PGR1.
                        pCONCEPTOS.Item("EX19").Total = pSalMinFe * pCONCEPTOS.Item("19").Cap2
                        pCONCEPTOS.Item("19").Exento = pSalMinFe * pCONCEPTOS.Item("19").Cap2
                        pCONCEPTOS.Item("19").Gravado = pCONCEPTOS.Item("19").Total - pCONCEPTOS.Item("19").Exento
                    Else
                        pCONCEPTOS.Item("EX19").Total = pCONCEPTOS.Item("19").Total
                        pCONCEPTOS.Item("19").Exento = pCONCEPTOS.Item("19").Total
                        pCONCEPTOS.Item("19").Gravado = pCONCEPTOS.Item("19").Total - pCONCEPTOS.Item("19").Exento
                    End If
                ElseIf pCONCEPTOS.Item("19").Cap1 <> 0 Then
                    ' Each list is matched by searching for ",value,". An entry is found only when
                    ' it is wrapped in commas on both sides; for example, ",A,B," matches "B" but
                    ' "A,B" does not.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & pTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                        ' Leaving here keeps whatever values "19" and "EX19" already held.
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & pTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & pTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                        Exit Function
                    End If
                    ' Same computation and per-day cap as the Cap2 path, using Cap1 as the day
                    ' count.
                    pCONCEPTOS.Item("19").Total = pCONCEPTOS.Item("19").Cap1 * pTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    pSalMinFe = GetSalarioMinimo_(pTRABAJADOR, pPERIODO)
                    If pCONCEPTOS.Item("19").Total > pSalMinFe * pCONCEPTOS.Item("19").Cap1 Then
                        pCONCEPTOS.Item("EX19").Total = pSalMinFe * pCONCEPTOS.Item("19").Cap1
                        pCONCEPTOS.Item("19").Exento = pSalMinFe * pCONCEPTOS.Item("19").Cap1
                        pCONCEPTOS.Item("19").Gravado = pCONCEPTOS.Item("19").Total - pCONCEPTOS.Item("19").Exento
                    Else
                        pCONCEPTOS.Item("EX19").Total = pCONCEPTOS.Item("19").Total
                        pCONCEPTOS.Item("19").Exento = pCONCEPTOS.Item("19").Total
                        pCONCEPTOS.Item("19").Gravado = pCONCEPTOS.Item("19").Total - pCONCEPTOS.Item("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try

    End Function

#Region "   VACACIONES"

    ''' <summary>
    ''' Cap1 is a day count paid at SueldoDiario and is also copied into DIAS.Cap1. Cap2 and Cap3
    ''' are direct amounts. With none of them set, DIAS.Total days are paid instead.
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Try
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            If pCONCEPTOS.Item("20").Cap1 <> 0 Then
                pCONCEPTOS.Item("20").Total = pCONCEPTOS.Item("20").Cap1 * pTRABAJADOR.SueldoDiario
                pCONCEPTOS.Item("DIAS").Cap1 = pCONCEPTOS.Item("20").Cap1
            ElseIf pCONCEPTOS.Item("20").Cap2 <> 0 Then
                pCONCEPTOS.Item("20").Total = pCONCEPTOS.Item("20").Cap2
            ElseIf pCONCEPTOS.Item("20").Cap3 <> 0 Then
                pCONCEPTOS.Item("20").Total = pCONCEPTOS.Item("20").Cap3
            ElseIf pCONCEPTOS.Item("DIAS").Total > 0 Then
                pCONCEPTOS.Item("20").Total = pTRABAJADOR.SueldoDiario * pCONCEPTOS.Item("DIAS").Total
            End If

            pCONCEPTOS.Item("PGR1").Total += pCONCEPTOS.Item("20").Total

            pCONCEPTOS.Item("20").Exento = 0
            pCONCEPTOS.Item("20").Gravado = pCONCEPTOS.Item("20").Total - pCONCEPTOS.Item("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured entry pays Cap1 days and always copies Cap1, even zero, into DIAS.Cap1. An
    ''' uncaptured one pays DIAS.Total days, the same source p_20 falls back on, with no check on
    ''' that value.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            pCONCEPTOS = mCONCEPTOS
            If pCONCEPTOS.Item("20A").Capturado = True Then
                If pCONCEPTOS.Item("20A").Cap1 <> 0 Then
                    pCONCEPTOS.Item("20A").Total = pCONCEPTOS.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    pCONCEPTOS.Item("DIAS").Cap1 = pCONCEPTOS.Item("20A").Cap1
                Else
                    pCONCEPTOS.Item("20A").Total = 0
                    pCONCEPTOS.Item("DIAS").Cap1 = pCONCEPTOS.Item("20A").Cap1
                End If
            Else
                pCONCEPTOS.Item("20A").Total = mTRABAJADOR.SueldoDiario * pCONCEPTOS.Item("DIAS").Total
            End If

            pCONCEPTOS.Item("PGR1").Total += pCONCEPTOS.Item("20A").Total

            pCONCEPTOS.Item("20A").Exento = 0
            pCONCEPTOS.Item("20A").Gravado = pCONCEPTOS.Item("20A").Total - pCONCEPTOS.Item("20A").Exento
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Chooses the premium method from gPARAMS02.TipoPrimaVacacional; any value other than "P" or
    ''' "A" leaves "21" and EXEN untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO
        Try
            pCONCEPTOS = mCONCEPTOS
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO
            pCONCEPTOSANUALES = mCONCEPTOSANUALES
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(pTRABAJADOR, pPERIODO, pCONCEPTOS, pCONCEPTOSANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(pTRABAJADOR, pPERIODO, pCONCEPTOS, pCONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured entry takes Cap1 days at 25% of the wage, else Cap2 as an amount, else Cap3 as a
    ''' percent of the "20" plus "20A" totals. An uncaptured one takes 25% of those totals; for
    ''' example 3000 + 0 gives 750. Vacation pay must therefore be computed first.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pConcepto As CLS_CONCEPTO
        Dim pConceptosAnuales As CLS_COLLECTION_CONCEPTOS
        Dim pSalMin15 As Double
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pPERIODO As CLS_PERIODO
        Dim pAcumuladoPrima As Double
        Try
            pCONCEPTOS = mCONCEPTOS
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO
            pConceptosAnuales = mCONCEPTOSANUALES
            ' Fifteen daily minimum wages: the annual exemption ceiling for this premium.
            pSalMin15 = GetSalarioMinimo_(pTRABAJADOR, pPERIODO) * 15

            If pCONCEPTOS.Item("21").Capturado = True Then
                If pCONCEPTOS.Item("21").Cap1 <> 0 Then
                    pCONCEPTOS.Item("21").Total = pCONCEPTOS.Item("21").Cap1 * pTRABAJADOR.SueldoDiario * 0.25
                ElseIf pCONCEPTOS.Item("21").Cap2 <> 0 Then
                    pCONCEPTOS.Item("21").Total = pCONCEPTOS.Item("21").Cap2
                ElseIf pCONCEPTOS.Item("21").Cap3 <> 0 Then
                    pCONCEPTOS.Item("21").Total = (pCONCEPTOS.Item("20").Total + pCONCEPTOS.Item("20A").Total) * (pCONCEPTOS.Item("21").Cap3 / 100)
                Else
                    pCONCEPTOS.Item("21").Total = 0
                End If
            Else
                pCONCEPTOS.Item("21").Total = (pCONCEPTOS.Item("20").Total + pCONCEPTOS.Item("20A").Total) * 0.25
            End If

            ' With an annual collection, the exemption left is the ceiling minus what EX21 has
            ' already accumulated this year, or the full ceiling at year start. Without one, each
            ' call is capped at the full ceiling on its own.
            If pConceptosAnuales IsNot Nothing Then
                pConcepto = pConceptosAnuales.Item("EX21")
                If pPERIODO.IsAnioInicio Then
                    pAcumuladoPrima = pSalMin15
                ElseIf pSalMin15.ToString = pConcepto.AcumuladoAnual.ToString Then
                    pAcumuladoPrima = 0
                Else
                    pAcumuladoPrima = pSalMin15 - pConcepto.AcumuladoAnual
                End If
                'En el ANIVERSARIO o ULTIMO, si la Prima Vacacional o la parte Exenta de ésta, son NEGATIVAS
                '..., la parte Exenta no debe ser negativa, para no alterar la PTU.
                If pAcumuladoPrima < 0 Then pAcumuladoPrima = 0

                ' Example: a ceiling of 3750 with 3000 already used leaves 750. A Total of 1000
                ' then yields Exento 750 and Gravado 250; a Total of 600 is fully exempt.
                If pAcumuladoPrima > pCONCEPTOS.Item("21").Total Then
                    pCONCEPTOS.Item("EX21").Total = pCONCEPTOS.Item("21").Total
                    pCONCEPTOS.Item("21").Exento = pCONCEPTOS.Item("21").Total
                    pCONCEPTOS.Item("21").Gravado = pCONCEPTOS.Item("21").Total - pCONCEPTOS.Item("21").Exento
                ElseIf pAcumuladoPrima > 0 Then
                    pCONCEPTOS.Item("EX21").Total = pAcumuladoPrima
                    pCONCEPTOS.Item("21").Exento = pAcumuladoPrima
                    pCONCEPTOS.Item("21").Gravado = pCONCEPTOS.Item("21").Total - pCONCEPTOS.Item("21").Exento
                Else
                    ' With nothing left, a token 0.01 is recorded as exempt, while Gravado stays
                    ' equal to the full Total.
                    pCONCEPTOS.Item("EX21").Total = 0.01
                    pCONCEPTOS.Item("21").Exento = 0.01
                    pCONCEPTOS.Item("21").Gravado = pCONCEPTOS.Item("21").Total
                End If
            ElseIf pCONCEPTOS.Item("21").Total > pSalMin15 And pCONCEPTOS.Item("21").Total > 0 Then
                pCONCEPTOS.Item("EX21").Total = pSalMin15
                pCONCEPTOS.Item("21").Exento = pSalMin15
                pCONCEPTOS.Item("21").Gravado = pCONCEPTOS.Item("21").Total - pCONCEPTOS.Item("21").Exento
            Else
                pCONCEPTOS.Item("EX21").Total = pCONCEPTOS.Item("21").Total
                pCONCEPTOS.Item("21").Exento = pCONCEPTOS.Item("21").Total
                pCONCEPTOS.Item("21").Gravado = pCONCEPTOS.Item("21").Total - pCONCEPTOS.Item("21").Exento
            End If

            ' Only EXEN receives this premium; unlike the other concepts here, nothing is added to
            ' PGR1.
            pCONCEPTOS.Item("EXEN").Total += pCONCEPTOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured inputs and annual exemption logic as the proportional method. When not
    ''' captured, the premium is computed only in the period whose window contains the hire
    ''' anniversary, using days and a percentage looked up by seniority.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pPERIODO As CLS_PERIODO
        Dim pConceptosAnuales As CLS_COLLECTION_CONCEPTOS
        Dim pConcepto As CLS_CONCEPTO
        Dim pSalMin15 As Double
        Dim pAcumuladoPrima As Double
        Dim pTotalAnios As Double
        Dim pFecha_Ingreso As Date
        Dim pAPartirde As String
        Dim pFechaAniversario As Date
        Dim pFechaAniversarioFinal As Date
        Dim pVacaciones As Integer = 0
        Dim pVacaPrima As Integer = 0
        Dim pPrimerAnio As Boolean = False
        Dim pTablaAgui As DataRow()
        Try
            pCONCEPTOS = mCONCEPTOS
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO
            pConceptosAnuales = mCONCEPTOSANUALES
            pSalMin15 = GetSalarioMinimo_(pTRABAJADOR, pPERIODO) * 15

            ' IIf evaluates both arguments; a FechaIngreso left at the default Date falls back to
            ' FechaAlta.
            pFecha_Ingreso = IIf(pTRABAJADOR.FechaIngreso = Nothing, pTRABAJADOR.FechaAlta, pTRABAJADOR.FechaIngreso)
            'FECHA DE ANIVERSARIO LA FECHA DE INGRESO CUANDO SUCEDEN
            'DOS EVENTOS
            If pPERIODO.IsBisiesto = False And pFecha_Ingreso.Day.ToString = "29" And pFecha_Ingreso.Month.ToString = "2" Then
                pFecha_Ingreso = pFecha_Ingreso.AddDays(-1)
            End If


            ' The anniversary is built as day/month/exercise-year text and later parsed by CDate,
            ' which follows the current culture's date order.
            pAPartirde = pFecha_Ingreso.Day.ToString & "/" & pFecha_Ingreso.Month.ToString & "/" & _
                                            pPERIODO.Ejercicio.ToString.Trim
            ' "PA" uses the period's own dates as the window and always allows the calculation.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                pFechaAniversario = pPERIODO.FechaInicial
                pFechaAniversarioFinal = pPERIODO.FechaFinal
                pPrimerAnio = True
            End If

            ' "IM" and "FM" use the whole MesAcumula month as the window. The calculation is
            ' allowed only in a period flagged IsMesInicio (for IM) or IsMesFin (for FM). Any
            ' other frequency leaves pPrimerAnio False, so the computed branch never runs.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                pFechaAniversario = CDate("1" & "/" & pPERIODO.MesAcumula & "/" & pPERIODO.Ejercicio)
                pFechaAniversarioFinal = CDate(pPERIODO.Dias_Mes & "/" & pPERIODO.MesAcumula & "/" & pPERIODO.Ejercicio)
                If pPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then pPrimerAnio = True
                If pPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then pPrimerAnio = True
            End If

            ' Worker defaults for vacation days and premium percent, used when the seniority table
            ' has no matching row.
            pVacaciones = pTRABAJADOR.f_vaca
            pVacaPrima = pTRABAJADOR.f_pvaca

            If pCONCEPTOS.Item("21").Capturado = True Then
                If pCONCEPTOS.Item("21").Cap1 <> 0 Then
                    pCONCEPTOS.Item("21").Total = pCONCEPTOS.Item("21").Cap1 * pTRABAJADOR.SueldoDiario * 0.25
                ElseIf pCONCEPTOS.Item("21").Cap2 <> 0 Then
                    pCONCEPTOS.Item("21").Total = pCONCEPTOS.Item("21").Cap2
                ElseIf pCONCEPTOS.Item("21").Cap3 <> 0 Then
                    pCONCEPTOS.Item("21").Total = (pCONCEPTOS.Item("20").Total + pCONCEPTOS.Item("20A").Total) * (pCONCEPTOS.Item("21").Cap3 / 100)
                Else
                    pCONCEPTOS.Item("21").Total = 0
                End If
            Else
                ' The window must start after the hire date and contain the anniversary. Otherwise
                ' an uncaptured Total is not reset and keeps its earlier value.
                If pPrimerAnio = True And pFecha_Ingreso < pFechaAniversario And pFechaAniversario <= CDate(pAPartirde) And pFechaAniversarioFinal >= CDate(pAPartirde) Then

                    ' Seniority is counted to two months before the period start, truncated, plus
                    ' one. Example: hired 15/3/2018 with a period starting 1/3/2024 gives 2118
                    ' days to 1/1/2024, 5.8 → 5 → 6, matching the sixth anniversary.
                    pTotalAnios = DateDiff(DateInterval.Day, pFecha_Ingreso, pPERIODO.FechaInicial.AddMonths(-2)) / 365
                    pTotalAnios = Fix(CDec(pTotalAnios))
                    pTotalAnios = pTotalAnios + 1
                    ' Single quotes are doubled so the worker type cannot break the
                    ' DataTable.Select filter. Seniority is compared as text against antiguedad.
                    pTablaAgui = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' " &
                                                          "AND antiguedad = '" & pTotalAnios & "'")
                    If pTablaAgui.Length > 0 Then
                        pVacaciones = pTablaAgui(0).Item("dias_vacaciones")
                        pVacaPrima = pTablaAgui(0).Item("porcentaje_prima")
                    End If

                    ' Example: 12 days at a wage of 300 with 25% gives 900.
                    pCONCEPTOS.Item("21").Total = pVacaciones * pTRABAJADOR.SueldoDiario * (pVacaPrima / 100)
                End If
            End If

            If pConceptosAnuales IsNot Nothing Then
                pConcepto = pConceptosAnuales.Item("EX21")
                If pPERIODO.IsAnioInicio Then
                    pAcumuladoPrima = pSalMin15
                ElseIf pSalMin15.ToString.Trim = pConcepto.AcumuladoAnual.ToString.Trim Then
                    pAcumuladoPrima = 0
                Else
                    pAcumuladoPrima = pSalMin15 - pConcepto.AcumuladoAnual
                End If
                'En el ANIVERSARIO o ULTIMO, si la Prima Vacacional o la parte Exenta de ésta, son NEGATIVAS
                '..., la parte Exenta no debe ser negativa, para no alterar la PTU.
                If pAcumuladoPrima < 0 Then pAcumuladoPrima = 0

                If pAcumuladoPrima > pCONCEPTOS.Item("21").Total Then
                    pCONCEPTOS.Item("EX21").Total = pCONCEPTOS.Item("21").Total
                    pCONCEPTOS.Item("21").Exento = pCONCEPTOS.Item("21").Total
                    pCONCEPTOS.Item("21").Gravado = pCONCEPTOS.Item("21").Total - pCONCEPTOS.Item("21").Exento
                ElseIf pAcumuladoPrima > 0 Then
                    pCONCEPTOS.Item("EX21").Total = pAcumuladoPrima
                    pCONCEPTOS.Item("21").Exento = pAcumuladoPrima
                    pCONCEPTOS.Item("21").Gravado = pCONCEPTOS.Item("21").Total - pCONCEPTOS.Item("21").Exento
                ElseIf pAcumuladoPrima = 0 Then
                    pCONCEPTOS.Item("EX21").Total = 0.01
                    pCONCEPTOS.Item("21").Exento = 0.01
                    pCONCEPTOS.Item("21").Gravado = pCONCEPTOS.Item("21").Total - pCONCEPTOS.Item("21").Exento
                End If
            ElseIf pCONCEPTOS.Item("21").Total > pSalMin15 And pCONCEPTOS.Item("21").Total > 0 Then
                pCONCEPTOS.Item("EX21").Total = pSalMin15
                pCONCEPTOS.Item("21").Exento = pSalMin15
                pCONCEPTOS.Item("21").Gravado = pCONCEPTOS.Item("21").Total - pCONCEPTOS.Item("21").Exento
            Else
                pCONCEPTOS.Item("EX21").Total = pCONCEPTOS.Item("21").Total
                pCONCEPTOS.Item("21").Exento = pCONCEPTOS.Item("21").Total
                pCONCEPTOS.Item("21").Gravado = pCONCEPTOS.Item("21").Total - pCONCEPTOS.Item("21").Exento
            End If

            ' As in the proportional method, the exempt part feeds EXEN and nothing is added to
            ' PGR1.
            pCONCEPTOS.Item("EXEN").Total += pCONCEPTOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Paid only when captured: Cap1 days at the Cap2 percent of the wage (both must be nonzero),
    ''' otherwise Cap3 as an amount. For example, 10 × 300 × 25 / 100 = 750. Unlike "21", it goes to
    ''' PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pPERIODO As CLS_PERIODO
        Try
            pCONCEPTOS = mCONCEPTOS
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO
            If pCONCEPTOS.Item("21A").Capturado = True Then
                If pCONCEPTOS.Item("21A").Cap1 <> 0 AndAlso pCONCEPTOS.Item("21A").Cap2 <> 0 Then
                    pCONCEPTOS.Item("21A").Total = pCONCEPTOS.Item("21A").Cap1 * pTRABAJADOR.SueldoDiario * (pCONCEPTOS.Item("21A").Cap2 / 100)
                ElseIf pCONCEPTOS.Item("21A").Cap3 <> 0 Then
                    pCONCEPTOS.Item("21A").Total = pCONCEPTOS.Item("21A").Cap3
                End If
            End If

            ' If not captured, or captured with none of the inputs usable, the Total already held
            ' is still added to PGR1.
            pCONCEPTOS.Item("PGR1").Total += pCONCEPTOS.Item("21A").Total

            pCONCEPTOS.Item("21A").Exento = 0
            pCONCEPTOS.Item("21A").Gravado = pCONCEPTOS.Item("21A").Total - pCONCEPTOS.Item("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Total is the first nonzero of Cap1, Cap2, Cap3; if all are zero it keeps its prior value,
    ''' which is still added to PGR1. The whole amount is taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            pCONCEPTOS = mCONCEPTOS
            If pCONCEPTOS.Item("22").Cap1 <> 0 Then
                pCONCEPTOS.Item("22").Total = pCONCEPTOS.Item("22").Cap1
            ElseIf pCONCEPTOS.Item("22").Cap2 <> 0 Then
                pCONCEPTOS.Item("22").Total = pCONCEPTOS.Item("22").Cap2
            ElseIf pCONCEPTOS.Item("22").Cap3 <> 0 Then
                pCONCEPTOS.Item("22").Total = pCONCEPTOS.Item("22").Cap3
            End If
            pCONCEPTOS.Item("PGR1").Total += pCONCEPTOS.Item("22").Total

            pCONCEPTOS.Item("22").Exento = 0
            pCONCEPTOS.Item("22").Gravado = pCONCEPTOS.Item("22").Total - pCONCEPTOS.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero rule as p_22_PREMIOxPRODUCTIVIDAD_, with no exemption; an all-zero
    ''' capture leaves Total unchanged.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            pCONCEPTOS = mCONCEPTOS
            If pCONCEPTOS.Item("23").Cap1 <> 0 Then
                pCONCEPTOS.Item("23").Total = pCONCEPTOS.Item("23").Cap1
            ElseIf pCONCEPTOS.Item("23").Cap2 <> 0 Then
                pCONCEPTOS.Item("23").Total = pCONCEPTOS.Item("23").Cap2
            ElseIf pCONCEPTOS.Item("23").Cap3 <> 0 Then
                pCONCEPTOS.Item("23").Total = pCONCEPTOS.Item("23").Cap3
            End If
            pCONCEPTOS.Item("PGR1").Total += pCONCEPTOS.Item("23").Total

            pCONCEPTOS.Item("23").Exento = 0
            pCONCEPTOS.Item("23").Gravado = pCONCEPTOS.Item("23").Total - pCONCEPTOS.Item("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero rule, added in full to PGR1 and fully taxable; an all-zero capture leaves
    ''' the previous Total in place.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            pCONCEPTOS = mCONCEPTOS
            If pCONCEPTOS.Item("24").Cap1 <> 0 Then
                pCONCEPTOS.Item("24").Total = pCONCEPTOS.Item("24").Cap1
            ElseIf pCONCEPTOS.Item("24").Cap2 <> 0 Then
                pCONCEPTOS.Item("24").Total = pCONCEPTOS.Item("24").Cap2
            ElseIf pCONCEPTOS.Item("24").Cap3 <> 0 Then
                pCONCEPTOS.Item("24").Total = pCONCEPTOS.Item("24").Cap3
            End If
            pCONCEPTOS.Item("PGR1").Total += pCONCEPTOS.Item("24").Total

            pCONCEPTOS.Item("24").Exento = 0
            pCONCEPTOS.Item("24").Gravado = pCONCEPTOS.Item("24").Total - pCONCEPTOS.Item("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " + ex.Message)
        End Try


    End Function

#End Region

End Class
