' Calculates the concepts of a final payroll settlement for one worker. Each method reads and
' writes entries of a shared CLS_COLLECTION_CONCEPTOS keyed by concept code, setting Total, Exento
' and Gravado. Taxable parts are added into the PGR1, PGR2 or PGR3 totals and exempt parts into
' EXEN. A concept flagged Capturado, or carrying Cap1, Cap2 or Cap3 values, usually takes its
' amount or day count from those fields instead of the formula. ProcesarCalculoFiniquito runs the
' methods in a fixed order in which later steps read what earlier ones wrote: day counts before
' perceptions, 20A before 21, the 32, 32A and 33 totals before their exempt split, and 45 before
' 53. Every method catches its own exceptions and shows them in a MessageBox, so a failing concept
' keeps its partial values and the run continues, while ClaveFiniquito on CLS_FINIQUITO selects
' separate formulas for F03, F05 and F09.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Clase ue agrupa los calculos de NOMINAS FINALES
''' </summary>
Public Class CLS_TORRELIX_fin : Inherits CLS_TORRELIX
    Dim OPERACION As String


#Region "Percepciones"
    ''' <summary>
    ''' Splits overtime concepts 10, 11, 17 and 18 into exempt and taxable parts. Concepts 10, 17
    ''' and 18 share one exempt ceiling of SalarioMin × 5 × Factor, used up in that order through
    ''' EX10, EX17 and EX18. Concept 11 is always fully taxable. Each taxable part is added to PGR1
    ''' as it is computed, and the three EX amounts are added to EXEN at the end.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim SalarioMin As Double
        Dim Dobles As Double
        Dim TopeHrsExentas As Double
        Dim TablasISR As CLS_TABLAS_IMPUESTOS
        Dim PeriodoISR As CLS_PERIODO
        Dim PrimaVacacional As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADOR
        Dim Horas As Double
        Dim Factor As Integer
        Dim Exento As Double
        Dim Gravado As Double

        Try
            MiConcepto = mCONCEPTOS
            Trabajador = mTRABAJADOR
            PeriodoISR = mPERIODO

            ' Totals of 10, 11 and EX10 are cleared first, so a concept that is not captured
            ' contributes nothing. EX10 must be zero before 17 and 18 subtract it from the shared
            ' ceiling.
            MiConcepto.Item("10").Total = 0
            MiConcepto.Item("11").Total = 0

            MiConcepto("EX10").Total = 0

            ' Factor doubles the ceiling when concept 10's Cap1 is 9 or more, and the same Factor
            ' is reused for 17 and 18. With SalarioMin 150, a Cap1 of 6 gives a ceiling of 150 × 5
            ' × 1 = 750, and a Cap1 of 10 gives 1500.
            Factor = IIf(MiConcepto.Item("10").Cap1 < 9, 1, 2)

            If MiConcepto.Item("10").Capturado = True Then
                ' The ceiling is only computed for a captured concept. A nonzero Cap1 is a count
                ' multiplied into the rate; otherwise Cap2 is taken directly as the amount.
                SalarioMin = GetSalarioMinimo_(Trabajador, PeriodoISR)
                TopeHrsExentas = SalarioMin * 5 * Factor
                If MiConcepto.Item("10").Cap1 <> 0 Then
                    ' The rate is SueldoDiario / 8, doubled, times Cap1. For example, SueldoDiario
                    ' 400 and Cap1 4 give 400 / 8 × 2 × 4 = 400.
                    MiConcepto.Item("10").Total = Trabajador.SueldoDiario / 8 * 2 * MiConcepto.Item("10").Cap1
                Else
                    MiConcepto.Item("10").Total = MiConcepto("10").Cap2
                End If


                ' When SueldoDiario does not exceed SalarioMin, the whole amount is exempt,
                ' Gravado is 0 and nothing reaches PGR1.
                If Trabajador.SueldoDiario <= SalarioMin Then
                    MiConcepto("EX10").Total = MiConcepto("10").Total
                    MiConcepto.Item("10").Exento = MiConcepto.Item("10").Total
                    MiConcepto.Item("10").Gravado = MiConcepto("10").Total - MiConcepto.Item("10").Exento
                Else
                    ' Otherwise, half the amount is exempt while that half fits the ceiling, and
                    ' the rest goes to PGR1. With a 750 ceiling, a total of 400 gives EX10 200 and
                    ' adds 200 to PGR1. A total of 2000 has a half of 1000, which is over the
                    ' ceiling, so EX10 is 750 and PGR1 gains 1250.
                    If (MiConcepto.Item("10").Total / 2) <= TopeHrsExentas Then
                        MiConcepto("EX10").Total = MiConcepto("10").Total / 2
                        MiConcepto.Item("PGR1").Total += MiConcepto("10").Total / 2
                        MiConcepto.Item("10").Exento = MiConcepto.Item("10").Total / 2
                        MiConcepto.Item("10").Gravado = MiConcepto("10").Total - MiConcepto.Item("10").Exento
                    Else
                        MiConcepto("EX10").Total = TopeHrsExentas
                        MiConcepto.Item("PGR1").Total += MiConcepto("10").Total - TopeHrsExentas
                        MiConcepto.Item("10").Exento = TopeHrsExentas
                        MiConcepto.Item("10").Gravado = MiConcepto("10").Total - MiConcepto.Item("10").Exento
                    End If
                End If

            End If

            'SOBRETIEMPO TRIPLE
            '*******************************************************************************************************
            If MiConcepto.Item("11").Capturado = True Then
                ' Concept 11 uses three times the SueldoDiario / 8 rate and is never exempt, so
                ' its whole total goes to PGR1. It has no Cap2 fallback, so a zero Cap1 gives
                ' zero.
                MiConcepto.Item("11").Total = Trabajador.SueldoDiario / 8 * 3 * MiConcepto.Item("11").Cap1
                MiConcepto.Item("PGR1").Total += MiConcepto("11").Total
                MiConcepto.Item("11").Exento = 0
                MiConcepto.Item("11").Gravado = MiConcepto("11").Total - MiConcepto.Item("11").Exento
            End If
            '*******************************************************************************************************
            If MiConcepto.Item("17").Capturado = True Then
                SalarioMin = GetSalarioMinimo_(Trabajador, PeriodoISR)
                ' The ceiling is recomputed with the Factor taken from concept 10's Cap1, so 17
                ' and 18 never use their own Cap1 to size it.
                TopeHrsExentas = SalarioMin * 5 * Factor
                If MiConcepto.Item("17").Cap1 <> 0 Then
                    ' Concept 17 prices Cap1 at SueldoDiario × 2 per unit, without the division by
                    ' 8 used for concept 10.
                    MiConcepto.Item("17").Total = Trabajador.SueldoDiario * 2 * MiConcepto.Item("17").Cap1
                Else
                    MiConcepto.Item("17").Total = MiConcepto("17").Cap2
                End If

                If Trabajador.SueldoDiario <= SalarioMin Then
                    MiConcepto("EX17").Total = MiConcepto("17").Total
                    MiConcepto.Item("17").Exento = MiConcepto.Item("17").Total
                    MiConcepto.Item("17").Gravado = MiConcepto("17").Total - MiConcepto.Item("17").Exento
                Else
                    ' Concept 17 only gets what is left of the ceiling after EX10. For example,
                    ' take a 750 ceiling, EX10 500 and a 17 total of 600. Half of 17 is 300, and
                    ' 300 + 500 exceeds 750, so EX17 is 250 and PGR1 gains 350.
                    If (MiConcepto.Item("17").Total / 2) + MiConcepto("EX10").Total <= TopeHrsExentas Then
                        MiConcepto("EX17").Total = MiConcepto("17").Total / 2
                        MiConcepto.Item("PGR1").Total += MiConcepto("17").Total / 2
                        MiConcepto.Item("17").Exento = MiConcepto.Item("17").Total / 2
                        MiConcepto.Item("17").Gravado = MiConcepto("17").Total - MiConcepto.Item("17").Exento
                    Else
                        MiConcepto("EX17").Total = TopeHrsExentas - MiConcepto("EX10").Total
                        ' PGR1 takes the total minus the EX17 just stored, so the exempt and
                        ' taxable parts of 17 always add up to its total.
                        MiConcepto.Item("PGR1").Total += MiConcepto("17").Total - MiConcepto.Item("EX17").Total
                        MiConcepto.Item("17").Exento = TopeHrsExentas - MiConcepto("EX10").Total
                        MiConcepto.Item("17").Gravado = MiConcepto("17").Total - MiConcepto.Item("17").Exento
                    End If
                End If
            End If
            '*******************************************************************************************************

            If MiConcepto.Item("18").Capturado = True Then
                SalarioMin = GetSalarioMinimo_(Trabajador, PeriodoISR)
                TopeHrsExentas = SalarioMin * 5 * Factor
                If MiConcepto.Item("18").Cap1 <> 0 Then
                    MiConcepto.Item("18").Total = Trabajador.SueldoDiario * 2 * MiConcepto.Item("18").Cap1
                Else
                    MiConcepto.Item("18").Total = MiConcepto("18").Cap2
                End If

                If Trabajador.SueldoDiario <= SalarioMin Then
                    MiConcepto("EX18").Total = MiConcepto("18").Total
                    MiConcepto.Item("18").Exento = MiConcepto.Item("18").Total
                    MiConcepto.Item("18").Gravado = MiConcepto("18").Total - MiConcepto.Item("18").Exento
                Else
                    ' Concept 18 is checked against what remains after both EX10 and EX17, so 10
                    ' and 17 must be processed first. When EX10 + EX17 already equals the ceiling,
                    ' EX18 is 0 and all of 18 goes to PGR1.
                    If (MiConcepto.Item("18").Total / 2) + MiConcepto("EX10").Total + MiConcepto("EX17").Total <= TopeHrsExentas Then
                        MiConcepto("EX18").Total = MiConcepto("18").Total / 2
                        MiConcepto.Item("PGR1").Total += MiConcepto("18").Total / 2
                        MiConcepto.Item("18").Exento = MiConcepto.Item("18").Total / 2
                        MiConcepto.Item("18").Gravado = MiConcepto("18").Total - MiConcepto.Item("18").Exento
                    Else
                        MiConcepto("EX18").Total = TopeHrsExentas - MiConcepto("EX10").Total - MiConcepto("EX17").Total
                        MiConcepto.Item("PGR1").Total += MiConcepto("18").Total - MiConcepto.Item("EX18").Total
                        MiConcepto.Item("18").Exento = TopeHrsExentas - MiConcepto("EX10").Total - MiConcepto("EX17").Total
                        MiConcepto.Item("18").Gravado = MiConcepto("18").Total - MiConcepto.Item("18").Exento
                    End If
                End If
            End If

            '*******************************************************************************************************

            MiConcepto("EXEN").Total += MiConcepto.Item("EX10").Total
            ' EXEN is added to, not set, so it keeps whatever earlier steps in the run already put
            ' there.
            MiConcepto("EXEN").Total += MiConcepto.Item("EX17").Total
            MiConcepto("EXEN").Total += MiConcepto.Item("EX18").Total

        Catch ex As Exception
            ' On any exception the message is shown and the function ends, leaving the concepts as
            ' far as they were updated. No value is returned, and the caller ignores the result.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Calculates Sunday premium 19 by one of three routes, chosen by which capture field is
    ''' filled. Cap3 is an amount. Cap2 is a count priced at SueldoDiario ×
    ''' gPARAMS02.PrimaDominical. Cap1 uses the same pricing, but only after the exclusion checks.
    ''' On every route the exempt part is capped at SalarioMin times a count, the excess goes to
    ''' PGR1, and EX19 is added to EXEN at the end.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim DiasTrab As Double
        Dim SalarioMin As Double
        Dim Trabajador As CLS_TRABAJADORc
        Dim PeriodoISR As CLS_PERIODO
        Try
            Trabajador = mTRABAJADOR
            PeriodoISR = mPERIODO
            MiConcepto = mCONCEPTOS

            DiasTrab = MiConcepto.Item("DVIG").Total - MiConcepto.Item("DAUS").Total

            ' The block runs if any capture field is nonzero or the concept is flagged as
            ' captured. If it is flagged but all three fields are zero, no route assigns 19, and
            ' only the EXEN addition at the end runs.
            If MiConcepto.Item("19").Cap1 <> 0 Or _
                MiConcepto.Item("19").Cap2 <> 0 Or _
               MiConcepto.Item("19").Cap3 <> 0 Or _
               MiConcepto.Item("19").Capturado = True Then

                ' Cap3 takes precedence over Cap2, and Cap2 over Cap1.
                If MiConcepto.Item("19").Cap3 <> 0 Then
                    MiConcepto.Item("19").Total = MiConcepto.Item("19").Cap3
                    SalarioMin = GetSalarioMinimo_(Trabajador, PeriodoISR)
                    ' Even on the Cap3 route, the exempt cap is SalarioMin × Cap2. So with Cap2 at
                    ' zero, any positive Cap3 is fully taxable: EX19 is 0 and PGR1 gains the whole
                    ' amount.
                    If MiConcepto.Item("19").Total > SalarioMin * MiConcepto.Item("19").Cap2 Then
                        MiConcepto.Item("EX19").Total = SalarioMin * MiConcepto.Item("19").Cap2

                        MiConcepto.Item("PGR1").Total += MiConcepto.Item("19").Total - SalarioMin * MiConcepto.Item("19").Cap2
                        MiConcepto.Item("19").Exento = SalarioMin * MiConcepto.Item("19").Cap2
                        MiConcepto.Item("19").Gravado = MiConcepto.Item("19").Total - MiConcepto.Item("19").Exento
                    Else
                        MiConcepto.Item("EX19").Total = MiConcepto.Item("19").Total
                        MiConcepto.Item("19").Exento = MiConcepto.Item("19").Total
                        MiConcepto.Item("19").Gravado = MiConcepto.Item("19").Total - MiConcepto.Item("19").Exento
                    End If
                Else
                    If MiConcepto.Item("19").Cap2 <> 0 Then
                        ' Example: Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give a total
                        ' of 200. With SalarioMin 150 the exempt cap is 2 × 150 = 300, so all 200
                        ' is exempt and PGR1 is unchanged.
                        MiConcepto.Item("19").Total = MiConcepto.Item("19").Cap2 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical

                        SalarioMin = GetSalarioMinimo_(Trabajador, PeriodoISR)
                        If MiConcepto.Item("19").Total > SalarioMin * MiConcepto.Item("19").Cap2 Then
                            MiConcepto.Item("EX19").Total = SalarioMin * MiConcepto.Item("19").Cap2

                            MiConcepto.Item("PGR1").Total += MiConcepto.Item("19").Total - SalarioMin * MiConcepto.Item("19").Cap2
                            MiConcepto.Item("19").Exento = SalarioMin * MiConcepto.Item("19").Cap2
                            MiConcepto.Item("19").Gravado = MiConcepto.Item("19").Total - MiConcepto.Item("19").Exento
                        Else
                            MiConcepto.Item("EX19").Total = MiConcepto.Item("19").Total
                            MiConcepto.Item("19").Exento = MiConcepto.Item("19").Total
                            MiConcepto.Item("19").Gravado = MiConcepto.Item("19").Total - MiConcepto.Item("19").Exento
                        End If
                    Else
                        ' Only the Cap1 route checks the exclusions below. Cap2 and Cap3 are paid
                        ' whatever the worker type, department, post or rest day. A key is excluded
                        ' only as a whole entry of its comma-separated list, and a blank key never.
                        If MiConcepto.Item("19").Cap1 <> 0 Then

                            'SI SE ENCUENTRA EL TRABJADOR CON EL TIPO DE TRABAJADOR SE SALE DEL METODO
                            If Trabajador.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & Trabajador.TipoTrabajador.Trim & ",") <> 0 Then
                                ' Each Exit Function in this group also skips the EXEN addition at
                                ' the end, leaving 19 and EX19 as they were. Spaces are removed
                                ' from the parameter list, so "A1, B2" becomes ",A1,B2,". The key
                                ' B2 is searched as ",B2," and matches, while a key B would not.
                                Exit Function
                            End If

                            'SI SE ENCUENTRA CON EL TIPO DE DEPARTAMENTO SE SALE DEL METODO
                            If Trabajador.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & Trabajador.ClaveDepartamento.Trim & ",") <> 0 Then
                                Exit Function
                            End If

                            'SI SE ENCUENTRA CON EL TIPO DE PUESTO SE SALE DEL METODO
                            If Trabajador.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & Trabajador.ClavePuesto.Trim & ",") <> 0 Then
                                Exit Function
                            End If

                            ' A rest day of DOMINGO in either Descanso1 or Descanso2, compared
                            ' after Trim, also excludes the worker from the Cap1 route.
                            If Trabajador.Descanso1.Trim = "DOMINGO" Or Trabajador.Descanso2.Trim = "DOMINGO" Then
                                Exit Function
                            End If


                            ' The Cap1 route prices Cap1 the same way as Cap2 and caps the exempt
                            ' part at SalarioMin × Cap1.
                            MiConcepto.Item("19").Total = MiConcepto.Item("19").Cap1 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                            SalarioMin = GetSalarioMinimo_(Trabajador, PeriodoISR)
                            If MiConcepto.Item("19").Total > SalarioMin * MiConcepto.Item("19").Cap1 Then
                                MiConcepto.Item("EX19").Total = SalarioMin * MiConcepto.Item("19").Cap1

                                MiConcepto.Item("PGR1").Total += MiConcepto.Item("19").Total - SalarioMin * MiConcepto.Item("19").Cap1
                                MiConcepto.Item("19").Exento = SalarioMin * MiConcepto.Item("19").Cap1
                                MiConcepto.Item("19").Gravado = MiConcepto.Item("19").Total - MiConcepto.Item("19").Exento
                            Else
                                MiConcepto.Item("EX19").Total = MiConcepto.Item("19").Total
                                MiConcepto.Item("19").Exento = MiConcepto.Item("19").Total
                                MiConcepto.Item("19").Gravado = MiConcepto.Item("19").Total - MiConcepto.Item("19").Exento
                            End If

                        End If
                    End If
                End If

            End If


            ' This line runs whenever the function was not left early, including when no route set
            ' EX19; in that case, whatever EX19 already holds is added to EXEN.
            MiConcepto("EXEN").Total += MiConcepto.Item("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets proportional vacation 20A as days in Cap1 and an amount in Total. It then passes those
    ''' days to prima vacacional 21 by filling 21.Cap1 and marking 21 as captured, which makes
    ''' p_21_PRIMA_VACACIONAL_FIN_ take its captured route. A captured 20A uses Cap1 days ×
    ''' SueldoDiario or the Cap2 amount. Otherwise, F09 looks up a day count by whole years of
    ''' service, and any other ClaveFiniquito prorates PrestacionVacaciones over the days since the
    ''' last anniversary. 20A is always fully taxable, and DVACF receives its day count.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
        Dim Proporcion As Double
        Dim FACTOR_DIAS_LABORALES As Double
        Dim AnosLaborados As Integer
        Dim DiasTrab As Integer
        Dim FactoresDiferentes As DataTable
        Dim FactoresDr As DataRow
        Dim FECHA_ANIVERSARIO As Date
        Dim PrimaVacProporcional As Double
        Dim ProporcionVacacionesImporte As Double
        Try
            MiConcepto = mCONCEPTOS

            If MiConcepto.Item("20A").Capturado = True Then

                If MiConcepto.Item("20A").Cap1 <> 0 Then
                    ' When the captured amount comes from Cap2, Cap1 stays at zero, so DVACF and
                    ' the hand-off to 21 below receive zero days.
                    MiConcepto.Item("20A").Total = MiConcepto.Item("20A").Cap1 * Trabajador.SueldoDiario
                Else
                    MiConcepto.Item("20A").Total = MiConcepto.Item("20A").Cap2
                End If

                MiConcepto.Item("20A").Exento = 0

                MiConcepto.Item("20A").Gravado = MiConcepto.Item("20A").Total - MiConcepto.Item("20A").Exento

            Else

                'INICIO VACACIONES PROPORCIONALES
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    ' Every ClaveFiniquito other than F09 comes here; the ElseIf below handles
                    ' F09, and there is no other case.
                    Proporcion = 0

                    ' fnUltimoAniversario gives an anniversary of FechaIngreso. If FechaBaja falls
                    ' before that anniversary, the start moves back one year.
                    FECHA_ANIVERSARIO = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    If mFINIQUITO.FechaBaja < FECHA_ANIVERSARIO Then
                        FECHA_ANIVERSARIO = DateAdd(DateInterval.Year, -1, FECHA_ANIVERSARIO)
                    End If

                    ' Days are counted inclusive of both ends, so a termination on the anniversary
                    ' itself counts as 1 day.
                    DiasTrab = DateDiff(DateInterval.Day, FECHA_ANIVERSARIO, mFINIQUITO.FechaBaja) + 1
                    FACTOR_DIAS_LABORALES = Trabajador.PrestacionVacaciones / 365

                    ' Proporcion accrues PrestacionVacaciones / 365 per day. For example, 12 days
                    ' of entitlement over 146 days gives 12 / 365 × 146 = 4.8 days, and with
                    ' SueldoDiario 400 the amount is 1920.
                    Proporcion = Proporcion + (FACTOR_DIAS_LABORALES * DiasTrab)

                    ProporcionVacacionesImporte = (Proporcion * Trabajador.SueldoDiario)
                    PrimaVacProporcional = (ProporcionVacacionesImporte + MiConcepto.Item("20A").Total) * (Trabajador.PrestacionPrimaVacacional / 100)

                    ' Cap1 is overwritten with the computed days, so DVACF and concept 21 receive
                    ' them.
                    MiConcepto.Item("20A").Cap1 = Proporcion
                    MiConcepto.Item("20A").Total = ProporcionVacacionesImporte

                    ' Only this branch adds 20A to PGR1. The captured and F09 branches set Gravado
                    ' but leave PGR1 alone.
                    MiConcepto.Item("PGR1").Total += ProporcionVacacionesImporte

                    MiConcepto.Item("20A").Exento = 0
                    MiConcepto.Item("20A").Gravado = MiConcepto.Item("20A").Total - MiConcepto.Item("20A").Exento

                    ' Clearing 21's Cap1 and flag here means the hand-off at the end of the method
                    ' runs whenever 21.Cap3 is zero. Any day count previously captured in 21 is
                    ' replaced by these days.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    'si tiene vacaciones proporcionales
                    AnosLaborados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' Integer division counts whole years only: 548 days give 1, not 2.
                    AnosLaborados = AnosLaborados \ 365
                    AnosLaborados = Convert.ToInt32(Decimal.Truncate(AnosLaborados))
                    ' Service under one whole year is looked up as year 1.
                    AnosLaborados = IIf(AnosLaborados <= 0, 1, AnosLaborados)

                    Proporcion = 0


                    ' FactoresDiferentes is queried with the company, the fixed "SAE" and "SA"
                    ' arguments, and the year count. Only the first row's VACACIONES_DIF is used,
                    ' and DBNull gives 0 days. A returned table with no rows makes Rows(0) throw;
                    ' the Catch then reports it, and DVACF and the hand-off to 21 are skipped.
                    FactoresDiferentes = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AnosLaborados)
                    If Not FactoresDiferentes Is Nothing Then
                        FactoresDr = FactoresDiferentes.Rows(0)
                        Proporcion = IIf(Not IsDBNull(FactoresDr.Item("VACACIONES_DIF")), FactoresDr.Item("VACACIONES_DIF"), 0)
                    End If


                    ' The F09 branch does not clear 21 first, so a 21 that is already captured
                    ' keeps its own days.
                    MiConcepto.Item("20A").Cap1 = Proporcion
                    MiConcepto.Item("20A").Total = Proporcion * Trabajador.SueldoDiario



                    MiConcepto.Item("20A").Exento = 0
                    MiConcepto.Item("20A").Gravado = MiConcepto.Item("20A").Total - MiConcepto.Item("20A").Exento

                End If

                'FIN VACACIONES PROPORCIONALES
            End If

            ' DVACF is set on every path that reaches here, whether captured or calculated.
            mCONCEPTOS("DVACF").Total = MiConcepto.Item("20A").Cap1

            'si aplica lavacacion qque se calcula en el finiquito si no se han tomado las vacaciones en el año
            'se calcula prima vacacional
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then

                ' The hand-off only happens while 21 is neither captured nor holding a Cap3
                ' amount. The inner test also requires 21.Cap1 to be zero, so a 21 that already
                ' has its own Cap1 keeps it.
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = MiConcepto.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Chooses between the captured and the proportional prima vacacional routines.
    ''' p_20A_VacacionesProporcion normally marks 21 as captured with the vacation days in Cap1, so
    ''' it must run first, as it does in ProcesarCalculoFiniquito. The annual collection is passed
    ''' unchanged to whichever routine runs.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim MiConceptoAnual As CLS_COLLECTION_CONCEPTOS
        Dim Trabajador As CLS_TRABAJADORc
        Dim PeriodoISR As CLS_PERIODO
        Dim ExentoVacaciones As CLS_CONCEPTO

        Dim TablasISR As CLS_TABLAS_IMPUESTOS
        Dim itm As CLS_CONCEPTO
        Dim punitm As CLS_CONCEPTO

        Try

            MiConcepto = mCONCEPTOS
            Trabajador = mTRABAJADOR
            PeriodoISR = mPERIODO
            MiConceptoAnual = mCONCEPTOSANUALES

            ' A nonzero Cap3 counts as captured even when the Capturado flag is False.
            If MiConcepto.Item("21").Capturado = True Or MiConcepto.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(Trabajador, PeriodoISR, MiConcepto, MiConceptoAnual)
            Else
                'si se esta calculando un finiquito paga prima vacacional proporcional
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Trabajador, PeriodoISR, MiConcepto, MiConceptoAnual)
            End If



        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes aguinaldo 30 and splits it into exempt and taxable parts. A captured 30 takes Cap1,
    ''' or else Cap2, as an amount. Otherwise, F09 uses a looked-up day count, and any other
    ''' ClaveFiniquito prorates PrestacionAguinaldo over the days worked in the termination year,
    ''' less counted absences. The exempt limit is SalarioMin × 30 minus the exempt aguinaldo
    ''' already accumulated in the year, and the taxable excess goes to PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim DiasTrab As Integer
        Dim FactoresDif As DataTable

        Dim Aguinaldo As Double
        Dim AnosLab As Integer
        Dim FACTOR_DIAS_LABORALES As Double
        Dim NoTrab As Integer
        Dim MontoIngreso As DateTime
        Dim PeriodoActivo As CLS_PERIODO
        Dim AguinaldoImporte As Double
        Dim Trabajador As CLS_TRABAJADOR
        Dim dtAUSENTISMOS As DataTable
        Dim ausentismosrows() As DataRow
        Dim dias_a_descontar_por_ausentismos As Integer
        Dim StrFiltro As String
        Dim FactoresDr As DataRow
        Dim FechaAnual As DateTime
        Dim TrabajadoresInfonavitxMes As Integer
        Dim LimiteExentoAuGINALDO As Double

        Try

            MiConcepto = mCONCEPTOS
            Trabajador = mTRABAJADOR
            PeriodoActivo = mPERIODO

            'CAPTURA DE AGUINALDO PROPORCIONAL.
            'cuando el aguinaldo proporcional se captura se calcula calablemente si el acumulado se activa
            'PARA CAPTURAR EL AGUINALDO PROPORCIONAL TIENES QUE ACTIVAR EL ACUMULADO ANUAL DESDE ADMINISTRACION/OTROS/CONTROL DE ACUMULADOS
            If MiConcepto.Item("30").Capturado = True Then
                If MiConcepto.Item("30").Cap1 <> 0 Then
                    ' Captured Cap1 and Cap2 are both amounts here, so, unlike in 20A, Cap1 is not
                    ' multiplied by SueldoDiario.
                    MiConcepto.Item("30").Total = MiConcepto.Item("30").Cap1
                ElseIf MiConcepto.Item("30").Cap2 <> 0 Then
                    MiConcepto.Item("30").Total = MiConcepto.Item("30").Cap2
                Else
                    MiConcepto.Item("30").Total = 0
                End If
            Else


                'si es una liquidacion puede ser que tenga que calcular el aguinaldo proporcional
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    ' The window starts on 1 January of the year of the termination date.
                    FechaAnual = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                    'si la fecha de ingreso es menos al 01/01 del año de liquidacion se considera 01/01
                    If mFINIQUITO.FechaIngreso >= FechaAnual Then
                        FechaAnual = mFINIQUITO.FechaIngreso
                    End If

                    'CONSIDERAR LOS AUSENTISMOS DE FALTAS O ALGO PARA QUE NO SUMEN LOS DIAS DE FALTAS PENDIENTES PARA PAGAR
                    '*************************************************************************************
                    'obtener el numero de dias de los ausentismos, para restarlo de los dias de aguinaldo proporcional
                    dtAUSENTISMOS = Trabajador.GetAusentismos
                    ' Absence rows of types F, P, X and S between the window start and FechaBaja
                    ' each count as one day to deduct. With no absence table, the deduction stays
                    ' at 0. Dates inside the #…# literals are written month first, the order
                    ' DataTable.Select expressions read them in.
                    If Not dtAUSENTISMOS Is Nothing Then
                        StrFiltro = "(fecha_ausentismo>=#" & Format(FechaAnual, "MM/dd/yyyy") & _
                                    "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & "(tipo_ausentismo IN ('F','P','X','S'))"

                        ausentismosrows = dtAUSENTISMOS.Select(StrFiltro)
                        dias_a_descontar_por_ausentismos = ausentismosrows.Length
                    End If
                    '*************************************************************************************

                    DiasTrab = DateDiff(DateInterval.Day, FechaAnual, mFINIQUITO.FechaBaja)

                    ' Absences are subtracted before the inclusive extra day is added. A window
                    ' with DateDiff 89 and 2 absences gives 89 − 2 + 1 = 88 days. A FechaBaja
                    ' before the window start gives 0 instead of a negative count.
                    DiasTrab = DiasTrab - dias_a_descontar_por_ausentismos

                    If mFINIQUITO.FechaBaja >= FechaAnual Then
                        DiasTrab = DiasTrab + 1
                    Else
                        DiasTrab = 0
                    End If

                    FACTOR_DIAS_LABORALES = Trabajador.PrestacionAguinaldo / 365

                    NoTrab = DiasTrab

                    ' With PrestacionAguinaldo 15 and SueldoDiario 400, 88 days give 15 / 365 × 88
                    ' ≈ 3.616 days in Cap1 and about 1446.58 in Total.
                    Aguinaldo = FACTOR_DIAS_LABORALES * NoTrab * Trabajador.SueldoDiario

                    MiConcepto.Item("30").Cap1 = FACTOR_DIAS_LABORALES * NoTrab
                    MiConcepto.Item("30").Total = Aguinaldo

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    'si tiene vacaciones proporcionales
                    AnosLab = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' As with the vacation lookup, integer division counts whole years only.
                    ' Fewer than one year is then raised to one.
                    AnosLab = AnosLab \ 365
                    AnosLab = Convert.ToInt32(Decimal.Truncate(AnosLab))
                    AnosLab = IIf(AnosLab <= 0, 1, AnosLab)

                    NoTrab = 0

                    ' As with vacations, only the first row's AGUINALDO_DIF is used and DBNull
                    ' gives 0 days. A table with no rows throws into the Catch, which skips the
                    ' exempt split below.
                    FactoresDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AnosLab)

                    If Not FactoresDif Is Nothing Then
                        FactoresDr = FactoresDif.Rows(0)
                        NoTrab = IIf(Not IsDBNull(FactoresDr.Item("AGUINALDO_DIF")),
                                          FactoresDr.Item("AGUINALDO_DIF"), 0)
                    End If

                    ' NoTrab is an Integer, so a fractional AGUINALDO_DIF is rounded when
                    ' assigned, before it is multiplied by SueldoDiario.
                    MiConcepto.Item("30").Cap1 = NoTrab
                    MiConcepto.Item("30").Total = NoTrab * Trabajador.SueldoDiario
                End If
            End If

            'OBTIENE EL SALARIO MINIMO DEL AÑO VIGENTE
            LimiteExentoAuGINALDO = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)
            'sobre lo que se captura se agrega el acumulado del aguinaldo
            LimiteExentoAuGINALDO = LimiteExentoAuGINALDO - mANUALES.Item("EX30").AcumuladoAnual

            'que no salga negativo
            LimiteExentoAuGINALDO = IIf(LimiteExentoAuGINALDO < 0, 0, LimiteExentoAuGINALDO)

            ' The split runs on every path, captured or calculated. With SalarioMin 150 the limit
            ' is 4500; with 1000 already exempt in the year, it drops to 3500. So an aguinaldo of
            ' 5000 has 3500 exempt and adds 1500 to PGR2, while 1446.58 is all exempt.
            If MiConcepto.Item("30").Total > LimiteExentoAuGINALDO Then

                MiConcepto.Item("EX30").Total = LimiteExentoAuGINALDO
                MiConcepto.Item("PGR2").Total += (MiConcepto.Item("30").Total - MiConcepto.Item("EX30").Total)
                MiConcepto.Item("30").Exento = LimiteExentoAuGINALDO
                MiConcepto.Item("30").Gravado = MiConcepto.Item("30").Total - MiConcepto.Item("30").Exento
            Else
                'toda los total del aguinaldo
                MiConcepto.Item("EX30").Total = MiConcepto.Item("30").Total
                MiConcepto.Item("PGR2").Total += (MiConcepto.Item("30").Total - MiConcepto.Item("EX30").Total)
                MiConcepto.Item("30").Exento = MiConcepto.Item("30").Total
                MiConcepto.Item("30").Gravado = MiConcepto.Item("30").Total - MiConcepto.Item("30").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Deducciones"
    ''' <summary>
    ''' Sets indemnity 32 as days in Cap1 and an amount in Total, leaving the exempt split to
    ''' c_EXENTOS_INDEMNIZACION_. For a captured concept outside F05, Cap1 is days × SueldoDiario;
    ''' otherwise Cap2, then Cap3, is an amount. When not captured, the first nonzero of
    ''' AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias on the
    ''' CLS_FINIQUITO decides the days. F05 prices those days at Cap3 as the daily rate instead of
    ''' SueldoDiario.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mConcepto As CLS_CONCEPTO

        Try
            mConcepto = mCONCEPTOS.Item("32")
            ' ClaveFiniquito is compared here without Trim, so only an exact F05 selects the F05
            ' rules. A captured F05 settlement goes to the Else branch, where only Cap3 is read.
            If mConcepto.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    Else
                        If mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If

                    End If

                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' AntiguedadMonto is taken as the amount, and Cap1 is back-computed as
                        ' days: 36000 with SueldoDiario 400 gives 90 days. Months count as 30 days
                        ' each, so 3 months give the same 90 days and 36000.
                        mConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        mConcepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mConcepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mConcepto.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mConcepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        mConcepto.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mConcepto.Cap1 = mFINIQUITO.AntiguedadDias
                        ' If none of the four figures is nonzero, Cap1 and Total keep the values
                        ' they already had.
                        mConcepto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' In the F05 branch, Cap3 serves as both divisor and daily rate, so it has
                        ' to hold the rate for these amounts to mean anything.
                        mConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / mConcepto.Cap3
                        mConcepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mConcepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mConcepto.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mConcepto.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mConcepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        mConcepto.Total = mFINIQUITO.IndeminizacionDias * mConcepto.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mConcepto.Cap1 = mFINIQUITO.AntiguedadDias
                        mConcepto.Total = mFINIQUITO.AntiguedadDias * mConcepto.Cap3
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 32A as a day figure in Cap1 and an amount in Total, adds the total to PGR3, and leaves
    ''' the exempt split to c_EXENTOS_INDEMNIZACION_. A captured 32A takes Cap1, or else Cap2, as an
    ''' amount. Otherwise, the amount is calculated for F03 settlements. It is calculated again,
    ''' with the same formula, whenever the worker's Antiguedad is 15 or more, and that second
    ''' result overwrites the first.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim SueldoTopado As Double
        Dim Antiguedad As Double
        Dim PagoTotalporAntiguedad As Double
        Dim SalarioMin As Double
        Dim Dirigente As Boolean
        Dim Trabajador As CLS_TRABAJADORc
        Dim PeriodoActivo As CLS_PERIODO
        Dim Proporcion As Double
        Dim FACTOR_DIAS_LABORALES As Double
        Dim AnosLaborados As Integer
        Dim DiasTrab As Double
        Dim AcumuladoProporcional As Double
        Dim MiCont As Integer

        Try
            MiConcepto = mCONCEPTOS
            SalarioMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            'esta es la indemnizacion de 20 diaspagados por cada año trabajado en el finiquito F03
            'en sus primeros 15 años de servicio
            '*******************************************************************************************
            If mCONCEPTOS.Item("32A").Capturado Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    'CALCULAR EL PROPORCIONAL
                    'hay que validar el 0.5
                    AcumuladoProporcional = mFINIQUITO.AntiguedadDias
                    AcumuladoProporcional = AcumuladoProporcional / 365
                    ' AntiguedadDias / 365 is rounded up to the next whole year when its fraction
                    ' is 0.49 or more. Otherwise it keeps its fraction rather than being
                    ' truncated. So 2005 days is 5.493 and becomes 6, while 1900 days stays 5.205.
                    If (AcumuladoProporcional - Decimal.Truncate(AcumuladoProporcional)) >= 0.49 Then
                        AcumuladoProporcional = Decimal.Add(Decimal.Truncate(AcumuladoProporcional), 1)
                    Else
                        AcumuladoProporcional = mFINIQUITO.AntiguedadDias / 365
                    End If

                    'datos de 20 por mes
                    mCONCEPTOS.Item("32A").Cap1 = AcumuladoProporcional * (mTRABAJADOR.Antiguedad * 365)
                    ' Cap1 is that year figure times the worker's Antiguedad × 365, and Total
                    ' prices Cap1 at SueldoDiario.
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If

                'solo si es mayor a 15 años de antiguedad. calculo de indemnizacion de 20 dias por año trabajado
                'este porcentaje solo se calcula en el mes de liquidacion NOMINAS FINALES
                If mTRABAJADOR.Antiguedad >= 15 Then

                    'CALCULAR EL PROPORCIONAL
                    'hay que validar el 0.5
                    AcumuladoProporcional = mFINIQUITO.AntiguedadDias
                    AcumuladoProporcional = AcumuladoProporcional / 365
                    If (AcumuladoProporcional - Decimal.Truncate(AcumuladoProporcional)) >= 0.49 Then
                        AcumuladoProporcional = Decimal.Add(Decimal.Truncate(AcumuladoProporcional), 1)
                    Else
                        AcumuladoProporcional = mFINIQUITO.AntiguedadDias / 365
                    End If

                    'dato de 20 por mes
                    mCONCEPTOS.Item("32A").Cap1 = (AcumuladoProporcional * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If
            End If


            ' PGR3 receives 32A on every path. That includes a captured 32A and one where neither
            ' condition applied and Total kept its earlier value.
            MiConcepto.Item("PGR3").Total += MiConcepto.Item("32A").Total

            'CAMBIOS DE UNA DEDUCCION A UNA PERCEPCION
            '*****************************************************************
            mCONCEPTOS.Item("32A").Exento = 0
            ' Exento is reset to zero here, so Gravado equals Total until c_EXENTOS_INDEMNIZACION_
            ' runs and replaces both.
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            '*******************************************************************************************


        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For retirement gratification 32B, a captured Cap1, or else Cap2, is the amount; otherwise
    ''' Total is left as already set. Whatever Total holds is then added to PGR2 and treated as
    ''' fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim Grati_Ret As CLS_CONCEPTO

        Try

            MiConcepto = mCONCEPTOS
            'GRATIFICACION AL RETIRO
            '*******************************************************************************************************
            If mCONCEPTOS.Item("32B").Capturado = True Then
                If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                Else
                    mCONCEPTOS.Item("32B").Total = 0
                End If
            End If

            'GRATIFICACION AL RETIRO
            '*******************************************************************************************************
            With MiConcepto
                Grati_Ret = .Item("PGR2")
                Grati_Ret.Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

            '*******************************************************************************************************

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Sets seniority premium 33 with a daily rate capped at twice gPARAMS02.SalarioMinimoZona,
    ''' rather than the GetSalarioMinimo_ value the other concepts use. A captured Cap1 is a day
    ''' count at the capped rate, and a captured Cap2 is an amount. Otherwise, for F03 and again for
    ''' Antiguedad 15 or more, Total is capped rate × PrimaAntiguedad × the rounded years of
    ''' mFINIQUITO.Antiguedad, and Cap1 stores PrimaAntiguedad. No PGR total is touched; Exento and
    ''' Gravado come later from c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim SueldoTopado As Double
        Dim Antiguedad As Double
        Dim PagoTotalporAntiguedad As Double


        Dim SalarioMin As Double

        Try

            SalarioMin = gPARAMS02.SalarioMinimoZona

            '*******************************************************************************************************
            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then

                    ' With SalarioMin 150 the rate cap is 300. SueldoDiario 400 is priced at 300,
                    ' while SueldoDiario 250 is priced at 250.
                    If mTRABAJADOR.SueldoDiario > (SalarioMin * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SalarioMin * 2)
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

                    Antiguedad = mFINIQUITO.Antiguedad
                    'hay que validar el 0.5
                    If (Antiguedad - Decimal.Truncate(Antiguedad)) >= 0.49 Then
                        ' Years round up when the fraction is 0.49 or more and are truncated
                        ' otherwise; 32A, by contrast, keeps the fraction. So 5.49 becomes 6 and
                        ' 5.3 becomes 5.
                        Antiguedad = Decimal.Add(Decimal.Truncate(Antiguedad), 1)
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If

                    If mTRABAJADOR.SueldoDiario > (SalarioMin * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' With the 300 cap, PrimaAntiguedad 12 and 6 rounded years, Total is 300 ×
                        ' 12 × 6 = 21600.
                        mCONCEPTOS.Item("33").Total = (SalarioMin * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If

                'solo si es mayor a 15 años de antiguedad
                If mTRABAJADOR.Antiguedad >= 15 Then

                    ' This block repeats the F03 calculation with identical inputs, so an F03
                    ' worker with 15 or more years ends with the same figures.
                    Antiguedad = mFINIQUITO.Antiguedad
                    'hay que validar el 0.5
                    If (Antiguedad - Decimal.Truncate(Antiguedad)) >= 0.49 Then
                        Antiguedad = Decimal.Add(Decimal.Truncate(Antiguedad), 1)
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If

                    If mTRABAJADOR.SueldoDiario > (SalarioMin * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (SalarioMin * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
            End If
            '*******************************************************************************************************

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Provisiones"

    ''' <summary>
    ''' For concept 40B, a captured Cap1 is the amount; otherwise Total is left as it is. Whatever
    ''' Total holds is added to PGR1 and treated as fully taxable. p_41C_PREMIO_ASISTENCIA_CC_FIN_
    ''' runs later in ProcesarCalculoFiniquito and may overwrite 40B's Total after this addition.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Premio_Puntual As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADORc
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim PrimaVacacional As CLS_CONCEPTO

        Dim Factor As Integer

        Try

            MiConcepto = mCONCEPTOS
            Trabajador = mTRABAJADOR
            If MiConcepto.Item("40B").Capturado = True Then
                MiConcepto.Item("40B").Total = MiConcepto.Item("40B").Cap1
            End If

            With MiConcepto
                Premio_Puntual = .Item("PGR1")
                Premio_Puntual.Total += .Item("40B").Total
                ' No se indica que concepto va en el exento.... se asume que va en uno de 0
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' For concept 41A, a captured Cap2 amount wins over Cap1. Any Total, captured or already
    ''' present, is added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Premio_Asist As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADORc
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            MiConcepto = mCONCEPTOS
            Trabajador = mTRABAJADOR
            If MiConcepto.Item("41A").Capturado = True Then


                'CAPTURADOS
                If MiConcepto.Item("41A").Cap2 <> 0 Then
                    MiConcepto.Item("41A").Total = MiConcepto.Item("41A").Cap2

                Else
                    MiConcepto.Item("41A").Total = MiConcepto.Item("41A").Cap1
                End If
                ' 53E only receives the amount when 41A is captured; otherwise 53E is not touched
                ' here.
                MiConcepto.Item("53E").Total = MiConcepto.Item("41A").Total
            End If

            With MiConcepto
                Premio_Asist = .Item("PGR1")
                Premio_Asist.Total += .Item("41A").Total

                ' No se indica que concepto va en el exento.... se asume que va en uno de 0
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 41C prices a captured Cap1 at SueldoDiario and copies the result into 40B as fully
    ''' taxable. PGR1 receives 41C's total, not the copy in 40B, so the amount enters PGR1 through
    ''' 41C.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Premio_Asist As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADORc
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            MiConcepto = mCONCEPTOS
            Trabajador = mTRABAJADOR
            If MiConcepto.Item("41C").Capturado = True Then

                MiConcepto.Item("41C").Total = MiConcepto.Item("41C").Cap1 * Trabajador.SueldoDiario
                MiConcepto.Item("40B").Total = MiConcepto.Item("41C").Total

                ' No se indica que concepto va en el exento.... se asume que va en 40B
                MiConcepto.Item("40B").Exento = 0
                MiConcepto.Item("40B").Gravado = MiConcepto.Item("40B").Total - MiConcepto.Item("40B").Exento

            End If

            With MiConcepto
                Premio_Asist = .Item("PGR1")
                Premio_Asist.Total += .Item("41C").Total

                ' No se indica que concepto va en el exento.... se asume que va en uno de 0
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Settles savings fund 44, all of it exempt, and writes the exempt amount to EX44. When
    ''' captured, it takes the first nonzero of Cap1, Cap2 and Cap3. Otherwise it is the 54 balance
    ''' plus this period's 42 total: a balance of 5000 and a 42 of 200 give 5200 in Total, Exento
    ''' and EX44.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
            Dim FeBonoEx As CLS_CONCEPTO

            With mCONCEPTOS.Item("44")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    .Exento = .Total

                    mCONCEPTOS.Item("EX44").Total = .Exento

                Else
                    ' With no 54 balance, Total and Exento are not reset, so 42 is added to the
                    ' values they already held.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If

                    'se le agrega lo ahorrado del periodo al fondo ahorro acumulado total
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same rules as p_44_LiquidacionFondoAhorroTrabajador, but for concept 44A with
    ''' the 54A balance. Both of its branches add to EX44 instead of replacing it, so it has to run
    ''' after that method for EX44 to end with both exempt amounts.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
            Dim FeBonoEx As CLS_CONCEPTO


            With mCONCEPTOS.Item("44A")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    .Exento = .Total

                    ' Adding here keeps the EX44 value set by
                    ' p_44_LiquidacionFondoAhorroTrabajador, as the calculated branch below
                    ' also does.
                    mCONCEPTOS.Item("EX44").Total += .Exento

                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If

                    'se le agrega lo ahorrado del periodo al fondo ahorro acumulado total
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total += .Exento

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets vales 45. It derives a day count DiasPagar, a limit SalAnual of
    ''' gPARAMS02.SalarioMinimoZona per such day, and the amount. Then, unless Cap2 is set, it
    ''' splits the amount into an exempt EX49 part and a taxable PGR1 part against that limit, net
    ''' of the month's accumulated 45.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim VacasPorDia As Double
        Dim Trabajadores As Double
        Dim SalarioMin As Double
        Dim SalAnual As Double
        Dim DiasPagar As Integer
        Dim FactorMes As Double
        Dim Vales As Double
        Dim Exento As Double
        Dim TablasISR As CLS_TABLAS_IMPUESTOS

        ' se usan estas variables para el calculo parcial de lo exento
        Dim AcumuladoExento As Double
        Dim VALOR_VALES As Double

        Dim Trabajador As CLS_TRABAJADORc
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim MiConcepto49 As CLS_COLLECTION_CONCEPTOS
        Dim ValesDespensa As CLS_CONCEPTO
        Dim Exentos As CLS_CONCEPTO
        Dim AcumuladoTotal As Double
        Try

            MiConcepto = mCONCEPTOS
            MiConcepto49 = mANUALES

            'FILTRA LOS TRABAJADORES DEBAJA
            'DE  CERO QUE SE NECESTIAN PARA EL CALCULO
            '**********************************************************************
            Trabajadores = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
            Trabajadores += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
            '**********************************************************************

            If MiConcepto.Item("DVIG").Total <> 0 And MiConcepto.Item("DNOM").Total = 0 Then
                DiasPagar = MiConcepto.Item("DVIG").Total

            ElseIf MiConcepto.Item("DVIG").Total = 0 And MiConcepto.Item("DNOM").Total <> 0 Then
                DiasPagar = MiConcepto.Item("DNOM").Total

            ElseIf MiConcepto.Item("DVIG").Total <> 0 And MiConcepto.Item("DNOM").Total <> 0 Then
                DiasPagar = MiConcepto.Item("DNOM").Total

            End If

            DiasPagar = DiasPagar + MiConcepto.Item("SEPD").Total + MiConcepto.Item("DPEND").Total

            SalarioMin = gPARAMS02.SalarioMinimoZona
            SalAnual = SalarioMin * 30

            ' SalAnual = SalarioMin × 30 / 30 × DiasPagar, which is SalarioMin per day. For
            ' example, 150 and 10 days give 1500.
            SalAnual = SalAnual / 30 * DiasPagar

            FactorMes = 0

            ' Total is zeroed before the amount is derived, so an exception before the assignment
            ' further down leaves 45 at 0.
            MiConcepto.Item("45").Total = FactorMes

            If MiConcepto.Item("45").Capturado = True Then
                FactorMes = MiConcepto.Item("45").Cap1
            Else
                ' Only the first letter of TipoTrabajador selects the rate: S picks
                ' ValesDespensaSp, and anything else picks ValesDespensaCp. SueldoDiario 400, 10
                ' days and a rate of 0.1 give 400.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    VALOR_VALES = gPARAMS02.ValesDespensaSp
                Else
                    VALOR_VALES = gPARAMS02.ValesDespensaCp
                End If

                FactorMes = mTRABAJADOR.SueldoDiario * DiasPagar * VALOR_VALES
            End If

            ' 45.Total holds FactorMes before the limit check below is applied, and the exempt
            ' calculation reads 45.Total.
            MiConcepto.Item("45").Total = FactorMes
            ' A nonzero Cap2, or an amount of zero, skips the split entirely. In that case EX49,
            ' EXEN, PGR1 and 45's Exento and Gravado are left untouched.
            If FactorMes <> 0 And MiConcepto.Item("45").Cap2 = 0 Then
                If SalAnual > 0 Then
                    If FactorMes + MiConcepto49.Item("45").AcumuladoMensual > SalAnual Then
                        FactorMes = SalAnual
                    End If
                End If

                If FactorMes - Decimal.Truncate(FactorMes) > 0.5 Then
                    FactorMes = Decimal.Add(Decimal.Truncate(FactorMes), 1)
                Else
                    FactorMes = Decimal.Truncate(FactorMes)
                End If

                ' All of 45 is exempt while it plus the month's accumulated 45 stays within the
                ' limit; otherwise the exempt part is what is left of the limit after the month's
                ' accumulated 45. With 600 and nothing accumulated against a limit of 1500, all
                ' 600 is exempt.
                Exento = IIf(MiConcepto.Item("45").Total + MiConcepto49.Item("45").AcumuladoMensual <= SalAnual, _
                             MiConcepto.Item("45").Total, Math.Max(SalAnual - MiConcepto49.Item("45").AcumuladoMensual, 0))


                'como se iba a calcular solo cuando se acumulabla proyección mensual hay que darles salida a las 
                'percepciones gravadas y lo exento de vales en el mes de calculo
                '*************************************************************************************************************
                MiConcepto.Item("EX49").Total = Exento
                ' EX49 is the exempt figure for 45 and is added to EXEN, while the taxable rest of
                ' 45 goes to PGR1. With a 1500 limit, 1300 already accumulated and 600 now, EX49
                ' is 200 and PGR1 gains 400.
                MiConcepto("EXEN").Total += MiConcepto.Item("EX49").Total
                MiConcepto("PGR1").Total += MiConcepto.Item("45").Total - MiConcepto.Item("EX49").Total

                ' 45's Exento matches EX49, and its Gravado is the rest of 45's Total.
                MiConcepto.Item("45").Exento = Exento
                MiConcepto.Item("45").Gravado = MiConcepto.Item("45").Total - MiConcepto.Item("45").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets complement 45A. It is zeroed first, and only a captured concept yields an amount:
    ''' either the Cap2 amount, or Cap1 prorated over this period's days and capped at SalarioMin ×
    ''' 30 rounded to whole units. The total is added to PGR1 and is fully taxable, so when 45A is
    ''' not captured it adds 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'prorrateo de vales de despensa
        Dim MiAcumuladoMensual As CLS_COLLECTION_CONCEPTOS
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim DiasVac As Double
        Dim Periodo As CLS_PERIODO
        Dim Dias_del_mes As Double
        Dim DiasTrab As Double
        Dim AcumuladoGravado As Double
        Dim AcumuladoExento As Double
        Dim SalarioMin As Double
        Dim SalAnual As Double
        Dim CalcularProporcional As Boolean
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Periodo = mPERIODO
            Trabajador = mTRABAJADOR

            MiConcepto = mCONCEPTOS
            MiAcumuladoMensual = mANUALES
            MiConcepto.Item("45A").Total = 0
            Trabajador.LoadKardexBasico()

            Dias_del_mes = DateTime.DaysInMonth(DateAndTime.Year(Periodo.FechaInicial), DateAndTime.Month(Periodo.FechaInicial))
            ' The period's days are DVIG + DVAC + SEPD + DPEND, less DAUS, plus DIASO. The same
            ' sum over the month's accumulated values is built into DiasVac.
            DiasTrab = MiConcepto.Item("DVIG").Total + MiConcepto.Item("DVAC").Total + _
                       MiConcepto.Item("SEPD").Total + MiConcepto.Item("DPEND").Total

            'SE RESTAN FALTAS INJUSTIFICADAS
            DiasTrab = DiasTrab - MiConcepto.Item("DAUS").Total
            DiasTrab += MiConcepto.Item("DIASO").Total
            'DIAS ACUMULADO****************************************
            DiasVac = MiAcumuladoMensual.Item("DVIG").AcumuladoMensual + MiAcumuladoMensual.Item("DVAC").AcumuladoMensual + _
                      MiAcumuladoMensual.Item("SEPD").AcumuladoMensual + MiAcumuladoMensual.Item("DPEND").AcumuladoMensual


            'SE RESTAN FALTAS INJUSTIFICADAS
            DiasVac = DiasVac - MiAcumuladoMensual.Item("DAUS").AcumuladoMensual
            DiasVac += MiAcumuladoMensual.Item("DIASO").AcumuladoMensual
            'DIAS ACUMULADO****************************************
            Dias_del_mes = DiasTrab + DiasVac

            SalarioMin = GetSalarioMinimo_(Trabajador, Periodo)
            SalAnual = SalarioMin * 30
            ' Rounding gives a whole-unit cap: SalarioMin 148.33 × 30 = 4449.9, which becomes
            ' 4450.
            SalAnual = Math.Round(SalAnual, 0)

            If MiConcepto.Item("45A").Capturado Then
                'caLO saco propocional
                If MiConcepto.Item("45A").Cap2 <> 0 Then
                    MiConcepto.Item("45A").Total = MiConcepto.Item("45A").Cap2
                Else
                    ' Cap1 is a 30-day figure prorated to DiasTrab. For example, 3000 with 12 days
                    ' gives 1200, which is below a cap of 4500.
                    MiConcepto.Item("45A").Total = (MiConcepto.Item("45A").Cap1 / 30) * DiasTrab
                    If MiConcepto.Item("45A").Total > SalAnual Then
                        MiConcepto.Item("45A").Total = SalAnual
                    End If
                End If

            End If

            MiConcepto.Item("PGR1").Total += MiConcepto.Item("45A").Total

            'SE HACE ESTA ASIGNACION PORQEU EN EL REPORTE EN LA COLUMNA DE EXENTO SOLO VA EN DESCUENTO DEDUCIBLE Y NO VA POR CONCEPTO
            mCONCEPTOS.Item("45A").Exento = 0
            mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Deducciones"


    ''' <summary>
    ''' For concept 49Y, a captured value is the first nonzero of Cap1, Cap2 and Cap3. Otherwise
    ''' Total is the 64 balance when one exists; with no 64 balance and no capture, Total keeps its
    ''' value. No exempt or PGR totals are touched.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim MiConcepto As CLS_CONCEPTO
        Dim MiConceptos As CLS_COLLECTION_CONCEPTOS

        Try

            MiConcepto = mCONCEPTOS.Item("49Y")
            MiConceptos = mCONCEPTOS

            If MiConcepto.Capturado = True Then
                If MiConcepto.Cap1 <> 0 Then
                    MiConcepto.Total = MiConcepto.Cap1
                ElseIf MiConcepto.Cap2 <> 0 Then
                    MiConcepto.Total = MiConcepto.Cap2

                ElseIf MiConcepto.Cap3 <> 0 Then
                    MiConcepto.Total = MiConcepto.Cap3

                Else
                    MiConcepto.Total = 0
                End If


            Else
                If Not mSALDOS.Item("64") Is Nothing Then
                    MiConcepto.Total = mSALDOS("64").Saldo

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 49Z only changes when captured: it takes the first nonzero of Cap1, Cap2 and Cap3,
    ''' or zero if all are zero.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim MiConcepto As CLS_CONCEPTO
        Dim MiConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            MiConcepto = mCONCEPTOS.Item("49Z")
            MiConceptos = mCONCEPTOS


            If MiConcepto.Capturado = True Then
                If MiConcepto.Cap1 <> 0 Then
                    MiConcepto.Total = MiConcepto.Cap1
                ElseIf MiConcepto.Cap2 <> 0 Then
                    MiConcepto.Total = MiConcepto.Cap2

                ElseIf MiConcepto.Cap3 <> 0 Then
                    MiConcepto.Total = MiConcepto.Cap3

                Else
                    MiConcepto.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the period's ISR as 51, or a negative balance as 51A, by taxing month-to-date
    ''' taxable income and subtracting what was already accumulated. The base is PGR1 plus the
    ''' month's accumulated PGR1, or just a captured PGR1 Cap1. The tax uses the bracket from
    ''' GetTablaImpuestos113, and the credit uses the CuotaFija from GetTablaImpuestos115, each less
    ''' its monthly accumulation. ProcesarCalculoFiniquito calls it when
    ''' gPARAMS02.ISPTProyectaPeriodo is 1 or 3, after the PGR totals are built.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim PagoISPT As CLS_CONCEPTO
        Dim MiConceptos As CLS_COLLECTION_CONCEPTOS
        Dim FantSubsidio As Double
        Dim MiAcumuladoMensual As CLS_COLLECTION_CONCEPTOS

        Dim CreditoSalarial As Double
        Dim SubsidioSalarial As Double
        Dim NetoPagar As Double
        Dim CreditoSal As Double
        Dim PagoIsptto As Double
        Dim Subsidio As Double

        Dim TablasImpuesosGravado As CLS_TABLAS_IMPUESTOS
        Dim TablasImpuestosExento As CLS_TABLAS_IMPUESTOS
        Dim TablasImpuestosCredito As CLS_TABLAS_IMPUESTOS

        Dim Periodo As CLS_PERIODO
        Dim CasosPendientes As Integer
        Dim mConcepto As CLS_CONCEPTO
        Dim ImpuestoEspecial As Double

        Dim Gravado As Double
        Dim sumExcedente As Double
        Dim dblSubsidio As Double
        Dim subsidioProyectado As Double
        Dim ISPT_FONACOT As Double

        Dim DiasTrab As Double


        'agregado para obtener el excedente
        Dim ImporteGravado As Double
        Dim LimiteInferior As Double
        Dim ImporteExcedente As Double
        Dim PorcentajeExcedente As Double
        Dim CuotaFija As Double
        Dim Trabajador As CLS_TRABAJADORc

        Try


            Trabajador = mTRABAJADOR
            MiConceptos = mCONCEPTOS
            Periodo = mPERIODO
            MiAcumuladoMensual = mANUALES

            CasosPendientes = Periodo.SecuenciasMes - Periodo.SecuenciaActual + 1

            ' DiasTrab is only used to prorate a negative result into 51A.
            DiasTrab = MiConceptos.Item("DVIG").Total + _
                            MiConceptos.Item("DVAC").Total + _
                            MiConceptos.Item("SEPD").Total + _
                            MiConceptos.Item("DPEND").Total

            If CasosPendientes <= 0 Then
                CasosPendientes = 1
            End If

            'PERCEPCIONES GRAVADA Y EXENTAS
            'PARA CALCULAR EL ISR PROYECTADO
            '*******************************************************************
            If MiConceptos.Item("PGR1").Capturado = True Then
                ' A captured PGR1 replaces the computed total and is used on its own, without
                ' adding the month's accumulated PGR1.
                MiConceptos.Item("PGR1").Total = MiConceptos.Item("PGR1").Cap1
                ImporteGravado = MiConceptos.Item("PGR1").Total
            Else
                ImporteGravado = MiConceptos.Item("PGR1").Total + MiAcumuladoMensual.Item("PGR1").AcumuladoMensual
            End If

            ' All the tables are selected by the same month-to-date taxable amount.
            TablasImpuesosGravado = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImporteGravado)
            TablasImpuestosExento = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImporteGravado)
            TablasImpuestosCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImporteGravado)
            '*******************************************************************

            'ISR EN SUELDOS MENSUAL
            '*********************************************************************
            If MiConceptos.Item("IMP1").Capturado = True Then
                MiConceptos.Item("IMP1").Total = MiConceptos.Item("IMP1").Cap1
            Else
                LimiteInferior = TablasImpuesosGravado.LimiteInferior
                CuotaFija = TablasImpuesosGravado.CuotaFija
                PorcentajeExcedente = (TablasImpuesosGravado.Excedente / 100)
                ' Tax = (base − LimiteInferior) × Excedente / 100 + CuotaFija. For example, base
                ' 10000, LimiteInferior 7000, Excedente 20 and CuotaFija 500 give 1100; with 300
                ' already accumulated in IMP1, the period's IMP1 is 800.
                dblSubsidio = ((ImporteGravado - LimiteInferior) * PorcentajeExcedente) + CuotaFija
                'le resta el ISR acumulado
                MiConceptos.Item("IMP1").Total = dblSubsidio - MiAcumuladoMensual.Item("IMP1").AcumuladoMensual
            End If

            If MiConceptos.Item("CRED").Capturado = True Then
                MiConceptos.Item("CRED").Total = MiConceptos.Item("CRED").Cap1
            Else
                subsidioProyectado = TablasImpuestosCredito.CuotaFija
                ' The credit is the table's CuotaFija less the CRED accumulated in the month, so
                ' when the accumulation equals that CuotaFija, the period's CRED is 0.
                MiConceptos.Item("CRED").Total = subsidioProyectado - MiAcumuladoMensual.Item("CRED").AcumuladoMensual
            End If

            'SE CALCULA EL ISR DE FONACOT
            '*********************************************************************************
            ISPT_FONACOT = MiConceptos.Item("IMP1").Total - MiConceptos.Item("CRED").Total


            ' A positive net goes to 51 and clears 51A. A zero or negative net clears 51 and goes
            ' to 51A, prorated to the period's days over 30, so −150 with 10 days gives −50.
            If ISPT_FONACOT > 0 Then
                MiConceptos.Item("51").Total = ISPT_FONACOT
                MiConceptos.Item("51A").Total = 0
            Else
                MiConceptos.Item("51").Total = 0
                ISPT_FONACOT = (ISPT_FONACOT / 30) * DiasTrab
                MiConceptos.Item("51A").Total = ISPT_FONACOT
            End If
            '********************************************************************************
            '*******************************************************************************

            'SE CAPTURO EL IMPUESTO DIARIO
            If MiConceptos.Item("51").Capturado = True Then
                ' Captured 51 and 51A override the computed values, and each clears the other. 51A
                ' is checked last, so if both are captured, 51A keeps its Cap1 and 51 ends at 0.
                MiConceptos.Item("51").Total = MiConceptos.Item("51").Cap1
                MiConceptos.Item("51A").Total = 0
            End If

            'SE CAPTURO EL IMPUESTO SEMANAL
            If MiConceptos.Item("51A").Capturado = True Then
                MiConceptos.Item("51A").Total = MiConceptos.Item("51A").Cap1
                MiConceptos.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 53 mirrors perception 45: a captured Cap1 amount, or otherwise 45's Total floored
    ''' at 0. It reads 45 as left by p_45_ValesDespensa_FIN, so it has to run after that method.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim VacasPorDia As Double
        Dim Vales As Double
        Dim Trabajador As CLS_TRABAJADORc
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS

        Try

            MiConcepto = mCONCEPTOS

            If MiConcepto.Item("53").Capturado = True Then
                MiConcepto.Item("53").Total = MiConcepto.Item("53").Cap1
            Else
                If MiConcepto.Item("45").Total < 0 Then
                    MiConcepto.Item("53").Total = 0
                Else
                    MiConcepto.Item("53").Total = MiConcepto.Item("45").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' For return 54B, a captured value is the first nonzero of Cap1, Cap2 and Cap3. Otherwise,
    ''' when a 54 balance exists, Total is the 54 balance + the 54A balance (0 if absent) + twice
    ''' this period's 42 − the annual accumulated 54B. For example, 5000 + 5000 + 2 × 200 − 1000
    ''' gives 9400. Without a 54 balance, Total keeps its value.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Dim AcumuladoDevFondoAhorro As Double
        Dim DevFondoAhorro As CLS_CONCEPTO
        Dim MiConceptos As CLS_COLLECTION_CONCEPTOS

        Try

            AcumuladoDevFondoAhorro = mANUALES.Item("54B").AcumuladoAnual


            DevFondoAhorro = mCONCEPTOS.Item("54B")
            MiConceptos = mCONCEPTOS

            If DevFondoAhorro.Capturado Then

                If DevFondoAhorro.Cap1 <> 0 Then
                    DevFondoAhorro.Total = DevFondoAhorro.Cap1
                ElseIf DevFondoAhorro.Cap2 <> 0 Then
                    DevFondoAhorro.Total = DevFondoAhorro.Cap2

                ElseIf DevFondoAhorro.Cap3 <> 0 Then
                    DevFondoAhorro.Total = DevFondoAhorro.Cap3

                Else
                    DevFondoAhorro.Total = 0

                End If

            Else
                If Not mSALDOS.Item("54") Is Nothing Then

                    'ACUMULADO DE FONDO DE AHORRO (54,54A,54B) MENOS EL MISMO FONDO DE AHORRO AJUSTADO (54B)
                    DevFondoAhorro.Total = (mSALDOS("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + (MiConceptos.Item("42").Total * 2) - AcumuladoDevFondoAhorro)


                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets union dues 58: it is reset to 0 and calculated only when not captured and DVIG is
    ''' nonzero. The fixed gPARAMS02.CuotaSindicalMonto applies to category S workers outside the
    ''' listed company keys when that amount is nonzero. It also applies to every company 005 worker
    ''' outside branch 005, whatever the category. Other category S workers get a percentage in
    ''' company 003 or a top-up in company 009, and any other case leaves 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CuotaSindicalMin As Double
        Dim Cuota As Double

        Dim Trabajador As CLS_TRABAJADORc
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim MiAcumuladoMensual As CLS_COLLECTION_CONCEPTOS
        Try

            MiConcepto = mCONCEPTOS
            Periodo = mPERIODO
            Trabajador = mTRABAJADOR
            MiAcumuladoMensual = mANUALES
            CuotaSindicalMin = gPARAMS02.SalarioMinimoZona

            MiConcepto.Item("58").Total = 0

            If MiConcepto.Item("58").Capturado = True Then
                MiConcepto.Item("58").Total = MiConcepto.Item("58").Cap1
            Else
                If MiConcepto.Item("DVIG").Total <> 0 Then
                    '********************************************************************
                    'REGLA PARA AUTOMATIZAR EL CALCULO DE CUOTA SINDICAL

                    If (Trabajador.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And Trabajador.ClaveCompania.Trim <> "001" And Trabajador.ClaveCompania.Trim <> "002" And Trabajador.ClaveCompania.Trim <> "003" And Trabajador.ClaveCompania.Trim <> "004" And Trabajador.ClaveCompania.Trim <> "006" And Trabajador.ClaveCompania.Trim <> "012" And Trabajador.ClaveCompania.Trim <> "009") Or _
                       (Trabajador.ClaveCompania.Trim = "005" And Trabajador.ClaveSucursal.Trim <> "005") Then

                        MiConcepto.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    ElseIf Trabajador.CategoriaFactor.Trim = "S" Then
                        If Trabajador.ClaveCompania.Trim = "003" Then
                            ' SueldoDiario 400 × 0.03 × 7 DNOM days gives 84.
                            MiConcepto.Item("58").Total = Trabajador.SueldoDiario * 0.03 * MiConcepto.Item("DNOM").Total
                        End If

                        If Trabajador.ClaveCompania.Trim = "009" And MiConcepto.Item("DNOM").Total > 0 Then
                            ' Company 009 charges twice CuotaSindicalMonto, less the 58 already
                            ' accumulated in the month. For example, with a monto of 50 and 50
                            ' accumulated, 2 × 50 − 50 leaves 50.
                            MiConcepto.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - MiAcumuladoMensual.Item("58").AcumuladoMensual
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Applies concept 58A only for companies 009 and 012, category S, and at least one DNOM day. A
    ''' captured Cap1 is used; otherwise the amount is whatever brings the month's accumulated 58A
    ''' up to 69, so 40 accumulated gives 29. Once 69 or more is accumulated, or outside these
    ''' conditions, Total is not changed.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Trabajador As CLS_TRABAJADORc
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim MiANUALES As CLS_COLLECTION_CONCEPTOS

        Dim Periodo As CLS_PERIODO

        Try
            MiConcepto = mCONCEPTOS
            MiANUALES = mANUALES
            Periodo = mPERIODO
            Trabajador = mTRABAJADOR

            If Trabajador.ClaveCompania.Trim = "009" Or Trabajador.ClaveCompania.Trim = "012" Then
                If Trabajador.CategoriaFactor.Trim = "S" And MiConcepto.Item("DNOM").Total >= 1 Then
                    'LA COMPAÑIA NO PAGA EL SEGURO VIDA SOLO LA PARTE DE TRABAJADOR
                    If MiConcepto.Item("58A").Capturado = True Then
                        MiConcepto.Item("58A").Total = MiConcepto.Item("58A").Cap1
                    Else
                        If MiANUALES.Item("58A").AcumuladoMensual < 69 Then
                            MiConcepto.Item("58A").Total = 69 - MiANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same rules as d_58A_SEGURO_VIDA_CROC_FIN_, but for concept 58B with a monthly
    ''' amount of 5. So 3 accumulated gives 2, and 5 or more leaves Total unchanged.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Trabajador As CLS_TRABAJADORc
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim MiANUALES As CLS_COLLECTION_CONCEPTOS

        Dim Periodo As CLS_PERIODO

        Try
            MiConcepto = mCONCEPTOS
            MiANUALES = mANUALES
            Periodo = mPERIODO
            Trabajador = mTRABAJADOR

            If Trabajador.ClaveCompania.Trim = "009" Or Trabajador.ClaveCompania.Trim = "012" Then
                If Trabajador.CategoriaFactor.Trim = "S" And MiConcepto.Item("DNOM").Total >= 1 Then
                    If MiConcepto.Item("58B").Capturado = True Then
                        MiConcepto.Item("58B").Total = MiConcepto.Item("58B").Cap1
                    Else
                        If MiANUALES.Item("58B").AcumuladoMensual < 5 Then
                            MiConcepto.Item("58B").Total = 5 - MiANUALES.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 66 applies only when 56 has a nonzero Total; otherwise it is zeroed. When captured,
    ''' it takes the first nonzero of Cap1, Cap2 and Cap3. Otherwise it tops up the bimonthly
    ''' accumulated 66 to gPARAMS02.PolizaSeguroInfonavit: a policy of 30 with 10 accumulated gives
    ''' 20. ProcesarCalculoFiniquito calls it only when DVIG is positive and after
    ''' d_56_CreditoInfonavit, whose 56 it reads.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Trabajador As CLS_TRABAJADORc
        Dim DiasLab As Double
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim MiACUMULADO As CLS_COLLECTION_CONCEPTOS
        Dim Dia_mes As Double
        Dim Periodo As CLS_PERIODO
        Try


            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            MiConcepto = mCONCEPTOS

            MiACUMULADO = mANUALES


            If MiConcepto.Item("56").Total <> 0 Then
                If MiConcepto.Item("66").Capturado = True Then

                    If MiConcepto.Item("66").Cap1 <> 0 Then
                        MiConcepto.Item("66").Total = MiConcepto.Item("66").Cap1

                    ElseIf MiConcepto.Item("66").Cap2 <> 0 Then
                        MiConcepto.Item("66").Total = MiConcepto.Item("66").Cap2

                    ElseIf MiConcepto.Item("66").Cap3 <> 0 Then
                        MiConcepto.Item("66").Total = MiConcepto.Item("66").Cap3

                    Else
                        ' This branch is reached only when Cap1, Cap2 and Cap3 are all zero, so it
                        ' sets 0.
                        MiConcepto.Item("66").Total = MiConcepto.Item("66").Cap1

                    End If

                Else
                    If MiACUMULADO.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        ' Once the accumulated amount reaches the policy, the period adds nothing.
                        MiConcepto.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - MiACUMULADO.Item("66").AcumuladoBimestral
                    Else
                        MiConcepto.Item("66").Total = 0
                    End If
                End If

            Else
                MiConcepto.Item("66").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 99 takes a captured Cap1 and is otherwise left unchanged.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim DiasTrab As Double
        Dim Dia_mes As Double
        Dim Periodo As CLS_PERIODO
        Try

            MiConcepto = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Periodo = mPERIODO
            If MiConcepto.Item("99").Capturado = True Then
                MiConcepto.Item("99").Total = MiConcepto.Item("99").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Caudros comparativos"

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim Incapacidades As DataTable
        Dim FechaInicial As DateTime
        Dim FechaFinal As DateTime
        Dim Mes As Integer
        Dim Anno As Integer
        Dim Tipos As String
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim DiasINCA As Integer
        Dim ausentismosrows() As DataRow

        Dim StrFiltro As String
        Dim str As String

        Try

            Trabajador = mTRABAJADOR
            MiConcepto = mCONCEPTOS
            Periodo = mPERIODO

            Mes = 0
            Anno = 0
            DiasINCA = 0

            If MiConcepto.Item("DINCAP").Capturado = True Then
                MiConcepto.Item("DINCAP").Total = MiConcepto.Item("DINCAP").Cap1
            Else
                ' A TipoCorteIncapacidades of "A" selects the cut-off window FechaCorteInicial to
                ' FechaCorteFinal; any other value selects the period's own dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = Periodo.FechaCorteInicial
                    FechaFinal = Periodo.FechaCorteFinal
                Else
                    FechaInicial = Periodo.FechaInicial
                    FechaFinal = Periodo.FechaFinal
                End If


                ' The start moves to FechaUltimoMov only when that date lies inside the window;
                ' earlier or later movement dates leave the window as it is.
                If Trabajador.FechaUltimoMov >= FechaInicial And _
                        Trabajador.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = Trabajador.FechaUltimoMov
                End If

                'obtener las incapacidades del trabajador
                Incapacidades = Trabajador.GetAusentismos
                If Not Incapacidades Is Nothing Then
                    StrFiltro = "(fecha_ausentismo>=#" & Format(FechaInicial, "MM/dd/yyyy") & _
                                                           "#) AND (fecha_ausentismo<=#" & Format(FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                              "(tipo_ausentismo IN ('I'))"
                    ausentismosrows = Incapacidades.Select(StrFiltro)
                    DiasINCA = ausentismosrows.Length
                End If
                MiConcepto.Item("DINCAP").Total = DiasINCA
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts unjustified absences DIASF only when gPARAMS02.PagoVigencia is "NO" and the concept
    ''' is not captured. Otherwise a captured Cap1 is used, or DIASF is left unchanged. The count is
    ''' the number of rows in gdtFALTAS whose cve146 equals the worker's Clave, with no date filter.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim FechaInicial As DateTime
        Dim FechaFinal As DateTime
        Dim DiasFAL As Integer

        Dim ausentismosrows() As DataRow

        Dim StrFiltro As String
        Dim str As String
        Dim Periodo As CLS_PERIODO
        Dim Trabajador As CLS_TRABAJADORc
        Try

            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            MiConcepto = mCONCEPTOS

            DiasFAL = 0

            If MiConcepto.Item("DIASF").Capturado = True Then
                MiConcepto.Item("DIASF").Total = MiConcepto.Item("DIASF").Cap1
            Else

                'solo se calculan faltas injustificadas cuando NO se le paga la vigencia al inicante
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = Periodo.FechaCorteInicial
                        FechaFinal = Periodo.FechaCorteFinal
                    Else
                        FechaInicial = Periodo.FechaInicial
                        FechaFinal = Periodo.FechaFinal
                    End If

                    If Trabajador.FechaUltimoMov >= FechaInicial And _
                        Trabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = Trabajador.FechaUltimoMov
                    End If

                    '*************************************************************************************
                    'obtener el numero de dias de los ausentismos, para restarlo de los dias de vacaciones
                    str = "(cve146='" & Trabajador.Clave.Trim & "')"
                    ausentismosrows = gdtFALTAS.Select(str)
                    DiasFAL = ausentismosrows.Length

                    ' The count is capped for ClaveTipoNomina "1": 8 rows become 6, while other
                    ' payroll types keep the full count.
                    If Trabajador.ClaveTipoNomina.Trim = "1" And DiasFAL > 6 Then
                        DiasFAL = 6
                    End If

                    ' Cap1 is also set to the count, so readers of Cap1 see the calculated days.
                    MiConcepto.Item("DIASF").Cap1 = DiasFAL

                    MiConcepto.Item("DIASF").Total = DiasFAL
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets days worked DVIG. A nonzero Cap1 or the captured flag makes Cap1 the total. Otherwise
    ''' it is Trabajador.DiasTrabajados less vacation days DVAC. The exception is
    ''' gPARAMS02.PagoConfianza: workers not of type SA in an IsMesFin period are held to 15 − DVAC
    ''' when the period has 15 or more days and more than 15 were worked. Negative results become 0,
    ''' and DVAC has to be set before this runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim DiasTrab As Integer = 0
        Dim DiasIncap As Double
        Dim DiasAuseN As Double
        Dim Periodo As CLS_PERIODO
        Dim AcumuladoTotal As Double
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            MiConcepto = mCONCEPTOS
            If MiConcepto.Item("DVIG").Cap1 <> 0 Or MiConcepto.Item("DVIG").Capturado = True Then
                MiConcepto.Item("DVIG").Total = MiConcepto.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    'Si el pago de los trabajadores de confianza de forma quincenal esta definido a nivel Empresa
                    If Trabajador.TipoTrabajador.Trim <> "SA" And Periodo.IsMesFin = True Then
                        ' For example, DiasTrabajados 20, Periodo.Dias 16 and DVAC 3 give 15 − 3 =
                        ' 12. With DiasTrabajados 12, the other branch gives 12 − 3 = 9.
                        If (Periodo.Dias >= 15 And Trabajador.DiasTrabajados > 15) Then
                            MiConcepto.Item("DVIG").Total = 15 - MiConcepto.Item("DVAC").Total
                        Else
                            MiConcepto.Item("DVIG").Total = Trabajador.DiasTrabajados - MiConcepto.Item("DVAC").Total
                        End If
                    Else
                        'SI NO APLICA
                        MiConcepto.Item("DVIG").Total = Trabajador.DiasTrabajados - MiConcepto.Item("DVAC").Total
                    End If
                Else
                    MiConcepto.Item("DVIG").Total = (Trabajador.DiasTrabajados) - MiConcepto.Item("DVAC").Total
                End If
            End If

            ' The floor matters when DVAC exceeds the days worked: 5 worked and 7 vacation would
            ' give −2, which is stored as 0.
            If MiConcepto.Item("DVIG").Total < 0 Then
                MiConcepto.Item("DVIG").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between FechaCorteInicial and
    ''' FechaCorteFinal into DAUS, one day per row. It then subtracts them from DVIG, floored at 0.
    ''' Because DVIG is reduced in place, running this twice would subtract the absences twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim A As DataTable
        Dim FechaI_Inc As DateTime
        Dim FechaF_Inc As DateTime
        Dim Mes As Integer
        Dim Año As Integer
        Dim No_Dias As Integer
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim ausentismosrows() As DataRow
        Dim StrFiltro As String
        Dim Periodo As CLS_PERIODO
        Dim DiasTrab As Integer = 0
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Trabajador = mTRABAJADOR
            MiConcepto = mCONCEPTOS
            Periodo = mPERIODO

            ' January gives a month of 0 here, which rolls over to December of the previous year.
            Mes = CInt(Periodo.FechaCorteFinal.Month.ToString) - 1
            Año = Periodo.FechaCorteFinal.Year.ToString

            If Mes <= 0 Then
                Mes = 12
                Año = Año - 1
            End If

            FechaI_Inc = New DateTime(Año, Mes, 23)
            FechaF_Inc = New DateTime(Periodo.FechaCorteFinal.Year, Periodo.FechaCorteFinal.Month, 22)


            'obtener las incapacidades del trabajador
            A = Trabajador.GetAusentismos
            If Not A Is Nothing Then
                StrFiltro = "(fecha_ausentismo>=#" & Format(Periodo.FechaCorteInicial, "MM/dd/yyyy") & _
                                       "#) AND (fecha_ausentismo<=#" & Format(Periodo.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                            "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"


                ausentismosrows = A.Select(StrFiltro)
                No_Dias = ausentismosrows.Length
            End If

            ' DAUS is replaced rather than accumulated, and it stays 0 when there is no absence
            ' table.
            MiConcepto.Item("DAUS").Total = 0

            MiConcepto.Item("DAUS").Total = No_Dias
            ' DVIG is reduced in place: 15 days with 2 counted absences leave 13, and 1 day with 3
            ' absences leaves 0.
            MiConcepto.Item("DVIG").Total -= MiConcepto.Item("DAUS").Total

            If MiConcepto.Item("DVIG").Total < 0 Then
                MiConcepto.Item("DVIG").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets net TOTA to PERC − DEDU rounded to whole units. The rounding difference is stored in
    ''' REDO and added to DEDU, so PERC − DEDU still equals TOTA afterwards.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MiConcepto As CLS_COLLECTION_CONCEPTOS
        Dim ImpresionCheque As Double
        Dim Dia_mes As Double
        Dim Periodo As CLS_PERIODO

        Dim Redondeo As Double
        Dim Cheque As Double
        Dim Trabajador As CLS_TRABAJADORc
        Try

            MiConcepto = mCONCEPTOS

            MiConcepto.Item("TOTA").Total = MiConcepto.Item("PERC").Total - MiConcepto.Item("DEDU").Total

            ' Math.Round to 0 decimals rounds midpoints to even, so 3800.50 gives 3800 and 3801.50
            ' gives 3802. For example, 3800.37 gives 3800 with a REDO of 0.37, and 3800.60 gives
            ' 3801 with a REDO of −0.40, which lowers DEDU.
            Cheque = Math.Round(MiConcepto.Item("TOTA").Total, 0)
            Redondeo = MiConcepto.Item("TOTA").Total - Cheque
            ' Rounding the difference to two decimals removes binary residue, such as 0.36999 left
            ' by 3800.37 − 3800.
            Redondeo = Math.Round(Redondeo, 2)
            MiConcepto.Item("REDO").Total = Redondeo
            MiConcepto.Item("TOTA").Total = Cheque

            'SE AGREGA EL REDONDEO A DEDUCCIONES
            '******************************************************************************
            MiConcepto.Item("DEDU").Total += MiConcepto.Item("REDO").Total
            '******************************************************************************
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Splits 32, 32A and 33 into exempt and taxable parts against one shared limit:
    ''' gPARAMS02.SalarioMinimoDf × 90 × years, with years being the worker's Antiguedad rounded to
    ''' a whole number. If the three totals fit together, all are exempt; otherwise the limit is
    ''' used up in order, 32 first, then 32A, then 33. The results replace whatever Exento and
    ''' Gravado the earlier methods set, so this must run after all three.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Antiguedad As Integer
        Dim Antig_20_dias_por_año As Double
        Dim Antig_20_dias As Double
        Dim Antig_prima_antig As Double
        Dim SalarioMin As Double

        Try

            ' Math.Round rounds midpoints to even, so 4.5 years becomes 4 and 5.5 becomes 6. A
            ' value under 0.5 gives 0 years and a limit of 0, which makes every positive total
            ' taxable.
            Antiguedad = CInt(Math.Round(mTRABAJADOR.Antiguedad, 0))

            SalarioMin = gPARAMS02.SalarioMinimoDf
            Antig_20_dias = SalarioMin * 90 * Antiguedad

            'exento 32 = 90 dias
            'exento 32A = 20 dias x años trabajado

            Antig_20_dias_por_año = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total

            Dim Ind90X As Double
            Dim Ind20X As Double
            Dim PrimaAntx As Double
            Dim EX32 As Double
            Dim EX32A As Double
            Dim EX33 As Double

            Ind90X = mCONCEPTOS.Item("32").Total
            Ind20X = mCONCEPTOS.Item("32A").Total
            PrimaAntx = mCONCEPTOS.Item("33").Total
            EX32 = 0
            EX32A = 0
            EX33 = 0

            If Antig_20_dias_por_año > 0 Then
                ' For example, with SalarioMinimoDf 150 and 5 years the limit is 67500. Totals of
                ' 40000, 30000 and 10000 sum to 80000, so 32 is exempt in full, 32A gets the
                ' remaining 27500 and 33 gets 0.
                If Antig_20_dias_por_año <= Antig_20_dias Then
                    EX32 = Ind90X
                    EX32A = Ind20X
                    EX33 = PrimaAntx

                Else
                    ' When 32 alone reaches the limit, 32A and 33 keep an exempt of 0.
                    If Ind90X >= Antig_20_dias Then
                        EX32 = Antig_20_dias
                    Else
                        EX32 = Ind90X

                        If Ind20X >= Antig_20_dias - EX32 Then
                            EX32A = Antig_20_dias - EX32
                        Else
                            EX32A = Ind20X

                            If PrimaAntx >= Antig_20_dias - EX32 - EX32A Then
                                EX33 = Antig_20_dias - EX32 - EX32A
                            Else
                                EX33 = PrimaAntx
                            End If

                        End If
                    End If

                End If
            Else
                ' lo neceita hacer para el fonacot
                EX32 = 0
                EX32A = 0
                EX33 = 0

            End If

            ' EX32, EX32A and EX33 are overwritten rather than accumulated, so rerunning the split
            ' gives the same result.
            mCONCEPTOS.Item("EX32").Total = EX32
            mCONCEPTOS.Item("EX32A").Total = EX32A
            mCONCEPTOS.Item("EX33").Total = EX33

            mCONCEPTOS.Item("32").Exento = EX32
            mCONCEPTOS.Item("32A").Exento = EX32A
            mCONCEPTOS.Item("33").Exento = EX33

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the whole settlement calculation for one worker in a fixed order over the same
    ''' collections. The steps are: day counts, perceptions, the indemnity concepts and their exempt
    ''' split, provisions and savings, perception and exempt totals, balances and deductions, ISR
    ''' and subsidy, the remaining deductions, provision concepts, and the final PERC and DEDU
    ''' totals. mFINIQUITO reaches only the methods that apply ClaveFiniquito rules, and
    ''' LiqPrestamos only reaches fnAplicaSaldoSyDeducciones.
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

                'ASISTENCIAS
                '**********************************************************
                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' SEPD is calculated only for SEMANAL periods whose TipoNomina is not 6. Otherwise
                ' it keeps its existing value for later readers such as p_45_ValesDespensa_FIN.
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                'SUELDO
                '**********************************************************
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'SUSPENSION
                '**********************************************************
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'PERMISO CON SUELDO
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'COMISIONES
                '**********************************************************
                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'CUARTOS EXTRAS
                '**********************************************************

                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The overtime split adds taxable parts to PGR1 and exempt parts to EXEN, before
                ' the totals steps further down.
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_20A_VacacionesProporcion must come before p_21_PRIMA_VACACIONAL_FIN_, because
                ' it fills 21.Cap1 and the captured flag that decide which routine handles 21.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                'prima vacacacional fin
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERCEPCIONES ANUALES
                '*****************************************************
                .p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'aguianaldo proporcional fin
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 32, 32A and 33 are set before c_EXENTOS_INDEMNIZACION_, which divides one limit
                ' among their totals and overwrites their Exento and Gravado.
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                'exentso indemnizacion
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'provisiones
                '******************************************************************************

                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                ' p_40B runs before p_41C_PREMIO_ASISTENCIA_CC_FIN_, which may overwrite 40B's
                ' Total after 40B has already been added to PGR1.
                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_45_ValesDespensa_FIN writes 45 before d_53_VALES_DESPENSA_FIN reads it further
                ' down.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)


                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                ' PERC is computed here and again after all the deduction steps.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                'calculoISR
                '****************************************************************
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    ' ISPTProyectaPeriodo values 1 and 3 both use d_51_ISPT_ProyectaSUBSMen_FIN,
                    ' and 2 uses d_51_ISPT_Proyecta. Any other value computes no ISR in this run.
                    Case 1
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select


                'calcular subsidio
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


                'deducciones
                '****************************************************************
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' d_56_CreditoInfonavit and d_66_SEGURO_VIVIENDA_FIN_ run only when DVIG is
                ' positive. Since d_66 reads 56's Total, the second must stay after the first.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If

                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC and DEDU are computed again here, after every deduction step above has run.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'se agrego para el calculo de la nomina electronica
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With

        Catch ex As Exception
            ' An exception that escapes the called methods' own handlers shows this message and
            ' skips all remaining steps of the sequence.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
