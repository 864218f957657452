' Computes a worker's settlement by filling a shared collection of concepts keyed by code strings,
' each carrying captured inputs (Capturado, Cap1 to Cap3) and results (Total, Exento, Gravado).
' Most methods take a captured value first; otherwise they derive the figure from the daily
' salary, the settlement record or stored balances, capping the exempt share with the daily UMA or
' minimum wage from gPARAMS02. Many taxable parts are added into PGR1 and several exempt parts
' into EX-prefixed concepts, so later steps read what earlier ones wrote, and
' ProcesarCalculoFiniquito fixes that order. Each method catches its own exceptions, shows them in
' a MessageBox and returns no value.
Imports System.Windows.Forms

Imports MinetraLogic
Imports MinetraCore

Partial Public Class CLS_TALVITIA_fin
    Inherits CLS_TALVITIA

    Dim OPERACION As String

    ''' <summary>
    ''' Prices overtime concepts 10, 11, 17 and 18 and splits each into exempt and taxable parts.
    ''' Concepts 10, 17 and 18 draw on one exemption pool: the test for each later concept adds the
    ''' exempt amounts already given to earlier ones (EX10, then EX10 plus EX17), so they are
    ''' processed in that order. Only 10, 11 and EX10 are reset to zero first. Concepts 17, 18, EX17
    ''' and EX18 keep whatever they held when they are not captured or when neither amount rule
    ''' applies.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADOR
        Dim oPeriodos As CLS_PERIODO

        Try
            oColConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oPeriodos = mPERIODO
            ' Totals are cleared so a rerun on the same collection starts from zero. PGR1 is not
            ' cleared here, because it is the running sum that many methods add into.
            oColConceptos.Item("10").Total = 0.0
            oColConceptos.Item("11").Total = 0.0
            oColConceptos.Item("EX10").Total = 0.0
            ' Exemption multiplier taken from concept 10's Cap1 and reused for 17 and 18. Fewer
            ' than 9 units gives 1, and 9 or more gives 2, which doubles the limit. With a daily
            ' cap figure of 100 and Cap1 = 10, the limit is 100 * 5 * 2 = 1000. IIf returns
            ' Object, so the result is converted to Integer on assignment.
            Dim dblCapturado As Integer = IIf(oColConceptos.Item("10").Cap1 < 9, 1, 2)
            If oColConceptos.Item("10").Capturado Then
                ' Hours path: the daily salary divided by 8 gives an hourly rate, which is
                ' multiplied by 2 and by Cap1 hours. A salary of 400 and Cap1 = 4 give 400 / 8 * 2
                ' * 4 = 400. The two single-line Ifs exclude each other, so when both Cap1 and
                ' Cap2 are set, or both are zero, Total stays at the zero it was reset to.
                If oColConceptos.Item("10").Cap1 <> 0 And oColConceptos.Item("10").Cap2 = 0 Then oColConceptos.Item("10").Total = oTrabajador.SueldoDiario / 8 * (2) * oColConceptos.Item("10").Cap1
                ' Amount path: Cap2 is taken as the finished amount, but only when no hours were
                ' captured.
                If oColConceptos.Item("10").Cap1 = 0 And oColConceptos.Item("10").Cap2 <> 0 Then oColConceptos.Item("10").Total = oColConceptos.Item("10").Cap2
                ' Exento_UMA on the concept chooses the daily UMA or the daily minimum wage as the
                ' base of the exemption limit.
                Dim Tope10 As Double = IIf(oColConceptos.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Exento10 As Double = Tope10 * 5 * dblCapturado
                ' Workers at or below the minimum wage get the whole amount exempt, and nothing is
                ' added to PGR1. This comparison always uses SalarioMinimoDf, even when the limit
                ' itself is based on UMA.
                If (oTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                    oColConceptos.Item("EX10").Total = oColConceptos.Item("10").Total
                    oColConceptos.Item("10").Exento = oColConceptos.Item("10").Total
                    oColConceptos.Item("10").Gravado = oColConceptos.Item("10").Total - oColConceptos.Item("10").Exento
                Else
                    ' Half of the amount is exempt while that half fits under the limit.
                    ' Continuing the example, Total 400 gives a half of 200, which is within a
                    ' limit of 500 (100 * 5 * 1). EX10, Exento and Gravado therefore become 200
                    ' each, and PGR1 grows by 200.
                    If (oColConceptos.Item("10").Total / 2 <= Exento10) Then
                        oColConceptos.Item("EX10").Total = oColConceptos.Item("10").Total / 2
                        oColConceptos.Item("PGR1").Total += oColConceptos.Item("10").Total / 2
                        oColConceptos.Item("10").Exento = oColConceptos.Item("10").Total / 2
                        oColConceptos.Item("10").Gravado = oColConceptos.Item("10").Total - oColConceptos.Item("10").Exento
                    Else
                        ' Here half of the amount exceeds the limit, so exactly the limit is
                        ' exempt and the rest is taxable. A salary of 1000 and Cap1 = 8 give Total
                        ' 2000, whose half of 1000 is above a limit of 500. The result is EX10 =
                        ' 500, Gravado 1500 and PGR1 + 1500.
                        oColConceptos.Item("EX10").Total = Exento10
                        oColConceptos.Item("PGR1").Total += (oColConceptos.Item("10").Total - Exento10)
                        oColConceptos.Item("10").Exento = Exento10
                        oColConceptos.Item("10").Gravado = oColConceptos.Item("10").Total - oColConceptos.Item("10").Exento
                    End If
                End If
            End If
            ' Concept 11 is wholly taxable: the hourly rate times 3 times Cap1 hours, all added to
            ' PGR1. A salary of 400 and Cap1 = 2 give 400 / 8 * 3 * 2 = 300. Cap2 plays no part in
            ' this concept.
            If oColConceptos.Item("11").Capturado Then
                oColConceptos.Item("11").Total = oTrabajador.SueldoDiario / 8 * (3) * oColConceptos.Item("11").Cap1
                oColConceptos.Item("PGR1").Total += oColConceptos.Item("11").Total
                oColConceptos.Item("11").Exento = 0
                oColConceptos.Item("11").Gravado = oColConceptos.Item("11").Total - oColConceptos.Item("11").Exento
            End If

            If (oColConceptos.Item("17").Capturado) Then
                ' Unlike 10 and 11, Cap1 here multiplies the full daily salary by 2, with no
                ' division by 8. A salary of 400 and Cap1 = 1 give 800.
                If oColConceptos.Item("17").Cap1 <> 0 And oColConceptos.Item("17").Cap2 = 0 Then oColConceptos.Item("17").Total = oTrabajador.SueldoDiario * 2 * oColConceptos.Item("17").Cap1
                If oColConceptos.Item("17").Cap1 = 0 And oColConceptos.Item("17").Cap2 <> 0 Then oColConceptos.Item("17").Total = oColConceptos.Item("17").Cap2
                Dim Tope17 As Double = IIf(oColConceptos.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Exento17 As Double = Tope17 * 5 * dblCapturado
                If (oTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                    oColConceptos.Item("EX17").Total = oColConceptos.Item("17").Total
                    oColConceptos.Item("17").Exento = oColConceptos.Item("17").Total
                    oColConceptos.Item("17").Gravado = oColConceptos.Item("17").Total - oColConceptos.Item("17").Exento
                Else
                    ' The exemption test for 17 includes what 10 already took, so both concepts
                    ' share one limit. Take a limit of 500, EX10 = 200 and Total 800: 400 + 200 =
                    ' 600 exceeds 500. The else branch then gives EX17 = 500 - 200 = 300, Gravado
                    ' 500, and PGR1 grows by 500.
                    If (oColConceptos.Item("17").Total / 2 + oColConceptos.Item("EX10").Total <= Exento17) Then
                        oColConceptos.Item("EX17").Total = oColConceptos.Item("17").Total / 2
                        oColConceptos.Item("PGR1").Total += oColConceptos.Item("17").Total / 2
                        oColConceptos.Item("17").Exento = oColConceptos.Item("17").Total / 2
                        oColConceptos.Item("17").Gravado = oColConceptos.Item("17").Total - oColConceptos.Item("17").Exento
                    Else
                        ' EX17 is the room left under the shared limit after EX10. Unlike EX18
                        ' below, EX17 is not floored at zero.
                        oColConceptos.Item("EX17").Total = Exento17 - oColConceptos.Item("EX10").Total
                        oColConceptos.Item("PGR1").Total += (oColConceptos.Item("17").Total - oColConceptos.Item("EX17").Total)
                        oColConceptos.Item("17").Exento = Exento17 - oColConceptos.Item("EX10").Total
                        oColConceptos.Item("17").Gravado = oColConceptos.Item("17").Total - oColConceptos.Item("17").Exento
                    End If
                End If
            End If
            ' Concept 18 is priced like 17 (the full daily salary times 2 times Cap1, or Cap2 as
            ' an amount). It is the third draw on the same exemption pool.
            If (oColConceptos.Item("18").Capturado) Then
                If oColConceptos.Item("18").Cap1 <> 0 And oColConceptos.Item("18").Cap2 = 0 Then oColConceptos.Item("18").Total = oTrabajador.SueldoDiario * 2 * oColConceptos.Item("18").Cap1
                If oColConceptos.Item("18").Cap1 = 0 And oColConceptos.Item("18").Cap2 <> 0 Then oColConceptos.Item("18").Total = oColConceptos.Item("18").Cap2
                Dim Tope18 As Double = IIf(oColConceptos.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Exento18 As Double = Tope18 * 5 * dblCapturado
                If (oTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                    oColConceptos.Item("EX18").Total = oColConceptos.Item("18").Total
                    oColConceptos.Item("18").Exento = oColConceptos.Item("18").Total
                    oColConceptos.Item("18").Gravado = oColConceptos.Item("18").Total - oColConceptos.Item("18").Exento
                Else
                    ' This test adds both EX10 and EX17, so the exemption already used by 10 and
                    ' 17 reduces the room left for 18. EX17 is read as it stands and this method
                    ' does not reset it, so when 17 is not captured the value already in the
                    ' collection is used.
                    If (oColConceptos.Item("18").Total / 2 + oColConceptos.Item("EX10").Total + oColConceptos.Item("EX17").Total <= Exento18) Then
                        oColConceptos.Item("EX18").Total = oColConceptos.Item("18").Total / 2
                        oColConceptos.Item("PGR1").Total += oColConceptos.Item("18").Total / 2
                        oColConceptos.Item("18").Exento = oColConceptos.Item("18").Total / 2
                        oColConceptos.Item("18").Gravado = oColConceptos.Item("18").Total - oColConceptos.Item("18").Exento
                    Else
                        ' Leftover room after 10 and 17. For example, a limit of 500 with EX10 200
                        ' and EX17 300 leaves 0, so all of 18 becomes taxable and goes to PGR1.
                        oColConceptos.Item("EX18").Total = Exento18 - oColConceptos.Item("EX10").Total - oColConceptos.Item("EX17").Total
                        oColConceptos.Item("PGR1").Total += (oColConceptos.Item("18").Total - oColConceptos.Item("EX18").Total)
                        oColConceptos.Item("18").Exento = Exento18 - oColConceptos.Item("EX10").Total - oColConceptos.Item("EX17").Total
                        oColConceptos.Item("18").Gravado = oColConceptos.Item("18").Total - oColConceptos.Item("18").Exento
                    End If
                    ' Only EX18 is floored at zero; 18.Exento and 18.Gravado keep the values
                    ' computed above. The floor applies only in the above-minimum-wage branch.
                    If (oColConceptos.Item("EX18").Total <= 0) Then oColConceptos.Item("EX18").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes Sunday premium 19 as days times daily salary times the PrimaDominical rate. The
    ''' exempt part is capped at one UMA or minimum-wage day per premium day. Cap2 takes priority
    ''' over Cap1 as the day count, and only the Cap1 path applies the exclusion lists and the
    ''' rest-day check. Totals are not reset first, so a run where neither path applies leaves the
    ''' earlier values in place.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oPeriodos As CLS_PERIODO
        Dim Dias As Double

        Try
            oTrabajador = mTRABAJADOR
            oPeriodos = mPERIODO
            oColConceptos = mCONCEPTOS
            ' Entered when either day count is set or the concept is flagged as captured. A
            ' captured concept with both counts at zero passes this test, but neither inner branch
            ' then assigns anything.
            If oColConceptos.Item("19").Cap1 <> 0 Or oColConceptos.Item("19").Cap2 <> 0 Or oColConceptos.Item("19").Capturado = True Then
                If oColConceptos.Item("19").Cap2 <> 0 Then
                    oColConceptos.Item("19").Total = oColConceptos.Item("19").Cap2 * oTrabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim Tope19 As Double = IIf(oColConceptos.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The exemption limit scales with the number of days. With Cap2 = 2, a salary
                    ' of 400 and a PrimaDominical rate of 0.25, Total is 200. A cap figure of 100
                    ' gives a limit of 200, and Total is not greater, so everything is exempt and
                    ' PGR1 is unchanged. At a salary of 600, Total is 300 and 100 goes to PGR1.
                    If (oColConceptos.Item("19").Total > Tope19 * oColConceptos.Item("19").Cap2) Then
                        oColConceptos.Item("EX19").Total = Tope19 * oColConceptos.Item("19").Cap2
                        oColConceptos.Item("PGR1").Total += (oColConceptos.Item("19").Total - Tope19 * oColConceptos.Item("19").Cap2)
                        oColConceptos.Item("19").Exento = Tope19 * oColConceptos.Item("19").Cap2
                        oColConceptos.Item("19").Gravado = oColConceptos.Item("19").Total - oColConceptos.Item("19").Exento
                    Else
                        oColConceptos.Item("EX19").Total = oColConceptos.Item("19").Total
                        oColConceptos.Item("19").Exento = oColConceptos.Item("19").Total
                        oColConceptos.Item("19").Gravado = oColConceptos.Item("19").Total - oColConceptos.Item("19").Exento
                    End If
                Else
                    ' In the Cap1 path the worker is screened first. Each rejection clears
                    ' Capturado and leaves the method without setting Total, EX19, Exento or
                    ' Gravado.
                    If oColConceptos.Item("19").Cap1 <> 0 Then
                        ' InStr returns the 1-based position of the trimmed worker type inside the
                        ' parameter string, or 0 when it is absent. Any nonzero position counts as
                        ' a match, so the test is a substring search over the whole parameter
                        ' string. The department and job-position checks below work the same way.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, oTrabajador.TipoTrabajador.Trim) Then
                            oColConceptos.Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, oTrabajador.ClaveDepartamento.Trim) Then
                            oColConceptos.Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, oTrabajador.ClavePuesto.Trim) Then
                            oColConceptos.Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Workers whose first or second rest day, after trimming, equals "DOMINGO"
                        ' get no premium.
                        If oTrabajador.Descanso1.Trim = "DOMINGO" Or oTrabajador.Descanso2.Trim = "DOMINGO" Then
                            oColConceptos.Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Same pricing and exempt split as the Cap2 path, with Cap1 as the day
                        ' count.
                        oColConceptos.Item("19").Total = oColConceptos.Item("19").Cap1 * oTrabajador.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim Tope19 As Double = IIf(oColConceptos.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If (oColConceptos.Item("19").Total > Tope19 * oColConceptos.Item("19").Cap1) Then
                            oColConceptos.Item("EX19").Total = Tope19 * oColConceptos.Item("19").Cap1
                            oColConceptos.Item("PGR1").Total += (oColConceptos.Item("19").Total - Tope19 * oColConceptos.Item("19").Cap1)
                            oColConceptos.Item("19").Exento = Tope19 * oColConceptos.Item("19").Cap1
                            oColConceptos.Item("19").Gravado = oColConceptos.Item("19").Total - oColConceptos.Item("19").Exento
                        Else
                            oColConceptos.Item("EX19").Total = oColConceptos.Item("19").Total
                            oColConceptos.Item("19").Exento = oColConceptos.Item("19").Total
                            oColConceptos.Item("19").Gravado = oColConceptos.Item("19").Total - oColConceptos.Item("19").Exento
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

#Region "F09 = VACACIONES PROPORCIONALES"

    ''' <summary>
    ''' Fills concept 20A with proportional vacation pay and copies its day count to DVAC. The count
    ''' is also copied into 21.Cap1 when 21 has no input of its own. A captured 20A wins. Otherwise,
    ''' settlements whose key is not "F09" project days from an anniversary date, and "F09"
    ''' settlements take the days from a lookup by whole years of service. Every path leaves 20A
    ''' fully taxable.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasFiniquito As Integer

        Try
            oTrabajador = mTRABAJADOR
            oConceptos = mCONCEPTOS
            ' When captured, Cap1 is a day count priced at the daily salary, and when Cap1 is
            ' zero, Cap2 is the amount. In the amount case Cap1 stays 0, so DVAC, and any 21.Cap1
            ' seeded below, become 0 as well.
            If (oConceptos.Item("20A").Capturado) Then
                If oConceptos.Item("20A").Cap1 <> 0 Then

                    oConceptos.Item("20A").Total = oConceptos.Item("20A").Cap1 * oTrabajador.SueldoDiario
                Else
                    oConceptos.Item("20A").Total = oConceptos.Item("20A").Cap2
                End If
                oConceptos.Item("20A").Exento = 0
                oConceptos.Item("20A").Gravado = oConceptos.Item("20A").Total - oConceptos.Item("20A").Exento
            ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                Dim DiasAusente As Double = 0
                ' The date from fnUltimoAniversario is moved back one year when FechaBaja falls
                ' before it. This makes the counting window start no later than FechaBaja.
                Dim fechaAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                If mFINIQUITO.FechaBaja < fechaAniversario Then
                    fechaAniversario = DateAdd(DateInterval.Year, -1, fechaAniversario)
                End If

                ' Inclusive day count: from an anniversary of 1 March to a termination of 12 May
                ' is 72 + 1 = 73 days, stored in an Integer.
                DiasFiniquito = DateDiff(DateInterval.Day, fechaAniversario, mFINIQUITO.FechaBaja) + 1
                'realizar proyeccion de vacaciones
                Dim factor As Double = oTrabajador.PrestacionVacaciones / 365
                ' Days accrue at PrestacionVacaciones per 365 days; DiasAusente is 0 here, so
                ' nothing is deducted. With 12 days of entitlement and 73 days in the window, 12 /
                ' 365 * 73 = 2.4 days. At a salary of 400 that is paid as 960.
                Dim dias As Double = DiasAusente
                dias += factor * DiasFiniquito
                Dim monto As Double = dias * oTrabajador.SueldoDiario
                Dim pvaca As Double = (monto + oConceptos.Item("20A").Total) * (oTrabajador.PrestacionPrimaVacacional / 100)
                ' The projected days replace Cap1, which DVAC and 21.Cap1 take over below.
                oConceptos.Item("20A").Cap1 = dias
                oConceptos.Item("20A").Total = monto
                oConceptos.Item("20A").Exento = 0
                oConceptos.Item("20A").Gravado = oConceptos.Item("20A").Total - oConceptos.Item("20A").Exento

            Else
                ' F09 path: the years of service from FechaIngreso to FechaBaja, counted
                ' inclusively, become the key for the VACACIONES_DIF lookup.
                If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then 'F09=Vacaciones Proporcionales en dias
                    '------------------------------------------------------------
                    DiasFiniquito = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' Dividing by 365 yields a Double that is stored back into the Integer, which
                    ' rounds it. 401 days give 1.099, stored as 1, and 550 days give 1.507, stored
                    ' as 2. The Truncate on the next line then works on that whole number.
                    DiasFiniquito = DiasFiniquito / 365
                    DiasFiniquito = Convert.ToInt32(Decimal.Truncate(DiasFiniquito))
                    ' A result of 0 or less is raised to 1, so the lookup key is at least 1.
                    DiasFiniquito = IIf((DiasFiniquito <= 0), 1, DiasFiniquito)
                    Dim dias As Double = 0
                    Dim dtDatos As DataTable
                    ' FactoresDiferentes receives the company key, the fixed codes "SAE" and "SA",
                    ' and the year count. The first row's VACACIONES_DIF column supplies the days,
                    ' and a DBNull value or a Nothing table leaves them at 0. A returned table is
                    ' expected to hold at least one row, because Rows(0) is read without a count
                    ' check.
                    dtDatos = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasFiniquito)
                    If Not dtDatos Is Nothing Then
                        Dim rowDatos As DataRow = dtDatos.Rows(0)
                        dias = IIf(Not IsDBNull(rowDatos("VACACIONES_DIF")), rowDatos("VACACIONES_DIF"), 0)
                    End If
                    oConceptos.Item("20A").Cap1 = dias
                    oConceptos.Item("20A").Total = dias * oTrabajador.SueldoDiario
                    oConceptos.Item("20A").Exento = 0
                    oConceptos.Item("20A").Gravado = oConceptos.Item("20A").Total - oConceptos.Item("20A").Exento
                End If
                '------------------------------------------------------------
            End If
            'DVAC_VACACIONES "DVAC
            mCONCEPTOS.Item("DVAC").Total = oConceptos.Item("20A").Cap1
            ' DVAC, set just above, takes the 20A day count whichever path ran. Concept 21 is
            ' seeded only when it has no Cap3, no Cap1 and no captured flag. It then receives the
            ' 20A days and is marked captured, so any later routine that tests 21.Capturado, such
            ' as p_21_PRIMA_VACACIONAL_FIN_, takes its captured branch.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then

                    mCONCEPTOS.Item("21").Cap1 = oConceptos.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

#End Region

#Region "89=LIQ SALDO VACACIONES"

    ''' <summary>
    ''' Pays the pending vacation balance as concept 20B: days times daily salary, fully taxable.
    ''' The days come from Cap1 when captured, or from the worker's row in gdtVACACIONESSALDOS when
    ''' the settlement's PagaVac is "SI". With neither source, everything is written as zero.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oPeriodos As CLS_PERIODO
            Dim Finiquito As FINIQUITOS.CLS_FINIQUITO
            Finiquito = mFINIQUITO
            oTrabajador = mTRABAJADOR
            oPeriodos = mPERIODO
            oConceptos = mCONCEPTOS
            Dim rowSaldo() As DataRow
            ' These locals are Integers, so a captured or stored balance with a fraction is
            ' rounded on assignment before pricing. Halves go to the even number: 6.5 becomes 6
            ' and 7.5 becomes 8.
            Dim SaldoVacaciones, DiasPrestacion, DuracionPrestacion As Integer

            SaldoVacaciones = 0
            DiasPrestacion = 0
            DuracionPrestacion = 0
            If oConceptos.Item("20B").Capturado Then
                SaldoVacaciones = oConceptos.Item("20B").Cap1
            Else
                If Finiquito.PagaVac = "SI" Then
                    ' Single quotes in the key are doubled so it forms a valid string literal in
                    ' the DataTable filter. Only the first matching row is used.
                    rowSaldo = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(Finiquito.ClaveTrabajador, "'", "''") & "'")
                    If rowSaldo.Length > 0 Then
                        SaldoVacaciones = rowSaldo(0)("SALDO")
                        DiasPrestacion = rowSaldo(0)("PRESTACION")
                        DuracionPrestacion = rowSaldo(0)("DURACION")
                        oConceptos.Item("20B").Cap1 = SaldoVacaciones
                        oConceptos.Item("20B").Cap2 = DiasPrestacion
                        oConceptos.Item("20B").Cap3 = DuracionPrestacion
                    End If
                End If
            End If
            ' These three writes always run, so in the captured path Cap2 and Cap3 are reset to 0
            ' and Cap1 holds the rounded balance. For example, a balance of 6 at a salary of 400
            ' gives a Total and Gravado of 2400.
            oConceptos.Item("20B").Cap1 = SaldoVacaciones
            oConceptos.Item("20B").Cap2 = DiasPrestacion
            oConceptos.Item("20B").Cap3 = DuracionPrestacion
            oConceptos.Item("20B").Total = SaldoVacaciones * oTrabajador.SueldoDiario
            oConceptos.Item("20B").Exento = 0
            oConceptos.Item("20B").Gravado = oConceptos.Item("20B").Total
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Chooses between two vacation-premium routines for concept 21. When 21 is captured or has a
    ''' nonzero Cap3, Cap2 is filled from the worker's f_pvaca before the captured routine runs.
    ''' Otherwise the proportional routine computes the premium.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim oColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oPeriodos As CLS_PERIODO
        Dim oColConceptosAnuales As CLS_COLLECTION_CONCEPTOS

        Try
            oColConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oPeriodos = mPERIODO
            oColConceptosAnuales = mCONCEPTOSANUALES
            ' p_20A_VacacionesProporcion may already have marked 21 as captured, which sends it
            ' down this branch.
            If oColConceptos.Item("21").Capturado Or oColConceptos.Item("21").Cap3 <> 0 Then
                oColConceptos.Item("21").Cap2 = oTrabajador.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(oTrabajador, oPeriodos, oColConceptos, oColConceptosAnuales)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTrabajador, oPeriodos, oColConceptos, oColConceptosAnuales)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes year-end bonus concept 30 as either a captured amount or a proportional share of
    ''' PrestacionAguinaldo days. The share covers the days from the start of the termination year
    ''' (or the hire date, if later) to FechaBaja, less absence and incapacity days. The exempt
    ''' limit is 30 days of UMA or minimum wage, less the EX30 already accumulated this year, and it
    ''' is applied to captured and computed totals alike.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim oColConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oTrabajador As CLS_TRABAJADOR
            Dim oPeriodos As CLS_PERIODO
            Dim fnAniversario As Date
            Dim fltExento As Double
            oColConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oPeriodos = mPERIODO
            ' When captured, Cap1 and Cap2 are both read as finished amounts, not day counts, with
            ' Cap1 taking priority.
            If oColConceptos.Item("30").Capturado = True Then
                If oColConceptos.Item("30").Cap1 <> 0 Then
                    oColConceptos.Item("30").Total = oColConceptos.Item("30").Cap1
                ElseIf oColConceptos.Item("30").Cap2 <> 0 Then
                    oColConceptos.Item("30").Total = oColConceptos.Item("30").Cap2
                Else
                    oColConceptos.Item("30").Total = 0
                End If

            Else
                ' The year start is 1 January of the termination year.
                fnAniversario = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                ' A worker hired during the termination year is counted from the hire date.
                If mFINIQUITO.FechaIngreso >= fnAniversario Then fnAniversario = mFINIQUITO.FechaIngreso
                Dim oQuery As String
                Dim DiasFiniquito As Integer

                Dim DiasAusente As Integer = 0
                Dim DiasAusenteI As Integer = 0
                Dim dtAusentismos As DataTable
                Dim rowsAusentismos() As DataRow
                Dim strSQL As String
                Dim Rows() As DataRow
                ' GetAusentismos may return Nothing, in which case no absence days are subtracted.
                dtAusentismos = oTrabajador.GetAusentismos()
                If Not dtAusentismos Is Nothing Then

                    ' Absence rows of types F, P, X and S inside the window each remove one day.
                    ' The #MM/dd/yyyy# form is the date literal syntax of DataTable filter
                    ' expressions.
                    oQuery = "(fecha_ausentismo>=#" & Format(fnAniversario, "MM/dd/yyyy") & "#) AND " & _
                    "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                    "(tipo_ausentismo IN ('F','P','X','S'))"
                    rowsAusentismos = dtAusentismos.Select(oQuery)
                    DiasAusente += rowsAusentismos.Length
                End If
                ' Rows in the global gdtINCAPACIDADES for this worker in the same window also
                ' remove one day each. Here the dates are written as quoted dd/MM/yyyy strings.
                If Not gdtINCAPACIDADES Is Nothing Then

                    strSQL = "(CLAVE_TRABAJADOR = '" & Replace(oTrabajador.Clave, "'", "''") & "') and " & _
                         "(fecha>='" & Format(fnAniversario, "dd/MM/yyyy") & "' and " & _
                         "fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"

                    Rows = gdtINCAPACIDADES.Select(strSQL)
                    DiasAusenteI += Rows.Length
                End If

                ' Inclusive day count less both absence counts. For a worker hired before the year
                ' and terminated on 31 March of a non-leap year, the count is 89 + 1 = 90 days.
                ' With 2 absences, 88 days remain.
                DiasFiniquito = DateDiff(DateInterval.Day, fnAniversario, mFINIQUITO.FechaBaja) + 1
                DiasFiniquito = DiasFiniquito - (DiasAusente + DiasAusenteI)

                ' Bonus days accrue at PrestacionAguinaldo per 365 days. With 15 days of
                ' entitlement, 15 / 365 * 88 ≈ 3.62 days, which are stored in Cap1. At a salary of
                ' 400, Total is about 1446.58.
                Dim factor As Double = oTrabajador.PrestacionAguinaldo / 365
                Dim dias As Double = DiasFiniquito
                Dim monto As Double = factor * dias * oTrabajador.SueldoDiario

                oColConceptos.Item("30").Cap1 = factor * dias
                oColConceptos.Item("30").Total = monto
            End If
            ' The annual exemption is 30 times the chosen daily figure, minus the EX30 already
            ' accumulated for the year in mANUALES, and never below zero. A daily figure of 100
            ' with 1000 accumulated leaves 3000 - 1000 = 2000.
            fltExento = IIf(oColConceptos.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            fltExento = fltExento - mANUALES.Item("EX30").AcumuladoAnual
            fltExento = IIf(fltExento < 0, 0, fltExento)
            ' A Total above the remaining room gets exactly that room as its exempt part. A
            ' smaller Total is fully exempt, and when no room is left the Total is fully taxable.
            ' A Total exactly equal to a positive room matches none of the branches, so EX30,
            ' Exento and Gravado keep their previous values.
            If oColConceptos.Item("30").Total > fltExento And fltExento > 0 Then
                oColConceptos.Item("EX30").Total = fltExento
                oColConceptos.Item("30").Exento = fltExento
                oColConceptos.Item("30").Gravado = oColConceptos.Item("30").Total - oColConceptos.Item("30").Exento
            ElseIf oColConceptos.Item("30").Total < fltExento And fltExento > 0 Then
                oColConceptos.Item("EX30").Total = oColConceptos.Item("30").Total
                oColConceptos.Item("30").Exento = oColConceptos.Item("30").Total
                oColConceptos.Item("30").Gravado = oColConceptos.Item("30").Total - oColConceptos.Item("30").Exento
            ElseIf fltExento = 0 Then
                oColConceptos.Item("EX30").Total = 0
                oColConceptos.Item("30").Exento = 0
                oColConceptos.Item("30").Gravado = oColConceptos.Item("30").Total - oColConceptos.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes severance concept 32 from captured input or from the settlement record. The record
    ''' fields are tried in this order: an amount (IndemnizacionMonto), then months at 30 days each,
    ''' then days (IndeminizacionDias), all priced at the daily salary. Exento and Gravado are not
    ''' set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            ' When captured, Cap1 is a day count and Cap2 an amount; with both at zero, Total is
            ' 0.
            If mCONCEPTOS.Item("32").Capturado = True Then
                If mCONCEPTOS.Item("32").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32").Total = (mCONCEPTOS.Item("32").Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf mCONCEPTOS.Item("32").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap2
                Else
                    mCONCEPTOS.Item("32").Total = 0
                End If
            Else
                ' When none of the three settlement fields is set, concept 32 is left untouched.
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    ' An amount is converted back to equivalent days for Cap1: 12000 at a salary
                    ' of 400 is 30 days.
                    mCONCEPTOS.Item("32").Cap1 = (mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario)
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' Months count as 30 days each, so 3 months at a salary of 400 give Cap1 = 90
                    ' and Total 36000.
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTOS.Item("32").Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A from captured input or from years of service on the settlement record.
    ''' The year figure is AntiguedadDias / 365. It is rounded up to the next whole year when its
    ''' fraction is 0.49 or more, and kept fractional otherwise. The figure is calculated for "F03"
    ''' settlements and again for workers whose Antiguedad is 15 or more; when both conditions hold,
    ''' the second pass writes the same values. 32A is left fully taxable in every case.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim oColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oPeriodos As CLS_PERIODO
        Dim TopeIndem As Double

        Try
            oColConceptos = mCONCEPTOS
            TopeIndem = IIf(oColConceptos.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' When captured, Cap1 is a day count at the daily salary, otherwise Cap2 is an amount,
            ' and with neither set Total is zero.
            If oColConceptos.Item("32A").Capturado = True Then
                If oColConceptos.Item("32A").Cap1 <> 0 Then
                    oColConceptos.Item("32A").Total = mTRABAJADOR.SueldoDiario * oColConceptos.Item("32A").Cap1
                ElseIf oColConceptos.Item("32A").Cap2 <> 0 Then
                    oColConceptos.Item("32A").Total = oColConceptos.Item("32A").Cap2
                Else
                    oColConceptos.Item("32A").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then 'indemnizacion 20 dias por año
                    Dim Dias As Double
                    Dias = mFINIQUITO.AntiguedadDias
                    Dias = Dias / 365
                    ' For example, 2000 days give 5.479 years, and the fraction 0.479 is below
                    ' 0.49, so the value stays 5.479. 2010 days give 5.507, which is rounded up to
                    ' 6.
                    If ((Dias - Convert.ToDouble(Decimal.Truncate(Dias))) >= 0.49) Then
                        Dias = Convert.ToDouble(Decimal.Truncate(Dias)) + 1
                    Else
                        Dias = mFINIQUITO.AntiguedadDias / 365
                    End If

                    ' Cap1 multiplies the year figure by Antiguedad * 365, and Total prices Cap1
                    ' at the daily salary.
                    oColConceptos.Item("32A").Cap1 = Dias * (mTRABAJADOR.Antiguedad * 365)
                    oColConceptos.Item("32A").Total = mTRABAJADOR.SueldoDiario * oColConceptos.Item("32A").Cap1
                End If

                'proyectar dias para 20 dias por año
                If mTRABAJADOR.Antiguedad >= 15 Then
                    ' Same computation as the "F03" block. For workers with an Antiguedad of 15 or
                    ' more it runs whatever the settlement key is.
                    Dim Dias As Double
                    Dias = mFINIQUITO.AntiguedadDias
                    Dias = Dias / 365
                    If ((Dias - Convert.ToDouble(Decimal.Truncate(Dias))) >= 0.49) Then
                        Dias = Convert.ToDouble(Decimal.Truncate(Dias)) + 1
                    Else
                        Dias = mFINIQUITO.AntiguedadDias / 365
                    End If

                    oColConceptos.Item("32A").Cap1 = Dias * (mTRABAJADOR.Antiguedad * 365)
                    oColConceptos.Item("32A").Total = mTRABAJADOR.SueldoDiario * oColConceptos.Item("32A").Cap1
                End If
            End If

            ' 32A has no exempt portion here, so Gravado equals Total.
            oColConceptos.Item("32A").Exento = 0
            oColConceptos.Item("32A").Gravado = oColConceptos.Item("32A").Total - oColConceptos.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 32B is only ever a captured amount taken from Cap1. When it is not captured, its
    ''' Total is left as it was.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oColConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oPeriodos As CLS_PERIODO
            oColConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oPeriodos = mPERIODO
            If oColConceptos.Item("32B").Capturado Then oColConceptos.Item("32B").Total = oColConceptos.Item("32B").Cap1
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes seniority premium 33 with the daily base capped at twice the UMA or minimum wage,
    ''' chosen by AplicaUma = "SI". With a cap figure of 100 and a salary of 400, the base becomes
    ''' 200, and with PrimaAntiguedad 12 and Antiguedad 5 the Total is 200 * 12 * 5 = 12000. A
    ''' salary of 150 is below the cap and used as is, giving 150 * 12 * 5 = 9000.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim SalarioMinimo As Double

        Try
            SalarioMinimo = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Captured Cap1 days are priced at the lower of the salary and twice the cap
                    ' figure. A salary exactly equal to that cap takes the salary branch, which
                    ' gives the same result.
                    If mTRABAJADOR.SueldoDiario > SalarioMinimo * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SalarioMinimo * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ' When not captured, Cap1 records PrimaAntiguedad, and Total multiplies the base,
                ' PrimaAntiguedad and Antiguedad. Exento and Gravado are not set here.
                If mTRABAJADOR.SueldoDiario > SalarioMinimo * 2 Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (SalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

#Region "40B PREMIO_PUNTUALIDAD_BAJA"

    ''' <summary>
    ''' Sets concept 40B from a captured Cap1, adds 40B to PGR1 and marks it fully taxable. Without
    ''' a capture, whatever 40B.Total already holds is still added to PGR1, so each call in a run
    ''' adds it again.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADORc


        Try
            oConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            If oConceptos.Item("40B").Capturado Then
                oConceptos.Item("40B").Total = oConceptos.Item("40B").Cap1
            End If

            'ACUMULAR AL ANUAL DE PERCEPCIONES
            oConceptos.Item("PGR1").Total += oConceptos.Item("40B").Total
            oConceptos.Item("40B").Exento = 0
            oConceptos.Item("40B").Gravado = oConceptos.Item("40B").Total - oConceptos.Item("40B").Exento

            '****************************************
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "41A PREMIO ASISTENCIA"

    ''' <summary>
    ''' Premium 41A takes a captured Cap2 amount over Cap1, and the result is also copied into 53E.
    ''' As with 40B, the current Total is added to PGR1 whether or not it was captured, and it is
    ''' fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADORc

        Try
            oConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            If oConceptos.Item("41A").Capturado Then
                If oConceptos.Item("41A").Cap2 <> 0 Then
                    oConceptos.Item("41A").Total = oConceptos.Item("41A").Cap2
                Else
                    oConceptos.Item("41A").Total = oConceptos.Item("41A").Cap1
                End If
                ' 53E mirrors 41A only when 41A is captured; otherwise 53E is not touched.
                oConceptos.Item("53E").Total = oConceptos.Item("41A").Total
            End If

            'ACUMULAR AL ANUAL DE PERCEPCIONES
            oConceptos.Item("PGR1").Total += oConceptos.Item("41A").Total
            oConceptos.Item("41A").Exento = 0
            oConceptos.Item("41A").Gravado = oConceptos.Item("41A").Total - oConceptos.Item("41A").Exento

            '****************************************
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "41C PREMIO ASISTENCIA CC"

    ''' <summary>
    ''' Premium 41C is captured Cap1 days at the daily salary, and the amount is copied into 40B,
    ''' which is made fully taxable. Only 41C is added to PGR1 here. If
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ already ran in the same calculation, its earlier addition of
    ''' 40B to PGR1 stays while 40B.Total is replaced.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADORc


        Try
            oConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            If oConceptos.Item("41C").Capturado Then
                ' For example, Cap1 = 2 at a salary of 400 gives 800 for both 41C and 40B.
                oConceptos.Item("41C").Total = oConceptos.Item("41C").Cap1 * oTrabajador.SueldoDiario
                oConceptos.Item("40B").Total = oConceptos.Item("41C").Total

                oConceptos.Item("40B").Exento = 0
                oConceptos.Item("40B").Gravado = oConceptos.Item("40B").Total - oConceptos.Item("40B").Exento
            End If

            'ACUMULAR AL ANUAL DE PERCEPCIONES
            oConceptos.Item("PGR1").Total += oConceptos.Item("41C").Total

            ' 41C is fully taxable, like 40B.
            oConceptos.Item("41C").Exento = 0
            oConceptos.Item("41C").Gravado = oConceptos.Item("41C").Total - oConceptos.Item("41C").Exento

            '****************************************

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Settles the worker's savings fund as concept 44, which is always fully exempt, and sets EX44
    ''' to that amount. A capture takes the first nonzero of Cap1, Cap2 and Cap3. Otherwise the
    ''' amount is the saved balance under key "54" plus this run's concept 42, so 42 must already be
    ''' set for the run. A balance of 5000 and a 42 of 300 give 5300, with EX44 = 5300.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("44")
            If mCONCEPTO.Capturado Then
                ' Chained single-line Ifs: the first nonzero capture wins, and all three at zero
                ' give 0.
                If mCONCEPTO.Cap1 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap1 Else _
                    If mCONCEPTO.Cap2 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap2 Else _
                        If mCONCEPTO.Cap3 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap3 Else mCONCEPTO.Total = 0

                mCONCEPTO.Exento = mCONCEPTO.Total
                mCONCEPTOS.Item("EX44").Total = mCONCEPTO.Exento
            Else
                ' Without a "54" balance, Total is not reset, so the 42 amount is added to
                ' whatever 44 already held.
                If Not mSALDOS("54") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS("54").Saldo
                    mCONCEPTO.Exento = mSALDOS("54").Saldo
                End If

                mCONCEPTO.Total += mCONCEPTOS.Item("42").Total
                mCONCEPTO.Exento += mCONCEPTOS.Item("42").Total

                ' EX44 is assigned, not added to. p_44A_LiquidacionFondoAhorroEmpresa adds to
                ' EX44, so it must run after this method, and ProcesarCalculoFiniquito calls them
                ' in that order.
                mCONCEPTOS.Item("EX44").Total = mCONCEPTO.Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the employer side of the savings fund as concept 44A, in the same way as 44 but from
    ''' the "54A" balance. Its exempt amount is added to EX44. Continuing the 44 example, a "54A"
    ''' balance of 5000 plus a 42 of 300 gives 5300, and EX44 becomes 10600. The same concept 42
    ''' amount is added on both sides.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("44A")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap1 Else _
                    If mCONCEPTO.Cap2 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap2 Else _
                        If mCONCEPTO.Cap3 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap3 Else mCONCEPTO.Total = 0

                mCONCEPTO.Exento = mCONCEPTO.Total
                mCONCEPTOS.Item("EX44").Total += mCONCEPTO.Exento
            Else
                If Not mSALDOS("54A") Is Nothing Then

                    mCONCEPTO.Total = mSALDOS("54A").Saldo
                    mCONCEPTO.Exento = mSALDOS("54A").Saldo
                End If

                mCONCEPTO.Total += mCONCEPTOS.Item("42").Total
                mCONCEPTO.Exento += mCONCEPTOS.Item("42").Total

                mCONCEPTOS.Item("EX44").Total += mCONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes pantry vouchers (concept 45) and their exempt share. The day base is DNOM when it
    ''' is set, else DVIG, plus the SEPD and DPEND days. The cap is the daily UMA or minimum wage
    ''' times those days. The voucher value is a captured Cap1, or the daily salary times the days
    ''' times a rate chosen by worker type. The exempt part is written to EX49 and concept 49 and
    ''' added to EXEN, and the rest of 45.Total goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oPeriodos As CLS_PERIODO

        Dim oColConceptosAnuales As CLS_COLLECTION_CONCEPTOS

        '----------- Calculo de Dias Gravados-----------------------
        Dim SalarioMinimoGrav As Double
        Dim SalarioMinimoMes As Double
        Dim DiasDactualy18, DiasAnt3 As Integer
        Dim Dias As Integer
        '-------------------------------------------------------------
        'Calculas proporcional
        Dim ValesAnterior1, ValesAnterior2 As Double
        Dim SalarioMinimoDia2 As Double
        Dim FechaIniAniv, FechaHoy As Date
        Dim TrabajadorNuevo As String
        Dim rowBaja, rowsResto As DataRow()
        Dim dtBaja, dtResto As DataTable
        Dim strSQL As String
        Dim dblLimite, dblExento As Double
        Dim dblDiasVales, dblSueldoDia, dblVales, dblSueldominimo, dblValesNuevos, dblValesAnteriores As Double
        '------------------------
        Try
            oPeriodos = mPERIODO
            oTrabajador = mTRABAJADOR

            oColConceptos = mCONCEPTOS
            oColConceptosAnuales = mANUALES
            Dim intDiasNomina45 As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(oTrabajador.Clave.Trim, oPeriodos.Ejercicio, oPeriodos.MesAcumula)
            intDiasNomina45 += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(oTrabajador.Clave.Trim, oPeriodos.Ejercicio, oPeriodos.MesAcumula)

            '----------- Calculo de Dias Gravados-----------------------
            If oColConceptos.Item("DVIG").Total <> 0 And oColConceptos.Item("DNOM").Total = 0 Then
                ' DNOM wins whenever it is nonzero. DVIG is used only when DNOM is zero, and with
                ' both at zero Dias stays 0. Dias is an Integer, so fractional day totals are
                ' rounded.
                Dias = oColConceptos.Item("DVIG").Total
            ElseIf oColConceptos.Item("DVIG").Total = 0 And oColConceptos.Item("DNOM").Total <> 0 Then
                Dias = oColConceptos.Item("DNOM").Total
            ElseIf oColConceptos.Item("DVIG").Total <> 0 And oColConceptos.Item("DNOM").Total <> 0 Then
                Dias = oColConceptos.Item("DNOM").Total
            End If

            'Dias Pendientes
            Dias = Dias + oColConceptos.Item("SEPD").Total + oColConceptos.Item("DPEND").Total

            SalarioMinimoDia2 = IIf(oColConceptos.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SalarioMinimoGrav = SalarioMinimoDia2 * 30

            ' The SEPD and DPEND days are already included in Dias at this point. Dividing
            ' SalarioMinimoGrav by 30 undoes the multiplication by 30, so the cap is simply the
            ' daily figure times Dias: 100 and 15 days give 1500.
            SalarioMinimoMes = (SalarioMinimoGrav / 30) * Dias
            '-------------------------------------------------------------

            '--ajuste Proporcional---
            dblVales = 0.0
            ' 45.Total is cleared before the value is derived, so an exception before the next
            ' assignment leaves it at 0.
            oColConceptos.Item("45").Total = dblVales
            'CAPTURADos
            If oColConceptos.Item("45").Capturado Then
                dblVales = oColConceptos.Item("45").Cap1
            Else
                ' Worker types starting with "S" use ValesDespensaSp; all other types use
                ' ValesDespensaCp.
                If Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                    dblValesAnteriores = gPARAMS02.ValesDespensaSp
                Else
                    dblValesAnteriores = gPARAMS02.ValesDespensaCp
                End If

                ' For example, a salary of 400, 15 days and a rate of 0.1 give 600.
                dblVales = oTrabajador.SueldoDiario * Dias * dblValesAnteriores

            End If
            oColConceptos.Item("45").Total = dblVales
            ' The cap, rounding and exempt split run only for a nonzero value with no Cap2.
            If dblVales <> 0 And oColConceptos.Item("45").Cap2 = 0 Then

                If SalarioMinimoMes > 0 Then
                    ' The month's accumulated 45 from mANUALES is added to this run's value. When
                    ' the sum passes the cap, dblVales is set to the cap.
                    If dblVales + oColConceptosAnuales.Item("45").AcumuladoMensual > SalarioMinimoMes Then
                        dblVales = SalarioMinimoMes
                    End If
                End If

                'REDONDOS ENTEROS 
                If (CDbl((dblVales - CDbl(Decimal.Truncate(dblVales))))) > 0.5 Then
                    ' Rounds a fraction above 0.5 up and anything up to 0.5 down: 600.5 becomes
                    ' 600 and 600.51 becomes 601.
                    dblVales = (CDbl(Decimal.Truncate(dblVales))) + 1
                Else
                    dblVales = (CDbl(Decimal.Truncate(dblVales)))
                End If
                'CALCULO DE EXENTO
                Dim dblExento49 As Double = IIf(oColConceptos.Item("45").Total + oColConceptosAnuales.Item("45").AcumuladoMensual <= SalarioMinimoMes, oColConceptos.Item("45").Total, SalarioMinimoMes)


                ' The exempt amount is 45.Total when Total plus the month's accumulated 45 fits
                ' under SalarioMinimoMes, and SalarioMinimoMes otherwise. PGR1 receives 45.Total
                ' minus that amount. With 600 and nothing accumulated against a cap of 1500, all
                ' 600 is exempt and PGR1 grows by 0.
                oColConceptos.Item("EX49").Total = dblExento49
                oColConceptos.Item("EXEN").Total += oColConceptos.Item("EX49").Total
                oColConceptos.Item("PGR1").Total += (oColConceptos.Item("45").Total - oColConceptos.Item("EX49").Total)
                oColConceptos.Item("49").Exento = dblExento49
                oColConceptos.Item("49").Gravado = oColConceptos.Item("49").Total - oColConceptos.Item("49").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#Region "A45 COMPLEMENTO DE VALES"

    ''' <summary>
    ''' Complement voucher 45A produces an amount only when it is captured. Cap2 is a finished
    ''' amount. Otherwise Cap1 is a monthly figure prorated over the current days and capped at 30
    ''' times the UMA or minimum wage, rounded. The amount is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oColConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oColConceptosAnuales As CLS_COLLECTION_CONCEPTOS
            Dim oPeriodos As CLS_PERIODO

            oColConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oColConceptosAnuales = mANUALES
            oPeriodos = mPERIODO

            ' 45A is reset first, so an uncaptured 45A adds 0 to PGR1.
            oColConceptos.Item("45A").Total = 0
            oTrabajador.LoadKardexBasico()

            Dim DiasPeriodo45 As Double = System.DateTime.DaysInMonth(DateAdd(DateInterval.Year, 0, oPeriodos.FechaInicial).Year, DateAdd(DateInterval.Month, 0, oPeriodos.FechaInicial).Month)

            ' Current days are worked, vacation, seventh and pending days, less absences, plus
            ' DIASO days. For example, 15 + 0 + 0 + 0 - 2 + 0 = 13.
            Dim DiasActuales45 As Double = oColConceptos.Item("DVIG").Total + oColConceptos.Item("DVAC").Total + oColConceptos.Item("SEPD").Total + oColConceptos.Item("DPEND").Total
            DiasActuales45 = DiasActuales45 - oColConceptos.Item("DAUS").Total
            DiasActuales45 = DiasActuales45 + oColConceptos.Item("DIASO").Total


            Dim DiasAcumulados45 As Double = oColConceptosAnuales.Item("DVIG").AcumuladoMensual + oColConceptosAnuales.Item("DVAC").AcumuladoMensual + oColConceptosAnuales.Item("SEPD").AcumuladoMensual + oColConceptosAnuales.Item("DPEND").AcumuladoMensual
            DiasAcumulados45 = DiasAcumulados45 - oColConceptosAnuales.Item("DAUS").AcumuladoMensual
            DiasAcumulados45 = DiasAcumulados45 + oColConceptosAnuales.Item("DIASO").AcumuladoMensual

            Dim DiasT_AC_CMG As Double = DiasActuales45 + DiasAcumulados45
            '---------------------------------------------------------------


            Dim SalarioMinimoDS As Double = IIf(oColConceptos.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim TopeMensual As Double = SalarioMinimoDS * 30
            ' Math.Round to whole units sends exact halves to the even number, so 2587.5 becomes
            ' 2588 and 2586.5 becomes 2586.
            TopeMensual = System.Math.Round(TopeMensual, 0)

            If oColConceptos.Item("45A").Capturado Then
                If oColConceptos.Item("45A").Cap2 <> 0 Then
                    oColConceptos.Item("45A").Total = oColConceptos.Item("45A").Cap2
                Else
                    ' Cap1 is prorated over a 30-day month. Cap1 = 3000 and 13 days give 1300,
                    ' which is below a cap of 3000, so 1300 is paid.
                    oColConceptos.Item("45A").Total = (oColConceptos.Item("45A").Cap1 / 30) * (DiasActuales45)
                    If oColConceptos.Item("45A").Total > TopeMensual Then
                        oColConceptos.Item("45A").Total = TopeMensual
                    End If
                End If
            Else
            End If
            'ACUMULAR AL ANUAL DE PERCEPCIONES
            oColConceptos.Item("PGR1").Total += oColConceptos.Item("45A").Total
            oColConceptos.Item("45A").Exento = 0
            oColConceptos.Item("45A").Gravado = oColConceptos.Item("45A").Total - oColConceptos.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Savings-box liquidation 49Y takes a captured Cap1 or, when no capture exists, an amount from
    ''' the balances collection if an entry is present. With neither, Total is left as it was.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim oConcepto As CLS_CONCEPTO
        Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            oConcepto = mCONCEPTOS.Item("49Y")
            ColConceptos = mCONCEPTOS

            If oConcepto.Capturado Then
                oConcepto.Total = oConcepto.Cap1
            Else
                If Not mSALDOS("49Y") Is Nothing Then
                    oConcepto.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-box interest 49Z is only ever a captured Cap1 amount; when not captured it keeps its
    ''' existing Total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim oConcepto As CLS_CONCEPTO
        Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            oConcepto = mCONCEPTOS.Item("49Z")
            ColConceptos = mCONCEPTOS

            If oConcepto.Capturado Then oConcepto.Total = oConcepto.Cap1
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Income-tax step for the settlement, with all the work done by CalculaISRFiniquitoIncisoC and
    ''' the subsidy flag passed through. It is declared Overridable, so a derived class can replace
    ''' it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal AplicaPagoSubs As Boolean)

        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Deduction 53 is a captured Cap1 or, otherwise, a copy of 45.Total floored at zero. It reads
    ''' 45.Total as it stands, so it has to follow whatever step sets 45 in the run.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oPeriodos As CLS_PERIODO
            oConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oPeriodos = mPERIODO
            If oConceptos.Item("53").Capturado Then
                oConceptos.Item("53").Total = oConceptos.Item("53").Cap1
            Else
                If oConceptos.Item("45").Total < 0 Then
                    oConceptos.Item("53").Total = 0
                Else
                    oConceptos.Item("53").Total = oConceptos.Item("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Savings-fund refund deduction 54B. A capture takes the first nonzero of Cap1, Cap2 and Cap3.
    ''' Otherwise it adds the "54" and "54A" balances and twice this run's concept 42, then
    ''' subtracts the 54B already accumulated for the year. With balances of 5000 each, a 42 of 300
    ''' and nothing accumulated, Total is 10600, the same as 44 plus 44A in that example.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim AcumuladoAnual As Double
        Dim SaldoAplicaParaRet As Double
        Dim SaldoParaRet As Double

        Try
            AcumuladoAnual = mANUALES.Item("54B").AcumuladoAnual
            mCONCEPTO = mCONCEPTOS.Item("54B")
            ColConceptos = mCONCEPTOS
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap1 Else _
                    If mCONCEPTO.Cap2 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap2 Else _
                        If mCONCEPTO.Cap3 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap3 Else mCONCEPTO.Total = 0
            Else
                ' Without a "54" entry, Total is left as it was.
                If Not mSALDOS("54") Is Nothing Then
                    ' Saldo = Saldo de la CA + Lo de la emprea - Mi retiro de este mes
                    mCONCEPTO.Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (ColConceptos.Item("42").Total * 2) - AcumuladoAnual
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Union dues 58 are reset to 0 first, and a captured Cap1 wins. Otherwise only workers with
    ''' CategoriaFactor "S" and a nonzero DVIG pay. They pay the fixed CuotaSindicalMonto when it is
    ''' nonzero, or else 3% of the daily salary for the paid days.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oPeriodos As CLS_PERIODO
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oAnual As CLS_COLLECTION_CONCEPTOS
            Dim Dias As Double
            Dim TopeCuotaSindical As Double
            oConceptos = mCONCEPTOS
            oPeriodos = mPERIODO
            oTrabajador = mTRABAJADOR
            oAnual = mANUALES
            TopeCuotaSindical = IIf(oConceptos.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            oConceptos.Item("58").Total = 0
            If oConceptos.Item("58").Capturado Then
                oConceptos.Item("58").Total = oConceptos.Item("58").Cap1
            Else
                If oConceptos.Item("DVIG").Total <> 0 Then
                    If (oTrabajador.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0) Then
                        oConceptos.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If oTrabajador.CategoriaFactor.Trim = "S" Then
                            ' Paid days are DVIG plus DPEND less DAUS: 15 + 0 - 2 = 13 days at a
                            ' salary of 400 give 400 * 0.03 * 13 = 156.
                            Dim dDiaPago As Double = oConceptos.Item("DVIG").Total + oConceptos.Item("DPEND").Total - oConceptos.Item("DAUS").Total
                            oConceptos.Item("58").Total = oTrabajador.SueldoDiario * 0.03 * dDiaPago
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction 58A applies only for company keys "009" and "012", CategoriaFactor "S" and at
    ''' least one DNOM day. A captured Cap1 wins. Otherwise it tops the month's accumulated 58A up
    ''' to 69: with 50 already deducted it charges 19. With 69 or more accumulated it sets nothing,
    ''' leaving Total as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oPeriodos As CLS_PERIODO
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oAnual As CLS_COLLECTION_CONCEPTOS
            Dim Dias As Double
            oConceptos = mCONCEPTOS
            oPeriodos = mPERIODO
            oTrabajador = mTRABAJADOR
            oAnual = mANUALES

            If oTrabajador.ClaveCompania.Trim = "009" Or oTrabajador.ClaveCompania.Trim = "012" Then
                If oTrabajador.CategoriaFactor.Trim = "S" And oConceptos.Item("DNOM").Total >= 1 Then
                    If oConceptos.Item("58A").Capturado Then
                        oConceptos.Item("58A").Total = oConceptos.Item("58A").Cap1
                    Else
                        If oAnual.Item("58A").AcumuladoMensual < 69 Then
                            oConceptos.Item("58A").Total = 69 - oAnual.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as 58A, applied to concept 58B with a monthly ceiling of 5: with 2 already
    ''' deducted, the charge is 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oPeriodos As CLS_PERIODO
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oAnual As CLS_COLLECTION_CONCEPTOS
            Dim Dias As Double
            oConceptos = mCONCEPTOS
            oPeriodos = mPERIODO
            oTrabajador = mTRABAJADOR
            oAnual = mANUALES

            If oTrabajador.ClaveCompania.Trim = "009" Or oTrabajador.ClaveCompania.Trim = "012" Then
                If oTrabajador.CategoriaFactor.Trim = "S" And oConceptos.Item("DNOM").Total >= 1 Then
                    If oConceptos.Item("58B").Capturado Then
                        oConceptos.Item("58B").Total = oConceptos.Item("58B").Cap1
                    Else
                        If oAnual.Item("58B").AcumuladoMensual < 5 Then
                            oConceptos.Item("58B").Total = 5 - oAnual.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing insurance 66 is charged only when concept 56 has a nonzero Total. A captured Cap1
    ''' wins. Otherwise it charges the part of PolizaSeguroInfonavit not yet deducted in the
    ''' bimester, or 0 once that amount is reached. With a policy figure of 15 and 10 already
    ''' accumulated, it charges 5. ProcesarCalculoFiniquito calls it only when DVIG is above zero.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oPeriodos As CLS_PERIODO
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oAnual As CLS_COLLECTION_CONCEPTOS
            oTrabajador = mTRABAJADOR
            oPeriodos = mPERIODO
            oConceptos = mCONCEPTOS
            oAnual = mANUALES
            If oConceptos.Item("56").Total <> 0 Then
                If oConceptos.Item("66").Capturado Then
                    oConceptos.Item("66").Total = oConceptos.Item("66").Cap1
                Else
                    If oAnual.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        oConceptos.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - oAnual.Item("66").AcumuladoBimestral
                    Else
                        oConceptos.Item("66").Total = 0
                    End If
                End If
            Else
                oConceptos.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity days (absence type "I") for the period into DINCAP. When DINCAP is
    ''' captured, Cap1 is copied and the count is skipped. The method is Overridable.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodos As CLS_PERIODO
        Dim iCapitulo10, iCapitulo11 As Integer
        Dim Rows() As DataRow
        Dim strSQL As String

        Try
            oTrabajador = mTRABAJADOR
            oConceptos = mCONCEPTOS
            oPeriodos = mPERIODO
            iCapitulo10 = 0
            iCapitulo11 = 0

            If oConceptos.Item("DINCAP").Capturado = True Then
                oConceptos.Item("DINCAP").Total = oConceptos.Item("DINCAP").Cap1
                Exit Function
            End If

            Dim fIni As Date
            Dim fFin As Date
            Dim dtAusentismos As DataTable
            Dim rowsAusentismos() As DataRow
            Dim oQuery As String
            Dim DiasIncap As Integer = 0

            ' TipoCorteIncapacidades "A" counts within the period's cut-off dates; any other value
            ' uses the period's own dates.
            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                fIni = oPeriodos.FechaCorteInicial
                fFin = oPeriodos.FechaCorteFinal
            Else
                fIni = oPeriodos.FechaInicial
                fFin = oPeriodos.FechaFinal
            End If
            ' A last movement (FechaUltimoMov) inside the window moves the window's start to that
            ' date, so earlier days are not counted. With a window of 1 to 15 March and a last
            ' movement on 10 March, only 10 to 15 March count.
            If oTrabajador.FechaUltimoMov >= fIni And oTrabajador.FechaUltimoMov <= fFin Then
                fIni = oTrabajador.FechaUltimoMov
            End If
            dtAusentismos = oTrabajador.GetAusentismos()
            If Not dtAusentismos Is Nothing Then
                ' Each type "I" row in the window counts as one day, and a Nothing absence table
                ' gives 0.
                oQuery = "(fecha_ausentismo>=#" & Format(fIni, "MM/dd/yyyy") & "#) AND " & "(fecha_ausentismo<=#" & Format(fFin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                rowsAusentismos = dtAusentismos.Select(oQuery)
                DiasIncap += rowsAusentismos.Length
            End If
            oConceptos.Item("DINCAP").Total = DiasIncap
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absence days DIASF come from a captured Cap1, or, when PagoVigencia is "NO",
    ''' from the number of gdtFALTAS rows whose cve146 matches the worker key. With any other
    ''' PagoVigencia value and no capture, DIASF is left untouched.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oColConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oPeriodos As CLS_PERIODO
            Dim Rows() As DataRow
            Dim strSQL As String
            Dim Dias As Integer

            oColConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oPeriodos = mPERIODO
            Dias = 0
            If oColConceptos.Item("DIASF").Capturado = True Then
                oColConceptos.Item("DIASF").Total = oColConceptos.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fIni As Date
                    Dim fFin As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fIni = oPeriodos.FechaCorteInicial
                        fFin = oPeriodos.FechaCorteFinal
                    Else
                        fIni = oPeriodos.FechaInicial
                        fFin = oPeriodos.FechaFinal
                    End If
                    If oTrabajador.FechaUltimoMov >= fIni And oTrabajador.FechaUltimoMov <= fFin Then
                        fIni = oTrabajador.FechaUltimoMov
                    End If

                    strSQL = "(cve146='" & Replace(oTrabajador.Clave.Trim, "'", "''") & "')"
                    Rows = gdtFALTAS.Select(strSQL)
                    Dias = Rows.Length
                    ' Payroll type "1" caps the count at 6, so 8 rows give 6.
                    If oTrabajador.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                        Dias = 6
                    End If

                    oColConceptos.Item("DIASF").Cap1 = Dias
                    oColConceptos.Item("DIASF").Total = Dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked days DVIG for the settlement. A capture, or a nonzero Cap1, is taken as is. Otherwise
    ''' DVIG is DiasTrabajados less the vacation days in DVAC, never below 0. With PagoConfianza on,
    ''' a month-end period for a worker type other than "SA" limits worked days to 15. The limit
    ''' applies when the period has at least 15 days and the worker more than 15.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oPeriodos As CLS_PERIODO
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim Dias As Integer = 0

        Try
            oTrabajador = mTRABAJADOR
            oPeriodos = mPERIODO
            oConceptos = mCONCEPTOS

            If oConceptos.Item("DVIG").Cap1 <> 0 Or oConceptos.Item("DVIG").Capturado = True Then
                oConceptos.Item("DVIG").Total = oConceptos.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza = True Then
                    '31-DICIEMBRE-2009
                    If oTrabajador.TipoTrabajador.Trim <> "SA" And oPeriodos.IsMesFin Then
                        ' For example, a period of 16 days with DiasTrabajados 16 and DVAC 3 gives
                        ' 15 - 3 = 12. With DiasTrabajados 14, the else path gives 14 - 3 = 11.
                        If oPeriodos.Dias >= 15 And oTrabajador.DiasTrabajados > 15 Then
                            oConceptos.Item("DVIG").Total = 15 - oConceptos.Item("DVAC").Total
                        Else
                            oConceptos.Item("DVIG").Total = oTrabajador.DiasTrabajados - oConceptos.Item("DVAC").Total
                        End If
                    Else
                        oConceptos.Item("DVIG").Total = oTrabajador.DiasTrabajados - oConceptos.Item("DVAC").Total
                    End If
                Else
                    oConceptos.Item("DVIG").Total = oTrabajador.DiasTrabajados - oConceptos.Item("DVAC").Total
                End If

            End If
            ' The result is floored at 0: DVAC 5 against 3 worked days would give -2 and becomes
            ' 0.
            If oConceptos.Item("DVIG").Total < 0 Then oConceptos.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    'Ausentismos
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates
        ' into DAUS and subtracts them from DVIG, floored at 0. It reads DVIG as already set, so
        ' it must follow the DVIG step. Running it twice subtracts twice. For example, DVIG 15
        ' with 2 matching rows gives DAUS 2 and DVIG 13.
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oPeriodos As CLS_PERIODO

        Try
            oTrabajador = mTRABAJADOR
            oConceptos = mCONCEPTOS
            oPeriodos = mPERIODO
            Dim DiasPeriodo As Integer
            Dim MesFechaInicial, AnioFechaInicial As Integer
            Dim dtAusentismos As DataTable
            Dim rowsAusentismos() As DataRow
            Dim oQuery As String
            Dim fIni As Date
            Dim fFin As Date
            MesFechaInicial = oPeriodos.FechaCorteFinal.Month.ToString - 1
            AnioFechaInicial = oPeriodos.FechaCorteFinal.Year.ToString
            If MesFechaInicial > 0 Then
            Else
                MesFechaInicial = 12
                AnioFechaInicial -= 1
            End If

            fIni = New Date(AnioFechaInicial, MesFechaInicial, 23)
            fFin = New Date(oPeriodos.FechaCorteFinal.Year, oPeriodos.FechaCorteFinal.Month, 22)
            Dim DiasAusente As Integer = 0
            dtAusentismos = oTrabajador.GetAusentismos()
            If Not dtAusentismos Is Nothing Then
                oQuery = "(fecha_ausentismo>=#" & Format(oPeriodos.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                "(fecha_ausentismo<=#" & Format(oPeriodos.FechaCorteFinal, "MM/dd/yyyy") & "#)" & _
                " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                rowsAusentismos = dtAusentismos.Select(oQuery)
                DiasAusente += rowsAusentismos.Length
            End If
            oConceptos.Item("DAUS").Total = 0
            oConceptos.Item("DAUS").Total = DiasAusente
            ' DAUS is reset before being assigned, but DVIG is reduced from its current value.
            oConceptos.Item("DVIG").Total = oConceptos.Item("DVIG").Total - oConceptos.Item("DAUS").Total
            If oConceptos.Item("DVIG").Total < 0 Then oConceptos.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Net pay TOTA is PERC - DEDU rounded to whole units. The rounding difference is kept in REDO
    ''' and added to DEDU, so that PERC - DEDU still equals the rounded TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim Fraccion9 As Double
            Dim ConceptosPercepcion, Cantidad As Double
            Dim Redondeo0 As Double
            Dim Redondeo As Double
            Dim Ceros As Double
            Dim Total, total1 As Double


            oConceptos = mCONCEPTOS
            oConceptos.Item("TOTA").Total = oConceptos.Item("PERC").Total - oConceptos.Item("DEDU").Total
            ' Math.Round to 0 decimals sends exact halves to the even number, so 800.5 becomes 800
            ' and 801.5 becomes 802.
            Redondeo0 = Math.Round(oConceptos.Item("TOTA").Total, 0)
            ' REDO is the signed difference. A net of 800.40 gives 800 and REDO 0.40, so DEDU
            ' grows by 0.40. A net of 800.60 gives 801 and REDO -0.40, so DEDU shrinks by 0.40.
            Redondeo = oConceptos.Item("TOTA").Total - Redondeo0
            Redondeo = Math.Round(Redondeo, 2)
            oConceptos.Item("REDO").Total = Redondeo
            oConceptos.Item("TOTA").Total = Redondeo0
            oConceptos.Item("DEDU").Total += oConceptos.Item("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to EXENTOS_INDEMNIZACION_G_. ProcesarCalculoFiniquito calls it right after
    ''' concepts 32, 32A, 32B and 33 have been priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the settlement for one worker in a fixed order. Day counters come first, then earnings,
    ''' then the PERC, EXEN and PGR1 totals, then deductions, taxes and provisions, and finally the
    ''' recomputed totals and payment steps. The order matters because steps read concepts written
    ''' by earlier ones. Steps that catch their own exceptions, as the methods of this class do, let
    ''' the sequence go on with whatever values were left. An exception that escapes a step skips
    ''' every later step and shows one message.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
                                    ByVal LiqPrestamos As Boolean)


        Try
            ' The day counters run before any earnings because later steps read them. For example,
            ' p_45_ValesDespensa_FIN reads DNOM and DVIG, and the DVIG tests below decide whether
            ' concepts 56 and 66 are calculated.
            Call c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The seventh-day counter runs only for periods whose Categoria is "SEMANAL".
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The settlement variant of overtime adds its taxable parts to PGR1 here, before
            ' c_PGR1_PERCEPCION_GRAVADA_ runs further down.
            Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Vacaciones
            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Runs after c_DVAC_DiasDeVacaciones. The DVAC written by p_20A_VacacionesProporcion
            ' replaces that count for every later step, and 21 may be seeded before the vacation
            ' premium step that follows.
            Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Runs after p_20A_VacacionesProporcion, which may have seeded 21.Cap1 and marked 21
            ' as captured.
            Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'AGUINALDO
            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            'Indemnizacion
            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Prima Antiguedad
            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The exempt split for the indemnity group comes only after all of 32, 32A, 32B and 33
            ' are priced.
            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'premios
            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


            ' Both fund settlements read 42.Total, so they follow p_42_FondoAhorro. 44 runs before
            ' 44A because 44 assigns EX44 and 44A adds to it.
            Call p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' Vouchers come before c_EXEN_EXENTOS_NOMINA_ and c_PGR1_PERCEPCION_GRAVADA_ because
            ' p_45_ValesDespensa_FIN adds into EXEN and PGR1.
            Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            'ajusta los conceptos que no son percepcion y pertenecen al capitulo 800
            Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Earnings totals are taken once all earning steps have run. PERC is taken again at
            ' the end, after deductions and provisions.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax runs after the earnings totals and the balances-and-deductions step. The subsidy
            ' flag comes from the settlement record.
            Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'fondo de ahorro
            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'DESCUENTO INFONAVIT
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                ' The credit deduction runs only when DVIG is above zero.
                Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' d_66_SEGURO_VIVIENDA_FIN_ is also guarded by DVIG, and inside it also requires a
            ' nonzero concept 56.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Call d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC and DEDU are recomputed after all deductions and provisions, before
            ' c_CHEQ_NOMINA_ELECTRONICA2_ and c_DOS_POR_CIENTO_SN_ run.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
