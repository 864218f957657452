' Computes payroll amounts for overtime hours, worked holidays, worked rest days, fixed overtime
' and double shifts, and splits each into exempt and taxable parts in a concept collection keyed
' by codes such as "10", "11", "17", "18" and "10C". p_10_HORAS_EXTRAS_ first merges consecutive
' overtime records of the same week. For each merged week it splits hours into double and triple
' and calls the SUB_ helpers, which return Double arrays holding pay, exempt share, taxable share
' and a running exempt amount. One weekly exempt budget, built from the daily UMA or minimum wage
' in gPARAMS02, is drawn down in turn by doubles, holidays, rest days and fixed hours. Acumulado
' carries the running exempt amount between helper calls within a week. Exempt amounts collect in
' EX10, EX17 and EX18 and are finally added into EXEN, while p_15, p_17 and p_18 work straight
' from the captured quantities Cap1 and Cap2.
Imports LORVAVEX.ESPIRIT
Imports MinetraLogic


Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Expects the collection to hold concepts 10, EX10, 11, 17, EX17, 18, EX18, 10C and EXEN. Any
    ''' exception is caught at the end and shown in a message box, and the totals stay as far as
    ''' they got.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
' With no overtime records nothing is reset or computed, so earlier totals in the collection stay
' as they are.
If mCONCEPTOSHrs Is Nothing Then Exit Function
Try
   Dim mCONCEPTO10 As CLS_TIEMPoEXTRA
   Dim mPERIODO2 As CLS_PERIODO = mPERIODO
   Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
   Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
   Dim LASEMANA2 As CLS_TIEMPoEXTRA
   Dim Resultado(), Restante(), ResultadoT(), ResultadoEX() As Double
   ' Only 10, EX10 and 11 are zeroed here; 17, 18, 10C, EX17 and EX18 are added to with +=, so
   ' they keep whatever they held before the call.
   mCONCEPTOS1("10").Total = 0
   mCONCEPTOS1("EX10").Total = 0
     
   mCONCEPTOS1("11").Total = 0
    
   Dim Acumulado As Double = 0
   Dim MontoRestante As Double
   Dim TEX_DOBLES As New CLS_TIEMPoEXTRA_COLLECTION

    ' LaSemanaTmp tracks the previous record's week, so only consecutive records with the same
    ' Semana merge and the input must come grouped by week. Two week-5 records with 4 and 6
    ' current overtime hours become one entry with 10.
    Dim LaSemanaTmp As Integer
    Dim GLOCONCEPTO As CLS_TIEMPoEXTRA
    For Each mCONCEPTO10 In mCONCEPTOSHrs
        If mCONCEPTO10.Semana <> LaSemanaTmp Then
            GLOCONCEPTO = New CLS_TIEMPoEXTRA
            GLOCONCEPTO.ClaveConcepto = mCONCEPTO10.Semana.ToString
        Else
            ' Same week as the previous record: reuse the entry made for it, found by the week
            ' number as key.
            GLOCONCEPTO = TEX_DOBLES.Item(mCONCEPTO10.Semana.ToString)
        End If


        GLOCONCEPTO.DescansoActuales += mCONCEPTO10.DescansoActuales
        GLOCONCEPTO.DescansoAnteriores += mCONCEPTO10.DescansoAnteriores
        GLOCONCEPTO.DescansoTotal += mCONCEPTO10.DescansoTotal
        GLOCONCEPTO.FestivoActual += mCONCEPTO10.FestivoActual
        GLOCONCEPTO.FestivoAnteriores += mCONCEPTO10.FestivoAnteriores
        GLOCONCEPTO.FestivoTotal += mCONCEPTO10.FestivoTotal
        GLOCONCEPTO.HorasExtraActuales += mCONCEPTO10.HorasExtraActuales
        GLOCONCEPTO.HorasExtraAnteriores += mCONCEPTO10.HorasExtraAnteriores
        GLOCONCEPTO.HorasExtraTotales += mCONCEPTO10.HorasExtraTotales
        GLOCONCEPTO.HorasExtra_fijas += mCONCEPTO10.HorasExtra_fijas
        ' ClavePeriodo and Semana are assigned, not summed, so the merged entry keeps its last
        ' record's values.
        GLOCONCEPTO.ClavePeriodo = mCONCEPTO10.ClavePeriodo
        
        GLOCONCEPTO.Semana = mCONCEPTO10.Semana


        TEX_DOBLES.Add(GLOCONCEPTO)

        LaSemanaTmp = mCONCEPTO10.Semana

    Next


    ' Reset so that the first merged week counts as a new week and starts with Acumulado at 0.
    LaSemanaTmp = 0
    Dim i As Double

    ' Daily exemption base is the UMA when concept 10 has Exento_UMA set, and the minimum wage
    ' otherwise; the same base sets the weekly budget shared by all four kinds below.
    Dim DosQ As Double = IIf(mCONCEPTOS1("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
    Dim mXEXENTOS As Double

    

    For Each mCONCEPTO10 In TEX_DOBLES

        Dim DieQ As Integer

        ' Categories starting with "Q" get 10 days of base and the rest get 5, so a base of 100
        ' gives a weekly budget of 1000 or 500.
        DieQ = IIf(Mid(mPERIODO2.Categoria, 1, 1) = "Q", 10, 5)

        mXEXENTOS = DosQ * DieQ
        ' MontoRestante is this week's exempt budget. It is refilled for each merged entry and
        ' drawn down by doubles, holidays, rest days and fixed hours, in that order.
        MontoRestante = mXEXENTOS
        ' Acumulado is the running exempt amount passed into the helpers, and it resets only when
        ' the week changes.
        If mCONCEPTO10.Semana <> LaSemanaTmp Then
            Acumulado = 0
        End If
        i = 1
        Dim TOPE_DTs As Integer
        ' Hours up to 18 ("Q" categories) or 9 (others) count as double and the excess as triple,
        ' so 12 hours on a weekly category give 9 double and 3 triple. Both fields are added to,
        ' not assigned.
        TOPE_DTs = IIf(Mid(mPERIODO2.Categoria, 1, 1) = "Q", 18, 9)

        Dim TOPEDoble As Integer = TOPE_DTs


        mCONCEPTO10.HorasExtraDobles += IIf(mCONCEPTO10.HorasExtraActuales >= TOPEDoble, TOPEDoble, mCONCEPTO10.HorasExtraActuales)
        mCONCEPTO10.HorasExtraTriples += IIf(mCONCEPTO10.HorasExtraActuales >= TOPEDoble, (mCONCEPTO10.HorasExtraActuales - TOPEDoble), 0)

        Dim Restante10 As Double

        ' Every computation for this entry runs only when GLOCONCEPTO.IsSemanaTrunca is False.
        If GLOCONCEPTO.IsSemanaTrunca = False Then
            ' i is 1 and goes in as nExentos. In the returned array, (0) is the pay, (1) is this
            ' call's exempt share and (3) is the helper's running exempt amount.
            Resultado = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTO10.HorasExtraDobles, 0, i, Acumulado, mCONCEPTOS1("10").Exento_UMA)
            mCONCEPTOS1("10").Cap1 += mCONCEPTO10.HorasExtraDobles
            mCONCEPTOS1("10").Total += Resultado(0)

            Acumulado += Resultado(3)
            Dim ResultadoE As Double = Resultado(1)

            ' The exempt share is limited to what is left of the budget. With a budget of 500, a
            ' share of 450 is all exempt and leaves 50, while a share of 600 exempts 500 and
            ' leaves 0. Gravado is always recomputed as Total minus Exento.
            If ResultadoE >= MontoRestante Then
                mCONCEPTOS1("EX10").Total += MontoRestante
                mCONCEPTOS1("10").Exento += MontoRestante
                mCONCEPTOS1("10").Gravado = mCONCEPTOS1("10").Total - mCONCEPTOS1("10").Exento
                MontoRestante = 0
            Else
                mCONCEPTOS1("EX10").Total += Resultado(1)
                mCONCEPTOS1("10").Exento += Resultado(1)
                mCONCEPTOS1("10").Gravado = mCONCEPTOS1("10").Total - mCONCEPTOS1("10").Exento
                MontoRestante -= Resultado(1)
                MontoRestante = IIf(MontoRestante <= 0, 0, MontoRestante)
            End If

            ' Triple hours get no exemption, so concept 11 is fully taxable.
            Resultado = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCONCEPTO10.HorasExtraTriples)
            mCONCEPTOS1("11").Cap1 += mCONCEPTO10.HorasExtraTriples
            mCONCEPTOS1("11").Total += Resultado(0)
            mCONCEPTOS1("11").Exento = 0
            mCONCEPTOS1("11").Gravado = mCONCEPTOS1("11").Total - mCONCEPTOS1("11").Exento

            ' The holiday helper gets Acumulado, which already holds the doubles' exempt amount,
            ' so its cap is shared with them.
            Resultado = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTO10.FestivoActual, 0, i, Acumulado, mCONCEPTOS1("17").Exento_UMA)
            mCONCEPTOS1("17").Cap1 += mCONCEPTO10.FestivoActual
            mCONCEPTOS1("17").Total += Resultado(0)
            Acumulado += Resultado(3)
            Dim ResultadoF As Double = Resultado(1)
            ' VB's Or and And evaluate both sides. This branch runs when the share reaches the
            ' budget, or when budget is left and the week has holiday pay and holiday days. With
            ' budget left, min(share, budget) is exempt: a share of 200 against 500 exempts 200.
            ' The budget is then cleared to 0, so rest days and fixed hours that week get no
            ' exempt part.
            If ResultadoF >= MontoRestante Or (MontoRestante > 0 And mCONCEPTOS1("17").Total <> 0 And mCONCEPTO10.FestivoActual > 0) Then
                If MontoRestante > 0 Then
                    mCONCEPTOS1("EX17").Total += Math.Min(ResultadoF, MontoRestante)
                    mCONCEPTOS1("17").Exento += Math.Min(ResultadoF, MontoRestante)
                    mCONCEPTOS1("17").Gravado = mCONCEPTOS1("17").Total - mCONCEPTOS1("17").Exento
                    MontoRestante = 0
                Else
                    ' With no budget left nothing is exempted; only Gravado is recomputed and the
                    ' budget stays 0.
                    If mCONCEPTOS1("17").Total <> 0 And ResultadoF > 0 Then
                        mCONCEPTOS1("EX17").Total += 0
                        mCONCEPTOS1("17").Exento += 0
                        mCONCEPTOS1("17").Gravado = mCONCEPTOS1("17").Total - mCONCEPTOS1("17").Exento
                        MontoRestante = 0
                    End If
                End If
            Else
                ' Reached when the share is below the budget but the week has no holiday days or
                ' no holiday total; a nonzero share is exempted and taken from the budget.
                If ResultadoF <> 0 Then
                    mCONCEPTOS1("EX17").Total += ResultadoF
                    mCONCEPTOS1("17").Exento += ResultadoF
                    mCONCEPTOS1("17").Gravado = mCONCEPTOS1("17").Total - mCONCEPTOS1("17").Exento
                    MontoRestante -= ResultadoF
                    MontoRestante = IIf(MontoRestante <= 0, 0, MontoRestante)
                Else
                    If (mCONCEPTOS1("17").Total <> 0 And ResultadoF > 0) Then
                        mCONCEPTOS1("EX17").Total += 0
                        mCONCEPTOS1("17").Exento += 0
                        mCONCEPTOS1("17").Gravado = mCONCEPTOS1("17").Total - mCONCEPTOS1("17").Exento
                        MontoRestante = 0
                    End If
                End If
            End If




            ' The rest-day helper does not apply Acumulado, so only the remaining weekly budget
            ' limits its exempt share.
            Resultado = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTO10.DescansoActuales, 0, i, Acumulado, mCONCEPTOS1("18").Exento_UMA)
            mCONCEPTOS1("18").Cap1 += mCONCEPTO10.DescansoActuales
            mCONCEPTOS1("18").Total += Resultado(0)

            Acumulado += Resultado(3)
            Dim ResultadoD As Double = Resultado(1)

            ' If the share covers the budget, the rest of the budget is exempt. If the share fits
            ' inside the budget, all of it is exempt and the budget shrinks. If no budget is left
            ' and the share is positive, nothing is exempt. A zero share with budget left changes
            ' nothing.
            If ResultadoD >= MontoRestante And MontoRestante > 0 Then
                mCONCEPTOS1("EX18").Total += MontoRestante
                mCONCEPTOS1("18").Exento = mCONCEPTOS1("18").Exento + MontoRestante
                mCONCEPTOS1("18").Gravado = mCONCEPTOS1("18").Total - mCONCEPTOS1("18").Exento
                MontoRestante = 0
            ElseIf ResultadoD > 0 And MontoRestante > 0 And ResultadoD < MontoRestante Then
                mCONCEPTOS1("EX18").Total += Resultado(1)
                mCONCEPTOS1("18").Exento += Resultado(1)
                mCONCEPTOS1("18").Gravado = mCONCEPTOS1("18").Total - mCONCEPTOS1("18").Exento
                MontoRestante -= Resultado(1)
                MontoRestante = IIf(MontoRestante <= 0, 0, MontoRestante)
            ElseIf mCONCEPTOS1("18").Total <> 0 And ResultadoD > 0 Then
                mCONCEPTOS1("EX18").Total += 0
                mCONCEPTOS1("18").Exento += 0
                mCONCEPTOS1("18").Gravado = mCONCEPTOS1("18").Total - mCONCEPTOS1("18").Exento
                MontoRestante = 0
            End If

            ' Fixed hours post their exempt share to EX10, together with concept 10, and here
            ' Acumulado grows by Resultado(1).
            Resultado = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mCONCEPTO10.HorasExtra_fijas, 0, i, Acumulado, mCONCEPTOS1("10C").Exento_UMA)
            mCONCEPTOS1("10C").Cap1 += mCONCEPTO10.HorasExtra_fijas
            mCONCEPTOS1("10C").Total += Resultado(0)

            Acumulado += Resultado(1)
            Dim ResultadoHF As Double = Resultado(1)

            If ResultadoHF >= MontoRestante And MontoRestante > 0 Then
                mCONCEPTOS1("EX10").Total += MontoRestante
                mCONCEPTOS1("10C").Exento = mCONCEPTOS1("10C").Exento + MontoRestante
                mCONCEPTOS1("10C").Gravado = mCONCEPTOS1("10C").Total - mCONCEPTOS1("10C").Exento
                MontoRestante = 0
            ElseIf ResultadoHF > 0 And MontoRestante > 0 And ResultadoHF < MontoRestante Then
                mCONCEPTOS1("EX10").Total += Resultado(1)
                mCONCEPTOS1("10C").Exento += Resultado(1)
                mCONCEPTOS1("10C").Gravado = mCONCEPTOS1("10C").Total - mCONCEPTOS1("10C").Exento
                MontoRestante -= ResultadoD
                MontoRestante = IIf(MontoRestante <= 0, 0, MontoRestante)
            ElseIf mCONCEPTOS1("10C").Total <> 0 And ResultadoHF >= 0 Then

                ' No budget left, or a zero share with a nonzero total: nothing is exempt and the
                ' budget is set to 0.
                mCONCEPTOS1("EX10").Total += 0
                mCONCEPTOS1("10C").Exento += 0
                mCONCEPTOS1("10C").Gravado = mCONCEPTOS1("10C").Total - mCONCEPTOS1("10C").Exento
                MontoRestante = 0
            End If

            LaSemanaTmp = mCONCEPTO10.Semana

        End If
    Next
    ' EXEN is added to, not reset, so these three exempt totals are summed onto whatever it
    ' already held.
    mCONCEPTOS1("EXEN").Total += mCONCEPTOS1("EX10").Total
    mCONCEPTOS1("EXEN").Total += mCONCEPTOS1("EX17").Total
    mCONCEPTOS1("EXEN").Total += mCONCEPTOS1("EX18").Total

       
   Catch ex As Exception
    MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
   End Try
End Function
''' <summary>
''' Returns five slots: (0) pay, (1) exempt share, (2) taxable share, and (3) the running exempt
''' amount including AcumEx. With zero or negative hours every slot stays 0.
''' </summary>
Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, _
            ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Resultado(4) As Double
        Dim EX_SEMANAL, EX_HORA As Double
        Try
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            If Horas > 0 Then
                Dim DosQ As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DieQ As Double
                DieQ = IIf(Mid(mPERIODO2.Categoria, 1, 1) = "Q", 10, 5)


     
                ' The cap is the base times 10 or 5 days by category, as in the caller.
                EX_HORA = DosQ * DieQ


                ' The hourly wage is SueldoDiario / 8 at double rate, so a salary of 400 and 9
                ' hours give 50 × 2 × 9 = 900.
                Resultado(0) = (mTRABAJADOR2.SueldoDiario / 8) * 2 * Horas

                ' At or below the minimum wage the whole pay is exempt and the taxable slot stays
                ' 0.
                If mTRABAJADOR2.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Resultado(1) = Resultado(0)
                    Resultado(3) = Resultado(0)

                Else

                    ' Otherwise half the pay is exempt up to the cap: with a cap of 500, 900 gives
                    ' 450 exempt and 450 taxable.
                    If Resultado(0) / 2 <= EX_HORA Then
                        Resultado(1) = Resultado(0) / 2
                        Resultado(2) = Resultado(0) / 2
                        Resultado(3) = Resultado(0) / 2
                    Else
                        Resultado(1) = EX_HORA
                        Resultado(2) = Resultado(0) - EX_HORA
                        Resultado(3) = EX_HORA
                    End If

                End If

                ' The running total may not pass the cap. With AcumEx 100 and 450 new, 550 > 500,
                ' so the exempt share becomes 400 and (3) becomes 500. A negative remainder is
                ' raised to 0.
                If AcumEx + Resultado(3) > EX_HORA Then
                    Resultado(1) = EX_HORA - AcumEx
                    If Resultado(1) < 0 Then Resultado(1) = 0
                    Resultado(3) = EX_HORA
                Else
                    Resultado(3) = AcumEx + Resultado(3)
                End If
            End If
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays triple at SueldoDiario / 8 per hour and puts all of it in the taxable slot (2), leaving
    ''' (1) and (3) at 0. A salary of 400 and 3 hours give 450.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Resultado(3) As Double
        Try
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            If Horas > 0 Then
                Resultado(0) = (mTRABAJADOR2.SueldoDiario / 8) * 3 * Horas
                Resultado(2) = Resultado(0)
                Resultado(2) = Resultado(0)
            End If
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same five slots as the doubles helper, for worked holidays paid at twice the daily
    ''' wage per day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, _
                ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Resultado(4) As Double
        Dim EX_SEMANAL, EX_HORA As Double
        Try


            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            If Dias > 0 Then

                Dim DosQ As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' nExentos is replaced by the days rounded up (1.5 gives 2, 2 gives 2), so the cap
                ' is the base × 5 for each such day.
                nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))

                EX_SEMANAL = DosQ * 5 * nExentos

                ' A salary of 400 and 1 day give 800; half of that, 400, is within a cap of 500,
                ' so 400 is exempt before the AcumEx check.
                Resultado(0) = (mTRABAJADOR2.SueldoDiario * 2) * Dias
                If mTRABAJADOR2.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    Resultado(1) = Resultado(0)
                    Resultado(3) = Resultado(0)

                Else

                    If Resultado(0) / 2 <= EX_SEMANAL Then
                        Resultado(1) = Resultado(0) / 2
                        Resultado(2) = Resultado(0) / 2
                        Resultado(3) = Resultado(0) / 2
                    Else
                        Resultado(1) = EX_SEMANAL
                        Resultado(2) = Resultado(0) - EX_SEMANAL
                        Resultado(3) = EX_SEMANAL
                    End If

                End If

                ' Same running-cap rule as the doubles helper, checked against EX_SEMANAL.
                If AcumEx + Resultado(3) > EX_SEMANAL Then
                    Resultado(1) = EX_SEMANAL - AcumEx
                    If Resultado(1) < 0 Then Resultado(1) = 0
                    Resultado(3) = EX_SEMANAL
                Else
                    Resultado(3) = AcumEx + Resultado(3)
                End If
            End If
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
             ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, _
                    ByVal ExentoUMA As Boolean) As Double()
        Dim Resultado(4) As Double
        Dim EX_SEMANAL, EX_HORA As Double
        Try
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            If Dias > 0 Then
                Dim DosQ As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' The rest-day cap scales with nExentos, which p_10_HORAS_EXTRAS_ passes as 1,
                ' one week. With DosQ 100 the cap is 500. AcumEx is not
                ' applied here, so Resultado(3) holds only this call's exempt share.
                EX_SEMANAL = DosQ * 5 * nExentos
                ' Each rest day pays twice the daily wage, and at or below the minimum wage all of
                ' it is exempt.
                Resultado(0) = (mTRABAJADOR2.SueldoDiario * 2) * Dias
                If mTRABAJADOR2.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    Resultado(1) = Resultado(0)
                    Resultado(3) = Resultado(0)

                Else
                    If Resultado(0) / 2 <= EX_SEMANAL Then
                        Resultado(1) = Resultado(0) / 2
                        Resultado(2) = Resultado(0) / 2
                        Resultado(3) = Resultado(0) / 2
                    Else
                        Resultado(1) = EX_SEMANAL
                        Resultado(2) = Resultado(0) - EX_SEMANAL
                        Resultado(3) = EX_SEMANAL
                    End If

                End If

            End If
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fixed overtime uses SueldoDiario / 7 per hour, and its cap is the base × 5 whatever the
    ''' category. A salary of 350 and 4 hours give 50 × 2 × 4 = 400, and half, 200, is exempt under
    ''' a cap of 500. AcumEx is not applied, so (3) holds only this call's share.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, _
            ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Resultado(4) As Double
        Dim EX_SEMANAL, EX_HORA As Double
        Try
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            If Horas > 0 Then
                Dim DosQ As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                EX_HORA = DosQ * 5


                Resultado(0) = (mTRABAJADOR2.SueldoDiario / 7) * 2 * Horas
                If mTRABAJADOR2.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    Resultado(1) = Resultado(0)
                    Resultado(3) = Resultado(0)

                Else

                    If Resultado(0) / 2 <= EX_HORA Then
                        Resultado(1) = Resultado(0) / 2
                        Resultado(2) = Resultado(0) / 2
                        Resultado(3) = Resultado(0) / 2
                    Else
                        Resultado(1) = EX_HORA
                        Resultado(2) = Resultado(0) - EX_HORA
                        Resultado(3) = EX_HORA
                    End If

                End If

            End If
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Double shifts are fully taxable. When captured, Cap1 counts days at twice the daily wage (2
    ''' days at 400 give 1600); if Cap1 is 0, Cap2 is taken as the amount, and otherwise the total
    ''' is 0. When not captured, Cap1 days are used.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS1("15").Capturado = True Then

                If mCONCEPTOS1("15").Cap1 <> 0 Then
                    mCONCEPTOS1("15").Total = mCONCEPTOS1("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    If mCONCEPTOS1("15").Cap2 <> 0 Then
                        mCONCEPTOS1("15").Total = mCONCEPTOS1("15").Cap2
                    Else
                        mCONCEPTOS1("15").Total = 0
                    End If
                End If
            Else
                mCONCEPTOS1("15").Total = mCONCEPTOS1("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            
            mCONCEPTOS1("15").Exento = 0
            mCONCEPTOS1("15").Gravado = mCONCEPTOS1("15").Total - mCONCEPTOS1("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday pay is the captured days Cap1 at twice the daily wage plus an amount Cap2, and the
    ''' total is also added to PGR1. Half is exempt, capped at base × 5 under 2 days and base × 10
    ''' otherwise. For example, 3 days at 400 give 2400; half is 1200, and with a base of 100 the
    ''' cap of 1000 leaves 1400 taxable.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            ' The UMA is the base only when AplicaUma holds the string "SI".
            Dim DosQ As Double = IIf(mCONCEPTOS1("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mCONCEPTOS1("17").Total = mCONCEPTOS1("17").Cap1 * mTRABAJADOR2.SueldoDiario * 2 + mCONCEPTOS1("17").Cap2
            
            mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("17").Total
            mCONCEPTOS1("17").Exento = 0
            If mCONCEPTOS1("17").Cap1 < 2 Then
                If mCONCEPTOS1("17").Total / 2 > DosQ * 5 Then
                    mCONCEPTOS1("17").Exento = DosQ * 5
                Else
                    mCONCEPTOS1("17").Exento = mCONCEPTOS1("17").Total / 2
                End If
            Else
                If mCONCEPTOS1("17").Total / 2 > DosQ * 10 Then
                    mCONCEPTOS1("17").Exento = DosQ * 10
                Else
                    mCONCEPTOS1("17").Exento = mCONCEPTOS1("17").Total / 2
                End If
            End If
            ' EX17 is assigned, so it replaces any amount added to it earlier.
            mCONCEPTOS1("EX17").Total = mCONCEPTOS1("17").Exento
           

            mCONCEPTOS1("17").Gravado = mCONCEPTOS1("17").Total - mCONCEPTOS1("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same exemption rule as p_17 to rest days, without PGR1. Total is recomputed only
    ''' when the concept is captured; otherwise the Total already in the collection is the one that
    ''' gets split.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            Dim DosQ As Double = IIf(mCONCEPTOS1("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS1("18").Capturado = True Then
                If mCONCEPTOS1("18").Cap1 <> 0 Then
                    mCONCEPTOS1("18").Total = mCONCEPTOS1("18").Cap1 * mTRABAJADOR2.SueldoDiario * 2
                Else
                    If mCONCEPTOS1("18").Cap2 <> 0 Then
                        mCONCEPTOS1("18").Total = mCONCEPTOS1("18").Cap2
                    Else
                        mCONCEPTOS1("18").Total = 0
                    End If
                End If
            End If
            mCONCEPTOS1("18").Exento = 0
            If mCONCEPTOS1("18").Cap1 < 2 Then
                If mCONCEPTOS1("18").Total / 2 > DosQ * 5 Then
                    mCONCEPTOS1("18").Exento = DosQ * 5
                Else
                    mCONCEPTOS1("18").Exento = mCONCEPTOS1("18").Total / 2
                End If
            Else
                If mCONCEPTOS1("18").Total / 2 > DosQ * 10 Then
                    mCONCEPTOS1("18").Exento = DosQ * 10
                Else
                    mCONCEPTOS1("18").Exento = mCONCEPTOS1("18").Total / 2
                End If
            End If
            mCONCEPTOS1("EX18").Total = mCONCEPTOS1("18").Exento
           

            mCONCEPTOS1("18").Gravado = mCONCEPTOS1("18").Total - mCONCEPTOS1("18").Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
        End Try
    End Function
End Class
