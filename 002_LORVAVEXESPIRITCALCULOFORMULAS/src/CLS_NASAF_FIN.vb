' Computes an employee's termination settlement (finiquito) on top of the payroll formulas
' inherited from CLS_NASAF, by filling entries of a CLS_COLLECTION_CONCEPTOS keyed by concept
' codes such as "10", "20A", "EX10" or "PGR1". Each formula method reads captured inputs
' (Capturado, Cap1 to Cap3), the worker's SueldoDiario and the global gPARAMS02 parameters. It
' then writes Total and usually Exento and Gravado, and adds taxable parts to running totals such
' as PGR1 or PGR3. ProcesarCalculoFiniquito fixes the order: day counters, earnings, gross and
' exempt totals, deductions, provisions and final sums, because many methods read totals an
' earlier one wrote (EX10 before 17 and 18, DVAC and concept 21 from 20A, 42 before 44 and 44A, 45
' before 53). Every method shown traps its own exceptions and reports them in a MessageBox, so
' inside that sequence a failing step leaves its concepts partly written and the next step still
' runs.
Imports System.Windows.Forms

Public Class CLS_NASAF_fin
    Inherits CLS_NASAF

    Dim OPERACION As String

#Region "   PROCESOS DE FINIQUITOS   "


#Region "   PERCEPCIONES   "


#Region "  HORAS EXTRAS "

    ''' <summary>
    ''' Prices overtime for concepts 10 (double), 11 (triple), 17 and 18, and splits each into
    ''' exempt and taxable parts. Only 10, 11 and EX10 are zeroed first, so 17, 18, EX17 and EX18
    ''' keep any earlier value when they are not captured. The exempt ceiling is shared in order:
    ''' EX10 counts against the cap of 17, and EX10 plus EX17 against the cap of 18, so the blocks
    ''' must stay in this sequence.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADOR
            Dim periodo As CLS_PERIODO
            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO


            '-------------------------------------------------
            ' HORAS EXTRAS
            '-------------------------------------------------
            conceptos("10").Total = 0.0#
            conceptos("11").Total = 0.0#
            conceptos("EX10").Total = 0.0#
            ' The multiplier comes only from concept 10's Cap1 and is reused for the caps of 17
            ' and 18. Cap1 = 8 gives 1, and Cap1 = 9 or more gives 2, which doubles every cap
            ' below.
            Dim factorHE As Integer = IIf(conceptos("10").Cap1 < 9, 1, 2)
            '----------------------------------------------------------------------
            'Primeras 9 horas pagadas dobles
            'Despues de la 9 horas pagadas triples
            '----------------------------------------------------------------------
            If conceptos("10").Capturado Then

                ' Cap1 holds hours and Cap2 a direct amount, and exactly one must be non-zero.
                ' With both set or both zero, Total stays at the zero written above. Example:
                ' SueldoDiario 400 and Cap1 4 give 400 / 8 × 2 × 4 = 400.
                If conceptos("10").Cap1 <> 0 And conceptos("10").Cap2 = 0 Then
                    conceptos("10").Total = trabajador.SueldoDiario / 8 * 2 * conceptos("10").Cap1
                End If

                If conceptos("10").Cap1 = 0 And conceptos("10").Cap2 <> 0 Then
                    conceptos("10").Total = conceptos("10").Cap2
                End If

                '-- Cantidad maxima que se puede pagar exenta por concepto
                Dim ExentoSMDF As Double = IIf(conceptos("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ExentoHorasExtras10 As Double
                ' The ceiling is five daily base units (UMA_Diario when Exento_UMA is set,
                ' otherwise SalarioMinimoDf) times factorHE. With a base of 100 and factorHE 1 it
                ' is 500.
                ExentoHorasExtras10 = ExentoSMDF * 5
                ExentoHorasExtras10 = ExentoHorasExtras10 * factorHE

                '-------------------------------------------------------------------------------
                '-------------------------------------------------------------------------------
                If trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ' A daily salary at or below SalarioMinimoDf makes the whole amount exempt
                    ' with no cap, and PGR1 is not increased in this branch.
                    conceptos("EX10").Total = conceptos("10").Total
                    conceptos("10").Exento = conceptos("10").Total
                    conceptos("10").Gravado = conceptos("10").Total - conceptos("10").Exento
                Else
                    ' Otherwise half the overtime is exempt while that half fits the ceiling, and
                    ' the other half goes to PGR1. Example: Total 400 and ceiling 500 give a half
                    ' of 200 ≤ 500, so EX10 = 200, Gravado = 200 and PGR1 grows by 200.
                    If conceptos("10").Total / 2 <= ExentoHorasExtras10 Then
                        conceptos("EX10").Total = conceptos("10").Total / 2
                        conceptos("PGR1").Total += conceptos("10").Total / 2
                        conceptos("10").Exento = conceptos("10").Total / 2
                        conceptos("10").Gravado = conceptos("10").Total - conceptos("10").Exento
                    Else
                        ' Past the ceiling, the ceiling itself is exempt and everything above it
                        ' is taxable. Total 1400 with ceiling 500 gives EX10 = 500 and adds 900 to
                        ' PGR1.
                        conceptos("EX10").Total = ExentoHorasExtras10
                        conceptos("PGR1").Total += conceptos("10").Total - ExentoHorasExtras10
                        conceptos("10").Exento = ExentoHorasExtras10
                        conceptos("10").Gravado = conceptos("10").Total - conceptos("10").Exento
                    End If
                End If
                '-------------------------------------------------------------------------------
                '-------------------------------------------------------------------------------
            End If

            If conceptos("11").Capturado Then
                ' Triple-paid hours are fully taxable and Cap2 is not read for this concept.
                ' SueldoDiario 400 and Cap1 2 give 400 / 8 × 3 × 2 = 300, all added to PGR1.
                conceptos("11").Total = trabajador.SueldoDiario / 8 * 3 * conceptos("11").Cap1
                conceptos("PGR1").Total += conceptos("11").Total
                conceptos("11").Exento = 0
                conceptos("11").Gravado = conceptos("11").Total - conceptos("11").Exento

            End If

            '-------------------------------------------------------------------------------
            ' hasta 9 horas dobles
            '-------------------------------------------------------------------------------
            If conceptos("17").Capturado Then

                If conceptos("17").Cap1 <> 0 And conceptos("17").Cap2 = 0 Then
                    ' Unlike concept 10 there is no division by 8, so each unit of Cap1 is priced
                    ' at two full daily salaries. Cap1 3 with SueldoDiario 400 gives 2400.
                    conceptos("17").Total = trabajador.SueldoDiario * 2 * conceptos("17").Cap1
                End If

                If conceptos("17").Cap1 = 0 And conceptos("17").Cap2 <> 0 Then
                    ' Cap2 is taken as a direct amount only when Cap1 is zero.
                    conceptos("17").Total = conceptos("17").Cap2
                End If

                '-- Cantidad maxima que se puede pagar exenta por concepto
                Dim ExentoSMDF As Double = IIf(conceptos("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ExentoHorasExtras17 As Double
                ExentoHorasExtras17 = ExentoSMDF * 5
                ExentoHorasExtras17 = ExentoHorasExtras17 * factorHE

                '-------------------------------------------------------------------------------
                '-------------------------------------------------------------------------------
                If trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    conceptos("EX17").Total = conceptos("17").Total
                    conceptos("17").Exento = conceptos("17").Total
                    conceptos("17").Gravado = conceptos("17").Total - conceptos("17").Exento
                Else
                    ' Half of 17 plus what EX10 already took must fit the shared ceiling. Example:
                    ' ceiling 500, EX10 200 and Total 800 give 400 + 200 = 600 > 500, so the else
                    ' branch sets EX17 = 300 and Exento = 300 and adds 500 to PGR1.
                    If conceptos("17").Total / 2 + conceptos("EX10").Total <= ExentoHorasExtras17 Then
                        conceptos("EX17").Total = conceptos("17").Total / 2
                        conceptos("PGR1").Total += conceptos("17").Total / 2
                        conceptos("17").Exento = conceptos("17").Total / 2
                        conceptos("17").Gravado = conceptos("17").Total - conceptos("17").Exento
                    Else
                        ' The exempt part is whatever the ceiling has left after EX10, which is
                        ' zero when EX10 already used the whole ceiling.
                        conceptos("EX17").Total = ExentoHorasExtras17 - conceptos("EX10").Total
                        conceptos("PGR1").Total += conceptos("17").Total - conceptos("EX17").Total
                        conceptos("17").Exento = ExentoHorasExtras17 - conceptos("EX10").Total
                        conceptos("17").Gravado = conceptos("17").Total - conceptos("17").Exento
                    End If
                End If

            End If

            '-------------------------------------------------------------------------------
            ' resto de horas dobles
            '-------------------------------------------------------------------------------
            If conceptos("18").Capturado Then

                If conceptos("18").Cap1 <> 0 And conceptos("18").Cap2 = 0 Then
                    conceptos("18").Total = trabajador.SueldoDiario * 2 * conceptos("18").Cap1
                End If

                If conceptos("18").Cap1 = 0 And conceptos("18").Cap2 <> 0 Then
                    conceptos("18").Total = conceptos("18").Cap2
                End If

                '-- Cantidad maxima que se puede pagar exenta por concepto
                Dim ExentoSMDF As Double = IIf(conceptos("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ExentoHorasExtras18 As Double
                ExentoHorasExtras18 = ExentoSMDF * 5
                ExentoHorasExtras18 = ExentoHorasExtras18 * factorHE

                '-------------------------------------------------------------------------------
                '-------------------------------------------------------------------------------
                If trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    conceptos("EX18").Total = conceptos("18").Total
                    conceptos("18").Exento = conceptos("18").Total
                    conceptos("18").Gravado = conceptos("18").Total - conceptos("18").Exento
                Else
                    ' Both earlier exempt amounts count against this ceiling, so 18 receives only
                    ' what EX10 and EX17 left over.
                    If conceptos("18").Total / 2 + conceptos("EX10").Total + conceptos("EX17").Total <= ExentoHorasExtras18 Then
                        conceptos("EX18").Total = conceptos("18").Total / 2
                        conceptos("PGR1").Total += conceptos("18").Total / 2
                        conceptos("18").Exento = conceptos("18").Total / 2
                        conceptos("18").Gravado = conceptos("18").Total - conceptos("18").Exento
                    Else
                        conceptos("EX18").Total = ExentoHorasExtras18 - conceptos("EX10").Total - conceptos("EX17").Total
                        conceptos("PGR1").Total += conceptos("18").Total - conceptos("EX18").Total
                        conceptos("18").Exento = ExentoHorasExtras18 - conceptos("EX10").Total - conceptos("EX17").Total
                        conceptos("18").Gravado = conceptos("18").Total - conceptos("18").Exento
                    End If

                    ' The clamp runs after Exento, Gravado and the PGR1 addition were set, so it
                    ' changes only EX18.Total.
                    If conceptos("EX18").Total <= 0 Then
                        conceptos("EX18").Total = 0
                    End If
                End If
                '-------------------------------------------------------------------------------
                '-------------------------------------------------------------------------------

            End If

        Catch ex As Exception
            ' An error stops the remaining overtime blocks, and the concepts already written keep
            ' their values.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try


    End Function

#End Region

#Region "  PRIMA DOMINICAL  "

    ''' <summary>
    ''' Sunday premium for concept 19: number of Sundays × SueldoDiario × gPARAMS02.PrimaDominical,
    ''' with one daily base unit per Sunday exempt. Cap2 takes precedence over Cap1. Only the Cap1
    ''' path applies the exclusion lists and the Sunday-rest rule.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO
            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO

            '-------------------------------------------------
            'PRIMA DOMINICAL
            Dim Exento90 As Double
            ' There is nothing to compute when there is neither a count nor a capture. With
            ' Capturado set but both counts zero, the If below matches neither branch and 19 is
            ' left as it was.
            If conceptos("19").Cap1 = 0 And conceptos("19").Cap2 = 0 And conceptos("19").Capturado = False Then Exit Function
            With conceptos
                '-------------------------------------------------
                'PRIMA DOMINICAL
                If conceptos("19").Cap2 <> 0 Then
                    ' Example: Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give 200. With a
                    ' base of 100 the exempt limit is 2 × 100 = 200, so the amount is not above it
                    ' and the else branch exempts all 200.
                    conceptos("19").Total = conceptos("19").Cap2 * trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    Exento90 = IIf(conceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    '-------------------------------------------------------------------------------
                    '-------------------------------------------------------------------------------

                    '-- Definimos ingresos exentos por prima dominical
                    If conceptos("19").Total > Exento90 * conceptos("19").Cap2 Then
                        ' Above the limit, the limit is exempt and the excess goes to PGR1. Total
                        ' 300 with a limit of 200 gives EX19 = 200 and adds 100 to PGR1.
                        conceptos("EX19").Total = Exento90 * conceptos("19").Cap2
                        conceptos("PGR1").Total += conceptos("19").Total - (Exento90 * conceptos("19").Cap2)
                        conceptos("19").Exento = Exento90 * conceptos("19").Cap2
                        conceptos("19").Gravado = conceptos("19").Total - conceptos("19").Exento
                    Else
                        conceptos("EX19").Total = conceptos("19").Total
                        conceptos("19").Exento = conceptos("19").Total
                        conceptos("19").Gravado = conceptos("19").Total - conceptos("19").Exento
                    End If


                ElseIf conceptos("19").Cap1 <> 0 Then

                    '-- Validaciones prima Dominical
                    If trabajador.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & trabajador.TipoTrabajador.Trim & ",") <> 0 Then
                        ' Each exclusion list has its spaces removed and is wrapped in commas, and
                        ' so is the key. "A1, B2" becomes ",A1,B2,", so ",B2," matches while "B"
                        ' alone does not match inside "B2". A blank key skips the test. A hit
                        ' clears Capturado and jumps past the calculation.
                        conceptos("19").Capturado = False
                        GoTo SigProc
                    End If

                    If trabajador.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & trabajador.ClaveDepartamento.Trim & ",") <> 0 Then
                        conceptos("19").Capturado = False
                        GoTo SigProc
                    End If

                    If trabajador.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & trabajador.ClavePuesto.Trim & ",") <> 0 Then
                        conceptos("19").Capturado = False
                        GoTo SigProc
                    End If

                    ' Workers whose Descanso1 or Descanso2 is exactly DOMINGO after trimming get
                    ' no premium on this path.
                    If trabajador.Descanso1.Trim = "DOMINGO" Or trabajador.Descanso2.Trim = "DOMINGO" Then
                        conceptos("19").Capturado = False
                        GoTo SigProc
                    End If

                    ' Same formula and exempt split as the Cap2 branch, driven by Cap1.
                    conceptos("19").Total = conceptos("19").Cap1 * trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    Exento90 = IIf(conceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    '-------------------------------------------------------------------------------
                    '-------------------------------------------------------------------------------
                    '-- Definimos ingresos exentos por prima dominical
                    If conceptos("19").Total > Exento90 * conceptos("19").Cap1 Then
                        conceptos("EX19").Total = Exento90 * conceptos("19").Cap1
                        conceptos("PGR1").Total += conceptos("19").Total - (Exento90 * conceptos("19").Cap1)
                        conceptos("19").Exento = Exento90 * conceptos("19").Cap1
                        conceptos("19").Gravado = conceptos("19").Total - conceptos("19").Exento
                    Else
                        conceptos("EX19").Total = conceptos("19").Total
                        conceptos("19").Exento = conceptos("19").Total
                        conceptos("19").Gravado = conceptos("19").Total - conceptos("19").Exento
                    End If
' Jump target for the exclusions. Capturado was cleared, but Total, Exento and EX19 are not reset,
' so they keep any earlier values.
SigProc:
                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)

        End Try


    End Function

#End Region

#Region "   VACACIONES PROPORCIONALES  "

    ''' <summary>
    ''' Vacation days for concept 20A. A captured entry is priced from Cap1 days or taken from Cap2.
    ''' Otherwise, non-F09 keys accrue days since the last work anniversary, while F09 reads a day
    ''' count from FactoresDiferentes by years of service. The day count then feeds DVAC and, when
    ''' concept 21 is untouched, its Cap1, which steers p_21_PRIMA_VACACIONAL_FIN_ onto its captured
    ''' path.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
        Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            If conceptos("20A").Capturado Then
                If conceptos("20A").Cap1 <> 0 Then
                    ' A captured Cap1 is a number of days at SueldoDiario, and Cap2 is used as an
                    ' amount only when Cap1 is zero. Either result is fully taxable and added to
                    ' PGR1.
                    conceptos("20A").Total = conceptos("20A").Cap1 * trabajador.SueldoDiario
                Else
                    conceptos("20A").Total = conceptos("20A").Cap2
                End If
                conceptos("PGR1").Total += conceptos("20A").Total
                conceptos("20A").Exento = 0
                conceptos("20A").Gravado = conceptos("20A").Total - conceptos("20A").Exento
            Else
                ' Any settlement key other than F09, after trimming, takes the anniversary-based
                ' accrual; F09 takes the table lookup further down.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim DiasProporcionales As Double = 0
                    ' fnUltimoAniversario gives an anniversary of FechaIngreso. When it falls
                    ' after FechaBaja, the next line steps back one year so the accrual window
                    ' ends at the termination date.
                    Dim FechaUltimoCumple As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    ' ASIGNAMOS EL AÑO ANTERIOR CUANDO LA FECHA ES MAYOR AL FINIQUITO
                    If mFINIQUITO.FechaBaja < FechaUltimoCumple Then FechaUltimoCumple = DateAdd(DateInterval.Year, -1, FechaUltimoCumple)
                    ' Both ends count. From an anniversary on March 1 to a FechaBaja on June 8,
                    ' DateDiff gives 99 and the window is 100 days.
                    Dim DiasTranscurridos As Integer = DateDiff(DateInterval.Day, FechaUltimoCumple, mFINIQUITO.FechaBaja) + 1

                    ' CALCULAMOS EL PROCESO DE VACACIONES PROPORCIONALES
                    Dim DiasVacProporcion As Double = trabajador.PrestacionVacaciones / 365
                    Dim TotalDiasProporcion As Double = DiasProporcionales
                    ' Days accrue linearly. PrestacionVacaciones 12 over 100 days gives 12 / 365 ×
                    ' 100 ≈ 3.288 days, which at SueldoDiario 400 is about 1315.07.
                    TotalDiasProporcion += (DiasVacProporcion * DiasTranscurridos)
                    Dim TotalProporcionVac As Double = TotalDiasProporcion * trabajador.SueldoDiario
                    Dim TotalPrimaVacProporcion As Double = (TotalProporcionVac + conceptos("20A").Total) * (trabajador.PrestacionPrimaVacacional / 100)

                    ' The fractional day count is stored in Cap1 and later copied to DVAC, and
                    ' possibly to concept 21.
                    conceptos("20A").Cap1 = TotalDiasProporcion
                    conceptos("20A").Total = TotalProporcionVac
                    conceptos("PGR1").Total += TotalProporcionVac
                    conceptos("20A").Exento = 0
                    conceptos("20A").Gravado = conceptos("20A").Total - conceptos("20A").Exento

                    ' Clearing 21 here means the block after this If sees Cap1 = 0 and not
                    ' captured, so it copies these days into 21 whenever 21's Cap3 is also zero.
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    Dim AnosDeLaborAcumulados As Integer = 0

                    ' Integer division keeps only whole years. For example, 548 days gives 1,
                    ' and 730 days gives 2.
                    AnosDeLaborAcumulados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    AnosDeLaborAcumulados = AnosDeLaborAcumulados \ 365

                    'aqui quitamos los decimales
                    AnosDeLaborAcumulados = Decimal.Truncate(AnosDeLaborAcumulados)

                    ' Service shorter than one full year is looked up as one year, so the query
                    ' below asks for at least 1.
                    AnosDeLaborAcumulados = IIf(AnosDeLaborAcumulados <= 0, 1, AnosDeLaborAcumulados)

                    Dim totalDias As Double = 0.0#
                    ' Only the first row of the result is read, and a DBNull VACACIONES_DIF counts
                    ' as zero days. An empty table raises an error that the Catch reports, which
                    ' also skips the DVAC and concept 21 updates below.
                    Dim Diferencias As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AnosDeLaborAcumulados)

                    If Diferencias IsNot Nothing Then

                        Dim fila As DataRow = Diferencias.Rows(0)

                        totalDias = IIf(Not IsDBNull(fila("VACACIONES_DIF")), fila("VACACIONES_DIF"), 0)

                    End If

                    conceptos("20A").Cap1 = totalDias
                    ' Unlike the other branches, this one adds nothing to PGR1.
                    conceptos("20A").Total = totalDias * trabajador.SueldoDiario
                    conceptos("20A").Exento = 0
                    conceptos("20A").Gravado = conceptos("20A").Total - conceptos("20A").Exento

                End If

            End If

            ' DVAC receives 20A.Cap1 on every path. A captured entry that used Cap2 has Cap1 = 0,
            ' so DVAC becomes 0.
            mCONCEPTOS("DVAC").Total = conceptos("20A").Cap1

            ' DEFINIMOS SI SE COBRA LA PRIMA VACACIONAL AL PROCESO DE VACACIONES PROPORCIONALES
            If mCONCEPTOS("21").Cap3 = 0 And Not mCONCEPTOS("21").Capturado Then
                If mCONCEPTOS("21").Cap1 = 0 And Not mCONCEPTOS("21").Capturado Then
                    mCONCEPTOS("21").Cap1 = conceptos("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If


        Catch ex As Exception

            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)


        End Try


    End Function

    ''' <summary>
    ''' Pays the pending vacation balance as concept 20B. The days come from a captured Cap1, or,
    ''' when PagaVac is "SI", from the SALDO, PRESTACION and DURACION of the worker's row in
    ''' gdtVACACIONESSALDOS. Total is days × SueldoDiario and is all taxable, but unlike 20A it is
    ''' not added to PGR1. Example: SALDO 6 at SueldoDiario 400 gives 2400.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try

            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim finiquito As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO

            Dim rows As DataRow()
            Dim dias As Integer = 0
            Dim prestacion As Integer = 0
            Dim duracion As Integer = 0

            If conceptos("20B").Capturado Then

                ' CInt rounds to the nearest whole day with ties to even, so a Cap1 of 2.5 becomes
                ' 2 and 3.5 becomes 4.
                dias = CInt(conceptos("20B").Cap1)
            Else

                If finiquito.PagaVac = "SI" Then

                    ' Single quotes in the worker key are doubled so the DataTable.Select filter
                    ' stays a valid string literal. Only the first matching row is used.
                    rows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(finiquito.ClaveTrabajador, "'", "''") & "'")

                    If rows.Length > 0 Then


                        dias = rows(0).Item("SALDO")
                        prestacion = rows(0).Item("PRESTACION")
                        duracion = rows(0).Item("DURACION")

                        conceptos("20B").Cap1 = dias
                        conceptos("20B").Cap2 = prestacion
                        conceptos("20B").Cap3 = duracion

                    End If

                End If

            End If

            ' These writes run on every path. A captured entry therefore ends with Cap2 and Cap3
            ' set to zero, and a PagaVac other than SI, or a missing row, gives 0 days and a Total
            ' of 0.
            conceptos("20B").Cap1 = dias
            conceptos("20B").Cap2 = prestacion
            conceptos("20B").Cap3 = duracion
            conceptos("20B").Total = dias * trabajador.SueldoDiario
            conceptos("20B").Exento = 0.0#
            conceptos("20B").Gravado = conceptos("20B").Total


        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

#End Region

#Region "  PRIMA VACACIONAL "

    ''' <summary>
    ''' Routes the vacation premium. A captured concept 21, or one with Cap3, goes to
    ''' p_21_PRIMA_VACACIONAL_CAPTURADA_ after Cap2 is loaded from trabajador.f_pvaca; any other
    ''' case goes to p_21_PRIMA_VACACIONAL_PROPORCIONAL_. p_20A_VacacionesProporcion runs first in
    ''' ProcesarCalculoFiniquito and may already have marked 21 as captured, carrying the
    ''' proportional vacation days.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
        Dim periodo As CLS_PERIODO = mPERIODO
        Dim ConceptosAnual As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
        Try
            'definimos si se va a calcular como finiqutio capturado
            If (Conceptos("21").Capturado = True) Or (Conceptos("21").Cap3 <> 0) Then
                Conceptos("21").Cap2 = trabajador.f_pvaca
                '19/06/2020 AUTOMATIZACION DE FINIQUITOS
                p_21_PRIMA_VACACIONAL_CAPTURADA_(trabajador, periodo, Conceptos, ConceptosAnual)
                Exit Function
            Else
                ' el trabajador solo genera vacaciones proporcionales
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(trabajador, periodo, Conceptos, ConceptosAnual)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region "   OTRAS PERCEPCIONES   "

#Region "  PROPORCION DE AGUINALDO  "

    ''' <summary>
    ''' Year-end bonus for concept 30 and its exempt part EX30. A captured entry takes Cap1 or Cap2
    ''' as an amount. Otherwise, non-F09 keys prorate PrestacionAguinaldo over the days worked in
    ''' the termination year, and F09 reads a day count from FactoresDiferentes. The exempt ceiling
    ''' of 30 daily base units is reduced by the EX30 already accumulated in the year, and nothing
    ''' is added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Dim trabajador As CLS_TRABAJADOR
        Dim periodo As CLS_PERIODO
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim FechaInicial As Date
        Dim DiasTrabajados As Integer
        Dim DiasPropAguinaldo As Integer
        Dim PropAguinando As Double
        Dim TotalAguinaldo As Double

        Try

            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO


            '-------------------------------------------------
            'AGUINALDO PROPORCIONAL
            If conceptos("30").Capturado Then
                ' Here Cap1 is an amount, not a number of days, and it takes precedence over Cap2.
                If conceptos("30").Cap1 <> 0 Then
                    conceptos("30").Total = conceptos("30").Cap1
                ElseIf conceptos("30").Cap2 <> 0 Then
                    conceptos("30").Total = conceptos("30").Cap2
                Else
                    conceptos("30").Total = 0
                End If
            Else
                '------------------------------------------------
                '-- Definimos la fecha de inicio para el calculo
                '-- Debe determinar el numero de dias laborados en el año
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    ' The year starts on January 1 of the termination year.
                    FechaInicial = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    ' Workers hired during the termination year start counting at FechaIngreso
                    ' instead of January 1.
                    If mFINIQUITO.FechaIngreso >= FechaInicial Then
                        FechaInicial = mFINIQUITO.FechaIngreso
                    End If

                    '-- Obtenemos dias de ausentismo
                    Dim Ausentismos As DataTable = trabajador.GetAusentismos
                    '-- Definimos filtros para tabla de ausentismos
                    Dim filtro As String
                    Dim rows As DataRow()
                    Dim diasAus As Integer

                    ' Absence types F, P, X and S inside the window reduce the worked days, and
                    ' each matching row counts as one day. With no absence table, diasAus stays 0.
                    If Ausentismos IsNot Nothing Then

                        '-- Contamos las faltas:
                        filtro = "(fecha_ausentismo>=#" & Format(FechaInicial, "MM/dd/yyyy") & "#)" & _
                                        " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" & _
                                        " AND (tipo_ausentismo IN ('F','P','X','S'))"

                        rows = Ausentismos.Select(filtro)
                        diasAus = rows.Length

                    End If

                    '-- Calculamos el periodo
                    DiasTrabajados = DateDiff(DateInterval.Day, FechaInicial, mFINIQUITO.FechaBaja)
                    '-- Descontamos los dias con permiso sin Sueldo
                    DiasTrabajados = DiasTrabajados - diasAus
                    ' The +1 makes both ends count, and a termination before the window start
                    ' gives zero. Example in a non-leap year: January 1 to April 10 is 99 by
                    ' DateDiff, minus 2 absences is 97, and plus 1 is 98 days.
                    If mFINIQUITO.FechaBaja >= FechaInicial Then
                        DiasTrabajados = DiasTrabajados + 1
                    Else
                        DiasTrabajados = 0
                    End If

                    ' PROCESO DE PROPORCION DE AGUINALDO 
                    PropAguinando = trabajador.PrestacionAguinaldo / 365
                    DiasPropAguinaldo = DiasTrabajados
                    ' Example: PrestacionAguinaldo 15 and 98 days give 15 / 365 × 98 ≈ 4.027 days,
                    ' which at SueldoDiario 400 is about 1610.96. Cap1 keeps the day figure.
                    TotalAguinaldo = PropAguinando * DiasPropAguinaldo * trabajador.SueldoDiario
                    conceptos("30").Cap1 = PropAguinando * DiasPropAguinaldo
                    conceptos("30").Total = TotalAguinaldo

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    Dim AnosDeLaborAcumulados As Integer = 0

                    AnosDeLaborAcumulados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    AnosDeLaborAcumulados = AnosDeLaborAcumulados \ 365

                    'aqui quitamos los decimales
                    AnosDeLaborAcumulados = Decimal.Truncate(AnosDeLaborAcumulados)

                    ' As in 20A, less than one full year of service is looked up as one year.
                    AnosDeLaborAcumulados = IIf(AnosDeLaborAcumulados <= 0, 1, AnosDeLaborAcumulados)


                    DiasTrabajados = 0
                    Dim Diferencias As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AnosDeLaborAcumulados)

                    If Diferencias IsNot Nothing Then

                        Dim fila As DataRow = Diferencias.Rows(0)

                        ' The first row's AGUINALDO_DIF is the day count, or zero when it is
                        ' DBNull. An empty table raises an error that is caught below before the
                        ' exempt split runs.
                        DiasTrabajados = IIf(Not IsDBNull(fila("AGUINALDO_DIF")), fila("AGUINALDO_DIF"), 0)

                    End If

                    conceptos("30").Cap1 = DiasTrabajados
                    conceptos("30").Total = DiasTrabajados * trabajador.SueldoDiario

                End If
            End If

            '----------------------------------------------------------------------
            Dim Percepcion90 As Double  'Percepcion 90
            ' The ceiling starts at 30 daily base units, using UMA_Diario or SalarioMinimoDf
            ' according to Exento_UMA. The next lines take off what EX30 already accumulated this
            ' year and floor the result at zero.
            Percepcion90 = IIf(conceptos("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            '-- revisamos si hay aguinaldo exento gravado
            Percepcion90 = Percepcion90 - mANUALES("EX30").AcumuladoAnual
            Percepcion90 = IIf(Percepcion90 < 0, 0, Percepcion90)
            ' Example: base 100 gives 3000, and with 1000 already accumulated the ceiling is 2000.
            ' A Total of 1610.96 then falls in the second branch and is fully exempt, while a
            ' Total of 2500 splits into 2000 exempt and 500 taxable.
            If conceptos("30").Total > Percepcion90 And Percepcion90 > 0 Then
                conceptos("EX30").Total = Percepcion90
                conceptos("30").Exento = Percepcion90
                conceptos("30").Gravado = conceptos("30").Total - conceptos("30").Exento
            ElseIf conceptos("30").Total <= Percepcion90 And Percepcion90 > 0 Then
                conceptos("EX30").Total = conceptos("30").Total
                conceptos("30").Exento = conceptos("30").Total
                conceptos("30").Gravado = conceptos("30").Total - conceptos("30").Exento
            ElseIf Percepcion90 = 0 Then
                ' Once the year's exemption is used up, the whole bonus is taxable.
                conceptos("EX30").Total = 0
                conceptos("30").Exento = 0
                conceptos("30").Gravado = conceptos("30").Total - conceptos("30").Exento
            End If

        Catch ex As Exception

            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)

        End Try

    End Function

#End Region

#Region "  INDEMNIZACION  "

    ''' <summary>
    ''' Indemnity for concept 32. A captured entry is used only when the settlement key, compared
    ''' untrimmed, is not F05: Cap1 as days at SueldoDiario, otherwise Cap2 or Cap3 as an amount.
    ''' Otherwise the settlement's fields are tried in the order AntiguedadMonto,
    ''' IndemnizacionMeses, IndeminizacionDias, AntiguedadDias, and the first non-zero one wins.
    ''' Under F05 the daily rate is concept 32's Cap3 instead of SueldoDiario. Only Cap1 and Total
    ''' are set; the exempt and taxable parts are not computed in this method.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim concepto As CLS_CONCEPTO

            Conceptos = mCONCEPTOS
            concepto = Conceptos("32")

            '-------------------------------------------------
            'INDEMNIZACION OPCIONAL
            If concepto.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed amount is converted back into days for Cap1. An amount of 36000
                        ' at SueldoDiario 400 stores Cap1 = 90.
                        concepto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        concepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each, so 3 months at SueldoDiario 400 give Cap1
                        ' = 90 and Total = 36000. When every field is zero, Cap1 and Total keep
                        ' their earlier values.
                        concepto.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        concepto.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        concepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        concepto.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        concepto.Cap1 = mFINIQUITO.AntiguedadDias
                        concepto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else

                    ' Under F05 the same order applies, but concept 32's Cap3 is the daily rate,
                    ' so Cap3 must already hold a value. For example, 90 days with Cap3 500 give
                    ' 45000.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then

                        concepto.Cap1 = mFINIQUITO.AntiguedadMonto / concepto.Cap3
                        concepto.Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then

                        concepto.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        concepto.Total = (mFINIQUITO.IndemnizacionMeses * 30) * concepto.Cap3

                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                        concepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        concepto.Total = mFINIQUITO.IndeminizacionDias * concepto.Cap3

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then

                        concepto.Cap1 = mFINIQUITO.AntiguedadDias
                        concepto.Total = mFINIQUITO.AntiguedadDias * concepto.Cap3

                    End If

                End If

            End If

        Catch ex As Exception

            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)


        End Try

    End Function


    '-- Indemnizacion de 20 dias por años laborados
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Concept 32A is added to PGR3 and treated as entirely taxable. A captured entry takes
        ' Cap1 or Cap2 as an amount. Uncaptured, the F03 rule and the rule for
        ' mTRABAJADOR.Antiguedad of 15 or more compute the same formula, and the second overwrites
        ' the first when both hold. When neither holds, Total keeps its earlier value and is still
        ' added to PGR3.
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim indemnizacion As Double
        Dim mitad As Double
        Try
            indemnizacion = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS("32A").Capturado Then
                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else


                'Proceso temporal para subsanar proceso incorrecto para indemnizacion de 20 dias por año
                '--------------

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    'Para el calculo cuando su finiquito es indemnizacion por 3 meses, pero solo descuenta por fallecimiento, al dividir deja decimales, y solo
                    'descuenta el entero
                    '------
                    mitad = mFINIQUITO.AntiguedadDias
                    ' mitad is service in years, from AntiguedadDias / 365. A fractional part of
                    ' 0.49 or more rounds up to the next whole year, and anything less keeps the
                    ' fraction. Example: 3830 days give 10.493, which becomes 11, while 3800 days
                    ' give 10.411, which stays 10.411.
                    mitad = mitad / 365

                    If mitad - Decimal.Truncate(mitad) >= 0.49 Then
                        mitad = Decimal.Add(Decimal.Truncate(mitad), 1)
                    Else
                        mitad = mFINIQUITO.AntiguedadDias
                        mitad = mitad / 365
                    End If

                    ' Cap1 is mitad times the worker's Antiguedad expressed in days (Antiguedad ×
                    ' 365), and Total prices those days at SueldoDiario.
                    mCONCEPTOS("32A").Cap1 = mitad * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1

                End If

                ' solo calculo la indemnizacion de 20 dias por año si el trabajorbro tiene mas de 15 años laborando
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mitad = mFINIQUITO.AntiguedadDias
                    mitad = mitad / 365

                    ' Same rounding rule as the F03 block above.
                    If mitad - Decimal.Truncate(mitad) >= 0.49 Then
                        mitad = Decimal.Add(Decimal.Truncate(mitad), 1)
                    Else
                        mitad = mFINIQUITO.AntiguedadDias
                        mitad = mitad / 365
                    End If
                    mCONCEPTOS("32A").Cap1 = mitad * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If

            ' The addition to PGR3 runs on every path, including a captured entry.
            Conceptos("PGR3").Total += Conceptos("32A").Total
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured 32B gets a value, taken from Cap1. Otherwise Total is left untouched, and no
    ''' exempt or taxable split is made either way.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("32B").Capturado Then
                Conceptos("32B").Total = Conceptos("32B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "   PRIMA DE ANTIGUEDAD   "

    ''' <summary>
    ''' Seniority premium for concept 33. The daily rate is SueldoDiario capped at twice the daily
    ''' base (UMA_Diario when AplicaUma is SI, otherwise SalarioMinimoDf). A captured Cap1 is priced
    ''' as days at that rate, and Cap2 is an amount. Uncaptured, the F03 rule and the rule for 15 or
    ''' more years use the same formula, and the second overwrites the first when both apply. When
    ''' neither applies, Total is not touched.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try

            Dim Salario90, Antiguedad, mitad As Double

            '-------------------------------------------------
            'PRIMA DE ANTIGUEDAD opcional
            Salario90 = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Example: a base of 100 caps the rate at 200, so SueldoDiario 400 prices each
                    ' day at 200 while SueldoDiario 150 keeps 150.
                    If mTRABAJADOR.SueldoDiario > (Salario90 * 2) Then
                        mCONCEPTOS("33").Total = (Salario90 * 2) * mCONCEPTOS("33").Cap1
                    Else
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("33").Cap1
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else

                'Proceso temporal para subsanar proceso incorrecto para indemnizacion de prima de antiguedad
                '--------------

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    'Incidencia 7142
                    'Para el calculo en un finiquito por fallecimiento, cuando la antigüedad termina en x.4999
                    'la formula esta usando solo el entero, por lo cual no suma 1 al saldo de la antigüedad en
                    'base a las reglas de regondeo
                    '------------------------------------------------------------------------------------------
                    Antiguedad = mFINIQUITO.Antiguedad
                    ' Years come from mFINIQUITO.Antiguedad. A fraction of 0.49 or more rounds up
                    ' and anything less is cut off, unlike 32A, which keeps the fraction. For
                    ' example, 16.5 becomes 17 and 16.3 becomes 16.
                    If Antiguedad - Decimal.Truncate(Antiguedad) >= 0.49 Then
                        Antiguedad = Decimal.Add(Decimal.Truncate(Antiguedad), 1)
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If
                    If mTRABAJADOR.SueldoDiario > (Salario90 * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Total is the capped rate × PrimaAntiguedad days per year × the rounded
                        ' years, and Cap1 keeps PrimaAntiguedad. Example: a rate of 200,
                        ' PrimaAntiguedad 12 and 17 years give 40800.
                        mCONCEPTOS("33").Total = Salario90 * 2 * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If

                End If

                '-- Solo calculo la prima de antiguedad cuando el trabajador tiene 15 años cumplidos o mas
                If mTRABAJADOR.Antiguedad >= 15 Then
                    ' The threshold reads the worker's Antiguedad, while the years in the formula
                    ' come from the settlement's Antiguedad.
                    Antiguedad = mFINIQUITO.Antiguedad
                    If Antiguedad - Decimal.Truncate(Antiguedad) >= 0.49 Then
                        Antiguedad = Decimal.Add(Decimal.Truncate(Antiguedad), 1)
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If
                    If mTRABAJADOR.SueldoDiario > (Salario90 * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = Salario90 * 2 * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "  EXENTOS POR INDEMNIZACION  "

#End Region

#End Region

#Region "   OTROS PAGOS   "

#Region "   PREMIO PUNTUALIDAD   "


    ''' <summary>
    ''' A captured 40B takes Cap1 as its amount. Otherwise Total keeps whatever an earlier step
    ''' wrote, such as the copy made by p_41C_PREMIO_ASISTENCIA_CC_FIN_. Either way the total is
    ''' added to PGR1 as fully taxable. ProcesarCalculoFiniquito calls p_40_PremioPuntualidad rather
    ''' than this method.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR

            If conceptos("40B").Capturado Then      '  Sólo abonos
                '---- PREMIO DE PUNTUALIDAD
                conceptos("40B").Total = conceptos("40B").Cap1
            End If

            conceptos("PGR1").Total += conceptos("40B").Total
            conceptos("40B").Exento = 0
            conceptos("40B").Gravado = conceptos("40B").Total - conceptos("40B").Exento


        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "    PREMIO DE ASISTENCIA   "

    ''' <summary>
    ''' A captured 41A takes Cap2 in preference to Cap1 and copies the result into 53E. The total,
    ''' captured or not, is then added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                   mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   mSALDOS As CLS_SALDOS_COLLECTION,
                                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR

            If conceptos("41A").Capturado Then
                If conceptos("41A").Cap2 <> 0 Then
                    conceptos("41A").Total = conceptos("41A").Cap2
                Else
                    conceptos("41A").Total = conceptos("41A").Cap1
                End If
                conceptos("53E").Total = conceptos("41A").Total
            End If

            conceptos("PGR1").Total += conceptos("41A").Total
            conceptos("41A").Exento = 0
            conceptos("41A").Gravado = conceptos("41A").Total - conceptos("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function

    '-- Premio de asistencia que se calcula por el mismo sueldo de la nomina capturada
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR

            If conceptos("41C").Capturado Then
                ' Cap1 is a day count priced at SueldoDiario, so 2 days at 400 give 800. The same
                ' amount is written into 40B as fully taxable, and 41C itself is then added to
                ' PGR1.
                conceptos("41C").Total = conceptos("41C").Cap1 * trabajador.SueldoDiario
                conceptos("40B").Total = conceptos("41C").Total
                conceptos("40B").Exento = 0
                conceptos("40B").Gravado = conceptos("40B").Total - conceptos("40B").Exento
                '-- Se agrego este calculo 25/05/2011
                '-- Ya que se estaba omitiendo en la expresion final  
            End If

            conceptos("PGR1").Total += conceptos("41C").Total
            conceptos("41C").Exento = 0
            conceptos("41C").Gravado = conceptos("41C").Total - conceptos("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "   LIQUIDACION DEL FONDO DE AHORRO  "

    ''' <summary>
    ''' Settles the worker side of the savings fund as concept 44, fully exempt. A captured entry
    ''' takes the first non-zero Cap. Otherwise the saldo 54 balance plus the current contribution
    ''' in concept 42 is paid, so p_42_FondoAhorro must run first. EX44 is assigned rather than
    ''' added to, so this method must run before p_44A_LiquidacionFondoAhorroEmpresa. Example: a
    ''' balance of 5000 and 42 of 500 give Total, Exento and EX44 of 5500.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                                          mPERIODO As CLS_PERIODO,
                                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim saldos As CLS_SALDOS_COLLECTION = mSALDOS

            '-------------------------------------------------
            'Liquidación del Fondo de Ahorro Trabajador Acumulado
            If conceptos("44").Capturado Then
                If conceptos("44").Cap1 <> 0 Then
                    conceptos("44").Total = conceptos("44").Cap1
                ElseIf conceptos("44").Cap2 <> 0 Then
                    conceptos("44").Total = conceptos("44").Cap2
                ElseIf conceptos("44").Cap3 <> 0 Then
                    conceptos("44").Total = conceptos("44").Cap3
                Else
                    conceptos("44").Total = 0
                End If
                conceptos("44").Exento = conceptos("44").Total
                conceptos("EX44").Total = conceptos("44").Exento
            Else
                If saldos("54") IsNot Nothing Then
                    conceptos("44").Total = saldos("54").Saldo
                    conceptos("44").Exento = saldos("54").Saldo
                End If
                ' Concept 42 is added even when there is no 54 balance, on top of whatever Total
                ' and Exento held before.
                conceptos("44").Total = conceptos("44").Total + conceptos("42").Total
                conceptos("44").Exento = conceptos("44").Exento + conceptos("42").Total
                conceptos("EX44").Total = conceptos("44").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Company side of the savings fund, concept 44A, built the same way from the saldo 54A balance
    ''' plus concept 42 and fully exempt. Its exempt amount is added to EX44. With EX44 at 5500 from
    ''' concept 44 and a 54A balance of 4500 plus 500, EX44 ends at 10500.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
                                                        mPERIODO As CLS_PERIODO,
                                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim saldos As CLS_SALDOS_COLLECTION = mSALDOS

            '-------------------------------------------------

            'LIQUIDACION DEL FONDO DE AHORRO EMPRESA ACUMULADO (Objetos de impuesto)
            If conceptos("44A").Capturado Then
                If conceptos("44A").Cap1 <> 0 Then
                    conceptos("44A").Total = conceptos("44A").Cap1
                ElseIf conceptos("44A").Cap2 <> 0 Then
                    conceptos("44A").Total = conceptos("44A").Cap2
                ElseIf conceptos("44A").Cap3 <> 0 Then
                    conceptos("44A").Total = conceptos("44A").Cap3
                Else
                    conceptos("44A").Total = 0
                End If
                conceptos("44A").Exento = conceptos("44A").Total
                conceptos("EX44").Total = conceptos("EX44").Total + conceptos("44A").Exento

            Else
                If saldos("54A") IsNot Nothing Then
                    conceptos("44A").Total = saldos("54A").Saldo
                    conceptos("44A").Exento = saldos("54A").Saldo
                End If
                conceptos("44A").Total = conceptos("44A").Total + conceptos("42").Total
                conceptos("44A").Exento = conceptos("44A").Exento + conceptos("42").Total
                conceptos("EX44").Total = conceptos("EX44").Total + conceptos("44A").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

#End Region

#Region "    VALES DE DESPENSA    "

    '-- Incidencia 4968
    '-- Regla de cobro de vales proporcionales a los dias de nomina
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  mSALDOS As CLS_SALDOS_COLLECTION,
                                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Grocery vouchers for concept 45, with the exempt and taxable split recorded on EX49 and
        ' concept 49. The day base is DNOM when set, otherwise DVIG, plus SEPD and DPEND. The
        ' exempt limit is one daily base unit per day. The taxable excess goes to PGR1 and the
        ' exempt part to EXEN.
        Dim trabajador As CLS_TRABAJADORc
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Dim Anuales As CLS_COLLECTION_CONCEPTOS


        Try
            periodo = mPERIODO
            trabajador = mTRABAJADOR
            conceptos = mCONCEPTOS
            Anuales = mANUALES

            Dim DiasTrab As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(trabajador.Clave.Trim, periodo.Ejercicio, periodo.MesAcumula)
            DiasTrab = DiasTrab + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(trabajador.Clave.Trim, periodo.Ejercicio, periodo.MesAcumula)

            Dim NDias As Integer
            ' DNOM wins whenever it is non-zero, and DVIG is used only when DNOM is zero. With
            ' both at zero, NDias starts at 0.
            If conceptos("DVIG").Total <> 0 And conceptos("DNOM").Total = 0 Then
                NDias = conceptos("DVIG").Total
            ElseIf conceptos("DVIG").Total = 0 And conceptos("DNOM").Total <> 0 Then
                NDias = conceptos("DNOM").Total
            ElseIf conceptos("DVIG").Total <> 0 And conceptos("DNOM").Total <> 0 Then
                NDias = conceptos("DNOM").Total
            End If

            ' NDias is an Integer, so a fractional sum is rounded when stored, with ties to even.
            NDias = NDias + conceptos("SEPD").Total + conceptos("DPEND").Total

            Dim ExentoSMDF As Double = IIf(conceptos("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Exento As Double = ExentoSMDF * 30
            ' ExentoSMDF × 30 / 30 × NDias is one base unit per day, so a base of 100 and 15 days
            ' allow 1500.
            Exento = (Exento / 30) * NDias


            Dim SDI As Double
            Dim Percepcion45 As Double = 0
            conceptos("45").Total = Percepcion45

            If conceptos("45").Capturado Then
                Percepcion45 = conceptos("45").Cap1
            Else
                ' The rate is ValesDespensaSp when TipoTrabajador starts with S and
                ' ValesDespensaCp otherwise, applied as SueldoDiario × NDias × rate. A captured
                ' entry uses Cap1 as the amount instead.
                If Mid(trabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                    SDI = gPARAMS02.ValesDespensaSp
                Else
                    SDI = gPARAMS02.ValesDespensaCp
                End If
                Percepcion45 = trabajador.SueldoDiario * NDias * SDI
            End If

            conceptos("45").Total = Percepcion45
            ' The exempt split runs only for a non-zero amount with a zero Cap2. In any other case
            ' EX49, EXEN and PGR1 are untouched.
            If Percepcion45 <> 0 And conceptos("45").Cap2 = 0 Then
                If Exento > 0 Then
                    If Percepcion45 + Anuales("45").AcumuladoMensual > Exento Then Percepcion45 = Exento
                End If

                If Percepcion45 - Decimal.Truncate(Percepcion45) > 0.5 Then
                    Percepcion45 = Decimal.Add(Decimal.Truncate(Percepcion45), 1)
                Else
                    Percepcion45 = Decimal.Truncate(Percepcion45)
                End If
                ' The exempt part is the whole Total while Total plus this month's accumulated 45
                ' stays within the limit; otherwise it is what is left of the limit, never below
                ' zero. Example: a limit of 1500, Total 2000 and nothing accumulated give 1500
                ' exempt and 500 to PGR1. With 1600 already accumulated, the exempt part is 0 and
                ' all 2000 go to PGR1.
                Dim ExentoTem As Double = IIf(conceptos("45").Total + Anuales("45").AcumuladoMensual <= Exento, conceptos("45").Total, Math.Max(0, Exento - Anuales("45").AcumuladoMensual))
                conceptos("EX49").Total = ExentoTem
                conceptos("EXEN").Total += conceptos("EX49").Total
                conceptos("PGR1").Total = conceptos("PGR1").Total + (conceptos("45").Total - conceptos("EX49").Total)
                conceptos("49").Exento = ExentoTem
                conceptos("49").Gravado = conceptos("49").Total - conceptos("49").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & trabajador.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Voucher complement for concept 45A, reset to zero and fully taxable. Only a captured entry
    ''' produces an amount: Cap2 as a fixed value, or Cap1 as a monthly amount prorated over the
    ''' payroll days. The prorated amount is capped at 30 daily base units rounded to a whole
    ''' number. The result is added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                   mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   mSALDOS As CLS_SALDOS_COLLECTION,
                                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            Dim anuales As CLS_COLLECTION_CONCEPTOS
            Dim periodo As CLS_PERIODO

            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            anuales = mANUALES
            periodo = mPERIODO

            conceptos("45A").Total = 0
            trabajador.LoadKardexBasico()

            Dim DiasDelMes As Double = DateTime.DaysInMonth(Year(periodo.FechaInicial), Month(periodo.FechaInicial))
            Dim DiasNomina As Double
            Dim DiasAcumulados As Double
            Dim TotalDias As Double

            ' Payroll days = DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, where DVAC holds the
            ' vacation days stored by p_20A_VacacionesProporcion.
            DiasNomina = conceptos("DVIG").Total + conceptos("DVAC").Total + conceptos("SEPD").Total + conceptos("DPEND").Total
            DiasNomina = DiasNomina - conceptos("DAUS").Total
            DiasNomina = DiasNomina + conceptos("DIASO").Total


            DiasAcumulados = anuales("DVIG").AcumuladoMensual + anuales("DVAC").AcumuladoMensual + anuales("SEPD").AcumuladoMensual + anuales("DPEND").AcumuladoMensual
            DiasAcumulados = DiasAcumulados - anuales("DAUS").AcumuladoMensual
            DiasAcumulados = DiasAcumulados + anuales("DIASO").AcumuladoMensual

            TotalDias = DiasNomina + DiasAcumulados

            ' UMA_Diario is used when AplicaUma is SI, otherwise SalarioMinimoDf.
            Dim sEXENTO As Double = IIf(conceptos("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim TotalVales45A As Double = sEXENTO * 30
            ' Math.Round rounds half to even, so a ceiling of 3000.5 becomes 3000.
            TotalVales45A = Math.Round(TotalVales45A, 0)


            If conceptos("45A").Capturado Then
                If conceptos("45A").Cap2 <> 0 Then
                    conceptos("45A").Total = conceptos("45A").Cap2
                Else
                    ' Example: Cap1 900 over 20 payroll days gives 900 / 30 × 20 = 600, which is
                    ' below a 3000 ceiling.
                    conceptos("45A").Total = (conceptos("45A").Cap1 / 30) * DiasNomina
                    If conceptos("45A").Total > TotalVales45A Then
                        conceptos("45A").Total = TotalVales45A
                    End If
                End If
            Else
            End If

            conceptos("PGR1").Total += conceptos("45A").Total
            conceptos("45A").Exento = 0
            conceptos("45A").Gravado = conceptos("45A").Total - conceptos("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

#End Region

#Region "   CAJA DE AHORRO   "

    ''' <summary>
    ''' Savings box payout for concept 49Y. A captured entry takes the first non-zero Cap; otherwise
    ''' the saldo 64 balance is used when one exists. No exempt or taxable split is made here.
    ''' ProcesarCalculoFiniquito calls p_49Z_LiquidacionInteresesCaja just before this method.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim Conceptos As CLS_CONCEPTO = mCONCEPTOS("49Y")
            Dim ConceptosTemp As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos.Capturado Then
                If Conceptos.Cap1 <> 0 Then
                    Conceptos.Total = Conceptos.Cap1
                ElseIf Conceptos.Cap2 <> 0 Then
                    Conceptos.Total = Conceptos.Cap2
                ElseIf Conceptos.Cap3 <> 0 Then
                    Conceptos.Total = Conceptos.Cap3
                Else
                    Conceptos.Total = 0
                End If
            Else
                If mSALDOS("64") IsNot Nothing Then Conceptos.Total = mSALDOS("64").Saldo
            End If


        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Interest on the savings box, concept 49Z. Only a captured entry sets Total, from the first
    ''' non-zero Cap; otherwise Total is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc,
                                                   mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   mSALDOS As CLS_SALDOS_COLLECTION)

        Try


            Dim Conceptos As CLS_CONCEPTO = mCONCEPTOS("49Z")
            Dim ConceptosTemp As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos.Capturado Then
                If Conceptos.Cap1 <> 0 Then
                    Conceptos.Total = Conceptos.Cap1
                ElseIf Conceptos.Cap2 <> 0 Then
                    Conceptos.Total = Conceptos.Cap2
                ElseIf Conceptos.Cap3 <> 0 Then
                    Conceptos.Total = Conceptos.Cap3
                Else
                    Conceptos.Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function


#End Region

#End Region

#Region "   RETENCIONES  "

#Region "   IMPUESTO SOBRE LA RENTA   "

    ''' <summary>
    ''' Overridable hook for income tax on the settlement. All the work is done by
    ''' CalculaISRFiniquitoIncisoC, which receives AplicaPagoSubs from the caller.
    ''' ProcesarCalculoFiniquito runs it after the PERC, EXEN and PGR1 totalling steps.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                   mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   AplicaPagoSubs As Boolean)

        Try

            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception


            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)

        End Try

    End Function


#End Region

#Region "   VALES DE DESPENSA   "

    ''' <summary>
    ''' Deduction 53 is the captured Cap1 or, otherwise, the voucher earning 45 computed earlier,
    ''' with a negative 45 giving zero. It must therefore run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If conceptos("53").Capturado Then
                conceptos("53").Total = conceptos("53").Cap1
            Else
                If conceptos("45").Total < 0 Then
                    conceptos("53").Total = 0
                Else
                    conceptos("53").Total = conceptos("45").Total
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "   PRESTAMO DE FONACOT POR QUINCENA "

#End Region

#Region "   DEVOLUCION DEL FONDO DE AHORRO   "

    ''' <summary>
    ''' Refund of the savings fund as deduction 54B. A captured entry takes the first non-zero Cap.
    ''' Otherwise, and only when a saldo 54 balance exists, the amount is 54 + 54A (zero if missing)
    ''' + twice concept 42 − the 54B amount accumulated this year. Example: 5000 + 5000 + 2 × 500 −
    ''' 1000 = 10000. Without a 54 balance, Total keeps its earlier value even if 54A exists.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                                   mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim Anuales As Double = mANUALES("54B").AcumuladoAnual
            Dim Conceptos As CLS_CONCEPTO = mCONCEPTOS("54B")
            Dim ConceptosTemp As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '----------------------------------------------------
            '----- DEVOLUCION DEL FONDO DE AHORRO ACUMULADO
            If Conceptos.Capturado Then
                If Conceptos.Cap1 <> 0 Then
                    Conceptos.Total = Conceptos.Cap1
                ElseIf Conceptos.Cap2 <> 0 Then
                    Conceptos.Total = Conceptos.Cap2
                ElseIf Conceptos.Cap3 <> 0 Then
                    Conceptos.Total = Conceptos.Cap3
                Else
                    Conceptos.Total = 0
                End If
            Else
                If mSALDOS("54") IsNot Nothing Then
                    Conceptos.Total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + ConceptosTemp("42").Total * 2 - Anuales
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

#End Region

#Region "   PAGO DE PENSION ALIMENTICIA   "

#End Region

#Region "   CREDITO DE INFONAVIT   "

#End Region

#Region "   CUOTA SINDICAL: 2%    "


    ''' <summary>
    ''' Union dues, deduction 58, reset to zero first, and a captured Cap1 wins. Otherwise, and only
    ''' with a non-zero DVIG, a fixed CuotaSindicalMonto applies when the long condition holds.
    ''' Failing that, workers with CategoriaFactor S pay 3% of SueldoDiario per day over DVIG +
    ''' DPEND − DAUS. Example: SueldoDiario 400 and 14 days give 168.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Dim trabajador As CLS_TRABAJADORc
        Dim anuales As CLS_COLLECTION_CONCEPTOS
        Dim NDias As Double
        Dim Salario90 As Double

        Try
            conceptos = mCONCEPTOS
            periodo = mPERIODO
            trabajador = mTRABAJADOR
            anuales = mANUALES

            '-------------------------------------------------
            'CUOTA SINDICAL
            Salario90 = IIf(conceptos("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            conceptos("58").Total = 0
            If conceptos("58").Capturado Then
                conceptos("58").Total = conceptos("58").Cap1
            Else
                If conceptos("DVIG").Total <> 0 Then
                    ' And binds tighter than Or in Visual Basic, so the fixed amount applies in
                    ' two cases. The first is CategoriaFactor S with a non-zero amount and a
                    ' company key outside the listed ones. The second, on its own, is company key
                    ' 005 with a branch key other than 005.
                    If trabajador.CategoriaFactor.Trim = "S" And _
                    gPARAMS02.CuotaSindicalMonto <> 0 And _
                    (trabajador.ClaveCompania.Trim <> "001" And _
                    trabajador.ClaveCompania.Trim <> "002" And _
                    trabajador.ClaveCompania.Trim <> "003" And _
                    trabajador.ClaveCompania.Trim <> "004" And _
                    trabajador.ClaveCompania.Trim <> "006" And _
                    trabajador.ClaveCompania.Trim <> "012" And _
                    trabajador.ClaveCompania.Trim <> "009") Or _
                    (trabajador.ClaveCompania.Trim = "005" And _
                    trabajador.ClaveSucursal.Trim <> "005") Then
                        conceptos("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If trabajador.CategoriaFactor.Trim = "S" Then
                            NDias = (conceptos("DVIG").Total + conceptos("DPEND").Total - conceptos("DAUS").Total)
                            conceptos("58").Total = trabajador.SueldoDiario * 0.03 * NDias
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction 58A applies only to company keys 009 and 012, workers with CategoriaFactor S, and
    ''' at least one payroll day in DNOM. A captured Cap1 is taken as is. Otherwise the deduction
    ''' tops the month's accumulated 58A up to 69, so with 40 already deducted it takes 29. At 69 or
    ''' more, Total is left unchanged rather than zeroed.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim anuales As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Dim trabajador As CLS_TRABAJADORc

        Try
            conceptos = mCONCEPTOS
            anuales = mANUALES
            periodo = mPERIODO
            trabajador = mTRABAJADOR

            '-------------------------------------------------
            'SEGURO DE VIDA CROC 

            If trabajador.ClaveCompania.Trim = "009" Or _
               trabajador.ClaveCompania.Trim = "012" Then
                If trabajador.CategoriaFactor.Trim = "S" And _
                    conceptos("DNOM").Total >= 1 Then
                    If conceptos("58A").Capturado Then
                        conceptos("58A").Total = conceptos("58A").Cap1
                    Else
                        If anuales("58A").AcumuladoMensual < 69 Then
                            conceptos("58A").Total = 69 - anuales("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same gating and top-up rule as 58A, with a monthly target of 5. With 2 already deducted this
    ''' month, the deduction is 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                         mPERIODO As CLS_PERIODO,
                                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim anuales As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Dim trabajador As CLS_TRABAJADORc

        Try
            conceptos = mCONCEPTOS
            anuales = mANUALES
            periodo = mPERIODO
            trabajador = mTRABAJADOR

            '-------------------------------------------------
            'OTROS DESCUENTOS SINDICALES

            If trabajador.ClaveCompania.Trim = "009" Or _
               trabajador.ClaveCompania.Trim = "012" Then
                If trabajador.CategoriaFactor.Trim = "S" And _
                    conceptos("DNOM").Total >= 1 Then
                    If conceptos("58B").Capturado Then
                        conceptos("58B").Total = conceptos("58B").Cap1
                    Else
                        If anuales("58B").AcumuladoMensual < 5 Then
                            conceptos("58B").Total = 5 - anuales("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "  COMEDOR DE EMPLEADOS      "

#End Region

#Region "  ANTICIPO DE SUELDO      "

#End Region

#Region "   SEGURO DE VIVIENDA    "

    ''' <summary>
    ''' Housing insurance, deduction 66, applies only while the credit deduction 56 has a non-zero
    ''' Total; otherwise it is zeroed. A captured entry takes the first non-zero Cap, and all zero
    ''' gives zero. Uncaptured, it covers what the bimonthly accumulated 66 still lacks of
    ''' PolizaSeguroInfonavit: a policy of 15 with 10 accumulated gives 5, and full coverage gives
    ''' 0. ProcesarCalculoFiniquito calls it, and d_56_CreditoInfonavit before it, only when DVIG is
    ''' positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim anuales As CLS_COLLECTION_CONCEPTOS

            trabajador = mTRABAJADOR
            periodo = mPERIODO
            conceptos = mCONCEPTOS
            anuales = mANUALES


            ' SEGURO DE VIVIENDA ( SE TRATA DE UN CREDITO )

            If conceptos("56").Total <> 0 Then       'Sólo si está vigente

                If conceptos("66").Capturado Then
                    If conceptos("66").Cap1 <> 0 Then
                        conceptos("66").Total = conceptos("66").Cap1
                    ElseIf conceptos("66").Cap2 <> 0 Then
                        conceptos("66").Total = conceptos("66").Cap2
                    ElseIf conceptos("66").Cap3 <> 0 Then
                        conceptos("66").Total = conceptos("66").Cap3
                    Else
                        conceptos("66").Total = conceptos("66").Cap1
                    End If
                Else
                    If anuales("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then       'Sólo si no hay acumulado
                        conceptos("66").Total = gPARAMS02.PolizaSeguroInfonavit - anuales("66").AcumuladoBimestral
                    Else
                        conceptos("66").Total = 0
                    End If
                End If
            Else
                conceptos("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "   SOBREGIRO     "

    ''' <summary>
    ''' Only a captured 99 gets a Total, taken from Cap1; otherwise Total is left untouched.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO

        Try
            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO

            If conceptos("99").Capturado Then
                conceptos("99").Total = conceptos("99").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function

#End Region

#End Region

#Region "  OTROS CONCEPTOS    "

#Region "  DÍAS DE INCAPACIDAD E.G.   "

    ''' <summary>
    ''' Counts sick-leave days (absence type I) for DINCAP unless the concept is captured.
    ''' TipoCorteIncapacidades A uses the period's cut dates, and any other value uses its calendar
    ''' dates. Each matching absence row counts as one day, and with no absence table the count is
    ''' zero.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                              mPERIODO As CLS_PERIODO,
                                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim trabajador As CLS_TRABAJADORc
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Dim NREG, NDIAnormales As Integer

        Try

            trabajador = mTRABAJADOR
            conceptos = mCONCEPTOS
            periodo = mPERIODO
            NREG = 0
            NDIAnormales = 0


            '-------------------------------------------------
            'DIAS DE INCAPACIDAD E.G.
            Dim iLimiteInferior, iLimiteSuperior As Date
            Dim Ausentismos As DataTable
            Dim filtro As String
            Dim rows As DataRow()
            Dim diasIncapacidad As Integer = 0


            If conceptos("DINCAP").Capturado Then
                conceptos("DINCAP").Total = conceptos("DINCAP").Cap1
            Else

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    iLimiteInferior = periodo.FechaCorteInicial
                    iLimiteSuperior = periodo.FechaCorteFinal
                Else
                    iLimiteInferior = periodo.FechaInicial
                    iLimiteSuperior = periodo.FechaFinal
                End If

                ' A last movement inside the window moves its start. With a window of March 1 to
                ' 15 and FechaUltimoMov on March 10, only March 10 to 15 is counted.
                If trabajador.FechaUltimoMov >= iLimiteInferior And trabajador.FechaUltimoMov <= iLimiteSuperior Then
                    iLimiteInferior = trabajador.FechaUltimoMov
                End If

                Ausentismos = trabajador.GetAusentismos
                If Ausentismos IsNot Nothing Then
                    filtro = "(fecha_ausentismo>=#" & Format(iLimiteInferior, "MM/dd/yyyy") & "#)" & _
                                    " AND (fecha_ausentismo<=#" & Format(iLimiteSuperior, "MM/dd/yyyy") & "#)" & _
                                    " AND (tipo_ausentismo IN ('I'))"
                    rows = Ausentismos.Select(filtro)
                    diasIncapacidad = rows.Length
                End If

                conceptos("DINCAP").Total = diasIncapacidad

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

#End Region

#Region "   FALTAS INJUSTIFICADAS   "

    ''' <summary>
    ''' Unjustified absences for DIASF. A captured Cap1 is used; otherwise the count runs only when
    ''' PagoVigencia is NO, and in any other case Total is left as it was. The count is the number
    ''' of gdtFALTAS rows whose cve146 equals the worker key, and it is written to both Cap1 and
    ''' Total.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                                   mPERIODO As CLS_PERIODO,
                                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim NDIAS As Integer = 0

            '-------------------------------------------------
            'FALTAS INJUSTIFICADAS
            If conceptos("DIASF").Capturado Then
                conceptos("DIASF").Total = conceptos("DIASF").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim iLimiteInferior, iLimiteSuperior As Date
                Dim filtro As String
                Dim rows As DataRow()

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    iLimiteInferior = periodo.FechaCorteInicial
                    iLimiteSuperior = periodo.FechaCorteFinal
                Else
                    iLimiteInferior = periodo.FechaInicial
                    iLimiteSuperior = periodo.FechaFinal
                End If

                If trabajador.FechaUltimoMov >= iLimiteInferior And trabajador.FechaUltimoMov <= iLimiteSuperior Then
                    iLimiteInferior = trabajador.FechaUltimoMov
                End If

                ' Quotes in the worker key are doubled so the filter literal stays valid.
                filtro = "(cve146='" & trabajador.Clave.Trim.Replace("'", "''") & "')"
                rows = gdtFALTAS.Select(filtro)
                NDIAS = rows.Length

                ' Payroll type 1 is capped at 6. For example, 8 rows give 6 on type 1, while the
                ' same 8 stay 8 on any other type.
                If trabajador.ClaveTipoNomina.Trim = "1" And NDIAS > 6 Then
                    NDIAS = 6
                End If

                conceptos("DIASF").Cap1 = NDIAS
                conceptos("DIASF").Total = NDIAS

            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try

    End Function

#End Region

#Region "   DÍAS INSCRITOS     "

    ''' <summary>
    ''' Days worked for DVIG, net of the vacation days already in DVAC. A non-zero Cap1 or a capture
    ''' sets the value directly. Otherwise, with PagoConfianza on, a TipoTrabajador other than SA
    ''' and a month-closing period, the count is limited to 15 for periods of 15 or more days. Every
    ''' other case gives DiasTrabajados − DVAC.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION,
                                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim trabajador As CLS_TRABAJADORc
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Dim NDias As Integer = 0

        Try

            trabajador = mTRABAJADOR
            periodo = mPERIODO
            conceptos = mCONCEPTOS


            '-------------------------------------------------
            'DIAS TRABAJADODS
            If conceptos("DVIG").Cap1 <> 0 Or conceptos("DVIG").Capturado Then
                conceptos("DVIG").Total = conceptos("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    ' Example for the limit: 16 days worked in a 16-day period with 3 vacation
                    ' days gives 15 − 3 = 12. Without the limit it would give 13.
                    If trabajador.TipoTrabajador.Trim <> "SA" And periodo.IsMesFin Then
                        If periodo.Dias >= 15 And trabajador.DiasTrabajados > 15 Then
                            conceptos("DVIG").Total = 15 - conceptos("DVAC").Total
                        Else
                            conceptos("DVIG").Total = trabajador.DiasTrabajados - conceptos("DVAC").Total
                        End If
                    Else
                        conceptos("DVIG").Total = trabajador.DiasTrabajados - conceptos("DVAC").Total
                    End If
                Else
                    conceptos("DVIG").Total = trabajador.DiasTrabajados - conceptos("DVAC").Total
                End If
            End If


            ' Vacation days greater than the days worked would give a negative count, so the
            ' result is floored at zero.
            If conceptos("DVIG").Total < 0 Then
                conceptos("DVIG").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region

#Region "   DIAS DE AUSENTISMOS        "

    ''' <summary>
    ''' Counts absence types F, I, O, P, R, S and PE between the period's cut dates, stores the
    ''' count in DAUS and subtracts it from DVIG, clamped at zero. DVIG must be set before this
    ''' runs, and running it twice subtracts the absences twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               mSALDOS As CLS_SALDOS_COLLECTION,
                                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim DiasAusento As Integer


            '-- Obtenemos dias de ausentismo
            Dim Ausentismos As DataTable = trabajador.GetAusentismos
            Dim filtro As String
            Dim rows As DataRow()

            '-- Obtenemos el mes
            Dim mes As Integer = CInt(periodo.FechaCorteFinal.Month.ToString) - 1
            Dim año As Integer = periodo.FechaCorteFinal.Year.ToString
            If mes <= 0 Then
                mes = 12
                año = año - 1
            End If

            '----------------
            ' OBTENEMOS DIAS DE FALTAS DAUS
            ' OBTENEMOS DINCAP DIAS DE INCAPACIDAD

            Dim InicioPeriodo As Date = "23/" & mes & "/" & año          '23/03/2015
            Dim FinPeriodo As Date = "22/" & periodo.FechaCorteFinal.Month.ToString & "/" & periodo.FechaCorteFinal.Year.ToString 'fecha final del periodo

            ' Each matching row is one day, and no absence table leaves the count at zero.
            If Ausentismos IsNot Nothing Then
                '-- Contamos las faltas:
                filtro = "(fecha_ausentismo>=#" & Format(periodo.FechaCorteInicial, "MM/dd/yyyy") & "#)" & _
                                 " AND (fecha_ausentismo<=#" & Format(periodo.FechaCorteFinal, "MM/dd/yyyy") & "#)" & _
                                 " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                rows = Ausentismos.Select(filtro)
                DiasAusento = rows.Length
            End If

            conceptos("DAUS").Total = 0
            conceptos("DAUS").Total = DiasAusento
            conceptos("DVIG").Total -= conceptos("DAUS").Total

            If conceptos("DVIG").Total < 0 Then
                conceptos("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

#End Region

#Region "  PERCEPCION-DEDUCCION-TOTAL "

#Region "   TOTAL NOMINA EN EFECTIVO      "

    ''' <summary>
    ''' Rounds net pay to whole units and books the difference as the rounding deduction REDO, so
    ''' PERC − DEDU equals the rounded net.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Mantis 28598 -- Error en calculo de sueldo

            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            conceptos("TOTA").Total = conceptos("PERC").Total - conceptos("DEDU").Total
            ' Math.Round rounds half to even, so a net of 1234.50 becomes 1234 with REDO 0.50.
            Dim neto As Double = Math.Round(conceptos("TOTA").Total, 0)
            Dim redondeo As Double = conceptos("TOTA").Total - neto
            redondeo = Math.Round(redondeo, 2)

            'Asignamos el saldo del sueldo
            conceptos("REDO").Total = redondeo
            conceptos("TOTA").Total = neto

            ' Adding REDO, which may be negative, keeps PERC − DEDU equal to TOTA. A net of
            ' 1234.56 gives TOTA 1235 and REDO −0.44, so DEDU falls by 0.44.
            conceptos("DEDU").Total += conceptos("REDO").Total

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

#End Region

#End Region

#Region "   MODULO EXENTOS "

#Region "   EXENTOS POR INDEMNIZACION    "

    ''' <summary>
    ''' Delegates the exempt split of the indemnity payments to EXENTOS_INDEMNIZACION_G_.
    ''' ProcesarCalculoFiniquito calls it after concepts 30 to 33 have their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

#End Region

#End Region

#End Region

#End Region

#Region "   PROCESO DE CALCULO FINIQUITO     "

    '-- Metodo que se reemplazara a partir de la semana 31, ya que se movera la forma de finiquitos
    '-- Ya que las formulas seran agrupadas
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
                                        LiqPrestamos As Boolean)

        ' The order below carries data between steps. Day counters come first because earnings
        ' read them. Earnings follow, with 20A before 21 and 42 before 44 and 44A. PERC, EXEN and
        ' PGR1 are totalled before any deduction, since income tax comes after them. Deductions,
        ' provisions and the final PERC, DEDU and CHEQ steps close the run.
        Try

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

            ' The seventh-day count is produced only when the period category is exactly SEMANAL
            ' after trimming.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '----------------------------------------------------\\\\\\\\\\\\\\\\\\\\\\\\\
            '---------------------------- PERCEPCIONES --------------------------------
            '----------------------------------------------------\\\\\\\\\\\\\\\\\\\\\\\\\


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

            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Taxable overtime is added to PGR1 here, before the gross totals are computed further
            ' down.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A must precede 20B and 21, because it sets DVAC and may mark concept 21 as
            ' captured with the proportional days.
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


            ' Runs after concepts 30 to 33 so the indemnity totals exist when their exempt part is
            ' worked out.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' p_42_FondoAhorro fills concept 42, which the two settlement methods after it add to
            ' the fund balances.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' 45 must run before d_53_VALES_DESPENSA_FIN, which copies its total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Gross, exempt and taxable totals are built here, after every earning step, so the
            ' tax step below runs after them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '-----------------------------------------------------\\\\\\\\\\\\\\\\\\\\\\\\\
            '------------------------ DEDUCCIONES --------------------------------------
            '----------------------------------------------------\\\\\\\\\\\\\\\\\\\\\\\\\

            '-- Incidencia 5511
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' AplicaPagoSubs is taken from the settlement record.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing credit and, further down, the housing insurance deduction run only when
            ' DVIG is positive. Insurance additionally requires concept 56 to be non-zero.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '_______________________________________________________________
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is totalled a second time after the provision steps, then DEDU, before the
            ' final CHEQ step.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' An error escaping a step ends the remaining steps, and concepts already written keep
            ' their values.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

#End Region

End Class
