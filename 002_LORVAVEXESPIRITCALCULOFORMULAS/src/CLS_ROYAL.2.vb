' Computes individual payroll concepts for one worker in one period. Each method reads the Cap1,
' Cap2 and Cap3 inputs and the Capturado flag of its own entry in the shared concept collection,
' and writes back that entry's Total, Exento and Gravado. The collection is the state they all
' share. Taxable amounts are added into the PGR1 entry and exempt parts go to EXEN, EX17, EX19 or
' EX21, so those sums grow with every call. Call order matters: the vacation methods read DVAC,
' and the proportional vacation premium reads the totals of 20 and 20A. Exemption caps come from
' GetSalarioMinimo_ and settings in gPARAMS02.
Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO


#Region "Fórmulas Específicas"


    '********************************************************
    '14
    '********************************************************
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try
            ' Both start at zero, so an empty capture gives a zero total and adds nothing to the
            ' sums.
            Dim Gravado As Double, Exento As Double

            col = mCONCEPTOS

            ' Cap1 is taken as the taxable part and Cap2 as the exempt part of one amount; e.g.
            ' Cap1 = 800 and Cap2 = 200 give Total 1000, PGR1 += 800 and EXEN += 200.
            With col.Item("14")

                If .Cap1 <> 0 Then Gravado = .Cap1
                If .Cap2 <> 0 Then Exento = .Cap2

                .Total = Gravado + Exento

                col.Item("PGR1").Total += Gravado
                col.Item("EXEN").Total += Exento

                .Exento = Exento
                .Gravado = Gravado

            End With
        Catch ex As Exception
            ' Any exception is only shown to the user; the entries keep whatever was written
            ' before it, and no result is assigned to the function.
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    '********************************************************
    '15
    '********************************************************
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try
            col = mCONCEPTOS
            With col.Item("15")

                If .Capturado Then

                    ' When captured, Cap1 counts days paid at twice the daily wage; e.g. 2 days at
                    ' SueldoDiario 300 give 2 × 600 = 1200. With Cap1 zero, Cap2 is taken as a
                    ' ready amount.
                    If .Cap1 <> 0 Then
                        '*************************
                        .Total = .Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                        '*************************
                    Else
                        .Total = .Cap2
                    End If
                Else
                    ' Uncaptured entries still use Cap1 as the day count, so a zero Cap1 yields a
                    ' zero total.
                    .Total = .Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' The whole amount is taxable: it all goes to PGR1 and nothing is exempt.
                col.Item("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    '********************************************************
    '16
    '********************************************************
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try
            col = mCONCEPTOS
            With col.Item("16")

                ' The first non-zero of Cap1, Cap2 and Cap3 wins; if all are zero, Total keeps its
                ' earlier value and that value is still added to PGR1.
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                End If
                col.Item("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    '********************************************************
    '17B
    '********************************************************
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS, mTRA As CLS_TRABAJADORc, mPER As CLS_PERIODO
        Dim SAL_MINIMO As Double

        Try
            mTRA = mTRABAJADOR
            col = mCONCEPTOS
            mPER = mPERIODO
            ' The minimum wage is fetched before the entry is checked, so an error there skips the
            ' whole concept.
            SAL_MINIMO = CDbl(GetSalarioMinimo_(mTRA, mPER))

            With col.Item("17B")

                ' Only a captured entry gets a new Total and adds it to PGR1; otherwise the
                ' existing Total is still split below.
                If .Capturado Then
                    .Total = .Cap1
                    col.Item("PGR1").Total += .Total
                End If

                .Exento = 0
                .Gravado = 0

                If .Total <> 0 Then

                    ' Exempt is half the total, capped at five minimum wages when Cap1 is under 2
                    ' and ten otherwise. Since a captured Total equals Cap1, the five-wage cap
                    ' applies only to totals under 2. E.g. Total 1500 with a minimum of 100: half
                    ' is 750, under the cap of 1000, so 750 is exempt and 750 taxable.
                    If .Cap1 < 2 Then
                        If .Total / 2 > (SAL_MINIMO * 5) Then
                            .Exento = SAL_MINIMO * 5
                        Else
                            .Exento = (.Total / 2)
                        End If
                    Else
                        If .Total / 2 > (SAL_MINIMO * 10) Then
                            .Exento = SAL_MINIMO * 10
                        Else
                            .Exento = (.Total / 2)
                        End If
                    End If
                    ' The exempt part is added to EX17, not EXEN, and the full total has already
                    ' gone to PGR1.
                    col.Item("EX17").Total += .Exento

                    .Gravado = .Total - .Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function

    '********************************************************
    '19
    '********************************************************
    Public Overridable Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS, mTRA As CLS_TRABAJADORc, mPER As CLS_PERIODO
        Dim SAL_MINIMO As Double, NO_PRIMAS As Double

        Try

            mTRA = mTRABAJADOR
            mPER = mPERIODO
            col = mCONCEPTOS
            ' Cap1 is overwritten with the count from Get_No_Primas_ for the worker's key, so a
            ' value captured in Cap1 is lost; Cap2 keeps its captured value.
            NO_PRIMAS = CDbl(Get_No_Primas_(mTRA.Clave))

            col.Item("19").Cap1 = NO_PRIMAS

            ' Capturado alone enters the block, but nothing is computed unless Cap2 or Cap1 is
            ' non-zero.
            If col.Item("19").Cap1 <> 0 Or col.Item("19").Cap2 <> 0 Or col.Item("19").Capturado Then

                With col.Item("19")

                    ' Cap2 takes precedence and skips the exclusions below. Exempt is capped at
                    ' one minimum wage per counted Sunday; e.g. Cap2 = 2, SueldoDiario 400 and
                    ' PrimaDominical 0.25 give Total 200, below 2 × 250 = 500, so all 200 is
                    ' exempt.
                    If .Cap2 <> 0 Then
                        .Total = .Cap2 * mTRA.SueldoDiario * gPARAMS02.PrimaDominical
                        SAL_MINIMO = CDbl(GetSalarioMinimo_(mTRA, mPER))
                        If .Total > SAL_MINIMO * .Cap2 Then
                            ' EX19 is assigned rather than added to, so it holds only this call's
                            ' exemption; nothing here touches PGR1 or EXEN.
                            col.Item("EX19").Total = SAL_MINIMO * .Cap2
                            .Exento = SAL_MINIMO * .Cap2
                            .Gravado = .Total - .Exento
                        Else
                            col.Item("EX19").Total = .Total
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        End If
                    ElseIf .Cap1 <> 0 Then
                        ' A blank key matches nothing, and a key matches only a whole entry of
                        ' the comma-separated list, so "1" does not match "12". A match leaves the
                        ' function with Total, Exento and EX19 untouched.
                        If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                        If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                        ' A worker whose first or second rest day is DOMINGO after trimming gets
                        ' no premium.
                        If mTRA.Descanso1.Trim = "DOMINGO" Or mTRA.Descanso2.Trim = "DOMINGO" Then Exit Function
                        ' Same cap as the Cap2 branch, now one minimum wage per Sunday counted in
                        ' Cap1.
                        .Total = .Cap1 * mTRA.SueldoDiario * gPARAMS02.PrimaDominical
                        SAL_MINIMO = CDbl(GetSalarioMinimo_(mTRA, mPER))
                        If .Total > SAL_MINIMO * .Cap1 Then
                            col.Item("EX19").Total = SAL_MINIMO * .Cap1
                            .Exento = SAL_MINIMO * .Cap1
                            .Gravado = .Total - .Exento
                        Else
                            col.Item("EX19").Total = .Total
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        End If
                    End If
                End With

            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    '********************************************************
    '20
    '********************************************************
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS, mTRA As CLS_TRABAJADORc
        Try
            mTRA = mTRABAJADOR
            col = mCONCEPTOS

            With col.Item("20")

                ' Cap1 is a day count paid at the daily wage and is copied into DVAC.Cap1; Cap2
                ' and Cap3 are ready amounts.
                If .Cap1 <> 0 Then
                    .Total = CDbl(.Cap1) * mTRA.SueldoDiario
                    col.Item("DVAC").Cap1 = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                Else
                    ' With nothing captured, the DVAC total is read as days, so DVAC must be
                    ' computed first; a zero or negative DVAC leaves Total unchanged.
                    If col.Item("DVAC").Total > 0 Then .Total = mTRA.SueldoDiario * col.Item("DVAC").Total
                End If

                ' Vacation pay is fully taxable and added whole to PGR1.
                col.Item("PGR1").Total += .Total

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    '********************************************************
    '20A
    '********************************************************
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS, mTRA As CLS_TRABAJADORc
        Try
            col = mCONCEPTOS
            With col.Item("20A")

                ' A captured entry uses Cap1 days and copies Cap1 into DVAC.Cap1 even when it is
                ' zero, which gives a zero total.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        col.Item("DVAC").Cap1 = .Cap1
                    Else
                        .Total = 0
                        col.Item("DVAC").Cap1 = .Cap1
                    End If
                Else
                    ' Uncaptured, the DVAC total is taken as days without the positive check
                    ' p_20_VACACIONES_ makes, so a negative DVAC gives a negative amount.
                    .Total = mTRABAJADOR.SueldoDiario * col.Item("DVAC").Total
                End If

                col.Item("PGR1").Total += .Total

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function


    '********************************************************
    '21
    '********************************************************
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS, mTRA As CLS_TRABAJADORc, mPER As CLS_PERIODO, colANUALES As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            colANUALES = mCONCEPTOSANUALES

            ' Only P and A select a method; any other setting computes nothing for concept 21. The
            ' annual collection may be Nothing and is passed on as is.
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRA, mPER, col, colANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRA, mPER, col, colANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the vacation premium for concept 21, then splits it against an exemption cap of 15
    ''' minimum wages. When annual data is given, that cap is shared across the year through EX21's
    ''' annual accumulation.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS, mTRA As CLS_TRABAJADORc, mPER As CLS_PERIODO, colANUALES As CLS_COLLECTION_CONCEPTOS
        Dim sSAL_MIN As Double
        Dim SAL_MIN As Double
        Try

            col = mCONCEPTOS
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            colANUALES = mCONCEPTOSANUALES

            '****************************************************
            SAL_MIN = CDbl(GetSalarioMinimo_(mTRA, mPER) * 15)
            '****************************************************

            With col.Item("21")

                ' Cap1 is days at 25% of the daily wage, Cap2 a ready amount, and Cap3 a
                ' percentage of the totals of 20 and 20A. Uncaptured, it is 25% of those totals,
                ' so p_20_VACACIONES_ and p_20A_VAC_NO_DISF_ must run first; e.g. totals of 3000
                ' give 750.
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        '*************************
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                        '*************************
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = (col.Item("20").Total + col.Item("20A").Total) * (.Cap3 / 100)
                    Else
                        .Total = 0
                    End If

                Else
                    .Total = (col.Item("20").Total + col.Item("20A").Total) * 0.25
                End If


                ' With annual data, the cap left is 15 minimum wages minus what EX21 has already
                ' exempted this year, reset to the full cap in the first period of the year. E.g.
                ' a minimum of 200 gives 3000; with 2500 accumulated, 500 remains, so Total 800
                ' becomes 500 exempt and 300 added to PGR1.
                If Not colANUALES Is Nothing Then

                    Dim mVAR_EXEN_PRIMA_VAC_A As CLS_CONCEPTO

                    mVAR_EXEN_PRIMA_VAC_A = colANUALES.Item("EX21")

                    If mPER.IsAnioInicio Then
                        sSAL_MIN = SAL_MIN
                    ElseIf SAL_MIN.ToString = mVAR_EXEN_PRIMA_VAC_A.AcumuladoAnual.ToString Then
                        sSAL_MIN = 0
                    Else
                        sSAL_MIN = SAL_MIN - mVAR_EXEN_PRIMA_VAC_A.AcumuladoAnual
                    End If
                    ' A remainder below zero, when accumulations exceed the cap, is clamped to
                    ' zero.
                    If sSAL_MIN < 0 Then sSAL_MIN = 0
                    ' When the remainder covers the whole premium, it is all exempt and nothing is
                    ' added to PGR1.
                    If sSAL_MIN > .Total Then
                        col.Item("EX21").Total = .Total
                        .Exento = .Total
                        .Gravado = .Total - .Exento
                    ElseIf sSAL_MIN > 0 Then
                        col.Item("EX21").Total = sSAL_MIN
                        col.Item("PGR1").Total += (.Total - sSAL_MIN)
                        .Exento = sSAL_MIN
                        .Gravado = .Total - .Exento
                    Else
                        ' With no cap left, EX21 and Exento still get 0.01 and the taxable part is
                        ' the rest, never below zero; e.g. Total 750 gives 749.99 to PGR1.
                        col.Item("EX21").Total = 0.01
                        .Exento = 0.01
                        .Gravado = Math.Max(0, .Total - .Exento)
                        col.Item("PGR1").Total += .Gravado
                    End If

                Else

                    ' Without annual data, each call uses the full 15-minimum-wage cap with no
                    ' record of earlier exemptions.
                    If .Total > SAL_MIN Then
                        col.Item("EX21").Total = SAL_MIN
                        col.Item("PGR1").Total += (.Total - SAL_MIN)
                        .Exento = SAL_MIN
                        .Gravado = .Total - .Exento
                    Else
                        col.Item("EX21").Total = .Total
                        .Exento = .Total
                        .Gravado = .Total - .Exento
                    End If
                End If

                ' EX21 is assigned in every branch above, so EXEN grows by exactly this call's
                ' exemption.
                col.Item("EXEN").Total += col.Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the vacation premium only when the hiring anniversary in the period's fiscal year falls
    ''' inside the window chosen by Frecuencia_PrimaVac. The days and percentage come from the
    ''' integration table for the seniority reached.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Proceso_Aniversario As Boolean = False, FT As Date, F_Vaca As String, Fin As Date, FI As Date
        Dim sSAL_MIN As Double, SAL_MIN As Double
        Dim col As CLS_COLLECTION_CONCEPTOS, mTRA As CLS_TRABAJADORc, mPER As CLS_PERIODO, colANUALES As CLS_COLLECTION_CONCEPTOS
        Dim AniosAntiguedad As Double
        Dim DiasVac As Integer = 0
        Dim DiasPrimaVac As Integer = 0
        Dim mDat() As DataRow
        Try

            col = mCONCEPTOS
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            colANUALES = mCONCEPTOSANUALES

            '****************************************************
            SAL_MIN = CDbl(GetSalarioMinimo_(mTRA, mPER) * 15)
            '****************************************************

            FI = IIf(mTRA.FechaIngreso = Nothing, mTRA.FechaAlta, mTRA.FechaIngreso)

            ' The hire date, or FechaAlta when FechaIngreso is unset, defines the anniversary. A
            ' hire on day 29 of month 2 is moved back one day when mPER.IsBisiesto is false, so
            ' the anniversary can be built in that year.
            If Not mPER.IsBisiesto And FI.Day.ToString = "29" And FI.Month.ToString = "2" Then
                FI = FI.AddDays(-1)
            End If

            ' This d/M/yyyy text is parsed with that exact format, whatever the current culture.
            F_Vaca = FI.Day.ToString & "/" & FI.Month.ToString & "/" & mPER.Ejercicio.ToString.Trim

            ' PA uses the period's own dates and always processes. IM and FM use the whole
            ' MesAcumula month of the fiscal year, but process only in its first or last period
            ' respectively. Any other setting leaves Proceso_Aniversario false, so nothing is
            ' computed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                Fin = mPER.FechaInicial
                FT = mPER.FechaFinal
                Proceso_Aniversario = True
            End If
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                Fin = New Date(mPER.Ejercicio, mPER.MesAcumula, 1)
                FT = New Date(mPER.Ejercicio, mPER.MesAcumula, mPER.Dias_Mes)
                If mPER.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    Proceso_Aniversario = True
                End If
                If mPER.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    Proceso_Aniversario = True
                End If
            End If

            ' These worker values are the fallback when the integration table has no matching row.
            DiasVac = mTRA.f_vaca
            DiasPrimaVac = mTRA.f_pvaca

            ' Requires hiring before the window start and the anniversary from Fin to FT
            ' inclusive, so a worker hired inside the window gets nothing this period.
            If Proceso_Aniversario And FI < Fin And Fin <= Date.ParseExact(F_Vaca, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture) And FT >= Date.ParseExact(F_Vaca, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture) Then
                '*************************
                AniosAntiguedad = DateDiff(DateInterval.Day, FI, mPER.FechaInicial.AddMonths(-2)) / 365
                ' Seniority counts days from hiring to two months before the period start, divides
                ' by 365, truncates and adds one: 1758 days give 4.82, then 4, then 5.
                AniosAntiguedad = Fix(AniosAntiguedad)
                AniosAntiguedad += 1
                ' Single quotes in the worker type are doubled so the DataTable filter keeps a
                ' well-formed string literal.
                mDat = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & AniosAntiguedad & "'")
                If mDat.Length > 0 Then
                    DiasVac = CInt(mDat(0)("dias_vacaciones"))
                    DiasPrimaVac = CInt(mDat(0)("porcentaje_prima"))
                End If
                ' E.g. 12 days at a daily wage of 300 with 25 percent give 900. Unlike the
                ' proportional method, this path adds nothing to PGR1.
                col.Item("21").Total = DiasVac * mTRA.SueldoDiario * (DiasPrimaVac / 100)
                '*************************
                If Not colANUALES Is Nothing Then

                    Dim mVAR_EXEN_PRIMA_VAC_A As CLS_CONCEPTO

                    mVAR_EXEN_PRIMA_VAC_A = colANUALES.Item("EX21")
                    ' Same remaining-cap rule as the proportional method; the taxable part stays
                    ' only in the concept's Gravado.
                    If mPER.IsAnioInicio Then
                        sSAL_MIN = SAL_MIN
                    ElseIf SAL_MIN.ToString.Trim = mVAR_EXEN_PRIMA_VAC_A.AcumuladoAnual.ToString.Trim Then
                        sSAL_MIN = 0
                    Else
                        sSAL_MIN = SAL_MIN - mVAR_EXEN_PRIMA_VAC_A.AcumuladoAnual
                    End If
                    If sSAL_MIN < 0 Then sSAL_MIN = 0
                    If sSAL_MIN > col.Item("21").Total Then
                        col.Item("EX21").Total = col.Item("21").Total
                        col.Item("21").Exento = col.Item("21").Total
                        col.Item("21").Gravado = col.Item("21").Total - col.Item("21").Exento
                    ElseIf sSAL_MIN > 0 Then
                        col.Item("EX21").Total = sSAL_MIN
                        col.Item("21").Exento = sSAL_MIN
                        col.Item("21").Gravado = col.Item("21").Total - col.Item("21").Exento
                    ElseIf sSAL_MIN = 0 Then
                        col.Item("EX21").Total = 0.01
                        col.Item("21").Exento = 0.01
                        col.Item("21").Gravado = col.Item("21").Total - col.Item("21").Exento
                    End If

                Else
                    If col.Item("21").Total > SAL_MIN Then
                        col.Item("EX21").Total = SAL_MIN
                        col.Item("21").Exento = SAL_MIN
                        col.Item("21").Gravado = col.Item("21").Total - col.Item("21").Exento
                    Else
                        col.Item("EX21").Total = col.Item("21").Total
                        col.Item("21").Exento = col.Item("21").Total
                        col.Item("21").Gravado = col.Item("21").Total - col.Item("21").Exento
                    End If
                End If
            End If

            ' Runs even when no anniversary was processed, adding whatever EX21.Total already
            ' holds.
            col.Item("EXEN").Total += col.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function


    '********************************************************
    '21A
    '********************************************************
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim col As CLS_COLLECTION_CONCEPTOS, mPER As CLS_PERIODO, mTRA As CLS_TRABAJADORc

        Try
            col = mCONCEPTOS
            mTRA = mTRABAJADOR
            mPER = mPERIODO

            '*******************************************

            With col.Item("21A")

                If .Capturado Then

                    ' Needs both Cap1 days and a Cap2 percentage; e.g. 10 days at 300 with 25 give
                    ' 750. Otherwise Cap3 is a ready amount, and with neither, Total is left as it
                    ' was.
                    If .Cap1 <> 0 AndAlso .Cap2 <> 0 Then
                        '*************************
                        .Total = .Cap1 * mTRA.SueldoDiario * (.Cap2 / 100)
                        '*************************
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If
                End If
                ' This premium is fully taxable: nothing goes to EX21 or EXEN here.
                col.Item("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    '********************************************************
    '22
    '********************************************************
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try
            col = mCONCEPTOS

            With col.Item("22")

                ' Same rule as p_16_COMPENSACIONES_: the first non-zero capture wins, and all zero
                ' keeps the prior Total.
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                End If

                col.Item("PGR1").Total += .Total

                ' Fully taxable and already added whole to PGR1.
                .Exento = 0 : .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
