' Fills in the concept collection for a finiquito. Each concept is keyed by a code such as "10",
' "EX10" or "PGR1". Each method reads the captured inputs (Capturado, Cap1–Cap3), or derives
' values from the worker, period and finiquito records, then sets Total and often Exento and
' Gravado. Several steps add taxable parts into PGR1 or exempt parts into EX entries with +=, so
' results depend on which steps ran before. ProcesarCalculoFiniquito runs the steps in a fixed
' order, mixing methods from this file with other steps of the class. Errors are shown in a
' message box and not rethrown.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.ADA
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.MINETRA.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CALCULO.FINIQUITOS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_TORTANOR_fin
    Inherits CLS_CRYSTAL_TORTANOR

    Private OPERACION As String


    ''' <summary>
    ''' Prices concepts 10, 11, 17 and 18 and splits 10, 17 and 18 into exempt and taxable parts
    ''' under one cap. Concept 10 is handled first. Concept 17 then subtracts EX10 from its cap, and
    ''' concept 18 subtracts EX10 plus EX17, so the blocks must stay in this order. Taxable
    ''' remainders are added into PGR1. Nothing is returned; the results live in the collection,
    ''' which is changed in place.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            ' Totals for 10, 11 and EX10 are zeroed first, so concept 10 ends at zero when neither
            ' capture rule below applies. Concepts 17 and 18 keep whatever Total they arrived
            ' with.
            mCONCEPTOS_("10").Total = 0
            mCONCEPTOS_("11").Total = 0

            mCONCEPTOS_("EX10").Total = 0

            ' The cap multiplier comes from concept 10's Cap1 and is reused for 17 and 18. A Cap1
            ' below 9 gives 1, and 9 or more gives 2. With a base of 200 the cap is 200 × 5 × 1 =
            ' 1000 for Cap1 6, and 2000 for Cap1 10.
            Dim Exentas As Integer = IIf(mCONCEPTOS_("10").Cap1 < 9, 1, 2)

            If mCONCEPTOS_("10").Capturado Then

                ' A Total is set only when exactly one of Cap1 and Cap2 is nonzero. Cap1 is priced
                ' at an eighth of SueldoDiario, doubled, per unit. Example: daily 400 and Cap1 6
                ' give 50 × 2 × 6 = 600.
                If (mCONCEPTOS_("10").Cap1 <> 0) And (mCONCEPTOS_("10").Cap2 = 0) Then
                    mCONCEPTOS_("10").Total = (mTRABAJADOR_.SueldoDiario / 8 * 2) * mCONCEPTOS_("10").Cap1
                End If

                ' Cap2 is taken as a ready amount, but only when Cap1 is zero.
                If (mCONCEPTOS_("10").Cap1 = 0) And (mCONCEPTOS_("10").Cap2 <> 0) Then
                    mCONCEPTOS_("10").Total = mCONCEPTOS_("10").Cap2
                End If

                ' The cap base is UMA_Diario when the concept is flagged Exento_UMA, otherwise
                ' SalarioMinimoDf. IIf evaluates both operands before choosing.
                Dim salarioMinimo10 As Double = IIf(mCONCEPTOS_("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim percExenta10 As Double = salarioMinimo10 * 5 * Exentas

                ' Workers whose daily pay is at or below SalarioMinimoDf get the whole amount
                ' exempt, and nothing goes to PGR1. This test always uses SalarioMinimoDf, even
                ' when the cap above was built from UMA_Diario.
                If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    mCONCEPTOS_("EX10").Total = mCONCEPTOS_("10").Total
                    mCONCEPTOS_("10").Exento = mCONCEPTOS_("10").Total
                    mCONCEPTOS_("10").Gravado = mCONCEPTOS_("10").Total - mCONCEPTOS_("10").Exento

                Else

                    ' Otherwise half the amount is exempt, up to the cap. Example with cap 1000: a
                    ' total of 600 has half 300 ≤ 1000, so 300 is exempt and 300 goes to PGR1. A
                    ' total of 2400 has half 1200 > 1000, so 1000 is exempt and 1400 goes to PGR1.
                    If ((mCONCEPTOS_("10").Total / 2)) <= percExenta10 Then

                        mCONCEPTOS_("EX10").Total = (mCONCEPTOS_("10").Total / 2)
                        ' PGR1 gathers taxable parts from many methods with +=, so its value
                        ' depends on every step that ran before.
                        mCONCEPTOS_("PGR1").Total += (mCONCEPTOS_("10").Total / 2)
                        mCONCEPTOS_("10").Exento = (mCONCEPTOS_("10").Total / 2)
                        mCONCEPTOS_("10").Gravado = mCONCEPTOS_("10").Total - mCONCEPTOS_("10").Exento

                    Else

                        ' Past the cap, the whole cap is exempt and the rest of the amount is
                        ' taxable.
                        mCONCEPTOS_("EX10").Total = percExenta10
                        mCONCEPTOS_("PGR1").Total += (mCONCEPTOS_("10").Total - percExenta10)
                        mCONCEPTOS_("10").Exento = percExenta10
                        mCONCEPTOS_("10").Gravado = mCONCEPTOS_("10").Total - mCONCEPTOS_("10").Exento

                    End If

                End If

            End If

            ' Concept 11 has no exemption: it is priced at an eighth of daily pay, tripled, per
            ' Cap1 unit, and added whole to PGR1. Example: daily 400 and Cap1 2 give 50 × 3 × 2 =
            ' 300.
            If mCONCEPTOS_("11").Capturado Then

                mCONCEPTOS_("11").Total = (mTRABAJADOR_.SueldoDiario / 8 * 3) * mCONCEPTOS_("11").Cap1

                mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("11").Total

                mCONCEPTOS_("11").Exento = 0
                mCONCEPTOS_("11").Gravado = mCONCEPTOS_("11").Total - mCONCEPTOS_("11").Exento

            End If

            ' Concept 17 is priced at twice the daily pay per Cap1 unit, or as a Cap2 amount. The
            ' same exclusivity rule as concept 10 applies: only one of the two may be nonzero.
            If mCONCEPTOS_("17").Capturado Then

                If (mCONCEPTOS_("17").Cap1 <> 0) And (mCONCEPTOS_("17").Cap2 = 0) Then
                    ' Example: daily 400 and Cap1 1 give 800.
                    mCONCEPTOS_("17").Total = mTRABAJADOR_.SueldoDiario * 2 * mCONCEPTOS_("17").Cap1
                End If

                If (mCONCEPTOS_("17").Cap1 = 0) And (mCONCEPTOS_("17").Cap2 <> 0) Then
                    mCONCEPTOS_("17").Total = mCONCEPTOS_("17").Cap2
                End If

                ' Concept 17 picks its cap base from its own Exento_UMA flag, but its multiplier
                ' still comes from concept 10's Cap1.
                Dim salarioMinimo17 As Double = IIf(mCONCEPTOS_("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim percExenta17 As Double = salarioMinimo17 * 5 * Exentas

                ' Low earners again get the full amount exempt, so EX10 does not reduce anything
                ' in this branch.
                If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    mCONCEPTOS_("EX17").Total = mCONCEPTOS_("17").Total
                    mCONCEPTOS_("17").Exento = mCONCEPTOS_("17").Total
                    mCONCEPTOS_("17").Gravado = mCONCEPTOS_("17").Total - mCONCEPTOS_("17").Exento

                Else

                    ' The cap is shared, so the exemption already granted in EX10 counts against
                    ' it. Example with cap 1000 and EX10 300: a total of 800 gives 400 + 300 = 700
                    ' ≤ 1000, so 400 is exempt. A total of 1600 gives 800 + 300 = 1100 > 1000, so
                    ' 1000 − 300 = 700 is exempt and 900 goes to PGR1.
                    If ((mCONCEPTOS_("17").Total / 2) + mCONCEPTOS_("EX10").Total) <= percExenta17 Then

                        mCONCEPTOS_("EX17").Total = (mCONCEPTOS_("17").Total / 2)
                        mCONCEPTOS_("PGR1").Total += (mCONCEPTOS_("17").Total / 2)
                        mCONCEPTOS_("17").Exento = (mCONCEPTOS_("17").Total / 2)
                        mCONCEPTOS_("17").Gravado = mCONCEPTOS_("17").Total - mCONCEPTOS_("17").Exento

                    Else

                        ' Only the part of the cap left after EX10 is exempt. Everything else in
                        ' the concept 17 amount is taxable and goes to PGR1.
                        mCONCEPTOS_("EX17").Total = percExenta17 - mCONCEPTOS_("EX10").Total
                        mCONCEPTOS_("PGR1").Total += (mCONCEPTOS_("17").Total - mCONCEPTOS_("EX17").Total)
                        mCONCEPTOS_("17").Exento = (percExenta17 - mCONCEPTOS_("EX10").Total)
                        mCONCEPTOS_("17").Gravado = mCONCEPTOS_("17").Total - mCONCEPTOS_("17").Exento

                    End If

                End If

            End If

            ' Concept 18 is priced like concept 17. Both EX10 and EX17 count against its cap, so
            ' this block depends on the two blocks above.
            If mCONCEPTOS_("18").Capturado Then

                If (mCONCEPTOS_("18").Cap1 <> 0) And (mCONCEPTOS_("18").Cap2 = 0) Then
                    mCONCEPTOS_("18").Total = mTRABAJADOR_.SueldoDiario * 2 * mCONCEPTOS_("18").Cap1
                End If

                If (mCONCEPTOS_("18").Cap1 = 0) And (mCONCEPTOS_("18").Cap2 <> 0) Then
                    mCONCEPTOS_("18").Total = mCONCEPTOS_("18").Cap2
                End If

                Dim salarioMinimo18 As Double = IIf(mCONCEPTOS_("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim percExenta18 As Double = salarioMinimo18 * 5 * Exentas

                If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    mCONCEPTOS_("EX18").Total = mCONCEPTOS_("18").Total
                    mCONCEPTOS_("18").Exento = mCONCEPTOS_("18").Total
                    mCONCEPTOS_("18").Gravado = mCONCEPTOS_("18").Total - mCONCEPTOS_("18").Exento

                Else

                    ' Example with cap 1000, EX10 300 and EX17 400: a total of 400 gives 200 + 700
                    ' = 900 ≤ 1000, so 200 is exempt. A total of 800 gives 400 + 700 = 1100 >
                    ' 1000, so 300 is exempt and 500 goes to PGR1.
                    If ((mCONCEPTOS_("18").Total / 2) + mCONCEPTOS_("EX10").Total + mCONCEPTOS_("EX17").Total) <= percExenta18 Then

                        mCONCEPTOS_("EX18").Total = (mCONCEPTOS_("18").Total / 2)
                        mCONCEPTOS_("PGR1").Total += (mCONCEPTOS_("18").Total / 2)
                        mCONCEPTOS_("18").Exento = (mCONCEPTOS_("18").Total / 2)
                        mCONCEPTOS_("18").Gravado = mCONCEPTOS_("18").Total - mCONCEPTOS_("18").Exento

                    Else

                        ' The exempt part is whatever cap remains after the two earlier
                        ' exemptions. The rest of the amount is added to PGR1.
                        mCONCEPTOS_("EX18").Total = percExenta18 - mCONCEPTOS_("EX10").Total - mCONCEPTOS_("EX17").Total
                        mCONCEPTOS_("PGR1").Total += (mCONCEPTOS_("18").Total - mCONCEPTOS_("EX18").Total)
                        mCONCEPTOS_("18").Exento = percExenta18 - mCONCEPTOS_("EX10").Total - mCONCEPTOS_("EX17").Total
                        mCONCEPTOS_("18").Gravado = mCONCEPTOS_("18").Total - mCONCEPTOS_("18").Exento

                    End If

                End If

            End If

        Catch ex As Exception

            ' The error is shown and swallowed. The run goes on with whatever totals were set
            ' before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Prices concept 19 as days × SueldoDiario × PrimaDominical. Up to one SalarioMinimoDf (or
    ''' UMA_Diario) per day is exempt, and any excess is added to PGR1. Cap2 days take precedence
    ''' and skip the eligibility checks. Cap1 days go through exclusion rules that can clear the
    ''' capture and end the method early.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The block runs when either day count is nonzero, even if Capturado is false.
            If (mCONCEPTOS_("19").Cap1 <> 0) Or _
               (mCONCEPTOS_("19").Cap2 <> 0) Or _
               (mCONCEPTOS_("19").Capturado) Then


                'PRIMA DOMINICAL POR NO SALIR DE VACACIONES

                If mCONCEPTOS_("19").Cap2 <> 0 Then

                    ' Example: Cap2 2, daily 400 and PrimaDominical 0.25 give 200. A base of 200
                    ' makes the limit 2 × 200 = 400, so all 200 is exempt.
                    mCONCEPTOS_("19").Total = mCONCEPTOS_("19").Cap2 * mTRABAJADOR_.SueldoDiario * gPARAMS02.PrimaDominical

                    Dim salarioMinimo19 As Double = IIf(mCONCEPTOS_("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Only the part above base × days is taxable. A total equal to or below that
                    ' limit is exempt in full, and nothing goes to PGR1.
                    If mCONCEPTOS_("19").Total > (salarioMinimo19 * mCONCEPTOS_("19").Cap2) Then

                        mCONCEPTOS_("EX19").Total = (salarioMinimo19 * mCONCEPTOS_("19").Cap2)
                        mCONCEPTOS_("PGR1").Total += (mCONCEPTOS_("19").Total - (salarioMinimo19 * mCONCEPTOS_("19").Cap2))
                        mCONCEPTOS_("19").Exento = (salarioMinimo19 * mCONCEPTOS_("19").Cap2)
                        mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                    Else
                        mCONCEPTOS_("EX19").Total = mCONCEPTOS_("19").Total

                        mCONCEPTOS_("19").Exento = mCONCEPTOS_("19").Total
                        mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                    End If

                ElseIf mCONCEPTOS_("19").Cap1 <> 0 Then

                    ' Each exclusion list is one string searched with InStr, so a match anywhere
                    ' inside it counts, including inside a longer entry. A match clears Capturado
                    ' and returns before Total, Exento or EX19 are touched.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR_.TipoTrabajador.Trim) <> 0 Then
                        mCONCEPTOS_("19").Capturado = False
                        Exit Function
                    End If

                    ' The same substring test is applied to the department key, and then to the
                    ' job key below.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR_.ClaveDepartamento.Trim) <> 0 Then
                        mCONCEPTOS_("19").Capturado = False
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR_.ClavePuesto.Trim) <> 0 Then
                        mCONCEPTOS_("19").Capturado = False
                        Exit Function
                    End If

                    ' A worker with DOMINGO as either trimmed rest day is excluded the same way.
                    If mTRABAJADOR_.Descanso1.Trim = "DOMINGO" Or _
                       mTRABAJADOR_.Descanso2.Trim = "DOMINGO" Then
                        mCONCEPTOS_("19").Capturado = False
                        Exit Function
                    End If


                    ' Same pricing and split as the Cap2 path, with Cap1 as the day count.
                    ' Example: Cap1 3, daily 600 and premium 0.25 give 450. A base of 100 makes
                    ' the limit 300, so 300 is exempt and 150 goes to PGR1.
                    mCONCEPTOS_("19").Total = mCONCEPTOS_("19").Cap1 * mTRABAJADOR_.SueldoDiario * gPARAMS02.PrimaDominical

                    Dim salarioMinimo19 As Double = IIf(mCONCEPTOS_("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If mCONCEPTOS_("19").Total > (salarioMinimo19 * mCONCEPTOS_("19").Cap1) Then

                        mCONCEPTOS_("EX19").Total = (salarioMinimo19 * mCONCEPTOS_("19").Cap1)
                        mCONCEPTOS_("PGR1").Total += (mCONCEPTOS_("19").Total - (salarioMinimo19 * mCONCEPTOS_("19").Cap1))
                        mCONCEPTOS_("19").Exento = (salarioMinimo19 * mCONCEPTOS_("19").Cap1)
                        mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                    Else
                        mCONCEPTOS_("EX19").Total = mCONCEPTOS_("19").Total

                        mCONCEPTOS_("19").Exento = mCONCEPTOS_("19").Total
                        mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                    End If

                End If

            End If

        Catch ex As Exception

            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 20A, publishes its day count as DVAC, and may seed concept 21 with it. A
    ''' captured entry is priced directly. Otherwise, for F09 the days are read from a factor table
    ''' by completed years; for any other key they accrue since the last anniversary. Run this
    ''' before p_21_PRIMA_VACACIONAL_FIN_, which branches on what is left in concept 21.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try

            Const CONCEPTO As String = "20A"

            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_(CONCEPTO).Capturado Then


                ' When captured, Cap1 is days at daily pay, and otherwise Cap2 is the amount. The
                ' exempt part is zero either way.
                If (mCONCEPTOS_(CONCEPTO).Cap1 <> 0) Then
                    mCONCEPTOS_(CONCEPTO).Total = mCONCEPTOS_(CONCEPTO).Cap1 * mTRABAJADOR_.SueldoDiario

                Else
                    mCONCEPTOS_(CONCEPTO).Total = mCONCEPTOS_(CONCEPTO).Cap2

                End If

                mCONCEPTOS_(CONCEPTO).Exento = 0
                mCONCEPTOS_(CONCEPTO).Gravado = mCONCEPTOS_(CONCEPTO).Total - mCONCEPTOS_(CONCEPTO).Exento

            Else

                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    ' Both computed paths clear concept 21's Cap1 and capture flag. The seeding
                    ' step at the end then copies the days into 21 unless 21's Cap3 is set.
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False
                    Dim acumuladoAnual As Double = 0
                    ' The accrual starts at the date fnUltimoAniversario returns. If that date
                    ' falls after FechaBaja, it is moved back one year.
                    Dim ultimoAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < ultimoAniversario Then
                        ultimoAniversario = DateAdd(DateInterval.Year, -1, ultimoAniversario)
                    End If
                    ' Days are counted inclusively. Example: 1 March to 24 July is 146 days. With
                    ' a PrestacionVacaciones of 12 that earns 12 / 365 × 146 = 4.8 days, and at
                    ' daily 400 an amount of 1920.
                    Dim dias As Integer = DateDiff(DateInterval.Day, ultimoAniversario, mFINIQUITO.FechaBaja) + 1
                    Dim prestacionDiaria As Double = mTRABAJADOR_.PrestacionVacaciones / 365
                    Dim DIAS_VACACIONES As Double = acumuladoAnual
                    DIAS_VACACIONES += prestacionDiaria * dias

                    Dim importeVacaciones As Double = DIAS_VACACIONES * mTRABAJADOR_.SueldoDiario
                    Dim PRIMAVACAC As Double = (importeVacaciones + mCONCEPTOS_(CONCEPTO).Total) * (mTRABAJADOR_.PrestacionPrimaVacacional / 100)

                    ' Cap1 keeps the fractional day count, because DVAC and concept 21 read it
                    ' below.
                    mCONCEPTOS_(CONCEPTO).Cap1 = DIAS_VACACIONES
                    mCONCEPTOS_(CONCEPTO).Total = importeVacaciones

                    mCONCEPTOS_(CONCEPTO).Exento = 0
                    mCONCEPTOS_(CONCEPTO).Gravado = mCONCEPTOS_(CONCEPTO).Total - mCONCEPTOS_(CONCEPTO).Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False
                    ' Only completed years count for F09: inclusive days integer-divided by 365,
                    ' then raised to at least 1. Example: 200 days give 0, which becomes 1 year;
                    ' 1100 days give 3.
                    Dim dias As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    dias = dias \ 365
                    dias = Decimal.Truncate(dias)

                    dias = IIf(dias <= 0, 1, dias)

                    Dim factorVacac As Double = 0

                    ' The factor comes from the first row the lookup returns for the company and
                    ' year count, and a null column gives 0. An empty table raises an error at
                    ' Rows(0), which the Catch reports. In that case 20A is not priced and DVAC
                    ' and concept 21 are not set.
                    Dim dtf As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dias)
                    If dtf IsNot Nothing Then
                        Dim row As DataRow = dtf.Rows(0)
                        factorVacac = IIf(Not IsDBNull(row("VACACIONES_DIF")), row("VACACIONES_DIF"), 0)

                    End If

                    ' Cap1 holds the factor as days, so DVAC receives the factor value.
                    mCONCEPTOS_(CONCEPTO).Cap1 = factorVacac
                    mCONCEPTOS_(CONCEPTO).Total = factorVacac * mTRABAJADOR_.SueldoDiario

                    mCONCEPTOS_(CONCEPTO).Exento = 0
                    mCONCEPTOS_(CONCEPTO).Gravado = mCONCEPTOS_(CONCEPTO).Total - mCONCEPTOS_(CONCEPTO).Exento

                End If

            End If

            ' DVAC takes the vacation day count from whichever path set Cap1, including a captured
            ' Cap1 of zero.
            mCONCEPTOS("DVAC").Total = mCONCEPTOS_(CONCEPTO).Cap1

            ' Concept 21 is seeded only when it holds no captured data: Cap3 zero, Cap1 zero and
            ' Capturado false. Marking it captured sends p_21_PRIMA_VACACIONAL_FIN_ down its
            ' captured route with these days.
            If mCONCEPTOS_("21").Cap3 = 0 And Not mCONCEPTOS_("21").Capturado Then
                If mCONCEPTOS_("21").Cap1 = 0 And Not mCONCEPTOS_("21").Capturado Then

                    mCONCEPTOS_("21").Cap1 = mCONCEPTOS_(CONCEPTO).Cap1
                    mCONCEPTOS_("21").Capturado = True

                End If
            End If

        Catch ex As Exception

            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Pays concept 20B as balance days × SueldoDiario, all of it taxable. The days come from Cap1
    ''' when captured. Otherwise, when PagaVac is "SI", they come from the worker's row in
    ''' gdtVACACIONESSALDOS. In every other case they are zero.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try

            Const CONCEPTO As String = "20B"

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mFINIQUITO_ As CLS_FINIQUITO = mFINIQUITO


            Dim diasSaldo As Integer = 0
            Dim prestacion As Integer = 0
            Dim duracion As Integer = 0
            Dim drs() As DataRow


            ' A captured entry keeps only its Cap1. Cap2 and Cap3 are overwritten with zero
            ' further down.
            If mCONCEPTOS_(CONCEPTO).Capturado Then
                diasSaldo = mCONCEPTOS_(CONCEPTO).Cap1
            Else

                If mFINIQUITO_.PagaVac = "SI" Then
                    ' Single quotes in the worker key are doubled so the Select literal stays
                    ' valid. Only the first matching row is used. Converting SALDO to Integer
                    ' rounds a fractional balance to whole days.
                    drs = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO_.ClaveTrabajador, "'", "''") & "'")
                    If drs.Length > 0 Then
                        diasSaldo = drs(0)("SALDO")
                        prestacion = drs(0)("PRESTACION")
                        duracion = drs(0)("DURACION")

                        mCONCEPTOS_(CONCEPTO).Cap1 = diasSaldo
                        mCONCEPTOS_(CONCEPTO).Cap2 = prestacion
                        mCONCEPTOS_(CONCEPTO).Cap3 = duracion

                    End If


                End If
            End If

            ' These are written back on every path, so Cap1–Cap3 always mirror the three values
            ' used, zeros included.
            mCONCEPTOS_(CONCEPTO).Cap1 = diasSaldo
            mCONCEPTOS_(CONCEPTO).Cap2 = prestacion
            mCONCEPTOS_(CONCEPTO).Cap3 = duracion


            ' Example: 7 days at daily 400 give 2800, all of it Gravado.
            mCONCEPTOS_(CONCEPTO).Total = diasSaldo * mTRABAJADOR_.SueldoDiario
            mCONCEPTOS_(CONCEPTO).Exento = 0
            mCONCEPTOS_(CONCEPTO).Gravado = mCONCEPTOS_(CONCEPTO).Total

        Catch ex As Exception

            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Chooses the route for concept 21. The captured route runs when Capturado is set or Cap3
    ''' holds a value; otherwise the proportional route runs. Before the captured route, Cap2 is
    ''' loaded from the worker's f_pvaca. Concept 21 may already have been marked captured by
    ''' p_20A_VacacionesProporcion, which copies the 20A days into it.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If mCONCEPTOS_("21").Capturado Or _
               mCONCEPTOS_("21").Cap3 <> 0 Then
                mCONCEPTOS_("21").Cap2 = mTRABAJADOR_.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS_, mCONCEPTOSANUALES_)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS_, mCONCEPTOSANUALES_)
            End If

        Catch ex As Exception

            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 30 and splits it against a yearly limit of 30 × SalarioMinimoDf (or
    ''' UMA_Diario), less what EX30 has accumulated this year. Captured data prices it directly.
    ''' Otherwise it is prorated over this year's days minus certain absences, or, for F09, read
    ''' from a factor table by completed years. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try

            Const CONCEPTO As String = "30"

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO


            If mCONCEPTOS_(CONCEPTO).Capturado Then

                ' Cap1 days at daily pay win over a Cap2 amount. With neither, the total is zero.
                If mCONCEPTOS_(CONCEPTO).Cap1 <> 0 Then
                    mCONCEPTOS_(CONCEPTO).Total = (mTRABAJADOR_.SueldoDiario * mCONCEPTOS_(CONCEPTO).Cap1)
                ElseIf mCONCEPTOS_(CONCEPTO).Cap2 <> 0 Then
                    mCONCEPTOS_(CONCEPTO).Total = mCONCEPTOS_(CONCEPTO).Cap2
                Else
                    mCONCEPTOS_(CONCEPTO).Total = 0
                End If

            Else

                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The year starts on January 1 of the termination date's year, not the period's
                    ' year.
                    Dim dia_inicial As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    ' The count starts at the later of 1 January of the FechaBaja year and
                    ' FechaIngreso.
                    If mFINIQUITO.FechaIngreso >= dia_inicial Then dia_inicial = mFINIQUITO.FechaIngreso

                    'AUSENTISMOS----------------------------------------------
                    Dim dia_ausentismos As Integer = 0
                    Dim dtAusentismos As DataTable = mTRABAJADOR.GetAusentismos()
                    If Not dtAusentismos Is Nothing Then
                        ' Dates are written as #MM/dd/yyyy# literals, the culture-independent form
                        ' DataTable.Select expects. Only absence types F, P, X and S reduce the
                        ' days, and each matching row counts as one day.
                        Dim filter As String = "(fecha_ausentismo>=#" & Format(dia_inicial, "MM/dd/yyyy") & "#) AND " & _
                                               "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                               "(tipo_ausentismo IN ('F','P','X','S'))"

                        Dim drs() As DataRow = dtAusentismos.Select(filter)
                        dia_ausentismos = drs.Length
                    End If

                    'AGUINALDO
                    Dim dias As Integer = DateDiff(DateInterval.Day, dia_inicial, mFINIQUITO.FechaBaja) + 1
                    ' Example: 1 January to 31 March is 90 inclusive days, and 5 absences leave
                    ' 85. A PrestacionAguinaldo of 15 earns 15 / 365 × 85 ≈ 3.49 days, about 1397
                    ' at daily 400.
                    dias -= dia_ausentismos
                    Dim prestacionDiaria As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                    Dim diasAguinaldo As Integer = dias
                    Dim importeAguinaldo As Double = prestacionDiaria * diasAguinaldo * mTRABAJADOR.SueldoDiario

                    ' Cap1 stores the earned fractional days, not the calendar days counted above.
                    mCONCEPTOS_(CONCEPTO).Cap1 = prestacionDiaria * diasAguinaldo
                    mCONCEPTOS_(CONCEPTO).Total = importeAguinaldo

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' F09 counts completed years with a minimum of 1, the same way as the 20A
                    ' calculation.
                    Dim dias As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    dias \= 365
                    dias = Decimal.Truncate(dias)
                    dias = IIf(dias <= 0, 1, dias)

                    Dim AGUINALDODIF As Integer = 0

                    Dim dtf As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dias)
                    If dtf IsNot Nothing Then
                        Dim row As DataRow = dtf.Rows(0)
                        ' AGUINALDO_DIF is assigned to an Integer, so a fractional factor is
                        ' rounded to whole days before pricing.
                        AGUINALDODIF = IIf(Not IsDBNull(row("AGUINALDO_DIF")), row("AGUINALDO_DIF"), 0)

                    End If

                    mCONCEPTOS_(CONCEPTO).Cap1 = AGUINALDODIF
                    mCONCEPTOS_(CONCEPTO).Total = AGUINALDODIF * mTRABAJADOR_.SueldoDiario
                End If

            End If

            'EXENTOS
            Dim exento30 As Double = IIf(mCONCEPTOS_(CONCEPTO).Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' The limit shrinks by the exemption already used this year, and a negative remainder
            ' becomes zero. Example: a base of 100 gives 3000; with 1000 already accumulated, 2000
            ' remain.
            exento30 -= mANUALES("EX30").AcumuladoAnual
            exento30 = IIf(exento30 < 0, 0, exento30)

            ' Over a positive limit, only the limit is exempt (2500 against 2000 gives 2000 exempt
            ' and 500 taxable). Under it, everything is exempt. With no limit left, nothing is. A
            ' total exactly equal to a positive limit matches no branch, so EX30, Exento and
            ' Gravado keep their previous values.
            If mCONCEPTOS_(CONCEPTO).Total > exento30 And exento30 > 0 Then

                mCONCEPTOS_("EX30").Total = exento30
                mCONCEPTOS_("30").Exento = exento30
                mCONCEPTOS_("30").Gravado = mCONCEPTOS_("30").Total - mCONCEPTOS_("30").Exento

            ElseIf mCONCEPTOS_(CONCEPTO).Total < exento30 And exento30 > 0 Then

                mCONCEPTOS_("EX30").Total = mCONCEPTOS_("30").Total
                mCONCEPTOS_("30").Exento = mCONCEPTOS_("30").Total
                mCONCEPTOS_("30").Gravado = mCONCEPTOS_("30").Total - mCONCEPTOS_("30").Exento

            ElseIf exento30 = 0 Then

                mCONCEPTOS_("EX30").Total = 0
                mCONCEPTOS_("30").Exento = 0
                mCONCEPTOS_("30").Gravado = mCONCEPTOS_("30").Total - mCONCEPTOS_("30").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Prices concept 32 and sets only Cap1 and Total, leaving Exento and Gravado as they were. A
    ''' capture is used unless ClaveFiniquito is F05. Otherwise the first nonzero source decides, in
    ''' this order: AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias, AntiguedadDias. Cap1
    ''' then holds the equivalent days.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try

            Const CONCEPTO As String = "32"

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim cONCEPTO32 As CLS_CONCEPTO = mCONCEPTOS_(CONCEPTO)

            ' With F05 the capture is ignored, and the F05 branch below runs instead.
            If cONCEPTO32.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                ' When captured, Cap1 days at daily pay come first, then a Cap2 amount, and
                ' otherwise zero.
                If (cONCEPTO32.Cap1 <> 0) Then
                    cONCEPTO32.Total = cONCEPTO32.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf (cONCEPTO32.Cap2 <> 0) Then
                    cONCEPTO32.Total = cONCEPTO32.Cap2
                Else
                    cONCEPTO32.Total = 0
                End If
            Else

                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' If all four sources are zero, Cap1 and Total keep the values they arrived
                    ' with.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed amount is converted back to days for Cap1. Example: 12000 at
                        ' daily 400 gives 30 days.
                        cONCEPTO32.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        cONCEPTO32.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Each month counts as 30 days. Example: 3 months at daily 400 give 90
                        ' days and 36000.
                        cONCEPTO32.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        cONCEPTO32.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        cONCEPTO32.Cap1 = mFINIQUITO.IndeminizacionDias
                        cONCEPTO32.Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        cONCEPTO32.Cap1 = mFINIQUITO.AntiguedadDias
                        cONCEPTO32.Total = (mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario)
                    End If
                Else
                    ' For F05 the daily rate comes from the concept's own Cap3 instead of
                    ' SueldoDiario, so Cap3 must already hold it. The source order is the same as
                    ' above.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        cONCEPTO32.Cap1 = mFINIQUITO.AntiguedadMonto / cONCEPTO32.Cap3
                        cONCEPTO32.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        cONCEPTO32.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        cONCEPTO32.Total = (mFINIQUITO.IndemnizacionMeses * 30) * cONCEPTO32.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        cONCEPTO32.Cap1 = mFINIQUITO.IndeminizacionDias
                        cONCEPTO32.Total = (mFINIQUITO.IndeminizacionDias * cONCEPTO32.Cap3)
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        cONCEPTO32.Cap1 = mFINIQUITO.AntiguedadDias
                        cONCEPTO32.Total = (mFINIQUITO.AntiguedadDias * cONCEPTO32.Cap3)
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices concept 32A from a year count and the worker's Antiguedad, with no exempt part. The
    ''' year count is the captured Cap1, or AntiguedadDias / 365 rounded as below. A positive count
    ''' is priced only for ClaveFiniquito F03 or an Antiguedad of at least 15.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try

            Const CONCEPTO As String = "32A"

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The cap base is UMA_Diario when AplicaUma is "SI", otherwise SalarioMinimoDf.
            Dim salarioMinimo32A As Double = IIf(mCONCEPTOS_(CONCEPTO).AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim dias As Double

            If mCONCEPTOS_(CONCEPTO).Capturado Then
                ' When captured, Cap2 becomes Total at once. A positive Cap1 can still be repriced
                ' by the rules below, which replace that Total.
                dias = mCONCEPTOS_(CONCEPTO).Cap1
                mCONCEPTOS_(CONCEPTO).Total = mCONCEPTOS_(CONCEPTO).Cap2
            Else
                dias = mFINIQUITO.AntiguedadDias
                dias /= 365
                ' A fraction of 0.49 or more rounds up to the next whole year, and smaller
                ' fractions are kept. Example: 2025 days give 5.548, which becomes 6; 1900 days
                ' give 5.205, which stays 5.205.
                If dias - Decimal.Truncate(dias) >= 0.49 Then
                    dias = Decimal.Truncate(dias) + 1
                Else
                    dias = (mFINIQUITO.AntiguedadDias / 365)
                End If
            End If

            If dias > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Cap1 becomes dias × Antiguedad × 365, and Total is that many days at daily
                    ' pay. Example: dias 2 and Antiguedad 1 give 730, and at daily 400 a Total of
                    ' 292000.
                    mCONCEPTOS_(CONCEPTO).Cap1 = dias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS_(CONCEPTO).Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS_(CONCEPTO).Cap1
                End If

                ' This condition applies the same formula, so meeting either one is enough. When
                ' neither holds, Cap1 and Total stay as they were.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS_(CONCEPTO).Cap1 = dias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS_(CONCEPTO).Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS_(CONCEPTO).Cap1
                End If
            End If

            mCONCEPTOS_(CONCEPTO).Exento = 0
            mCONCEPTOS_(CONCEPTO).Gravado = mCONCEPTOS_(CONCEPTO).Total - mCONCEPTOS_(CONCEPTO).Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, concept 32B takes its Total straight from Cap1; otherwise it is left
    ''' unchanged. No exempt or taxable split is set.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("32B").Capturado Then
                mCONCEPTOS_("32B").Total = mCONCEPTOS_("32B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Prices concept 33 with daily pay capped at twice SalarioMinimoDf (or UMA_Diario when
    ''' AplicaUma is "SI"). A captured Cap1 is multiplied by that capped pay, and a Cap2 amount is
    ''' used as is. When not captured, only ClaveFiniquito F03 computes it, from the finiquito's
    ''' Antiguedad and PrimaAntiguedad.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try


            Dim salarioMinimo33 As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS("33").Capturado Then

                If mCONCEPTOS("33").Cap1 <> 0 Then

                    ' Example: a base of 200 gives a ceiling of 400. Daily 500 is priced at 400,
                    ' and daily 350 at 350.
                    If mTRABAJADOR.SueldoDiario > (salarioMinimo33 * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (salarioMinimo33 * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then

                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2

                Else

                    mCONCEPTOS("33").Total = 0

                End If

            Else

                ' If not captured and the key is anything other than F03, concept 33 is left as it
                ' was.
                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    ' Cap1 records the years, and Total = capped daily × PrimaAntiguedad × years.
                    ' Example: 400 × 12 × 5 = 24000.
                    Dim anios As Double = mFINIQUITO.Antiguedad

                    If mTRABAJADOR.SueldoDiario > (salarioMinimo33 * 2) Then
                        mCONCEPTOS("33").Cap1 = anios
                        mCONCEPTOS("33").Total = (salarioMinimo33 * 2) * mFINIQUITO.PrimaAntiguedad * anios
                    Else
                        mCONCEPTOS("33").Cap1 = anios
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * anios
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the 40B Total. Whatever Total holds, captured or not, is then added
    ''' to PGR1 as fully taxable. Because of the +=, each call adds it again. A Total written
    ''' elsewhere, such as by p_41C_PREMIO_ASISTENCIA_CC_FIN_, is counted here too.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Const CONCEPTO As String = "40B"

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTOS_(CONCEPTO).Capturado Then

                mCONCEPTOS_(CONCEPTO).Total = mCONCEPTOS_(CONCEPTO).Cap1

            End If

            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_(CONCEPTO).Total
            mCONCEPTOS_(CONCEPTO).Exento = 0
            mCONCEPTOS_(CONCEPTO).Gravado = mCONCEPTOS_(CONCEPTO).Total - mCONCEPTOS_(CONCEPTO).Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, a Cap2 amount takes precedence over Cap1 and is copied into 53E's Total. The
    ''' 41A Total is then added to PGR1 and marked fully taxable, captured or not.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Const CONCEPTO As String = "41A"

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTOS_(CONCEPTO).Capturado Then

                If mCONCEPTOS_(CONCEPTO).Cap2 <> 0 Then
                    mCONCEPTOS_(CONCEPTO).Total = mCONCEPTOS_(CONCEPTO).Cap2
                Else
                    mCONCEPTOS_(CONCEPTO).Total = mCONCEPTOS_(CONCEPTO).Cap1
                End If
                mCONCEPTOS_("53E").Total = mCONCEPTOS_(CONCEPTO).Total
            End If

            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_(CONCEPTO).Total
            mCONCEPTOS_(CONCEPTO).Exento = 0
            mCONCEPTOS_(CONCEPTO).Gravado = mCONCEPTOS_(CONCEPTO).Total - mCONCEPTOS_(CONCEPTO).Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, concept 41C is Cap1 days at daily pay, and the same amount is written into
    ''' 40B as fully taxable. This replaces any 40B total set before. 41C's own Total is added to
    ''' PGR1 on every call.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Const CONCEPTO As String = "41C"

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTOS_(CONCEPTO).Capturado Then


                mCONCEPTOS_(CONCEPTO).Total = mCONCEPTOS_(CONCEPTO).Cap1 * mTRABAJADOR_.SueldoDiario
                mCONCEPTOS_("40B").Total = mCONCEPTOS_(CONCEPTO).Total
                mCONCEPTOS_("40B").Exento = 0
                mCONCEPTOS_("40B").Gravado = mCONCEPTOS_("40B").Total - mCONCEPTOS_("40B").Exento

            End If

            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_(CONCEPTO).Total
            mCONCEPTOS_(CONCEPTO).Exento = 0
            mCONCEPTOS_(CONCEPTO).Gravado = mCONCEPTOS_(CONCEPTO).Total - mCONCEPTOS_(CONCEPTO).Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Settles concept 44 as a fully exempt amount and sets EX44 equal to it. When captured, the
    ''' amount is the first nonzero of Cap1, Cap2 and Cap3. Otherwise it is the saldo under key "54"
    ''' plus concept 42's current total, so 42 must be computed first. EX44 is assigned here and
    ''' added to by p_44A_LiquidacionFondoAhorroEmpresa, so this method must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try

            Const CONCEPTO As String = "44"

            Dim concepto23 As CLS_CONCEPTO = mCONCEPTOS(CONCEPTO)

            If concepto23.Capturado Then
                If (concepto23.Cap1 <> 0) Then
                    concepto23.Total = concepto23.Cap1
                ElseIf (concepto23.Cap2 <> 0) Then
                    concepto23.Total = concepto23.Cap2
                ElseIf (concepto23.Cap3 <> 0) Then
                    concepto23.Total = concepto23.Cap3
                Else
                    concepto23.Total = 0
                End If

                concepto23.Exento = concepto23.Total
                mCONCEPTOS("EX44").Total = concepto23.Exento

            Else
                ' With no "54" saldo, Total and Exento keep their previous values before concept
                ' 42 is added. Example: a saldo of 5000 and a 42 total of 300 give 5300, all
                ' exempt.
                If Not mSALDOS("54") Is Nothing Then

                    concepto23.Total = mSALDOS("54").Saldo
                    concepto23.Exento = mSALDOS("54").Saldo

                End If
                concepto23.Total += mCONCEPTOS("42").Total
                concepto23.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total = concepto23.Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same rules as p_44_LiquidacionFondoAhorroTrabajador, for concept 44A with saldo key "54A".
    ''' The difference is that EX44 is increased rather than replaced, so it ends as the sum of both
    ''' exempt amounts. Concept 42's total is added here as well.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try

            Const CONCEPTO As String = "44A"

            Dim concepto54 As CLS_CONCEPTO = mCONCEPTOS(CONCEPTO)

            If (concepto54.Capturado) Then
                If (concepto54.Cap1 <> 0) Then
                    concepto54.Total = concepto54.Cap1
                ElseIf (concepto54.Cap2 <> 0) Then
                    concepto54.Total = concepto54.Cap2
                ElseIf (concepto54.Cap3 <> 0) Then
                    concepto54.Total = concepto54.Cap3
                Else
                    concepto54.Total = 0
                End If
                concepto54.Exento = concepto54.Total
                mCONCEPTOS("EX44").Total += concepto54.Exento

            Else

                If Not mSALDOS("54A") Is Nothing Then

                    concepto54.Total = mSALDOS("54A").Saldo
                    concepto54.Exento = mSALDOS("54A").Saldo

                End If

                concepto54.Total += mCONCEPTOS("42").Total
                concepto54.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total += concepto54.Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 45 and copies it into 49, exempt up to one SalarioMinimoDf (or UMA_Diario)
    ''' per day. Days are DNOM when nonzero, else DVIG, plus SEPD and DPEND. A captured Cap1 is used
    ''' as the amount and is exempt in full. Otherwise the amount is daily pay × days × a factor
    ''' chosen by worker type.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try

            Const CONCEPTO As String = "45"

            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim suedoTrabajador As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR_.Clave.Trim, mPERIODO_.Ejercicio, mPERIODO_.MesAcumula)
            suedoTrabajador += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR_.Clave.Trim, mPERIODO_.Ejercicio, mPERIODO_.MesAcumula)

            Dim dias As Integer

            ' DNOM wins whenever it is nonzero. When both DNOM and DVIG are zero, no branch runs
            ' and the base stays 0.
            If mCONCEPTOS_("DVIG").Total <> 0 And mCONCEPTOS_("DNOM").Total = 0 Then
                dias = mCONCEPTOS_("DVIG").Total
            ElseIf mCONCEPTOS_("DVIG").Total = 0 And mCONCEPTOS_("DNOM").Total <> 0 Then
                dias = mCONCEPTOS_("DNOM").Total
            ElseIf mCONCEPTOS_("DVIG").Total <> 0 And mCONCEPTOS_("DNOM").Total <> 0 Then
                dias = mCONCEPTOS_("DNOM").Total
            End If

            ' dias is an Integer, so fractional day totals are rounded when assigned.
            dias = dias + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total

            Dim salarioMinimo45 As Double = IIf(mCONCEPTOS_(CONCEPTO).Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The 30-day limit is divided back by 30, leaving base × days. Example: a base of 200
            ' and 15 days give 3000.
            Dim Exento_45 As Double = salarioMinimo45 * 30
            Exento_45 = (Exento_45 / 30) * dias

            Dim monto_45 As Double = 0
            ' Total is zeroed before either branch sets it.
            mCONCEPTOS_(CONCEPTO).Total = monto_45

            If mCONCEPTOS_(CONCEPTO).Capturado Then

                monto_45 = mCONCEPTOS_(CONCEPTO).Cap1
                mCONCEPTOS_(CONCEPTO).Total = monto_45

                mCONCEPTOS_("49").Total = mCONCEPTOS_(CONCEPTO).Total
                ' A captured amount is exempt in full, with no comparison against the day limit.
                mCONCEPTOS_("EX49").Total = monto_45
                mCONCEPTOS_("49").Exento = monto_45
                mCONCEPTOS_("49").Gravado = mCONCEPTOS_("49").Total - mCONCEPTOS_("49").Exento

            Else

                'DETERMINAR EL TIPO DE TRABAJADOR PARA ASIGNAR 
                Dim VALOR_VALES_DESPENSA As Double
                ' Worker types starting with "S" use ValesDespensaSp; all others use
                ' ValesDespensaCp.
                If Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "S" Then
                    VALOR_VALES_DESPENSA = gPARAMS02.ValesDespensaSp
                Else
                    VALOR_VALES_DESPENSA = gPARAMS02.ValesDespensaCp
                End If

                ' Example: daily 400, 15 days and a factor of 0.1 give 600. That is under a 3000
                ' limit, so all of it is exempt.
                monto_45 = mTRABAJADOR_.SueldoDiario * dias * VALOR_VALES_DESPENSA
                mCONCEPTOS_(CONCEPTO).Total = monto_45

                ' The exempt part is the smaller of the amount and the day limit.
                Dim exento_dia As Double = IIf(mCONCEPTOS_(CONCEPTO).Total <= Exento_45, mCONCEPTOS_(CONCEPTO).Total, Exento_45)

                mCONCEPTOS_("49").Total = mCONCEPTOS_(CONCEPTO).Total
                mCONCEPTOS_("EX49").Total = exento_dia
                mCONCEPTOS_("49").Exento = exento_dia

                mCONCEPTOS_("49").Gravado = mCONCEPTOS_("49").Total - mCONCEPTOS_("49").Exento


            End If

        Catch ex As Exception


            ' mTRABAJADOR_ is declared outside the Try so its key can appear in the error message.
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)


        End Try

    End Function

    ''' <summary>
    ''' For concept 45A, a captured Cap2 amount is used as is. Otherwise Cap1 is treated as a 30-day
    ''' amount, prorated over payroll days and capped at 30 × SalarioMinimoDf (or UMA_Diario),
    ''' rounded to a whole number. The result is added to PGR1 as fully taxable; without a capture
    ''' it stays zero.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            ' Resetting first means a concept that is not captured adds zero to PGR1.
            mCONCEPTOS_("45A").Total = 0

            mTRABAJADOR_.LoadKardexBasico()

            Dim dias As Double = Date.DaysInMonth(Year(mPERIODO_.FechaInicial), _
                                          Month(mPERIODO_.FechaInicial))
            ' Payroll days = DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, so those day concepts must
            ' be computed first.
            Dim DIAS_NOMINA As Double = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total
            DIAS_NOMINA -= mCONCEPTOS_("DAUS").Total
            DIAS_NOMINA += mCONCEPTOS_("DIASO").Total

            Dim DIAS_ACUMULADOS As Double = mANUALES_("DVIG").AcumuladoMensual + mANUALES_("DVAC").AcumuladoMensual + mANUALES_("SEPD").AcumuladoMensual + mANUALES_("DPEND").AcumuladoMensual
            DIAS_ACUMULADOS -= mANUALES_("DAUS").AcumuladoMensual
            DIAS_ACUMULADOS += mANUALES_("DIASO").AcumuladoMensual

            'PARA COMPLEMENTO_VALES
            Dim dias_periodo As Double = DIAS_NOMINA + DIAS_ACUMULADOS


            Dim salarioMinimo45A As Double = IIf(mCONCEPTOS_("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim exento_45A As Double = salarioMinimo45A * 30
            ' Math.Round with no mode rounds halves to even. Example: a base of 200 gives 6000.
            exento_45A = Math.Round(exento_45A, 0)

            If mCONCEPTOS_("45A").Capturado Then

                If mCONCEPTOS_("45A").Cap2 <> 0 Then
                    mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap2
                Else
                    ' Example: Cap1 3000 and 15 payroll days give 3000 / 30 × 15 = 1500. If the
                    ' cap were 1200, the total would become 1200.
                    mCONCEPTOS_("45A").Total = (mCONCEPTOS_("45A").Cap1 / 30) * DIAS_NOMINA
                    If mCONCEPTOS_("45A").Total > exento_45A Then
                        mCONCEPTOS_("45A").Total = exento_45A
                    End If
                End If
            Else
                'No hay calculo
            End If

            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("45A").Total
            mCONCEPTOS_("45A").Exento = 0
            mCONCEPTOS_("45A").Gravado = mCONCEPTOS_("45A").Total - mCONCEPTOS_("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' When captured, Cap1 is the 49Y total. Otherwise the saldo under key "64" is used when
    ''' present; with no such saldo, Total is left as it was.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try

            Dim concepto44 As CLS_CONCEPTO = mCONCEPTOS("49Y")
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If concepto44.Capturado Then
                concepto44.Total = concepto44.Cap1

            Else
                If Not mSALDOS("64") Is Nothing Then
                    concepto44.Total = mSALDOS("64").Saldo

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 49Z is set only from a captured Cap1, and is otherwise left unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try

            Dim concepto44 As CLS_CONCEPTO = mCONCEPTOS("49Z")
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If concepto44.Capturado Then
                concepto44.Total = concepto44.Cap1

            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Overridable entry point that passes the finiquito tax computation to
    ''' CalculaISRFiniquitoIncisoC, along with the AplicaPagoSubs flag. Any error is reported in a
    ''' message box.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal AplicaPagoSubs As Boolean) As Object
        Try

            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception


            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 53 is a captured Cap1, or otherwise concept 45's total with negatives replaced by
    ''' zero, so concept 45 must be computed first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("53").Capturado Then

                mCONCEPTOS_("53").Total = mCONCEPTOS_("53").Cap1

            Else

                If mCONCEPTOS_("45").Total < 0 Then
                    mCONCEPTOS_("53").Total = 0
                Else
                    mCONCEPTOS_("53").Total = mCONCEPTOS_("45").Total
                End If

            End If

        Catch ex As Exception


            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)


        End Try

    End Function


    ''' <summary>
    ''' When captured, concept 54B takes the first nonzero Cap. Otherwise, when a "54" saldo exists,
    ''' Total = saldo 54 + saldo 54A (0 if missing) + twice concept 42's total − 54B's annual
    ''' accumulation. Example: 5000 + 4000 + 2 × 300 − 1000 = 8600. Without a "54" saldo, Total is
    ''' left unchanged.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try


            Dim acumuladoF As Double = mANUALES("54B").AcumuladoAnual
            Dim concepto As CLS_CONCEPTO = mCONCEPTOS("54B")
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If concepto.Capturado Then
                If (concepto.Cap1 <> 0) Then
                    concepto.Total = concepto.Cap1
                ElseIf (concepto.Cap2 <> 0) Then
                    concepto.Total = concepto.Cap2
                ElseIf (concepto.Cap3 <> 0) Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If

            Else

                If Not mSALDOS("54") Is Nothing Then
                    concepto.Total = (mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo)) + mCONCEPTOS_("42").Total * 2 - acumuladoF
                End If

            End If


        Catch ex As Exception

            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Concept 58 is reset to zero, then set from a captured Cap1. When not captured, it applies to
    ''' workers with CategoriaFactor "S" and a nonzero DVIG. They get CuotaSindicalMonto when that
    ''' is set, otherwise 3% of daily pay per paid day. Other workers end at zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim MAXIMO_EXENTO As Double = IIf(mCONCEPTOS_("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mCONCEPTOS_("58").Total = 0

            If mCONCEPTOS_("58").Capturado Then

                mCONCEPTOS_("58").Total = mCONCEPTOS_("58").Cap1

            Else

                If mCONCEPTOS("DVIG").Total <> 0 Then

                    If mTRABAJADOR_.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then

                        mCONCEPTOS_("58").Total = gPARAMS02.CuotaSindicalMonto

                    ElseIf mTRABAJADOR_.CategoriaFactor.Trim = "S" Then

                        ' Paid days = DVIG + DPEND − DAUS. Example: daily 400 gives 12 per day,
                        ' and 10 days give 120.
                        Dim dias_pago As Double = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DPEND").Total - mCONCEPTOS_("DAUS").Total
                        mCONCEPTOS_("58").Total = (mTRABAJADOR_.SueldoDiario * 0.03) * dias_pago

                    End If
                End If

            End If


        Catch ex As Exception

            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Concept 58A applies only to company keys "009" and "012", CategoriaFactor "S" and a DNOM of
    ''' at least 1. Without a capture it tops the month's accumulated amount up to 69: 40 already
    ''' taken gives 29. At 69 or more, Total is left as it was rather than zeroed.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR


            If mTRABAJADOR_.ClaveCompania.Trim = "009" Or mTRABAJADOR_.ClaveCompania.Trim = "012" Then
                If mTRABAJADOR_.CategoriaFactor.Trim = "S" And mCONCEPTOS_("DNOM").Total >= 1 Then
                    If mCONCEPTOS_("58A").Capturado Then
                        mCONCEPTOS_("58A").Total = mCONCEPTOS_("58A").Cap1

                    Else


                        If mANUALES_("58A").AcumuladoMensual < 69 Then
                            mCONCEPTOS_("58A").Total = 69 - mANUALES_("58A").AcumuladoMensual

                        End If

                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same gate as concept 58A, with a monthly ceiling of 5: an accumulated 2 gives 3. At 5 or
    ''' more, Total is left as it was.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

            If mTRABAJADOR_.ClaveCompania.Trim = "009" Or mTRABAJADOR_.ClaveCompania.Trim = "012" Then
                If mTRABAJADOR_.CategoriaFactor.Trim = "S" And mCONCEPTOS_("DNOM").Total >= 1 Then
                    If mCONCEPTOS_("58B").Capturado Then
                        mCONCEPTOS_("58B").Total = mCONCEPTOS_("58B").Cap1

                    Else
                        If mANUALES_("58B").AcumuladoMensual < 5 Then
                            mCONCEPTOS_("58B").Total = 5 - mANUALES_("58B").AcumuladoMensual

                        End If

                    End If

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 66 applies only when concept 56 has a nonzero total. It is a captured Cap1, or the
    ''' part of PolizaSeguroInfonavit not yet taken this bimester. Example: a policy of 30 with 20
    ''' taken gives 10; 30 or more taken gives 0. Without a 56 total, 66 is set to zero.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES

            If mCONCEPTOS_("56").Total <> 0 Then
                If mCONCEPTOS_("66").Capturado Then
                    mCONCEPTOS_("66").Total = mCONCEPTOS_("66").Cap1

                Else

                    If mANUALES_("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        mCONCEPTOS_("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES_("66").AcumuladoBimestral

                    Else

                        mCONCEPTOS_("66").Total = 0

                    End If

                End If
            Else
                mCONCEPTOS_("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            Dim DIAS_INCAP_ENFERMEDAD As Integer = 0
            Dim DIAS_NOMINA As Integer = 0

            Dim drs() As DataRow


            'INCAPACIDADES----------------------------------------------------------------

            If mCONCEPTOS_("DINCAP").Capturado Then
                mCONCEPTOS_("DINCAP").Total = mCONCEPTOS_("DINCAP").Cap1
            Else

                Dim dia_inicial, dia_final As Date
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    dia_inicial = mPERIODO_.FechaCorteInicial
                    dia_final = mPERIODO_.FechaCorteFinal
                Else
                    dia_inicial = mPERIODO_.FechaInicial
                    dia_final = mPERIODO_.FechaFinal
                End If

                ' A FechaUltimoMov inside the window becomes its start, so earlier days are not
                ' counted. The window end stays the same.
                If mTRABAJADOR_.FechaUltimoMov >= dia_inicial And mTRABAJADOR_.FechaUltimoMov <= dia_final Then
                    dia_inicial = mTRABAJADOR_.FechaUltimoMov
                End If

                Dim dtAusentismo As DataTable = mTRABAJADOR.GetAusentismos()
                ' Each matching absence row counts as one day. With no absence table the count
                ' stays 0.
                If Not dtAusentismo Is Nothing Then
                    Dim filter As String = "(fecha_ausentismo>=#" & Format(dia_inicial, "MM/dd/yyyy") & "#) AND " & _
                                           "(fecha_ausentismo<=#" & Format(dia_final, "MM/dd/yyyy") & "#) AND " & _
                                           "(tipo_ausentismo IN ('I'))"

                    Dim drs2() As DataRow = dtAusentismo.Select(filter)
                    DIAS_INCAP_ENFERMEDAD = drs2.Length
                End If

                mCONCEPTOS_("DINCAP").Total = DIAS_INCAP_ENFERMEDAD
            End If


        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Counts DIASF days: a captured Cap1, or, when PagoVigencia is "NO", the worker's rows in
    ''' gdtFALTAS. If neither applies, DIASF is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            Dim DIAS_FALTAS_INJUSTIFICADAS As Integer = 0
            'DIAS FALTAS INJUSTIFICADAS

            If mCONCEPTOS_("DIASF").Capturado Then

                mCONCEPTOS_("DIASF").Total = mCONCEPTOS_("DIASF").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim drs() As DataRow
                    Dim filter As String


                    Dim dia_inicial, dia_final As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dia_inicial = mPERIODO_.FechaCorteInicial
                        dia_final = mPERIODO_.FechaCorteFinal
                    Else
                        dia_inicial = mPERIODO_.FechaInicial
                        dia_final = mPERIODO_.FechaFinal
                    End If

                    If mTRABAJADOR_.FechaUltimoMov >= dia_inicial And mTRABAJADOR_.FechaUltimoMov <= dia_final Then
                        dia_inicial = mTRABAJADOR_.FechaUltimoMov
                    End If


                    ' Rows are matched on the worker key in cve146, with quotes doubled, and each
                    ' row counts as one day.
                    filter = "(cve146='" & Replace(mTRABAJADOR_.Clave.Trim, "'", "''") & "')"

                    drs = MOD_TABLAS.gdtFALTAS.Select(filter)
                    DIAS_FALTAS_INJUSTIFICADAS = drs.Length

                    ' Workers with ClaveTipoNomina "1" are capped at 6 days: 9 rows give 6.
                    If mTRABAJADOR_.ClaveTipoNomina.Trim = "1" And DIAS_FALTAS_INJUSTIFICADAS > 6 Then
                        DIAS_FALTAS_INJUSTIFICADAS = 6
                    End If

                    mCONCEPTOS_("DIASF").Cap1 = DIAS_FALTAS_INJUSTIFICADAS
                    mCONCEPTOS_("DIASF").Total = DIAS_FALTAS_INJUSTIFICADAS

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)


        End Try

    End Function

    ''' <summary>
    ''' Sets DVIG. A nonzero or captured Cap1 wins. Otherwise DVIG is DiasTrabajados minus DVAC,
    ''' with a 15-day ceiling in one case, and is floored at zero. DVAC must be computed before
    ''' this.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        'DIAS_TRABAJADO

        Dim DIAS_TRABAJADOR As Integer = 0
        Try
            mTRABAJADOR_ = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("DVIG").Cap1 <> 0 Or mCONCEPTOS_("DVIG").Capturado Then
                mCONCEPTOS_("DVIG").Total = mCONCEPTOS_("DVIG").Cap1

            Else

                ' The ceiling applies only with PagoConfianza on, a worker type other than "SA", a
                ' period flagged IsMesFin, at least 15 period days and more than 15 days worked.
                ' Example: 16 days worked and 3 DVAC give 15 − 3 = 12 instead of 13.
                If gPARAMS02.PagoConfianza Then
                    If mTRABAJADOR_.TipoTrabajador.Trim <> "SA" And mPERIODO_.IsMesFin Then
                        If mPERIODO_.Dias >= 15 And mTRABAJADOR_.DiasTrabajados > 15 Then
                            mCONCEPTOS_("DVIG").Total = 15 - mCONCEPTOS_("DVAC").Total
                        Else
                            mCONCEPTOS_("DVIG").Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTOS_("DVAC").Total
                        End If
                    Else
                        mCONCEPTOS_("DVIG").Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTOS_("DVAC").Total
                    End If
                Else
                    mCONCEPTOS_("DVIG").Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTOS_("DVAC").Total
                End If

            End If

            ' When DVAC exceeds the worked days the result would be negative, so it is floored at
            ' zero.
            If mCONCEPTOS_("DVIG").Total < 0 Then mCONCEPTOS_("DVIG").Total = 0

        Catch ex As Exception

            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's cut dates into DAUS,
    ''' subtracts them from DVIG, and floors DVIG at zero. DVIG must be set before this, and each
    ''' call subtracts again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO

        'DIAS_AUSENTISMOS_FIN


        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO

            Dim dia As Integer = CInt(mPERIODO_.FechaCorteFinal.Month.ToString) - 1
            Dim year As Integer = CInt(mPERIODO_.FechaCorteFinal.Year.ToString)
            If dia <= 0 Then
                dia = 12
                year = year - 1
            End If


            Dim fecha_ini As Date = New Date(year, dia, 23)
            Dim fecha_fin As Date = New Date(mPERIODO_.FechaCorteFinal.Year, mPERIODO_.FechaCorteFinal.Month, 22)

            Dim dtAusentismos As DataTable = mTRABAJADOR.GetAusentismos()
            ' Stays 0 when the worker has no absence table.
            Dim DIAS_NOMINA_AUSENTISMO As Integer
            If Not dtAusentismos Is Nothing Then
                Dim filter As String = "(fecha_ausentismo>=#" & Format(mPERIODO_.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                                       "(fecha_ausentismo<=#" & Format(mPERIODO_.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                       "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                Dim drs() As DataRow = dtAusentismos.Select(filter)
                DIAS_NOMINA_AUSENTISMO = drs.Length
            End If

            ' DAUS is replaced, not added to, on every call.
            mCONCEPTOS_("DAUS").Total = 0

            mCONCEPTOS_("DAUS").Total = DIAS_NOMINA_AUSENTISMO
            ' Example: DVIG 12 with 3 absences gives 9. With 15 absences, DVIG is floored at 0.
            mCONCEPTOS_("DVIG").Total -= mCONCEPTOS_("DAUS").Total

            If mCONCEPTOS_("DVIG").Total < 0 Then
                mCONCEPTOS_("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)


        End Try

    End Function

    ''' <summary>
    ''' Rounds the net pay (PERC − DEDU) to whole units for TOTA and books the difference as REDO.
    ''' REDO is added to DEDU so that PERC − DEDU equals the rounded net. PERC and DEDU must be
    ''' final before this runs.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mCONCEPTOS_("TOTA").Total = mCONCEPTOS_("PERC").Total - mCONCEPTOS_("DEDU").Total

            Dim xn As Double = CDbl(mCONCEPTOS_("TOTA").Total)
            ' Math.Round rounds halves to even: 1234.5 gives 1234 and 1235.5 gives 1236.
            xn = CDbl(Math.Round(xn, 0))
            Dim xr As Double

            ' Example: 1234.56 gives TOTA 1235 and REDO −0.44, so DEDU drops by 0.44. 1234.40
            ' gives TOTA 1234 and REDO 0.40, so DEDU rises by 0.40.
            xr = CDbl(mCONCEPTOS_("TOTA").Total) - xn
            xr = Math.Round(xr, 2)

            mCONCEPTOS_("REDO").Total = xr
            mCONCEPTOS_("TOTA").Total = CDbl(xn)
            mCONCEPTOS_("DEDU").Total += mCONCEPTOS_("REDO").Total

        Catch ex As Exception

            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_ and reports any error in a message box.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Runs the finiquito over one shared concept collection in a fixed order: day counts,
    ''' perceptions and indemnities, savings and vouchers, perception totals, saldos and deductions,
    ''' taxes, further deductions, provisions, then final totals. Each step reads totals left by
    ''' earlier ones, so the order must be kept. The constant "F" goes to the steps that take a
    ''' mode, and LiqPrestamos reaches only fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, _
                                        ByVal LiqPrestamos As Boolean)

        Const FINIQUITO As String = "F"

        Try

            ' Day counts come first because the pay steps below read them. DVAC is counted before
            ' DVIG.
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

            ' Seventh-day counting runs only for periods whose Categoria is SEMANAL.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, FINIQUITO)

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
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, FINIQUITO)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' From here on, several steps add taxable parts to PGR1 with +=, so each must run
            ' exactly once per calculation.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Runs before concept 21, because it may seed concept 21's days and capture flag.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Exemptions for the indemnity concepts are worked out right after concepts 32 to 33
            ' are priced.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 is computed before 44 and 44A, because both add its total. Concept 44
            ' must precede 44A because of how EX44 is built.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, FINIQUITO)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Concept 45 is computed here, before the later steps that read its total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, FINIQUITO)
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perception totals are computed here, before taxes, and again near the end after the
            ' provisions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, FINIQUITO)

            ' Taxes use the perception, exempt and taxable totals just computed, plus the
            ' finiquito's AplicaPagoSubs flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, FINIQUITO)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing credit step runs only when DVIG is positive, and so does
            ' d_66_SEGURO_VIVIENDA_FIN_ further down.
            If mCONCEPTOS("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Final pass: perceptions and deductions are totalled again before the net pay and
            ' percentage steps.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' An exception that escapes a step ends the run here, leaving later concepts unset.
            ' The methods in this class that catch their own errors let the run continue.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
End Namespace
