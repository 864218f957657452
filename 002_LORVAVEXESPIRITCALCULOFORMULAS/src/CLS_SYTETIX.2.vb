' Payroll concept calculations for overtime on holidays, rest days, Sunday premium, vacations,
' vacation premium and a production bonus. Every method looks up one or more CLS_CONCEPTO entries
' by key in the concept collection it is given and writes Total, Exento and Gravado on them, so
' Gravado is always Total minus Exento. Several methods also add into shared accumulator concepts
' such as PGR1, EXEN, EX19 and EX21, and some read totals that other methods fill in, so the
' vacation premium must run after concepts 20 and 20A. Errors are caught and shown in a message
' box, and no method returns a value; results reach the caller only through the concept objects.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.CLS_STANDARD

Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Calculates concept 17, holiday overtime, as double the daily wage per holiday. A captured
    ''' Cap1 counts days, while Cap2 or Cap3 is taken as a ready amount; the first nonzero one wins.
    ''' Without a capture, the days come from the FestivoActual values in the overtime collection.
    ''' </summary>
    Public Overridable Function p_17_TiempoExtraFestivoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CO17 As CLS_CONCEPTO = mCONCEPTOS.Item("17")

            ' AplicaUma is compared with the text "SI", so any other value selects the minimum
            ' wage as the daily base.
            Dim Uma2 As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim CantidadUMAS As Double = 1
            ' The exempt ceiling is five daily bases. With CantidadUMAS fixed at 1 and a base of
            ' 100, ExentoX is 500.
            Dim ExentoX As Double = Uma2 * 5 * CantidadUMAS


            If CO17.Capturado = True Then
                If CO17.Cap1 <> 0 Then
                    CO17.Total = CO17.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf CO17.Cap2 <> 0 Then
                    CO17.Total = CO17.Cap2
                ElseIf CO17.Cap3 <> 0 Then
                    CO17.Total = CO17.Cap3
                Else
                    CO17.Total = 0
                End If
            Else
                Dim cdiast As Double
                ' cdiast starts at zero, so an empty overtime collection leaves Cap1 and Total at
                ' 0.
                For Each CLX As CLS_TIEMPoEXTRA In mTIEMPoEXTRA
                    cdiast = cdiast + CLX.FestivoActual
                Next
                CO17.Cap1 = cdiast
                CO17.Total = mTRABAJADOR.SueldoDiario * 2 * cdiast
            End If
            ' A worker earning no more than the base has the whole amount exempt. Otherwise half
            ' is exempt, up to ExentoX. For example, with a wage of 300, 2 days and a base of 100:
            ' Total is 1200 and half is 600, which is above 500, so Exento is 500 and Gravado is
            ' 700.
            If mTRABAJADOR.SueldoDiario <= Uma2 Then
                CO17.Exento = CO17.Total
            Else
                If CO17.Total * 0.5 <= ExentoX Then
                    CO17.Exento = CO17.Total * 0.5
                    CO17.Gravado = CO17.Total - CO17.Exento
                Else
                    CO17.Exento = ExentoX
                    CO17.Gravado = CO17.Total - CO17.Exento
                End If
            End If

        Catch ex As Exception
            ' The exception is only displayed, so the concept keeps whatever values were written
            ' before the failure.
            MessageBox.Show("p_17_TiempoExtraFestivoTrabajado : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 18, rest day worked, is set only from captured values, taken as amounts. When it is
    ''' not captured, the existing Total is kept, and the whole amount is taxable either way.
    ''' </summary>
    Function p_18_DescansoTrab(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CO18 As CLS_CONCEPTO = mCONCEPTOS.Item("18")
            If CO18.Capturado = True Then
                If CO18.Cap1 <> 0 Then
                    CO18.Total = CO18.Cap1
                ElseIf CO18.Cap2 <> 0 Then
                    CO18.Total = CO18.Cap2
                ElseIf CO18.Cap3 <> 0 Then
                    CO18.Total = CO18.Cap3
                Else
                    CO18.Total = 0
                End If
            End If
            CO18.Exento = 0
            CO18.Gravado = CO18.Total - CO18.Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DescansoTrab : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 19, Sunday premium. A capture gives Total directly in Cap1 and the exempt part in
    ''' Cap3. Otherwise the number of Sundays is multiplied by the daily wage and the PrimaDominical
    ''' factor, and the exempt part is capped at one daily base per Sunday. EX19 mirrors the exempt
    ''' amount.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)

        Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
        Dim ACT As CLS_PERIODO = mPERIODO
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            ' The captured path exits early, so the exclusion lists and the Sunday-rest rule below
            ' do not apply to captured values.
            If Conceptos("19").Capturado = True Then
                Conceptos("19").Total = Conceptos("19").Cap1
                Conceptos("19").Exento = Conceptos("19").Cap3
                Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                Conceptos("EX19").Total = Conceptos("19").Exento
                Exit Function
            End If

            ' Only when Operacion is "N" are Cap1 and Cap2 refilled from Get_No_Primas_ and
            ' Get_No_Primas2_ for the worker's key. Any other operation reuses the Cap values
            ' already on the concept.
            If Operacion = "N" Then
                Dim xFALT As Double = Get_No_Primas_(TRAB.Clave)
                Conceptos("19").Cap1 = xFALT
                xFALT = Get_No_Primas2_(TRAB.Clave)
                Conceptos("19").Cap2 = xFALT
            End If

            If Conceptos("19").Cap1 <> 0 Or Conceptos("19").Cap2 <> 0 Or Conceptos("19").Capturado = True Then
                ' Cap2 is checked before Cap1 and, unlike Cap1, skips the exclusion lists and the
                ' Sunday-rest check.
                If Conceptos("19").Cap2 <> 0 Then
                    Conceptos("19").Total = Conceptos("19").Cap2 * TRAB.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim Uma2 As Double = IIf(Conceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If Conceptos("19").Total > Uma2 * Conceptos("19").Cap2 Then
                        Conceptos("EX19").Total = Uma2 * Conceptos("19").Cap2
                        Conceptos("19").Exento = Uma2 * Conceptos("19").Cap2
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    Else
                        Conceptos("EX19").Total = Conceptos("19").Total
                        Conceptos("19").Exento = Conceptos("19").Total
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    End If
                ElseIf Conceptos("19").Cap1 <> 0 Then

                    'SE ABRE CONDICION
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRAB.TipoTrabajador.Trim & ",") <> 0 Then
                        ' Each list is searched for the value with a comma on both sides, so a
                        ' list such as ",3,7," matches type "7". An entry at either end of the
                        ' list only matches if the list itself starts and ends with a comma. A
                        ' match clears Capturado and leaves Total unchanged.
                        Conceptos("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRAB.ClaveDepartamento.Trim & ",") <> 0 Then
                        Conceptos("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRAB.ClavePuesto.Trim & ",") <> 0 Then
                        Conceptos("19").Capturado = False
                        Exit Function
                    End If
                    'SE CIERRA CONDICION

                    'Para que no pague prima dominical si trae descanso en domingo
                    If TRAB.Descanso1.Trim = "DOMINGO" Or TRAB.Descanso2.Trim = "DOMINGO" Then
                        ' A worker whose first or second rest day is Sunday gets no premium from
                        ' the Cap1 path. The check compares against the exact uppercase text
                        ' "DOMINGO".
                        Conceptos("19").Capturado = False
                        Exit Function
                    End If


                    Conceptos("19").Total = Conceptos("19").Cap1 * TRAB.SueldoDiario * gPARAMS02.PrimaDominical

                    Dim Uma2 As Double = IIf(Conceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' For example, with 2 Sundays, a wage of 300 and a factor of 0.25, Total is
                    ' 150. The cap with a base of 100 is 200, so all 150 is exempt and Gravado is
                    ' 0.
                    If Conceptos("19").Total > Uma2 * Conceptos("19").Cap1 Then
                        Conceptos("EX19").Total = Uma2 * Conceptos("19").Cap1
                        Conceptos("19").Exento = Uma2 * Conceptos("19").Cap1
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    Else
                        Conceptos("EX19").Total = Conceptos("19").Total
                        Conceptos("19").Exento = Conceptos("19").Total
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 20, vacations. The first nonzero Cap1, Cap2 or Cap3 is used as the amount. Otherwise
    ''' the vacation days in DVAC are multiplied by the daily wage, and the day count is stored in
    ''' Cap1.
    ''' </summary>
    Public Function p_20_Vacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("20").Cap1 <> 0 Then
                Conceptos("20").Total = Conceptos("20").Cap1
            ElseIf Conceptos("20").Cap2 <> 0 Then
                Conceptos("20").Total = Conceptos("20").Cap2
            ElseIf Conceptos("20").Cap3 <> 0 Then
                Conceptos("20").Total = Conceptos("20").Cap3
            Else
                ' If DVAC.Total is zero or negative and nothing is captured, Total keeps its prior
                ' value.
                If Conceptos("DVAC").Total > 0 Then
                    Conceptos("20").Total = TRAB.SueldoDiario * Conceptos("DVAC").Total
                    Conceptos("20").Cap1 = Conceptos("DVAC").Total
                End If
            End If

            ' PGR1 is added to with +=, so running this twice in one calculation counts vacations
            ' twice. The amount is fully taxable.
            Conceptos("PGR1").Total += Conceptos("20").Total
            Conceptos("20").Exento = 0
            Conceptos("20").Gravado = Conceptos("20").Total - Conceptos("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Concept 20A, proportional vacations at termination. A captured Cap1 counts days at the daily
    ''' wage, and Cap2 is an amount. Otherwise the entitlement accrues per day since the last
    ''' anniversary up to the termination date.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            Dim ddDias As Integer
            Dim dFechaAniversarioActual As Date

            Dim kVacacionProporcion As Double
            Dim kVacacionProporcion2 As Double
            Dim kVacacionProporcion3 As Double
            Dim kPrimaVacacionalProporcion As Double

            If Conceptos("20A").Capturado = True Then

                If Conceptos("20A").Cap1 <> 0 Then
                    Conceptos("20A").Total = Conceptos("20A").Cap1 * TRAB.SueldoDiario
                ElseIf Conceptos("20A").Cap2 <> 0 Then
                    Conceptos("20A").Total = Conceptos("20A").Cap2
                Else
                    Conceptos("20A").Total = 0
                End If

                Conceptos("PGR1").Total += Conceptos("20A").Total
                Conceptos("20A").Exento = 0
                Conceptos("20A").Gravado = Conceptos("20A").Total - Conceptos("20A").Exento
            Else

                'SE DETERMINA LA FECHA DE CORTE / PRIMER ANIVERSARIO
                dFechaAniversarioActual = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                ' If the anniversary returned by fnUltimoAniversario falls after the termination
                ' date, the method steps back one year so the count stays within the service year
                ' that contains that date.
                If mFINIQUITO.FechaBaja < dFechaAniversarioActual Then
                    dFechaAniversarioActual = DateAdd("YYYY", -1, dFechaAniversarioActual)
                End If


                'SE OBTIENEN LOS DIAS
                ddDias = DateDiff("D", dFechaAniversarioActual, mFINIQUITO.FechaBaja) + 1

                'VACACIONES DIARIAS = TRAB.PrestacionVacaciones / 365
                kVacacionProporcion = TRAB.PrestacionVacaciones / 365
                ' The day count includes both end dates. For example, 12 yearly days over 73 days
                ' gives 12 / 365 × 73 = 2.4 days; at a wage of 300 that is 720, stored in Total,
                ' while Cap1 keeps 2.4.
                kVacacionProporcion2 = kVacacionProporcion * ddDias
                kVacacionProporcion3 = kVacacionProporcion2 * TRAB.SueldoDiario

                kPrimaVacacionalProporcion = (kVacacionProporcion3 + Conceptos("20A").Total) * (TRAB.PrestacionPrimaVacacional / 100)

                Conceptos("20A").Cap1 = kVacacionProporcion2
                Conceptos("20A").Total = kVacacionProporcion3

                Conceptos("PGR1").Total += kVacacionProporcion3
                Conceptos("20A").Exento = 0
                Conceptos("20A").Gravado = Conceptos("20A").Total - Conceptos("20A").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A variant of concept 20A for untaken vacation. Captured days in Cap1 are paid at the daily
    ''' wage and copied to DVAC.Cap1. Without a capture, the day count is read from DVAC.Total.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("20A").Capturado = True Then
                If Conceptos("20A").Cap1 <> 0 Then
                    Conceptos("20A").Total = Conceptos("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    ' DVAC.Cap1 receives Cap1 on both branches. On the zero branch that copies a
                    ' 0.
                    Conceptos("DVAC").Cap1 = Conceptos("20A").Cap1
                Else
                    Conceptos("20A").Total = 0
                    Conceptos("DVAC").Cap1 = Conceptos("20A").Cap1
                End If
            Else
                Conceptos("20A").Total = mTRABAJADOR.SueldoDiario * Conceptos("DVAC").Total
            End If

            Conceptos("PGR1").Total += Conceptos("20A").Total
            Conceptos("20A").Exento = 0
            Conceptos("20A").Gravado = Conceptos("20A").Total - Conceptos("20A").Exento

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Handles concept 21 only when it is captured: Cap1 is the amount, Cap3 the exempt part, and
    ''' EX21 mirrors the exemption. Without a capture, nothing is changed.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim ACT As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If Conceptos("21").Capturado = True Then
                Conceptos("21").Total = Conceptos("21").Cap1
                Conceptos("21").Exento = Conceptos("21").Cap3
                Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                Conceptos("EX21").Total = Conceptos("21").Exento
                Exit Function
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 21, proportional vacation premium. It is 25% of the vacation amounts already in
    ''' concepts 20 and 20A, so those must be computed first. The exemption is limited by what is
    ''' left of a yearly allowance of fifteen daily bases, tracked through EX21.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim ACT As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim CON As CLS_CONCEPTO

            'LEGISLACION 2016
            Dim UMA As Double = IIf(Conceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' CExAc holds the exemption still available this year. It is compared against the UMA
            ' value above, which is already fifteen times the daily base.
            Dim CExAc As Double

            ' The captured options are days at a quarter of the daily wage (Cap1), a fixed amount
            ' (Cap2), or a percentage of concepts 20 plus 20A (Cap3).
            If Conceptos("21").Capturado = True Then
                If Conceptos("21").Cap1 <> 0 Then
                    Conceptos("21").Total = Conceptos("21").Cap1 * TRAB.SueldoDiario * 0.25
                ElseIf Conceptos("21").Cap2 <> 0 Then
                    Conceptos("21").Total = Conceptos("21").Cap2
                ElseIf Conceptos("21").Cap3 <> 0 Then
                    Conceptos("21").Total = (Conceptos("20").Total + Conceptos("20A").Total) * (Conceptos("21").Cap3 / 100)
                Else
                    Conceptos("21").Total = 0
                End If
            Else 'calculo 
                Conceptos("21").Total = (Conceptos("20").Total + Conceptos("20A").Total) * 0.25
            End If

            Conceptos("EX21").Total = 0

            If Conceptos("21").Total > 0 Then

                If CONCEPTOSANUALES IsNot Nothing Then
                    CON = CONCEPTOSANUALES.Item("EX21")
                    ' In the first period of the year the full allowance is available. Later, the
                    ' annual EX21 accumulated is subtracted. The values are compared as text so
                    ' that equal amounts give exactly zero, and any negative remainder is clamped
                    ' to zero.
                    If ACT.IsAnioInicio = True Then
                        CExAc = UMA
                    Else
                        'MODIFICACION ABR-05-2018
                        If UMA.ToString = CON.AcumuladoAnual.ToString Then
                            CExAc = 0
                        Else
                            CExAc = UMA - CON.AcumuladoAnual
                        End If
                    End If
                    If CExAc < 0 Then CExAc = 0

                    ' For example, with an allowance of 1500, 1200 already used and a Total of
                    ' 800, CExAc is 300. Exento becomes 300, Gravado 500, and PGR1 grows by 500.
                    ' Only the partly exempt branches add to PGR1.
                    If CExAc > Conceptos("21").Total Then
                        Conceptos("EX21").Total = Conceptos("21").Total
                        Conceptos("21").Exento = Conceptos("21").Total
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    Else
                        If CExAc > 0 Then
                            Conceptos("EX21").Total = CExAc
                            Conceptos("PGR1").Total += (Conceptos("21").Total - CExAc)
                            Conceptos("21").Exento = CExAc
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                        Else
                            Conceptos("EX21").Total = 0
                            Conceptos("21").Exento = 0
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                        End If
                    End If
                Else
                    ' Without annual totals, the whole fifteen-base allowance is applied to this
                    ' one payment.
                    If Conceptos("21").Total > UMA And Conceptos("21").Total > 0 Then
                        Conceptos("EX21").Total = UMA
                        Conceptos("PGR1").Total += (Conceptos("21").Total - UMA)
                        Conceptos("21").Exento = UMA
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    Else
                        Conceptos("EX21").Total = Conceptos("21").Total
                        Conceptos("21").Exento = Conceptos("21").Total
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 21 paid on the anniversary, according to the frequency in Frecuencia_PrimaVac. It
    ''' applies only when the anniversary in the current fiscal year falls inside the window being
    ''' processed. Days and percentage come from the integration table by seniority, and the
    ''' exemption uses the same yearly allowance as the proportional version.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim ACT As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim AÑOS As Double

            Dim dIcm As Integer = 0
            Dim dIpv As Integer = 0

            Dim CON As CLS_CONCEPTO

            Dim FechaInicialX As Date
            Dim FechaFinalX As Date

            'LEGISLACION 2016
            Dim Exento As Double = IIf(Conceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            Dim CExAc As Double

            ' A hire date equal to the default Date value counts as empty, so the registration
            ' date is used instead.
            Dim FechaInicio As Date = IIf(TRAB.FechaIngreso = #12:00:00 AM#, TRAB.FechaAlta, TRAB.FechaIngreso)
            Dim FechaProcesoFinalX As String
            Dim UsarPeriodoInicio As Boolean = False

            ' In a non-leap period a February 29 hire moves to the 28th, so the day/month/year
            ' text built next is a valid date.
            If Not ACT.IsBisiesto And FechaInicio.Day.ToString = "29" And FechaInicio.Month.ToString = "2" Then
                FechaInicio = FechaInicio.AddDays(-1)
            End If

            FechaProcesoFinalX = FechaInicio.Day.ToString & "/" & FechaInicio.Month.ToString & "/" & ACT.Ejercicio.ToString.Trim()

            ' With "PA" the window is the period itself and is always eligible. With "IM" or "FM"
            ' the window is the whole month, eligible only in the first or last period of that
            ' month.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                FechaInicialX = ACT.FechaInicial
                FechaFinalX = ACT.FechaFinal
                UsarPeriodoInicio = True
            End If

            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                FechaInicialX = "1/" & ACT.MesAcumula & "/" & ACT.Ejercicio
                FechaFinalX = ACT.Dias_Mes & "/" & ACT.MesAcumula & "/" & ACT.Ejercicio
                If ACT.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    UsarPeriodoInicio = True
                End If
                If ACT.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    UsarPeriodoInicio = True
                End If
            End If

            Dim ConceptoArray() As Data.DataRow

            dIcm = TRAB.f_vaca
            dIpv = TRAB.f_pvaca

            ' The hire must precede the window start, and this year's anniversary must fall
            ' between the window's start and end, inclusive.
            If UsarPeriodoInicio = True And FechaInicio < FechaInicialX And FechaInicialX <= FechaProcesoFinalX And FechaFinalX >= FechaProcesoFinalX Then
                ' Seniority counts days from the hire date to two months before the period start,
                ' divided by 365, truncated and then increased by 1. For example, 1758 days gives
                ' 4.8, then 4, then 5.
                AÑOS = DateDiff("D", FechaInicio, ACT.FechaInicial.AddMonths(-2)) / 365
                AÑOS = Decimal.Truncate(AÑOS)
                AÑOS += 1
                ' Single quotes in the worker type are doubled for the DataTable filter. If no row
                ' matches, the worker's own f_vaca and f_pvaca values are kept.
                ConceptoArray = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & AÑOS & "'")

                If ConceptoArray.Length > 0 Then
                    dIcm = ConceptoArray(0)("dias_vacaciones")
                    dIpv = ConceptoArray(0)("porcentaje_prima")
                End If

                ' Total equals days times the daily wage times the percentage over 100. For
                ' example, 12 days × 300 × 25 / 100 is 900.
                Conceptos("21").Total = dIcm * TRAB.SueldoDiario * (dIpv / 100)

                If CONCEPTOSANUALES IsNot Nothing Then
                    CON = CONCEPTOSANUALES.Item("EX21")
                    If ACT.IsAnioInicio = True Then
                        CExAc = Exento
                    Else
                        'MODIFICACION ABR-05-2018
                        If Exento.ToString.Trim = CON.AcumuladoAnual.ToString.Trim Then
                            CExAc = 0
                        Else
                            CExAc = Exento - CON.AcumuladoAnual
                        End If

                    End If
                    If CExAc < 0 Then CExAc = 0

                    If CExAc > Conceptos("21").Total Then
                        Conceptos("EX21").Total = Conceptos("21").Total
                        Conceptos("21").Exento = Conceptos("21").Total
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    Else
                        If CExAc > 0 Then
                            Conceptos("EX21").Total = CExAc
                            Conceptos("21").Exento = CExAc
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                        Else
                            If CExAc = 0 Then
                                Conceptos("EX21").Total = 0
                                Conceptos("21").Exento = 0
                                Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                            End If
                        End If
                    End If
                Else
                    If Conceptos("21").Total > Exento And Conceptos("21").Total > 0 Then
                        Conceptos("EX21").Total = Exento
                        Conceptos("PGR1").Total += (Conceptos("21").Total - Exento)
                        Conceptos("21").Exento = Exento
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    Else
                        Conceptos("EX21").Total = Conceptos("21").Total
                        Conceptos("21").Exento = Conceptos("21").Total
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    End If
                End If
            End If

            ' This runs on every call, even when no anniversary fell in the window, so it adds
            ' whatever EX21 holds at that point.
            Conceptos("EXEN").Total += Conceptos("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 21A, captured vacation premium, is fully taxable and adds to PGR1. Without a
    ''' capture, the existing Total is used.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim ACT As CLS_PERIODO = mPERIODO

            If Conceptos("21A").Capturado = True Then
                ' Days in Cap1 and a percentage in Cap2 must both be nonzero; otherwise Cap3 is
                ' taken as the amount. If all are zero, Total is left unchanged.
                If Conceptos("21A").Cap1 <> 0 AndAlso Conceptos("21A").Cap2 <> 0 Then
                    Conceptos("21A").Total = Conceptos("21A").Cap1 * TRAB.SueldoDiario * (Conceptos("21A").Cap2 / 100)
                ElseIf Conceptos("21A").Cap3 <> 0 Then
                    Conceptos("21A").Total = Conceptos("21A").Cap3
                End If
            End If
            Conceptos("PGR1").Total += Conceptos("21A").Total
            Conceptos("21A").Exento = 0
            Conceptos("21A").Gravado = Conceptos("21A").Total - Conceptos("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 22, production bonus. It pays 10% of the daily wage for each day attended, but only
    ''' for workers with SUNE above zero, a payroll type other than "4" or "5", a wage above the
    ''' minimum and category "C". A captured Cap1 is used as the amount instead.
    ''' </summary>
    Public Overridable Function p_22_PremioProduccion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CO22 As CLS_CONCEPTO
            'EL TRABAJADOR EN USO
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            'EL PERIODO EN CURSO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ACT As CLS_PERIODO = mPERIODO

            CO22 = mCONCEPTOS.Item("22")

            ' Attended days are the valid, calculated, vacation and pending days minus the paid
            ' incidence days. For example, 15 valid days and 2 incidence days give 13, which at a
            ' wage of 300 yields a bonus of 390.
            Dim IncidenciasPagadas As Double = Conceptos("DAUS").Total + Conceptos("DIPE").Total + Conceptos("DIAST").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIASS").Total
            Dim ASISTENCIAS As Double = (Conceptos("DVIG").Total + Conceptos("DICG").Total + Conceptos("DVAC").Total + Conceptos("DPEND").Total) - IncidenciasPagadas

            If CO22.Capturado = True Then
                CO22.Total = CO22.Cap1
            Else
                ' If any condition fails and nothing is captured, Total keeps its previous value;
                ' the bonus is still marked fully taxable.
                If Conceptos("SUNE").Total > 0 Then
                    If TRAB.ClaveTipoNomina.Trim <> "4" And TRAB.ClaveTipoNomina.Trim <> "5" Then
                        If TRAB.SueldoDiario > gPARAMS02.SalarioMinimoDf Then
                            If TRAB.CategoriaFactor = "C" Then
                                Conceptos("22").Total = TRAB.SueldoDiario * ASISTENCIAS * 0.1
                            End If
                        End If
                    End If
                End If
            End If
            CO22.Exento = 0
            CO22.Gravado = CO22.Total - CO22.Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PremioProduccion : " & ex.Message)
        End Try

    End Function


End Class
