' Computes payroll concepts for one worker and one period, each method reading and writing entries
' of the shared concepts collection by string code (Total, Exento, Gravado, Cap1 to Cap3,
' Capturado). The earnings methods set their own entry, and several of them also add their total
' into PGR1, the base that the tax methods read to produce IMP1, CRED and the 51/51A split. The
' earnings methods therefore have to run before d_51_ISPT_ or d_51_ISPT_SegunTabla for their
' amounts to reach the tax. Month-to-date figures from earlier periods come from the
' AcumuladoMensual of the annual collection. Every method catches exceptions and shows a message
' box, which leaves any entries already written in place.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MATEMATICAS
Imports LORVAVEX.ESPIRIT.Extenciones


Partial Public Class CLS_IXNOMEX
#Region " P "

    ''' <summary>
    ''' Sets concept 45 from the counted days and splits it into an exempt part stored in 49 and a
    ''' taxed remainder on 45. A captured value takes precedence; otherwise the amount depends on
    ''' CategoriaFactor, ClaveCompania, TipoFactor and whether the period closes the month. The
    ''' result is capped by LimiteProyecta.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ra31 As Double
        Dim TrabajoEsp As CLS_TRABAJADORc
        Dim PER As CLS_PERIODO
        Dim DiasMes As Integer
        Dim LimiteProyecta As Double
        Dim Salminimo As Double
        Dim SalminimoV As Double
        Dim Dias As Double
        Dim CdiasA As Double
        Dim Cdias As Double
        Dim sDespensa As Double
        Try
            PER = mPERIODO
            TrabajoEsp = mTRABAJADOR
            With mCONCEPTOS
                Dias = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total)
                ' Subtracting (DAUS - DIASO) is the same as subtracting DAUS and adding DIASO. For
                ' example, 15 counted days with DAUS 2 and DIASO 1 gives 14.
                Dias -= .Item("DAUS").Total - .Item("DIASO").Total
                ' When the hire date falls inside the period, the concept-based count is discarded
                ' and replaced by the days from hire to period end, inclusive. A hire on day 10 of
                ' a period ending on day 15 gives 6.
                If (TrabajoEsp.FechaIngreso >= PER.FechaInicial And TrabajoEsp.FechaIngreso <= PER.FechaFinal) Then
                    Dias = DateDiff(DateInterval.Day, TrabajoEsp.FechaIngreso, PER.FechaFinal) + 1
                End If
                ' Prior days of the same month are counted with the same formula on the
                ' accumulated values, and Cdias then adds the current days. Only the month-end
                ' branches use Cdias.
                CdiasA = (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual)
                CdiasA -= mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual
                Cdias = Dias + CdiasA
                ' This is the calendar length of the month that contains the period start, used as
                ' the divisor for the fixed monthly amounts below.
                DiasMes = Date.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))
                SalminimoV = IIf(TrabajoEsp.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap is the daily base times (15 + DPEND). A daily base of 100 with DPEND 0
                ' gives 1500.
                LimiteProyecta = SalminimoV * (15 + .Item("DPEND").Total)
                sDespensa = 0
                ' A captured entry with a nonzero Cap1 uses Cap1 directly. A captured entry with a
                ' zero Cap1 gives 0 and does not fall through to the computed rules.
                If .Item("45").Capturado Then
                    If .Item("45").Cap1 <> 0 Then
                        sDespensa = .Item("45").Cap1
                    Else
                        sDespensa = 0
                    End If
                Else
                    ' For category S, any company outside the five listed codes gets SueldoDiario
                    ' × Dias × ValesDespensaSp. The listed companies use their own rules. If none
                    ' of those rules match, sDespensa stays 0; this happens, for example, for 009
                    ' with another TipoFactor, or for 006, 002 or 003 outside month end.
                    If TrabajoEsp.CategoriaFactor.Trim = "S" Then
                        If (TrabajoEsp.ClaveCompania.Trim) <> "009" And TrabajoEsp.ClaveCompania.Trim <> "012" And TrabajoEsp.ClaveCompania.Trim <> "002" And TrabajoEsp.ClaveCompania.Trim <> "003" And TrabajoEsp.ClaveCompania.Trim <> "006" Then
                            Salminimo = gPARAMS02.ValesDespensaSp
                            sDespensa = TrabajoEsp.SueldoDiario * Dias * Salminimo
                        Else
                            If TrabajoEsp.ClaveCompania.Trim = "009" And TrabajoEsp.TipoFactor.Trim = "SPB" Then
                                ' A fixed monthly amount is prorated by calendar days, so 135 / 30
                                ' × 15 gives 67.5.
                                sDespensa = 135 / DiasMes * Dias
                            End If
                            If TrabajoEsp.ClaveCompania.Trim = "009" And TrabajoEsp.TipoFactor.Trim = "SNB" Then
                                sDespensa = 350 / DiasMes * Dias
                            End If
                            If TrabajoEsp.ClaveCompania.Trim = "012" Then
                                ' The divisor here is the period's own day count, not the month
                                ' length, and the multiplier adds DIASO on top of Dias.
                                sDespensa = gPARAMS02.ValesDespensaSc / PER.Dias * (Dias + .Item("DIASO").Total)
                            End If
                            If TrabajoEsp.ClaveCompania.Trim = "006" And PER.IsMesFin Then
                                ' At month end, what is already paid under 45 this month is
                                ' deducted from 250, and the rest is spread over the month-to-date
                                ' days. The DIASO day counts of the current and prior periods are
                                ' then added as they are.
                                ra31 = 250 - mANUALES.Item("45").AcumuladoMensual
                                sDespensa = ra31 / DiasMes * Cdias + (.Item("DIASO").Total + mANUALES.Item("DIASO").AcumuladoMensual)
                            End If
                            ' SPA pays with Cdias of 21 or more, while SNA below needs more than
                            ' 21. With exactly 21 days, only SPA pays.
                            If TrabajoEsp.ClaveCompania.Trim = "002" And PER.IsMesFin And TrabajoEsp.TipoFactor.Trim = "SPA" And Cdias >= 21 Then
                                sDespensa = 440
                            End If
                            If TrabajoEsp.ClaveCompania.Trim = "002" And PER.IsMesFin And TrabajoEsp.TipoFactor.Trim = "SNA" And Cdias > 21 Then
                                sDespensa = 470
                            End If
                            If TrabajoEsp.ClaveCompania.Trim = "003" And PER.IsMesFin Then
                                ' In a 31-day month with Cdias 31, this gives the full 530.
                                sDespensa = 530 / DiasMes * Cdias
                            End If
                        End If
                    Else
                        ' Outside category S, companies other than 009 get SueldoDiario × (Dias +
                        ' DIASO) × ValesDespensaCp, and 009 gets 8% of the daily wage per day.
                        If TrabajoEsp.ClaveCompania.Trim <> "009" Then
                            Salminimo = gPARAMS02.ValesDespensaCp
                            sDespensa = TrabajoEsp.SueldoDiario * (Dias + .Item("DIASO").Total) * Salminimo
                        ElseIf TrabajoEsp.ClaveCompania.Trim = "009" Then
                            sDespensa = TrabajoEsp.SueldoDiario * 0.08 * Dias

                        End If
                    End If
                End If

                ' The cap applies to every path, including a captured value.
                If sDespensa > LimiteProyecta Then sDespensa = LimiteProyecta
                .Item("45").Total = sDespensa
                ' After the cap, Total never exceeds LimiteProyecta, so 49 receives the whole
                ' amount as exempt and the Gravado on 45 comes out as 0.
                SalminimoV = IIf(.Item("45").Total <= LimiteProyecta, .Item("45").Total, LimiteProyecta)
                .Item("49").Total = SalminimoV
                .Item("49").Exento = SalminimoV
                .Item("45").Gravado = .Item("45").Total - .Item("49").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 45A, adds it to PGR1 and marks it fully taxed. Captured values are prorated
    ''' only for the listed company and branch combinations; the only computed case is company 006
    ''' with category C.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TrabajoEsp As CLS_TRABAJADORc
        Dim PER As CLS_PERIODO
        Dim DiasMes As Integer
        Dim Dias As Double
        Dim CdiasA As Double
        Dim Cdias As Double
        Dim valoreSalarioMinimo As Double
        Dim maximoComplemento As Double
        Try
            TrabajoEsp = mTRABAJADOR
            PER = mPERIODO

            With mCONCEPTOS
                ' Resetting first means that combinations matching no branch end with 45A at 0
                ' rather than with a leftover value.
                .Item("45A").Total = 0
                TrabajoEsp.LoadKardexBasico()

                DiasMes = Date.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))

                Dias = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total)
                ' This is the worked-days count minus DAUS plus DIASO, which gives the same result
                ' as the formula in p_45_ValesDespensa.
                Dias = Dias - .Item("DAUS").Total + .Item("DIASO").Total

                CdiasA = (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual)
                CdiasA = CdiasA - mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DIASO").AcumuladoMensual

                Cdias = Dias + CdiasA

                valoreSalarioMinimo = GetSalarioMinimo_(TrabajoEsp, PER)
                '----------------------------------------------------------
                'Se toma el valor del salario minimo general, por que se tienen que sumar solo los dias
                'en que si recibio sueldo en la empresa.
                maximoComplemento = valoreSalarioMinimo * Dias
                ' Math.Round to 0 decimals rounds a .5 to the even whole number; 248.93 × 14 =
                ' 3485.02 becomes 3485.
                maximoComplemento = Math.Round(maximoComplemento, 0)

                ' A captured Cap1 is treated as a monthly amount and prorated by days, over 30 for
                ' category C and over the calendar month otherwise. With Cap1 600 and Dias 15,
                ' category C gives 300, while other categories in a 31-day month give 290.32.
                If .Item("45A").Capturado Then
                    If TrabajoEsp.ClaveCompania.Trim = "001" Or TrabajoEsp.ClaveCompania.Trim = "004" Then
                        If TrabajoEsp.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * Dias
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / DiasMes * Dias
                        End If
                    End If

                    ' Company 005 qualifies only in branches 005 and 012.
                    If TrabajoEsp.ClaveCompania.Trim = "005" And TrabajoEsp.ClaveSucursal.Trim = "005" Then
                        If TrabajoEsp.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * Dias
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / DiasMes * Dias
                        End If
                    End If

                    If TrabajoEsp.ClaveCompania.Trim = "005" And TrabajoEsp.ClaveSucursal.Trim = "012" Then
                        If TrabajoEsp.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * Dias
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / DiasMes * Dias
                        End If
                    End If

                    If TrabajoEsp.ClaveCompania.Trim = "002" Or TrabajoEsp.ClaveCompania.Trim = "003" Then
                        If TrabajoEsp.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * Dias
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / DiasMes * Dias
                        End If
                    End If

                    ' For 006, only category S is prorated; a captured entry in any other category
                    ' stays at 0.
                    If TrabajoEsp.ClaveCompania.Trim = "006" Then
                        If TrabajoEsp.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = .Item("45A").Cap1 / DiasMes * Dias
                        End If
                    End If
                Else

                    ' The computed case pays 10% of the daily wage per day, capped at
                    ' SalarioMinimoDf × Dias rounded. With a wage of 500 and 15 days this gives
                    ' 750, under a cap of 3000 when the minimum is 200.
                    If TrabajoEsp.ClaveCompania.Trim = "006" Then
                        If TrabajoEsp.CategoriaFactor.Trim = "C" Then
                            valoreSalarioMinimo = gPARAMS02.SalarioMinimoDf
                            '----------------------------------------------------------
                            maximoComplemento = valoreSalarioMinimo * Dias
                            maximoComplemento = Math.Round(maximoComplemento, 0)

                            .Item("45A").Total = TrabajoEsp.SueldoDiario * 0.1 * Dias
                            If .Item("45A").Total > maximoComplemento Then .Item("45A").Total = maximoComplemento
                        End If
                    End If
                End If

                ' Adding into PGR1 makes this a taxable base for the d_51 methods, and calling the
                ' method again in the same calculation adds the amount again.
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when Subsidio_Incap is nonzero. The first nonzero capture decides the amount: Cap1
    ''' is days at 40% of the daily wage, Cap2 is days at the full wage, and Cap3 is a fixed amount.
    ''' With a wage of 400 and Cap1 of 5, the result is 800. With all captures at zero, Total keeps
    ''' its previous value.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If gPARAMS02.Subsidio_Incap Then
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' A Subsidio_Incap of exactly 1 makes the whole amount taxed, and any other
                    ' nonzero value makes it exempt. Unlike 45A, 50 and 56B, this amount is not
                    ' added into PGR1 here.
                    .Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, .Item("46").Total)
                    .Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, .Item("46").Total, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero capture as the total of 50, adds it into PGR1 and marks it fully
    ''' taxed. If all captures are zero, the previous Total is kept and still added.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern as concept 50: the first nonzero capture becomes the total of 56B, it
    ''' is added into PGR1, and it is fully taxed.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51B as the extra tax on the 08A, 31 and 31A amounts whose Reglamento is 86. Each amount
    ''' is converted to a monthly equivalent and stacked on a 30-day salary base. The tax difference
    ''' divided by the monthly amount gives a rate, which is applied to the full amount. A captured
    ''' 51B skips all of this and uses Cap1.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SalBaseC As Double
        Dim ImprPtu As Double
        Dim ImprSal As Double
        Dim ImpPtuXisr As Double
        Dim DiasMes As Integer
        Dim DifIsr As Double
        Dim FactorIsr As Double
        Dim ImprPtuMensual As Double
        Dim BaseMensual As Double
        Dim I_Suelto113 As New CLS_IMPUESTOS
        Dim I_Suelto113N As New CLS_IMPUESTOS
        Dim I_Suelto113AGUI As New CLS_IMPUESTOS
        Try

            With mCONCEPTOS
                DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SalBaseC = mTRABAJADOR.SueldoDiario * 30

                ImprSal = 0
                ImpPtuXisr = 0
                ' The tax on the salary alone is the reference that every later difference is
                ' measured against.
                I_Suelto113.CalculoReglamento113_(SalBaseC)


                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    If .Item("08A").Reglamento = 86 Then
                        ImprPtu = .Item("08A").Total
                        ' Example: 36500 / 365 × 30.4 gives 3040. If ISPT rises by 600, the factor
                        ' is 600 / 3040 ≈ 0.1974, and the tax on the full 36500 is about 7203.95.
                        ImprPtuMensual = ImprPtu / 365 * 30.4
                        BaseMensual = SalBaseC + ImprPtuMensual
                        I_Suelto113N.CalculoReglamento113_(BaseMensual)
                        DifIsr = I_Suelto113N.ISPT - I_Suelto113.ISPT
                        ' This guard skips the division when the amount is zero, which would
                        ' otherwise give NaN.
                        If ImprPtuMensual <> 0 Then
                            FactorIsr = DifIsr / ImprPtuMensual
                            ImpPtuXisr = ImprPtu * FactorIsr
                        Else
                            ImpPtuXisr = 0
                        End If
                    Else
                        ImpPtuXisr = 0
                    End If


                    If .Item("31").Reglamento = 86 Then
                        ' For 31, only the part above the EX31 exempt total is used.
                        ImprPtu = (.Item("31").Total - .Item("EX31").Total)
                        ImprPtuMensual = ImprPtu / 365 * 30.4
                        BaseMensual = SalBaseC + ImprPtuMensual
                        ' The same I_Suelto113N object is recalculated for each concept, and its
                        ' ISPT is read right after each call.
                        I_Suelto113N.CalculoReglamento113_(BaseMensual)
                        DifIsr = I_Suelto113N.ISPT - I_Suelto113.ISPT
                        If ImprPtuMensual <> 0 Then
                            FactorIsr = DifIsr / ImprPtuMensual
                            ImprSal = ImprSal + (ImprPtu * FactorIsr)
                        Else
                            ImprSal = ImprSal + 0
                        End If
                    Else
                        ImprSal = ImprSal + 0
                    End If
                    If .Item("31A").Reglamento = 86 Then
                        ImprPtu = .Item("31A").Total
                        ImprPtuMensual = ImprPtu / 365 * 30.4
                        BaseMensual = SalBaseC + ImprPtuMensual
                        I_Suelto113N.CalculoReglamento113_(BaseMensual)
                        DifIsr = I_Suelto113N.ISPT - I_Suelto113.ISPT
                        If ImprPtuMensual <> 0 Then
                            FactorIsr = DifIsr / ImprPtuMensual
                            ImprSal = ImprSal + (ImprPtu * FactorIsr)
                        Else
                            ImprSal = ImprSal + 0
                        End If
                    Else
                        ImprSal = ImprSal + 0
                    End If

                    ' The 08A result and the 31/31A results are added, and a negative sum is
                    ' floored at 0.
                    .Item("51B").Total = ImprSal + ImpPtuXisr

                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If



            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the tax and the credit on PGR1 in the period's Tabla_Ispt and stores them in IMP1
    ''' and CRED. A positive difference goes to 51 and a negative one to 51A. When PGR1 is not
    ''' positive, both lookups are skipped and IMP1 and CRED become 0.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PGR As Double
        Dim ISPT As Double
        Dim CREDITO As Double
        Dim Sup As Double
        Try

            With mCONCEPTOS
                PGR = .Item("PGR1").Total
                ISPT = 0
                CREDITO = 0

                ' In a single-line If, the statement after the colon is also conditional, so both
                ' lookups run only for a positive base.
                If PGR > 0 Then ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR) : CREDITO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR)

                .Item("IMP1").Total = ISPT
                .Item("CRED").Total = CREDITO

                Sup = (.Item("IMP1").Total - .Item("CRED").Total)
                ' A difference of exactly 0 leaves 51 and 51A as they were.
                If Sup > 0 Then .Item("51").Total = Sup : .Item("51A").Total = 0
                If Sup < 0 Then .Item("51").Total = 0 : .Item("51A").Total = Sup

                ' Capturing 51 clears 51A and then takes the first nonzero capture. Because 51A is
                ' checked afterwards, capturing both ends with 51A set and 51 at 0.
                If .Item("51").Capturado Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the tax with a monthly projection. Mid-month, the base is projected to DiasProyecta
    ''' days and the table tax is scaled back to the current days. At month end, the real
    ''' month-to-date base is used and the tax already charged this month is subtracted. This day
    ''' count includes DIASC rather than DIASO.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim DiasProyecta As Double
        Dim Dias As Double
        Dim CdiasA As Double
        Dim Cdias As Double
        Dim KpgrpV As Double
        Dim Y As Double
        Dim kImpts As Double
        Dim kLi_Impts As Double
        Dim kCuota_Fija As Double
        Dim kExcedente_Incl_Limite As Double
        Dim Subsidio As Double
        Dim Tbl_ImpuestosMensusales As CLS_TABLAS_IMPUESTOS
        Dim Tbl_SubsidioMensuales As CLS_TABLAS_IMPUESTOS
        Dim Tbl_Credito As CLS_TABLAS_IMPUESTOS
        Dim PER As CLS_PERIODO
        Try
            PER = mPERIODO
            With mCONCEPTOS
                DiasProyecta = gPARAMS02.DiasProyecta
                Dias = (.Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total)
                Dias = Dias - .Item("DAUS").Total

                CdiasA = (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual)
                CdiasA = CdiasA - mANUALES.Item("DAUS").AcumuladoMensual

                Cdias = Dias + CdiasA
                If .Item("PGR1").Total > 0 Then
                    If PER.IsMesFin Then
                        ' The month-end base is the accumulated PGR1 of earlier periods plus the
                        ' current one, or 0 when there are no current days.
                        KpgrpV = IIf(Dias > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total, 0)
                    Else
                        ' IIf evaluates both branches, so the division runs even when Dias is 0.
                        ' With Double this gives Infinity or NaN instead of an exception, and the
                        ' 0 branch is the one taken. The divisor is the month's accumulated days
                        ' Cdias. Example: previous 0, current 5000, Cdias 15, DiasProyecta 30.4
                        ' gives 10133.33.
                        KpgrpV = IIf(Dias > 0, (mTRABAJADOR.PGR1_anterior + .Item("PGR1").Total) / Cdias * DiasProyecta, 0)

                    End If
                    ' A captured PGR1 replaces both the stored total and the table base, so it is
                    ' taken as a monthly figure and is not projected.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        KpgrpV = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        KpgrpV = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        KpgrpV = .Item("PGR1").Total
                    End If

                    Tbl_ImpuestosMensusales = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(KpgrpV)
                    Tbl_SubsidioMensuales = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(KpgrpV)
                    Tbl_Credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(KpgrpV)

                    ' Excedente is a percentage and is converted here to a rate.
                    kLi_Impts = Tbl_ImpuestosMensusales.LimiteInferior
                    kCuota_Fija = Tbl_ImpuestosMensusales.CuotaFija
                    kExcedente_Incl_Limite = Tbl_ImpuestosMensusales.Excedente / 100

                    ' Example: a base of 10133.33 with a lower limit of 8000, a rate of 21.36% and
                    ' a fixed fee of 1000 gives 2133.33 × 0.2136 + 1000 = 1455.68.
                    kImpts = (KpgrpV - kLi_Impts) * kExcedente_Incl_Limite + kCuota_Fija

                    '===================================================================
                    'ISR a pagar teniendo un acumulado anterior
                    '===================================================================
                    If PER.IsMesFin Then
                        ' At month end, the IMP1 already charged in earlier periods of the month
                        ' is subtracted from the full-month tax.
                        kImpts = kImpts - mANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        ' Mid-month, the tax is scaled back to actual days; the example above
                        ' becomes 1455.68 / 30.4 × 15 = 718.26.
                        kImpts = kImpts / DiasProyecta * Dias
                    End If
                    .Item("IMP1").Total = kImpts
                    ' A captured IMP1 uses Cap1 even when Cap1 is zero.
                    If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1
                    .Item("SUBS").Total = 0
                    Subsidio = Tbl_Credito.CuotaFija

                    If PER.IsMesFin Then
                        Subsidio -= mANUALES.Item("CRED").AcumuladoMensual
                        ' At month end, the credit already given is deducted and the rest is
                        ' prorated by period days. For example, a credit of 400 with 200
                        ' accumulated, over a 15-day period with 15 days, gives 200.
                        Subsidio = Subsidio / PER.Dias * Dias
                    Else
                        Subsidio = Subsidio / (DiasProyecta) * Dias
                    End If
                    .Item("CRED").Total = Subsidio
                    If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0

                End If

                ' The split works as in d_51_ISPT_SegunTabla, and a difference of exactly 0 leaves
                ' 51 and 51A unchanged.
                Y = (.Item("IMP1").Total - .Item("CRED").Total)
                If Y > 0 Then .Item("51").Total = Y : .Item("51A").Total = 0
                If Y < 0 Then .Item("51").Total = 0 : .Item("51A").Total = Y

                ' Here a captured 51 or 51A takes Cap1 directly, even when it is zero, with no
                ' fallback to Cap2 or Cap3.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region
End Class
