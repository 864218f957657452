' Calculates a worker's final settlement by running day counts, perceptions, deductions, tax and
' provisions over one shared CLS_COLLECTION_CONCEPTOS, where every step reads and writes items by
' code. ProcesarCalculoFiniquito fixes the order: day items (DIASF, DINCAP, DVAC, DVIG, DNOM and
' others) first, then the perceptions that read them, then the PERC, EXEN and PGR1 totals,
' deductions and tax, provisions, and a final recount of PERC and DEDU. The procedures share state
' only through that collection, the annual and balance collections passed in, the global gPARAMS02
' parameters and global tables such as gdtVACACIONESSALDOS and gdtFALTAS. A step that writes an
' item must therefore run before any step that reads it. Every method catches its own exceptions
' and shows the message in a MessageBox, so a failure keeps whatever that step had already written
' and the sequence goes on.
#Region "Imports"

Imports System.Data
Imports System.Text.StringBuilder
Imports System.Windows.Forms
Imports Espirit


Imports MinetraCore
Imports MinetraLogic
Imports MinetraProcnasa.Customers

#End Region

''' <summary>
''' Final-settlement version of the CLS_CRYSTAL_DRANORO_027 formulas. Each procedure writes Total,
''' and where it applies Exento and Gravado, into concept items keyed by code. Several of them
''' also add their taxable part to PGR1, so the order of the calls in ProcesarCalculoFiniquito
''' matters.
''' </summary>
Public Class CLS_CRYSTAL_DRANORO_027_fin
    Inherits CLS_CRYSTAL_DRANORO_027

    Private OPERACION As String

#Region "Procedimientos Desarrollados para el Finiquito"

#Region "Percepciones"
    ''' <summary>
    ''' Prices overtime items 10, 11, 17 and 18 and splits them into exempt and taxable parts. Items
    ''' 10, 17 and 18 take their Total either from Cap1 (a quantity priced from SueldoDiario) or
    ''' from Cap2 (a ready amount). They share one exempt cap: each later item only gets what 10,
    ''' and then 17, left of it. Item 11, when captured, is fully taxable. Taxable parts are added
    ''' to PGR1, so this must run once per calculation and before the PGR1 totals.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO

                Dim Exento As Double
                Dim ExentoAcumulado As Double

                Dim FactorUnoHorasSalario As Integer

                ' Zeroing 10, 11 and EX10 first means an uncaptured item 10 contributes nothing,
                ' and the cap checks for 17 and 18 below read EX10 as 0 rather than a leftover
                ' value.
                .Item("10").Total = 0.0
                .Item("11").Total = 0.0
                .Item("EX10").Total = 0.0

                ' The exempt cap doubles when item 10 has 9 or more units in Cap1: Cap1 = 10 gives
                ' a factor of 2, Cap1 = 6 gives 1. The same factor, taken from item 10 only, is
                ' reused for items 17 and 18.
                FactorUnoHorasSalario = IIf(.Item("10").Cap1 < 9.0, 1, 2)

                If .Item("10").Capturado Then

                    If CBool(.Item("10").Cap1 <> 0) And CBool(.Item("10").Cap2 = 0) Then

                        ' The hourly rate is SueldoDiario / 8, paid double. Example: SueldoDiario
                        ' 400 and Cap1 = 3 give 400 / 8 * 2 * 3 = 300.
                        .Item("10").Total = oTRABAJADOR.SueldoDiario / 8.0 * 2.0 * .Item("10").Cap1

                    End If

                    ' Cap2 is used as a fixed amount only when Cap1 is zero. If both are nonzero,
                    ' or both are zero, neither branch runs and Total keeps the 0 set above.
                    If CBool(.Item("10").Cap1 = 0) And CBool(.Item("10").Cap2 <> 0) Then

                        .Item("10").Total = .Item("10").Cap2

                    End If


                    ' The exempt base is UMA_Diario or SalarioMinimoDf, chosen by the item's
                    ' Exento_UMA flag, times 5 times the factor. Example: base 100 and factor 1
                    ' give a cap of 500.
                    Exento = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ExentoAcumulado = Exento * 5.0 * FactorUnoHorasSalario


                    ' A worker earning at or below SalarioMinimoDf gets the whole amount exempt,
                    ' and nothing is added to PGR1.
                    If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento


                    Else

                        ' Otherwise half the amount is exempt, limited by the cap. Example with
                        ' cap 500: Total 300 gives 150 exempt and 150 added to PGR1. Total 1200
                        ' gives a half of 600, which is over the cap, so 500 is exempt and 700 is
                        ' taxable.
                        If (.Item("10").Total / 2.0) <= ExentoAcumulado Then

                            .Item("EX10").Total = .Item("10").Total / 2.0
                            .Item("PGR1").Total += (.Item("10").Total / 2.0)
                            .Item("10").Exento = .Item("10").Total / 2.0
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        Else

                            .Item("EX10").Total = ExentoAcumulado
                            .Item("PGR1").Total += .Item("10").Total - ExentoAcumulado
                            .Item("10").Exento = ExentoAcumulado
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento


                        End If

                    End If

                End If

                ' Triple-rate hours are paid at SueldoDiario / 8 * 3 per unit with no exemption.
                ' Example: 400 / 8 * 3 * 2 = 300, all of it added to PGR1.
                If (.Item("11").Capturado) Then

                    .Item("11").Total = oTRABAJADOR.SueldoDiario / 8.0 * 3.0 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0.0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If

                If .Item("17").Capturado Then

                    If CBool(.Item("17").Cap1 <> 0) And CBool(.Item("17").Cap2 = 0) Then

                        ' Unlike item 10, item 17 is priced on the whole SueldoDiario doubled, not
                        ' on the hourly rate. Example: 400 * 2 * 1.5 = 1200.
                        .Item("17").Total = oTRABAJADOR.SueldoDiario * 2.0 * .Item("17").Cap1

                    End If

                    If CBool(.Item("17").Cap1 = 0) And CBool(.Item("17").Cap2 <> 0) Then

                        .Item("17").Total = .Item("17").Cap2

                    End If


                    Exento = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ExentoAcumulado = Exento * 5.0 * FactorUnoHorasSalario

                    If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    Else


                        ' Item 17 shares the cap with item 10: half of 17 plus what EX10 already
                        ' took must fit. Example with cap 500 and EX10 150: Total 400 gives 200 +
                        ' 150 = 350, so 200 is exempt. Total 800 gives 400 + 150 = 550, so the
                        ' next branch exempts 500 - 150 = 350 and taxes 450.
                        If (.Item("17").Total / 2.0) + .Item("EX10").Total <= ExentoAcumulado Then

                            .Item("EX17").Total = .Item("17").Total / 2.0
                            .Item("PGR1").Total += (.Item("17").Total / 2.0)
                            .Item("17").Exento = .Item("17").Total / 2.0
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        Else

                            ' Only the part of the cap that item 10 left is exempt; the rest of
                            ' Total goes to PGR1.
                            .Item("EX17").Total = ExentoAcumulado - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = ExentoAcumulado - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


                        End If

                    End If

                End If

                If .Item("18").Capturado Then

                    If CBool(.Item("18").Cap1 <> 0) And CBool(.Item("18").Cap2 = 0) Then

                        .Item("18").Total = oTRABAJADOR.SueldoDiario * 2.0 * .Item("18").Cap1

                    End If

                    If CBool(.Item("18").Cap1 = 0) And CBool(.Item("18").Cap2 <> 0) Then

                        .Item("18").Total = .Item("18").Cap2

                    End If


                    Exento = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ExentoAcumulado = Exento * 5.0 * FactorUnoHorasSalario

                    If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    Else


                        ' Item 18 is checked against the cap after both EX10 and EX17 have taken
                        ' their share. EX17 is read as it stands in the collection at this point.
                        If (.Item("18").Total / 2.0) + .Item("EX10").Total + .Item("EX17").Total <= ExentoAcumulado Then

                            .Item("EX18").Total = .Item("18").Total / 2.0
                            .Item("PGR1").Total += (.Item("18").Total / 2.0)
                            .Item("18").Exento = .Item("18").Total / 2.0
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        Else


                            ' Example with cap 500, EX10 150, EX17 200 and Total 400: 200 + 150 +
                            ' 200 exceeds 500, so 500 - 150 - 200 = 150 is exempt and 250 goes to
                            ' PGR1.
                            .Item("EX18").Total = ExentoAcumulado - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = ExentoAcumulado - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        End If

                    End If

                End If

            End With
        Catch ex As Exception

            ' Errors are shown in a message box and swallowed. Every method in this class does the
            ' same, so ProcesarCalculoFiniquito keeps going with whatever totals the failing step
            ' had already written.
            Call MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes Sunday premium item 19 as a count times SueldoDiario times
    ''' gPARAMS02.PrimaDominical. The exempt part is limited to the base (UMA_Diario or
    ''' SalarioMinimoDf) per unit, and the excess is added to PGR1. A Cap2 count takes priority and
    ''' skips every eligibility check. A Cap1 count is paid only after the worker type, department,
    ''' position and rest-day checks pass.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim UMA As Double

            With mCONCEPTOS

                ' The block runs when either Cap holds a count or the item is flagged captured.
                ' With the flag set but both counts zero, neither inner branch writes anything.
                If CBool(.Item("19").Cap1 <> 0) Or CBool(.Item("19").Cap2 <> 0) Or .Item("19").Capturado Then

                    If CBool(.Item("19").Cap2 <> 0) Then

                        ' Example: Cap2 = 4, SueldoDiario 400 and a PrimaDominical factor of 0.25
                        ' give 400. With a base of 100 the exempt limit is 4 * 100 = 400; Total is
                        ' not above it, so the whole 400 is exempt.
                        .Item("19").Total = .Item("19").Cap2 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        UMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > (UMA * .Item("19").Cap2) Then

                            .Item("EX19").Total = (UMA * .Item("19").Cap2)
                            .Item("PGR1").Total += .Item("19").Total - (UMA * .Item("19").Cap2)
                            .Item("19").Exento = (UMA * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        Else

                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        End If

                    ElseIf CBool(.Item("19").Cap1 <> 0) Then


                        ' InStr tests substring containment, so a key counts as listed if it
                        ' appears anywhere in the parameter string. A match clears Capturado and
                        ' leaves the method without writing Total, EX19 or PGR1.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, oTRABAJADOR.TipoTrabajador.Trim) <> 0 Then

                            .Item("19").Capturado = False
                            Exit Function

                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, oTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then

                            .Item("19").Capturado = False
                            Exit Function

                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, oTRABAJADOR.ClavePuesto.Trim) <> 0 Then

                            .Item("19").Capturado = False
                            Exit Function

                        End If

                        ' A worker whose Descanso1 or Descanso2 is "DOMINGO" is handled like the
                        ' excluded groups above: the flag is cleared and nothing is paid.
                        If oTRABAJADOR.Descanso1.Trim = "DOMINGO" Or oTRABAJADOR.Descanso2.Trim = "DOMINGO" Then

                            .Item("19").Capturado = False
                            Exit Function
                        Else

                            .Item("19").Total = .Item("19").Cap1 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            UMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' This is the same split as the Cap2 path, with Cap1 as the count:
                            ' anything above base * Cap1 is taxable and added to PGR1.
                            If .Item("19").Total > (UMA * .Item("19").Cap1) Then

                                .Item("EX19").Total = (UMA * .Item("19").Cap1)
                                .Item("PGR1").Total += .Item("19").Total - (UMA * .Item("19").Cap1)
                                .Item("19").Exento = (UMA * .Item("19").Cap1)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            Else

                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            End If

                        End If
                    End If

                End If

            End With

        Catch ex As Exception

            Call MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Computes proportional vacation item 20A by one of three paths. A captured 20A uses Cap1 days
    ''' times SueldoDiario or the Cap2 amount. Settlement key "F09" reads days from a factor table
    ''' by years of service. Any other key accrues PrestacionVacaciones per day since the last
    ''' anniversary. Exento is zero on every path. Afterwards the day count is copied into DVAC and,
    ''' when item 21 has not been set, into 21.Cap1, so p_21_PRIMA_VACACIONAL_FIN_ takes its
    ''' captured branch.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasVac As Integer
            Dim FechaAniversario As DateTime
            Dim DiasVacPorDia As Double
            Dim DiasVacProp As Double
            Dim ImporteVacProp As Double
            Dim ImportePVProp As Double
            Dim i As Integer, DiasFaltas As Double
            Dim dtFactoresDif As DataTable
            Dim drFactores As DataRow

            With mCONCEPTOS

                If CBool(.Item("20A").Capturado) Then

                    ' A nonzero Cap1 is taken as days; otherwise Cap2 is the amount. Both paths
                    ' add the whole Total to PGR1.
                    If Not CBool(.Item("20A").Cap1 = 0) Then

                        .Item("20A").Total = .Item("20A").Cap1 * oTRABAJADOR.SueldoDiario

                    Else

                        .Item("20A").Total = .Item("20A").Cap2

                    End If

                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0.0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    ' Clearing item 21 here makes the copy at the end of the method fill 21.Cap1
                    ' with the new day count, unless 21.Cap3 is nonzero.
                    mCONCEPTOS.Item("21").Cap1 = 0.0
                    mCONCEPTOS.Item("21").Capturado = False
                    DiasFaltas = 0.0

                    ' If the termination date falls before the anniversary returned by
                    ' fnUltimoAniversario, the start of the count is moved back one year.
                    FechaAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    If (mFINIQUITO.FechaBaja < FechaAniversario) Then
                        FechaAniversario = DateAdd(DateInterval.Year, -1.0, FechaAniversario)
                    End If

                    ' Days are counted inclusively. Example: anniversary 1 March and FechaBaja 30
                    ' March give 30 days. With PrestacionVacaciones 12 that is 12 / 365 * 30 =
                    ' 0.986 days, and at SueldoDiario 400 an amount of 394.52, all taxable and
                    ' added to PGR1.
                    DiasVac = DateDiff(DateInterval.Day, FechaAniversario, mFINIQUITO.FechaBaja) + 1

                    DiasVacPorDia = oTRABAJADOR.PrestacionVacaciones / 365.0
                    DiasVacProp = DiasFaltas
                    DiasVacProp += (DiasVacPorDia * DiasVac)
                    ImporteVacProp = DiasVacProp * oTRABAJADOR.SueldoDiario
                    ImportePVProp = (ImporteVacProp + .Item("20A").Total) * (oTRABAJADOR.PrestacionPrimaVacacional / 100.0)

                    .Item("20A").Cap1 = DiasVacProp
                    .Item("20A").Total = ImporteVacProp
                    .Item("PGR1").Total += ImporteVacProp
                    .Item("20A").Exento = 0.0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    mCONCEPTOS.Item("21").Cap1 = 0.0
                    mCONCEPTOS.Item("21").Capturado = False

                    ' Years of service are the inclusive days divided by 365, rounded by CInt to
                    ' the nearest whole year, with a minimum of 1. Examples: 547 days give 1.499,
                    ' so 1 year; 548 days give 1.501, so 2 years; 100 days give 0, which is raised
                    ' to 1.
                    i = CInt(DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1)
                    i = CInt(i / 365)
                    i = Convert.ToInt32(Decimal.Truncate(i))
                    i = CInt(IIf(i <= 0, 1, i))

                    DiasVacProp = 0.0

                    ' The first row's VACACIONES_DIF gives the days, with DBNull read as 0. A
                    ' Nothing table leaves 0 days. An empty table makes Rows(0) throw, so the
                    ' catch reports it and DVAC and item 21 are not updated.
                    dtFactoresDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", i)

                    If dtFactoresDif IsNot Nothing Then

                        drFactores = dtFactoresDif.Rows(0)

                        DiasVacProp = CDbl(IIf(Not IsDBNull(drFactores.Item("VACACIONES_DIF")) = True, drFactores.Item("VACACIONES_DIF"), 0))

                    End If

                    ' This path sets Total and Gravado but does not add anything to PGR1.
                    .Item("20A").Cap1 = DiasVacProp
                    .Item("20A").Total = DiasVacProp * oTRABAJADOR.SueldoDiario
                    .Item("20A").Exento = 0.0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                End If

            End With

            ' This runs for every path, after the day count is final. DVAC is read later by
            ' p_45A_ComplementoVales_FIN_. The day counts made at the start of
            ' ProcesarCalculoFiniquito were computed before this value replaced DVAC.
            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("20A").Cap1
            ' 21.Cap1 is seeded only when item 21 has no Cap3, no Cap1 and no capture flag.
            ' Setting Capturado to True then routes p_21_PRIMA_VACACIONAL_FIN_ to its captured
            ' branch.
            If CBool((mCONCEPTOS.Item("21").Cap3 = 0) And Not mCONCEPTOS.Item("21").Capturado) Then

                If CBool((mCONCEPTOS.Item("21").Cap1 = 0) And Not mCONCEPTOS.Item("21").Capturado) Then

                    mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True

                End If

            End If

        Catch ex As Exception
            Call MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays the outstanding vacation balance as item 20B: days times SueldoDiario, all taxable. The
    ''' days come from Cap1 when captured. Otherwise they come from the worker's first row in
    ''' gdtVACACIONESSALDOS when PagaVac is "SI"; in every other case they are 0. Unlike 20A,
    ''' nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO = mFINIQUITO

                Dim drfiniquitos As DataRow()
                Dim SaldoVac As Integer = 0
                Dim PrestacionVac As Integer = 0
                Dim DuracionVac As Integer = 0

                If CBool(.Item("20B").Capturado) Then
                    ' CInt rounds the captured days to the nearest whole number, with halves going
                    ' to the even number: 2.5 becomes 2 and 3.5 becomes 4.
                    SaldoVac = CInt(.Item("20B").Cap1)
                Else

                    If oFINIQUITO.PagaVac = "SI" Then

                        ' Only the first matching row is used. No match, or a PagaVac other than
                        ' "SI", leaves balance, entitlement and duration at 0.
                        drfiniquitos = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & oFINIQUITO.ClaveTrabajador & "'")

                        If drfiniquitos.Length > 0 Then
                            SaldoVac = CInt(drfiniquitos(0).Item("SALDO"))
                            PrestacionVac = CInt(drfiniquitos(0).Item("PRESTACION"))
                            DuracionVac = CInt(drfiniquitos(0).Item("DURACION"))
                            .Item("20B").Cap1 = SaldoVac
                            .Item("20B").Cap2 = PrestacionVac
                            .Item("20B").Cap3 = DuracionVac
                        End If
                    End If
                End If

                ' These lines run on every path and overwrite whatever the branches stored, so a
                ' captured item ends with Cap2 and Cap3 set to 0.
                .Item("20B").Cap1 = SaldoVac
                .Item("20B").Cap2 = PrestacionVac
                .Item("20B").Cap3 = DuracionVac

                ' Example: a balance of 6 days at SueldoDiario 400 gives 2400.
                .Item("20B").Total = (SaldoVac * oTRABAJADOR.SueldoDiario)
                .Item("20B").Exento = 0.0
                .Item("20B").Gravado = .Item("20B").Total

            End With
        Catch ex As Exception
            Call MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the captured and proportional premium routines of the base class. When
    ''' p_20A_VacacionesProporcion seeds item 21 it also marks it captured, so this must run after
    ''' it for the captured routine to see those days.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If oCONCEPTOS.Item("21").Capturado Or CBool(oCONCEPTOS.Item("21").Cap3 <> 0) Then

                p_21_PRIMA_VACACIONAL_CAPTURADA_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oCONCEPTOSANUALES)

            Else

                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oCONCEPTOSANUALES)

            End If

        Catch ex As Exception

            Call MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes year-end bonus item 30 and its exempt part. A captured item uses Cap1, or else
    ''' Cap2, as an amount. Settlement key "F09" reads AGUINALDO_DIF days from the factor table. Any
    ''' other key prorates PrestacionAguinaldo over the days from the first of the year, or from the
    ''' hire date, to FechaBaja, less absences. The exempt part is limited to 30 days of base less
    ''' the EX30 accumulated this year, and nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim FechaInicioPeriodo As DateTime
            Dim DiasFaltas As Integer
            Dim DiasIncap As Integer
            Dim DiasTot As Integer
            Dim DiasAgui As Double
            Dim ImporteAgui As Double
            Dim StrFiltro As String
            Dim EXE30Hist As Double
            Dim DtAusentismos As DataTable
            Dim DrAus() As DataRow
            Dim NumAusentismos As Integer
            Dim i As Integer
            Dim dtFactoresDif As DataTable
            Dim drFactores As DataRow

            With mCONCEPTOS

                If .Item("30").Capturado Then

                    If CBool(.Item("30").Cap1 <> 0) Then

                        .Item("30").Total = .Item("30").Cap1

                    ElseIf CBool(.Item("30").Cap2 <> 0) Then

                        .Item("30").Total = .Item("30").Cap2

                    Else

                        .Item("30").Total = 0.0

                    End If

                Else

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' The period starts on the first of January of the year of
                        ' FechaBaja.
                        FechaInicioPeriodo = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                        ' When the worker was hired during that year, the period starts at
                        ' FechaIngreso instead. Example: hired 1 April and terminated 30 June of
                        ' the same year, the period is 1 April to 30 June.
                        If mFINIQUITO.FechaIngreso >= FechaInicioPeriodo Then

                            FechaInicioPeriodo = mFINIQUITO.FechaIngreso

                        End If

                        ' If the worker has no absence table, the absence count stays 0.
                        DtAusentismos = oTRABAJADOR.GetAusentismos()

                        If DtAusentismos IsNot Nothing Then

                            ' DataTable.Select date literals go between # signs in month/day/year
                            ' form. Each row of type F, P, X or S in the period counts as one day.
                            StrFiltro = "(fecha_ausentismo>=#" & Format(FechaInicioPeriodo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN ('F','P','X','S'))"

                            DrAus = DtAusentismos.Select(StrFiltro)

                            NumAusentismos = DrAus.Length

                        End If

                        ' Example: 1 January to 30 June of a non-leap year is 181 inclusive days,
                        ' and 3 absences leave 178. With PrestacionAguinaldo 15 the days are 15 /
                        ' 365 * 178 = 7.315, and at SueldoDiario 400 the amount is 2926.03.
                        DiasTot = CInt(DateDiff(DateInterval.Day, FechaInicioPeriodo, mFINIQUITO.FechaBaja) + 1)
                        DiasTot -= NumAusentismos
                        DiasAgui = oTRABAJADOR.PrestacionAguinaldo / 365.0
                        DiasFaltas = DiasTot

                        ImporteAgui = DiasAgui * DiasFaltas * oTRABAJADOR.SueldoDiario

                        .Item("30").Cap1 = DiasAgui * DiasFaltas
                        .Item("30").Total = ImporteAgui

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        ' This uses the same years-of-service rounding as
                        ' p_20A_VacacionesProporcion. CInt also rounds AGUINALDO_DIF to whole
                        ' days, and an empty factor table throws into the catch.
                        i = CInt(DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1)
                        i = CInt(i / 365)
                        i = Convert.ToInt32(Decimal.Truncate(i))
                        i = CInt(IIf(i <= 0, 1, i))

                        DiasTot = 0

                        dtFactoresDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", i)

                        If dtFactoresDif IsNot Nothing Then

                            drFactores = dtFactoresDif.Rows(0)

                            DiasTot = CInt(IIf(Not IsDBNull(drFactores.Item("AGUINALDO_DIF")) = True, drFactores.Item("AGUINALDO_DIF"), 0))

                        End If

                        .Item("30").Cap1 = DiasTot
                        .Item("30").Total = DiasTot * oTRABAJADOR.SueldoDiario

                    End If

                End If

                ' The remaining exempt room is 30 times the base, less the EX30 accumulated this
                ' year, floored at 0. Example: base 100 gives 3000; with 1000 already accumulated,
                ' 2000 remains, so a Total of 2926.03 splits into 2000 exempt and 926.03 taxable.
                EXE30Hist = CDbl(IIf(.Item("30").Exento_UMA, (gPARAMS02.UMA_Diario * 30.0), (gPARAMS02.SalarioMinimoDf * 30.0)))
                EXE30Hist -= mANUALES.Item("EX30").AcumuladoAnual
                EXE30Hist = CDbl(IIf(EXE30Hist < 0, 0, EXE30Hist))

                If (CBool(.Item("30").Total > EXE30Hist) And CBool(EXE30Hist > 0)) Then

                    .Item("EX30").Total = EXE30Hist
                    .Item("30").Exento = EXE30Hist
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                ElseIf (CBool(.Item("30").Total < EXE30Hist) And CBool(EXE30Hist > 0)) Then

                    ' A Total below the remaining room is exempt in full.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                ElseIf (CBool(EXE30Hist = 0)) Then

                    ' With no room left, the whole bonus is taxable.
                    .Item("EX30").Total = 0.0
                    .Item("30").Exento = 0.0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes indemnity item 32. A captured item with a settlement key other than "F05" uses Cap1
    ''' days times SueldoDiario, else Cap2, else Cap3 as the amount. Otherwise the settlement record
    ''' supplies the value in priority order: AntiguedadMonto as an amount, IndemnizacionMeses as 30
    ''' days each, IndeminizacionDias, then AntiguedadDias. Key "F05" uses Cap3 as the daily rate
    ''' instead of SueldoDiario. Exento and Gravado are not set here; c_EXENTOS_INDEMNIZACION_ runs
    ''' afterwards.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS.Item("32")

                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                    If CBool(.Cap1 <> 0) Then

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf CBool(.Cap2 <> 0) Then

                        .Total = .Cap2

                    ElseIf CBool(.Cap3 <> 0) Then

                        .Total = .Cap3

                    Else

                        .Total = 0.0

                    End If

                Else

                    ' A captured item with key "F05" also lands here and is recomputed from the
                    ' settlement record. If all four record values are zero, Cap1 and Total keep
                    ' their previous values.
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then

                        If mFINIQUITO.AntiguedadMonto <> 0 Then

                            ' Cap1 holds the implied days: 12000 / 400 = 30. A zero SueldoDiario
                            ' makes the Double division return infinity or NaN instead of raising
                            ' an error.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            'INDEMNIZACION MESES TRATADO DE DIAS
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            ' Example: 3 months become 90 days, and 90 * 400 = 36000.
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = (mFINIQUITO.IndeminizacionDias) * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then

                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = (mFINIQUITO.AntiguedadDias) * mTRABAJADOR.SueldoDiario

                        End If


                    Else

                        If mFINIQUITO.AntiguedadMonto <> 0 Then

                            ' With key "F05" the daily rate comes from Cap3, so Cap3 must hold it
                            ' before this runs. A zero Cap3 gives an infinite or NaN Cap1 here and
                            ' a zero Total on the later branches.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            'INDEMNIZACION MESES TRATADO DE DIAS
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = (mFINIQUITO.IndeminizacionDias) * .Cap3

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then

                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = (mFINIQUITO.AntiguedadDias) * .Cap3

                        End If

                    End If

                End If

            End With

        Catch ex As Exception

            Call MessageBox.Show("p_32_Indemnizacion : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes item 32A from a number of years. A captured item takes the years from Cap1 and the
    ''' amount from Cap2. Otherwise the years are AntiguedadDias / 365, rounded up to the next whole
    ''' year when the fraction is 0.49 or more and left fractional otherwise. For settlement key
    ''' "F03", or a worker Antiguedad of 15 or more, days and amount are recomputed from those
    ''' years, replacing any captured amount. The whole amount is taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim UMA As Double
            UMA = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Anos As Double

            If mCONCEPTOS.Item("32A").Capturado Then

                Anos = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2

            Else
                Dim valores As Double = mFINIQUITO.AntiguedadDias

                valores /= 365

                ' Examples: 1000 days give 2.7397, with fraction 0.7397, so 3 years. 900 days give
                ' 2.4658, whose fraction is below 0.49, so Anos stays 2.4658.
                Dim residuo As Double = valores - Convert.ToDouble(Decimal.Truncate(valores))

                If residuo >= 0.49 Then

                    Anos = Convert.ToDouble(Decimal.Add(Decimal.Truncate(valores), Decimal.One))

                Else

                    Anos = mFINIQUITO.AntiguedadDias / 365

                End If

            End If

            ' Zero years, including a captured Cap1 of 0, leave the amount as set above.
            If Anos > 0.0 Then

                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    ' The days are Anos * Antiguedad * 365. Example: Anos 3 and Antiguedad 2 give
                    ' 2190 days, and at SueldoDiario 400 an amount of 876000.
                    mCONCEPTOS.Item("32A").Cap1 = Anos * (mTRABAJADOR.Antiguedad * 365.0)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If

                ' This test is separate from the "F03" one, so when both hold the same values are
                ' written twice.
                If mTRABAJADOR.Antiguedad >= 15.0 Then

                    mCONCEPTOS.Item("32A").Cap1 = Anos * (mTRABAJADOR.Antiguedad * 365.0)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If

            End If

            ' This runs on every path, so item 32A always ends fully taxable.
            mCONCEPTOS.Item("32A").Exento = 0.0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception

            Call MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Copies the captured Cap1 amount into item 32B. An uncaptured item keeps its Total, and
    ''' Exento, Gravado and PGR1 are left alone.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then

                    .Item("32B").Total = .Item("32B").Cap1

                End If

            End With

        Catch ex As Exception

            Call MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes seniority premium item 33 with the daily rate capped at twice the base (UMA_Diario
    ''' or SalarioMinimoDf, chosen by AplicaUma). A captured item uses Cap1 days at the capped rate,
    ''' or else the Cap2 amount. Otherwise the premium is paid only for settlement key "F03" or a
    ''' worker Antiguedad of 15 or more. In that case it is the capped rate times PrimaAntiguedad
    ''' times whole years, where a fraction of 0.49 or more rounds up. Exento and Gravado are not
    ''' set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try

            Dim UMA As Double
            Dim ANOS As Double
            UMA = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            If CBool(mCONCEPTOS.Item("33").Capturado = True) Then

                If CBool(mCONCEPTOS.Item("33").Cap1 <> 0) Then

                    ' Example: base 100 caps the rate at 200. A SueldoDiario of 400 is above it,
                    ' so Cap1 = 12 gives 12 * 200 = 2400, while a SueldoDiario of 150 would give
                    ' 12 * 150 = 1800.
                    If mTRABAJADOR.SueldoDiario > (UMA * 2.0) Then

                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (UMA * 2.0)

                    Else

                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario

                    End If

                ElseIf CBool(mCONCEPTOS.Item("33").Cap2 <> 0) Then

                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2

                Else

                    mCONCEPTOS.Item("33").Total = 0.0

                End If


            Else

                ' The years come from the settlement record's Antiguedad, while the 15-year test
                ' below reads the worker's Antiguedad.
                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    ANOS = mFINIQUITO.Antiguedad
                    ' Example: 4.6 years round to 5 and 4.3 to 4. With the rate capped at 200 and
                    ' PrimaAntiguedad 12, 5 years give 200 * 12 * 5 = 12000.
                    Dim Residuo As Double = ANOS - Convert.ToDouble(Decimal.Truncate(ANOS))
                    If Residuo >= 0.49 Then

                        ANOS = Convert.ToDouble(Decimal.Add(Decimal.Truncate(ANOS), Decimal.One))

                    Else

                        ANOS = Convert.ToDouble(Decimal.Truncate(ANOS))

                    End If

                    If mTRABAJADOR.SueldoDiario > (UMA * 2.0) Then

                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (UMA * 2.0) * mFINIQUITO.PrimaAntiguedad * ANOS

                    Else

                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * ANOS

                    End If

                End If

                ' This test is independent of the "F03" test above; when both hold, the same
                ' result is written again.
                If mTRABAJADOR.Antiguedad >= 15.0 Then

                    ANOS = mFINIQUITO.Antiguedad

                    Dim Residuo As Double = ANOS - Convert.ToDouble(Decimal.Truncate(ANOS))
                    If Residuo >= 0.49 Then

                        ANOS = Convert.ToDouble(Decimal.Add(Decimal.Truncate(ANOS), Decimal.One))

                    Else

                        ANOS = Convert.ToDouble(Decimal.Truncate(ANOS))

                    End If

                    If mTRABAJADOR.SueldoDiario > (UMA * 2.0) Then

                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (UMA * 2.0) * mFINIQUITO.PrimaAntiguedad * ANOS

                    Else

                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * ANOS

                    End If

                End If

            End If

        Catch ex As Exception

            Call MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)

        End Try

    End Function

#End Region

#Region "Percepciones Extraordinarias"

    ''' <summary>
    ''' Item 40B takes the Cap1 amount when captured and otherwise keeps the Total an earlier step
    ''' left. Whatever Total it ends with is added to PGR1 in full.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("40B").Capturado Then

                    .Item("40B").Total = .Item("40B").Cap1

                End If

                ' This runs whether or not the item was captured. p_41C_PREMIO_ASISTENCIA_CC_FIN_
                ' runs later in ProcesarCalculoFiniquito and can replace 40B's Total after this
                ' addition.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0.0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception

            Call MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Item 41A takes Cap2 when it is nonzero, else Cap1, and mirrors the amount into item 53E when
    ''' captured. Its Total, captured or not, is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41A").Capturado Then

                    If CBool(.Item("41A").Cap2 <> 0) Then

                        .Item("41A").Total = .Item("41A").Cap2


                    Else

                        .Item("41A").Total = .Item("41A").Cap1

                    End If

                    ' 53E only changes when 41A is captured; otherwise it keeps its previous
                    ' value.
                    .Item("53E").Total = CDbl(.Item("41A").Total)

                End If

                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0.0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With

        Catch ex As Exception

            Call MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Item 41C is Cap1 days times SueldoDiario when captured, and the same amount is copied into
    ''' 40B with no exemption. 41C's Total is then added to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41C").Capturado Then

                    ' Example: Cap1 = 2 at SueldoDiario 400 gives 800 in both 41C and 40B.
                    .Item("41C").Total = .Item("41C").Cap1 * oTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0.0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0.0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception

            Call MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)

        End Try

    End Function

#End Region

    ''' <summary>
    ''' Settles the worker's savings fund as item 44, fully exempt. A captured item takes the first
    ''' nonzero Cap. Otherwise it is the balance of saldo 54 plus this calculation's item 42
    ''' contribution. EX44 is assigned rather than added to, so this must run before
    ''' p_44A_LiquidacionFondoAhorroEmpresa, which adds its own exempt part.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS.Item("44")

                If .Capturado Then

                    If CBool(.Cap1 <> 0) Then

                        .Total = .Cap1

                    ElseIf CBool(.Cap2 <> 0) Then

                        .Total = .Cap2

                    ElseIf CBool(.Cap3 <> 0) Then

                        .Total = .Cap3

                    Else

                        .Total = 0.0

                    End If

                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                Else

                    ' If saldo 54 is missing, Total and Exento keep their previous values and item
                    ' 42 is added to them.
                    If (mSALDOS.Item("54") IsNot Nothing) Then

                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo

                    End If

                    ' Example: a balance of 5000 and an item 42 of 200 give 5200, all exempt.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If

            End With

        Catch ex As Exception

            Call MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Works like p_44 for the employer's fund, reading saldo 54A and adding to EX44. EX44
    ''' therefore ends as the sum of both funds' exempt parts.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("44A")

                If .Capturado Then

                    If CBool(.Cap1 <> 0) Then

                        .Total = .Cap1

                    ElseIf CBool(.Cap2 <> 0) Then

                        .Total = .Cap2

                    ElseIf CBool(.Cap3 <> 0) Then

                        .Total = .Cap3

                    Else

                        .Total = 0.0

                    End If

                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento

                Else

                    If (mSALDOS.Item("54A") IsNot Nothing) Then

                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo

                    End If

                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento

                End If

            End With

        Catch ex As Exception

            Call MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes food voucher item 45 and copies it into item 49 with its exempt split. The days are
    ''' DNOM when it is nonzero, else DVIG, plus SEPD and DPEND. The exempt limit is base * 30 / 30
    ''' per day. A captured Cap1 amount is fully exempt; otherwise the amount is SueldoDiario times
    ''' days times the voucher factor, exempt up to the limit.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim Dias As Integer
                Dim DiasTrab As Integer
                Dim DiasVac As Integer
                Dim DiasDiferentes As Integer
                Dim DiasTrabajadosMesActual As Integer
                Dim FactorValeDespensa As Double
                Dim TopeValesDespensa As Double
                Dim TopeValesDespensaTrab As Double
                Dim ValesDespensaTrab As Double
                Dim ValeDespensa As Double
                Dim ExentoAcumuladoAnual As Double
                Dim ExentoAcumuladoMensual As Double
                Dim ExentoAcum As Double
                Dim Exento As Double
                Dim CompleX As Double
                Dim Complemento As Double
                Dim ComplementoDeTablas As Double
                Dim ComplementoExento As Double
                Dim ComplementoGravado As Double
                Dim DiasMes As Double
                Dim UMA As Double

                Dim DiasTrabajadosMeses As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(oTRABAJADOR.Clave.Trim, oPERIODO.Ejercicio, oPERIODO.MesAcumula)
                DiasTrabajadosMeses += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(oTRABAJADOR.Clave.Trim, oPERIODO.Ejercicio, oPERIODO.MesAcumula)



                ' When DVIG and DNOM are both zero, DiasTrab stays 0 before the additions below.
                If CBool(.Item("DVIG").Total <> 0) And CBool(.Item("DNOM").Total = 0) Then

                    DiasTrab = CInt(.Item("DVIG").Total)

                ElseIf CBool(.Item("DVIG").Total = 0) And CBool(.Item("DNOM").Total <> 0) Then

                    DiasTrab = CInt(.Item("DNOM").Total)

                ElseIf CBool(.Item("DVIG").Total <> 0) And CBool(.Item("DNOM").Total <> 0) Then

                    DiasTrab = CInt(.Item("DNOM").Total)

                End If

                ' CInt rounds the sum to whole days, with halves going to the even number.
                DiasTrab = CInt(DiasTrab + .Item("SEPD").Total + .Item("DPEND").Total)

                UMA = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ExentoAcum = UMA * 30.0
                ' Example: base 100 and 15 days give an exempt limit of 3000 / 30 * 15 = 1500.
                ExentoAcumuladoMensual = ExentoAcum / 30.0 * DiasTrab

                ValeDespensa = 0.0

                .Item("45").Total = ValeDespensa


                If CBool(.Item("45").Capturado) Then

                    ValeDespensa = .Item("45").Cap1
                    ' A captured Cap1 amount is copied into 49 and counted fully exempt, with no
                    ' limit check.
                    .Item("45").Total = ValeDespensa

                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = ValeDespensa
                    .Item("49").Exento = ValeDespensa
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                Else

                    ' Worker types starting with "S" use ValesDespensaSp; all others use
                    ' ValesDespensaCp.
                    If Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        FactorValeDespensa = gPARAMS02.ValesDespensaSp
                    Else
                        FactorValeDespensa = gPARAMS02.ValesDespensaCp
                    End If

                    ' Example: 400 * 15 * 0.1 = 600 is under the 1500 limit, so all of it is
                    ' exempt. An amount of 2000 would split into 1500 exempt and 500 taxable.
                    ValeDespensa = oTRABAJADOR.SueldoDiario * DiasTrab * FactorValeDespensa

                    .Item("45").Total = ValeDespensa

                    Exento = IIf(.Item("45").Total <= ExentoAcumuladoMensual, .Item("45").Total, ExentoAcumuladoMensual)

                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = Exento
                    .Item("49").Exento = Exento
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento


                End If


            End With


        Catch ex As Exception

            Call MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try


    End Function
    ''' <summary>
    ''' Computes voucher complement item 45A, fully taxable and added to PGR1. Only a captured item
    ''' can be nonzero. It takes Cap2 as an amount, or, for company "005" in a month-end period at
    ''' branch "005" or "012", Cap1 prorated by this period's days and capped at 30 days of base.
    ''' Total is reset to 0 first, so an uncaptured item adds nothing.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim oPERIODO As CLS_PERIODO = mPERIODO

                Dim ValeDespensa As Double
                Dim ValeDespensaFinal As Double
                Dim ValeDespensaExento As Double
                Dim NumDiasMes As Double
                Dim FactorDias As Double
                Dim DiasLiquidacion As Double
                Dim DiasAnuales As Double
                Dim DiasAnualesAcumulado As Double
                Dim DiasAcumulados As Double
                Dim DiasTrabajadosMesActual As Double
                Dim FactorValeDespensa As Double
                Dim UMA As Double
                Dim Valor30 As Double
                Dim ValeMensualLimite As Double

                .Item("45A").Total = 0.0

                oTRABAJADOR.LoadKardexBasico()

                ' NumDiasMes is the calendar length of the period's starting month. It is used for
                ' prorating categories other than "C".
                NumDiasMes = Date.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))

                ' The days for this period are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO. Example:
                ' 10 + 1 + 2 + 0 - 1 + 0 = 12. DVAC here is the value p_20A_VacacionesProporcion
                ' left.
                DiasTrabajadosMesActual = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasTrabajadosMesActual -= .Item("DAUS").Total
                DiasTrabajadosMesActual += .Item("DIASO").Total

                DiasAcumulados = oANUALES.Item("DVIG").AcumuladoMensual + oANUALES.Item("DVAC").AcumuladoMensual + oANUALES.Item("SEPD").AcumuladoMensual + oANUALES.Item("DPEND").AcumuladoMensual
                DiasAcumulados -= oANUALES.Item("DAUS").AcumuladoMensual
                DiasAcumulados += oANUALES.Item("DIASO").AcumuladoMensual

                DiasLiquidacion = DiasTrabajadosMesActual + DiasAcumulados

                UMA = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Valor30 = UMA * 30.0
                ' Math.Round with no mode rounds halves to even. Example: base 103.74 gives
                ' 3112.2, so the limit is 3112.
                ValeMensualLimite = Math.Round(Valor30, 0)

                If CBool(.Item("45A").Capturado) Then

                    If CBool(.Item("45A").Cap2 <> 0) Then

                        .Item("45A").Total = .Item("45A").Cap2


                    Else

                        ' Without a matching company and branch, or outside a month-end period, a
                        ' captured item with Cap2 = 0 stays at 0.
                        If CBool(oTRABAJADOR.ClaveCompania.Trim = "005") And mPERIODO.IsMesFin And CBool(oTRABAJADOR.ClaveSucursal.Trim = "005") Then

                            If CBool(oTRABAJADOR.CategoriaFactor.Trim = "C") Then

                                ' Category "C" prorates over a flat 30 days: Cap1 1200 / 30 * 12 =
                                ' 480. Other categories use the month's length, for example 1200 /
                                ' 31 * 12 = 464.52.
                                .Item("45A").Total = .Item("45A").Cap1 / 30 * DiasTrabajadosMesActual

                            Else

                                .Item("45A").Total = .Item("45A").Cap1 / NumDiasMes * DiasTrabajadosMesActual

                            End If
                        End If

                        If CBool(oTRABAJADOR.ClaveCompania.Trim = "005") And mPERIODO.IsMesFin And CBool(oTRABAJADOR.ClaveSucursal.Trim = "012") Then

                            If CBool(oTRABAJADOR.CategoriaFactor.Trim = "C") Then

                                .Item("45A").Total = .Item("45A").Cap1 / 30 * DiasTrabajadosMesActual

                            Else

                                .Item("45A").Total = .Item("45A").Cap1 / NumDiasMes * DiasTrabajadosMesActual

                            End If
                        End If

                        ' The limit applies only on the Cap1 path; a Cap2 amount is taken as
                        ' entered.
                        If .Item("45A").Total > ValeMensualLimite Then
                            .Item("45A").Total = ValeMensualLimite
                        End If


                    End If

                End If

            End With

            ' Adds 45A to PGR1 on every path, which adds 0 when nothing was captured.
            With mCONCEPTOS.Item("PGR1")

                .Total += mCONCEPTOS.Item("45A").Total

                mCONCEPTOS.Item("45A").Exento = 0.0

                mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento

            End With

        Catch ex As Exception

            Call MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Savings-box settlement item 49Y takes the first nonzero Cap when captured, otherwise saldo
    ''' 64's balance when it exists. Exento, Gravado and PGR1 are not touched.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Y")

                If .Capturado Then

                    If CBool(.Cap1 <> 0) Then

                        .Total = .Cap1

                    ElseIf CBool(.Cap2 <> 0) Then

                        .Total = .Cap2

                    ElseIf CBool(.Cap3 <> 0) Then

                        .Total = .Cap3

                    Else

                        .Total = 0.0

                    End If

                Else

                    If Not mSALDOS.Item("64") Is Nothing Then

                        .Total = mSALDOS.Item("64").Saldo

                    End If

                End If

            End With

        Catch ex As Exception

            Call MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Interest item 49Z is set only when captured, from the first nonzero Cap; an uncaptured item
    ''' keeps its Total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try


            With mCONCEPTOS.Item("49Z")

                If .Capturado Then

                    If CBool(.Cap1 <> 0) Then

                        .Total = .Cap1

                    ElseIf CBool(.Cap2 <> 0) Then

                        .Total = .Cap2

                    ElseIf CBool(.Cap3 <> 0) Then

                        .Total = .Cap3

                    Else

                        .Total = 0.0

                    End If

                End If

            End With

        Catch ex As Exception

            Call MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)

        End Try

    End Function

#Region "Nomina Fiscal"

    ''' <summary>
    ''' Delegates the tax calculation to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC with the
    ''' settlement's AplicaPagoSubs flag. Because it is Overridable, a derived class can replace it.
    ''' ProcesarCalculoFiniquito calls it after PERC, EXEN and PGR1 are totalled.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)

        Try

            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception

            Call MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)

        End Try

    End Function
#End Region

    ''' <summary>
    ''' Deduction item 53 is the captured Cap1, otherwise a copy of perception 45 with negatives
    ''' clamped to 0. p_45_ValesDespensa_FIN must therefore run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("53").Capturado Then

                    .Item("53").Total = .Item("53").Cap1

                Else

                    If (.Item("45").Total < 0) Then

                        .Item("53").Total = 0.0

                    Else

                        .Item("53").Total = .Item("45").Total

                    End If

                End If

            End With

        Catch ex As Exception

            Call MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes savings-fund refund deduction 54B. A captured item takes the first nonzero Cap.
    ''' Otherwise, when saldo 54 exists, it is saldo 54 plus saldo 54A plus twice item 42, less what
    ''' 54B has accumulated this year. Example: 5000 + 4800 + 2 * 200 - 1000 = 9200. Without saldo
    ''' 54 the Total is left as is.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim AcumuladoFAT As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                If .Capturado Then

                    If CBool(.Cap1 <> 0) Then

                        .Total = .Cap1

                    ElseIf CBool(.Cap2 <> 0) Then

                        .Total = .Cap2

                    ElseIf CBool(.Cap3 <> 0) Then

                        .Total = .Cap3

                    Else

                        .Total = 0.0

                    End If


                Else

                    If (mSALDOS.Item("54") IsNot Nothing) Then

                        .Total = (mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - AcumuladoFAT

                    End If

                End If

            End With

        Catch ex As Exception

            Call MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes union fee deduction 58, reset to 0 first. A captured item uses Cap1. Otherwise the
    ''' fee is set only when DVIG is nonzero. The fixed-amount rule below applies when
    ''' CuotaSindicalMonto is nonzero. Failing that, category "S" in company "003" pays 3% of
    ''' SueldoDiario per DNOM day. Category "S" in company "009" with DNOM days pays twice
    ''' CuotaSindicalMonto less what 58A accumulated this month.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim UMA As Double

                UMA = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("58").Total = 0.0

                If .Item("58").Capturado Then

                    .Item("58").Total = .Item("58").Cap1

                Else

                    If CBool(.Item("DVIG").Total <> 0) Then

                        ' A fixed amount is charged to category "S" outside the listed
                        ' companies, company "005" in any branch included.
                        If (CBool(oTRABAJADOR.CategoriaFactor.Trim = "S") And CBool(gPARAMS02.CuotaSindicalMonto <> 0) And (CBool(oTRABAJADOR.ClaveCompania.Trim <> "001") And CBool(oTRABAJADOR.ClaveCompania.Trim <> "002") And CBool(oTRABAJADOR.ClaveCompania.Trim <> "003") And CBool(oTRABAJADOR.ClaveCompania.Trim <> "004") And CBool(oTRABAJADOR.ClaveCompania.Trim <> "006") And CBool(oTRABAJADOR.ClaveCompania.Trim <> "012") And CBool(oTRABAJADOR.ClaveCompania.Trim <> "009"))) Then

                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        Else

                            If CBool(oTRABAJADOR.CategoriaFactor.Trim = "S") Then

                                If CBool(oTRABAJADOR.ClaveCompania.Trim = "003") Then
                                    ' Example: 400 * 0.03 * 15 DNOM days = 180.
                                    .Item("58").Total = ((oTRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").Total)
                                End If

                                If CBool(oTRABAJADOR.ClaveCompania.Trim = "009") And CBool(.Item("DNOM").Total > 0) Then

                                    ' Example: CuotaSindicalMonto 50 with 30 already accumulated
                                    ' in 58A gives 100 - 30 = 70. The annual collection is read
                                    ' here, so this period's 58A, computed afterwards by
                                    ' d_58A_SEGURO_VIDA_CROC_FIN_, is not included.
                                    .Item("58").Total = ((gPARAMS02.CuotaSindicalMonto * 2.0) - oANUALES.Item("58A").AcumuladoMensual)
                                End If
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception

            Call MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Deduction 58A applies only in companies "009" and "012", to category "S" with at least one
    ''' DNOM day. A captured item uses Cap1. Otherwise the deduction tops the month's accumulated
    ''' 58A up to 69.0; for example, 40 accumulated gives 29. At or above 69.0 the Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If CBool(oTRABAJADOR.ClaveCompania.Trim = "009") Or CBool(oTRABAJADOR.ClaveCompania.Trim = "012") Then

                    If CBool(oTRABAJADOR.CategoriaFactor.Trim = "S") And CBool(.Item("DNOM").Total >= 1) Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If (oANUALES.Item("58A").AcumuladoMensual < 69.0) Then
                                .Item("58A").Total = 69.0 - oANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If

                End If

            End With

        Catch ex As Exception

            Call MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Applies the same rule as d_58A_SEGURO_VIDA_CROC_FIN_ to deduction 58B, with a monthly
    ''' ceiling of 5.0: 2 accumulated gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If CBool(oTRABAJADOR.ClaveCompania.Trim = "009") Or CBool(oTRABAJADOR.ClaveCompania.Trim = "012") Then

                    If CBool(oTRABAJADOR.CategoriaFactor.Trim = "S") And CBool(.Item("DNOM").Total >= 1) Then

                        If .Item("58B").Capturado Then

                            .Item("58B").Total = .Item("58B").Cap1

                        Else

                            If (oANUALES.Item("58B").AcumuladoMensual < 5.0) Then

                                .Item("58B").Total = 5.0 - oANUALES.Item("58B").AcumuladoMensual

                            End If

                        End If

                    End If

                End If

            End With

        Catch ex As Exception

            Call MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Housing insurance deduction 66 is charged only when item 56 has a nonzero Total, so whatever
    ''' writes item 56 must run first; otherwise 66 is set to 0. A captured item takes the first
    ''' nonzero Cap. Otherwise it is PolizaSeguroInfonavit less what 66 accumulated this bimester,
    ''' and 0 once that amount is reached. Example: 15 with 7.5 accumulated gives 7.5.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            If CBool(oCONCEPTOS.Item("56").Total <> 0) Then

                If oCONCEPTOS.Item("66").Capturado Then

                    If CBool(oCONCEPTOS.Item("66").Cap1 <> 0) Then

                        oCONCEPTOS.Item("66").Total = oCONCEPTOS.Item("66").Cap1

                    ElseIf CBool(oCONCEPTOS.Item("66").Cap2 <> 0) Then

                        oCONCEPTOS.Item("66").Total = oCONCEPTOS.Item("66").Cap2

                    ElseIf CBool(oCONCEPTOS.Item("66").Cap3 <> 0) Then

                        oCONCEPTOS.Item("66").Total = oCONCEPTOS.Item("66").Cap3

                    Else

                        oCONCEPTOS.Item("66").Total = oCONCEPTOS.Item("66").Cap1

                    End If

                Else

                    If CBool(oANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit) Then

                        oCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - oANUALES.Item("66").AcumuladoBimestral

                    Else

                        oCONCEPTOS.Item("66").Total = 0.0

                    End If

                End If

            Else

                oCONCEPTOS.Item("66").Total = 0.0

            End If

        Catch ex As Exception

            Call MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Deduction 99 is the captured Cap1; an uncaptured item keeps its Total.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            If oCONCEPTOS.Item("99").Capturado Then

                oCONCEPTOS.Item("99").Total = oCONCEPTOS.Item("99").Cap1

            End If

        Catch ex As Exception

            Call MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)

        End Try

    End Function

#Region "Calculo Dias Finiquitos"

    ''' <summary>
    ''' Counts disability days DINCAP as absence rows of type "I" in a window, one row per day. The
    ''' window is the period's cut dates when TipoCorteIncapacidades is "A", otherwise the period's
    ''' own dates. A captured item takes Cap1 instead.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim DiasAusentismo As Integer
            Dim DiasRETARDO As Integer
            Dim FechaInicio As DateTime
            Dim FechaFinal As DateTime
            Dim DtAusentismos As DataTable
            Dim DrAus() As DataRow
            Dim StrFiltro As String

            DiasAusentismo = 0
            DiasRETARDO = 0

            With mCONCEPTOS

                If .Item("DINCAP").Capturado Then

                    .Item("DINCAP").Total = .Item("DINCAP").Cap1

                Else

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then

                        FechaInicio = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal

                    Else

                        FechaInicio = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal

                    End If

                    ' A last movement inside the window moves the start of the window to it.
                    ' Example: with a window from the 16th to the 31st and FechaUltimoMov on the
                    ' 20th, counting starts on the 20th.
                    If (oTRABAJADOR.FechaUltimoMov >= FechaInicio And oTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicio = oTRABAJADOR.FechaUltimoMov
                    End If

                    Dim i As Integer = 0

                    DtAusentismos = oTRABAJADOR.GetAusentismos()

                    If DtAusentismos IsNot Nothing Then

                        StrFiltro = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FechaFinal, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN ('I'))"

                        DrAus = DtAusentismos.Select(StrFiltro)

                        DiasAusentismo = DrAus.Length

                    End If

                    .Item("DINCAP").Total = DiasAusentismo

                End If

            End With


        Catch ex As Exception

            Call MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Counts unjustified absence days DIASF when the item is not captured and PagoVigencia is
    ''' "NO"; with any other PagoVigencia, an uncaptured DIASF is not written. The count is the
    ''' number of gdtFALTAS rows whose cve146 equals the worker's key, capped at 6 for
    ''' ClaveTipoNomina "1". Example: 8 rows give 6.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim DiasFaltaInj As Integer = 0

            With mCONCEPTOS

                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then

                        Dim FechaInicio As Date
                        Dim FechaFinal As Date
                        Dim Filtro As String
                        Dim drfaltas() As DataRow

                        If gPARAMS02.TipoCorteAusentismo = "A" Then

                            FechaInicio = oPERIODO.FechaCorteInicial
                            FechaFinal = oPERIODO.FechaCorteFinal

                        Else

                            FechaInicio = oPERIODO.FechaInicial
                            FechaFinal = oPERIODO.FechaFinal

                        End If

                        If oTRABAJADOR.FechaUltimoMov >= FechaInicio And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                            FechaInicio = oTRABAJADOR.FechaUltimoMov
                        End If

                        Filtro = "(cve146='" & oTRABAJADOR.Clave.Trim & "')"

                        drfaltas = gdtFALTAS.Select(Filtro)

                        DiasFaltaInj = drfaltas.Length

                        If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFaltaInj > 6 Then
                            DiasFaltaInj = 6
                        End If

                        .Item("DIASF").Cap1 = DiasFaltaInj
                        .Item("DIASF").Total = DiasFaltaInj

                    End If

                End If

            End With

        Catch ex As Exception

            Call MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes worked days DVIG. A captured item or a nonzero Cap1 is taken as is. Otherwise DVIG
    ''' is DiasTrabajados less DVAC. The exception is PagoConfianza with a worker type other than
    ''' "SA" and a month-end period of 15 or more days, where a worker with more than 15 days is
    ''' limited to 15 less DVAC. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Dias As Integer = 0

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With oCONCEPTOS

                If CBool(.Item("DVIG").Cap1 <> 0) Or .Item("DVIG").Capturado Then

                    .Item("DVIG").Total = .Item("DVIG").Cap1

                Else


                    If gPARAMS02.PagoConfianza Then

                        If oTRABAJADOR.TipoTrabajador.Trim <> "SA" And oPERIODO.IsMesFin Then

                            ' Example: a 16-day period with DiasTrabajados 16 and DVAC 2 gives 15
                            ' - 2 = 13; with DiasTrabajados 12 it would be 12 - 2 = 10.
                            If oPERIODO.Dias >= 15 And oTRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If

                        Else

                            .Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - .Item("DVAC").Total

                        End If

                    Else
                        .Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If

                End If

                If .Item("DVIG").Total < 0 Then

                    .Item("DVIG").Total = 0

                End If

            End With


        Catch ex As Exception

            Call MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut dates into
    ''' DAUS, one per row, and subtracts them from DVIG, floored at 0. It must run after DVIG is
    ''' set, and running it twice subtracts twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim DiasAusentismo As Integer
            Dim FechaInicio As DateTime
            Dim FechaFin As DateTime
            Dim DtAusentismos As DataTable
            Dim DrAus() As DataRow
            Dim strFiltro As String

            Dim fechaAniversario As DateTime
            Dim fechaInicioMesActual As DateTime
            Dim fechaCorteInicio As DateTime
            Dim fechaCorteFinal As DateTime
            Dim MesFin As Integer
            Dim AnoFin As Integer
            Dim NumAusentismos As Integer


            MesFin = (CInt(oPERIODO.FechaCorteFinal.Month.ToString()) - 1)
            AnoFin = CInt(oPERIODO.FechaCorteFinal.Year.ToString())

            If (MesFin <= 0) Then

                MesFin = 12
                AnoFin = AnoFin - 1

            End If
            fechaInicioMesActual = CDate("23" + "/" + CStr(MesFin) + "/" + CStr(AnoFin))
            fechaCorteFinal = CDate("22" + "/" + oPERIODO.FechaCorteFinal.Month.ToString() + "/" + oPERIODO.FechaCorteFinal.Year.ToString())

            DtAusentismos = oTRABAJADOR.GetAusentismos()

            If DtAusentismos IsNot Nothing Then

                strFiltro = "(fecha_ausentismo>=#" & Format(oPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(oPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                DrAus = DtAusentismos.Select(strFiltro)

                NumAusentismos = DrAus.Length

            End If

            With mCONCEPTOS

                .Item("DAUS").Total = 0.0

                .Item("DAUS").Total = NumAusentismos
                ' Example: DVIG 15 and 3 absences leave 12; 20 absences leave 0.
                .Item("DVIG").Total -= .Item("DAUS").Total

                If .Item("DVIG").Total < 0 Then

                    .Item("DVIG").Total = 0.0

                End If

            End With

        Catch ex As Exception

            Call MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Rounds the net pay TOTA (PERC - DEDU) to a whole amount and books the difference as REDO.
    ''' REDO is added to DEDU so that PERC - DEDU equals the rounded TOTA. Example: 10000.37 gives
    ''' TOTA 10000 and REDO 0.37, while 10000.62 gives TOTA 10001 and REDO -0.38, lowering DEDU.
    ''' Math.Round rounds halves to even, so 10000.5 becomes 10000.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim i As Double
                Dim r As Double

                i = Math.Round(.Item("TOTA").Total, 0)
                r = .Item("TOTA").Total - i
                r = Math.Round(r, 2)

                .Item("REDO").Total = r
                .Item("TOTA").Total = i

                .Item("DEDU").Total += .Item("REDO").Total

            End With

        Catch ex As Exception

            Call MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Delegates the exempt split of the indemnity items to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_.
    ''' ProcesarCalculoFiniquito calls it after items 32 to 33 are priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            Call MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region

    ''' <summary>
    ''' Runs the full settlement in a fixed order over the shared collections. Day counts come first
    ''' because perceptions such as p_45_ValesDespensa_FIN and p_45A_ComplementoVales_FIN_ read
    ''' DVIG, DNOM, DVAC, SEPD and DPEND. Perceptions then build their Totals and PGR1, and PERC,
    ''' EXEN and PGR1 are totalled before deductions and tax. Provisions follow, and PERC and DEDU
    ''' are recomputed last. A call moved across these groups would read items not yet written.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, LiqPrestamos As Boolean)

        Try

            Call Me.c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The seventh-day count runs only for "SEMANAL" periods whose TipoNomina is not "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim <> "6" Then

                Call Me.c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

            Call Me.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Call Me.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Call Me.p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' From here on, the perceptions in this class add their taxable parts to PGR1 as they
            ' run.
            Call Me.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            Call Me.p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            Call Me.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' This call must follow the vacation day count and precede p_21_PRIMA_VACACIONAL_FIN_,
            ' because it overwrites DVAC and seeds item 21.
            Call Me.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            Call Me.p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            Call Me.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Call Me.p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            Call Me.p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Indemnity items 32 to 33 are priced before c_EXENTOS_INDEMNIZACION_ splits their
            ' exempt parts.
            Call Me.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            Call Me.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            Call Me.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)


            Call Me.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Runs after p_40B_PREMIO_PUNTUALIDAD_A_FIN_, so any 40B amount it writes was not part
            ' of that step's PGR1 addition.
            Call Me.p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Call Me.p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Voucher 45 runs before its complement and before d_53_VALES_DESPENSA_FIN, which
            ' copies it.
            Call Me.p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call Me.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            Call Me.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call Me.fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Call Me.p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Totals are taken only after every perception, including fnAplicaPercepciones, has
            ' run.
            Call Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax is computed after the PERC, EXEN and PGR1 totals and after
            ' fnAplicaSaldoSyDeducciones.
            Call Me.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            Call Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            Call Me.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Call Me.d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            Call Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The credit and housing-insurance deductions run only when DVIG is positive.
            ' d_66_SEGURO_VIVIENDA_FIN_ also needs a nonzero item 56, which it reads after
            ' d_56_CreditoInfonavit has run.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Call Me.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            Call Me.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Call Me.d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Call Me.d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Call Me.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then

                Call Me.d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            End If

            Call Me.d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call Me.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC and DEDU are recomputed after the provisions and all deductions, before
            ' c_CHEQ_NOMINA_ELECTRONICA_.
            Call Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception

            Call MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)

        End Try

    End Sub

End Class
