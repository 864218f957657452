' Computes the concept amounts of a termination payroll run, working on a concept collection that
' is keyed by codes such as "10", "EX10", "PGR1" or "DVIG" and shared by every method. Each method
' reads the worker, the period, the CLS_FINIQUITO record and the global gPARAMS02 values, and
' writes Total, Cap1 to Cap3, Exento and Gravado back into the shared CLS_CONCEPTO entries in
' place. Values typed in by hand (Capturado with Cap1 to Cap3) usually override the computed path.
' ProcesarCalculoFiniquito fixes the call order: day counters first, then earnings that add their
' non-exempt share to the PGR1 accumulator, then tax and deductions, provisions and totals. Later
' methods read entries that earlier ones wrote (DVAC, 45, 42, EX10, 21), so the order matters.
Imports LORVAVEX.ESPIRIT.DATOS.DAO
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS


''' <summary>
''' Extends CLS_CRYSTAL_SFO_504 with termination variants of its concept formulas. None of these
''' Functions declares a return type or returns a value, so callers use them only for their side
''' effects on the collections passed in. Each method catches its own exceptions and shows them in a
''' MessageBox instead of rethrowing.
''' </summary>
Public Class CLS_CRYSTAL_SFO_504_fin
    Inherits LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_SFO_504
    Private OPERACION As String

    ''' <summary>
    ''' Splits overtime-type concepts 10, 11, 17 and 18 into Total, Exento and Gravado. One
    ''' exemption ceiling, GravadoCinco, is shared in sequence: 10 uses it first, then 17 subtracts
    ''' what EX10 took, then 18 subtracts EX10 and EX17. The non-exempt remainder of each concept is
    ''' added to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            ' Only 10, 11 and EX10 are zeroed on entry. When neither the doubles test nor the
            ' triples test matches, 10 keeps Total 0 rather than a stale value. The 17 and 18
            ' entries keep whatever they held on entry unless one of their branches assigns them.
            oCONCEPTOS.Item("10").Total = 0
            oCONCEPTOS.Item("11").Total = 0
            oCONCEPTOS.Item("EX10").Total = 0

            ' Picks the multiplier of the exemption ceiling from the count in Cap1 of concept 10.
            ' For example, Cap1 = 6 gives 1 and Cap1 = 10 gives 2, which doubles GravadoCinco for
            ' all three overtime concepts below.
            Dim SALARIOS_MINIMOS As Integer = IIf(oCONCEPTOS.Item("10").Cap1 < 9, 1, 2)
            Dim GravadoDiario As Double
            Dim GravadoCinco As Double


            ' Cap1 and Cap2 act as mutually exclusive inputs. If both are nonzero, or both are
            ' zero, neither branch assigns Total, and it stays at the 0 set above.
            If oCONCEPTOS.Item("10").Capturado = True Then
                'dobles
                If oCONCEPTOS.Item("10").Cap1 <> 0 And oCONCEPTOS.Item("10").Cap2 = 0 Then
                    ' Cap1 times twice an hourly rate of SueldoDiario / 8. For example,
                    ' SueldoDiario 400 gives 50 per hour, 100 per unit, and Cap1 = 4 gives a Total
                    ' of 400.
                    oCONCEPTOS.Item("10").Total = (oTRABAJADOR.SueldoDiario / 8) * 2 * oCONCEPTOS.Item("10").Cap1
                End If

                'triples
                If oCONCEPTOS.Item("10").Cap1 = 0 And oCONCEPTOS.Item("10").Cap2 <> 0 Then
                    ' When only Cap2 is filled in, it is taken as a ready-made amount with no wage
                    ' arithmetic.
                    oCONCEPTOS.Item("10").Total = oCONCEPTOS.Item("10").Cap2
                End If

                ' The daily base of the ceiling is the UMA value when the concept's Exento_UMA
                ' flag is set, otherwise SalarioMinimoDf. GravadoCinco is then five of those days,
                ' times the 1 or 2 from SALARIOS_MINIMOS.
                GravadoDiario = IIf(oCONCEPTOS.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                GravadoCinco = GravadoDiario * 5 * SALARIOS_MINIMOS

                'Calcula Monto Exento
                If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    oCONCEPTOS.Item("EX10").Total = oCONCEPTOS.Item("10").Total
                    oCONCEPTOS.Item("10").Exento = oCONCEPTOS.Item("10").Total
                    oCONCEPTOS.Item("10").Gravado = oCONCEPTOS.Item("10").Total - oCONCEPTOS.Item("10").Exento
                Else
                    ' Half of the amount is exempt up to the ceiling. For example, Total 400 with
                    ' GravadoCinco 500: 200 <= 500, so EX10 = 200, PGR1 grows by 200 and Gravado =
                    ' 200.
                    If oCONCEPTOS.Item("10").Total / 2 <= GravadoCinco Then
                        oCONCEPTOS.Item("EX10").Total = oCONCEPTOS.Item("10").Total / 2
                        oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("10").Total / 2
                        oCONCEPTOS.Item("10").Exento = oCONCEPTOS.Item("10").Total / 2
                        oCONCEPTOS.Item("10").Gravado = oCONCEPTOS.Item("10").Total - oCONCEPTOS.Item("10").Exento
                    Else
                        ' Over the ceiling, Exento is fixed at GravadoCinco and everything above
                        ' it goes to PGR1. For example, Total 1400 with ceiling 500 gives EX10 =
                        ' 500, and PGR1 grows by 900.
                        oCONCEPTOS.Item("EX10").Total = GravadoCinco
                        oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("10").Total - GravadoCinco
                        oCONCEPTOS.Item("10").Exento = GravadoCinco
                        oCONCEPTOS.Item("10").Gravado = oCONCEPTOS.Item("10").Total - oCONCEPTOS.Item("10").Exento
                    End If
                End If
            End If

            ' Concept 11 pays three times the hourly rate with no exempt part. Its whole Total is
            ' added to PGR1.
            If oCONCEPTOS.Item("11").Capturado = True Then
                oCONCEPTOS.Item("11").Total = oTRABAJADOR.SueldoDiario / 8 * 3 * oCONCEPTOS.Item("11").Cap1
                oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("11").Total
                oCONCEPTOS.Item("11").Exento = 0
                oCONCEPTOS.Item("11").Gravado = oCONCEPTOS.Item("11").Total - oCONCEPTOS.Item("11").Exento
            End If


            'riesgo
            If oCONCEPTOS.Item("17").Capturado = True Then

                'dobles
                If oCONCEPTOS.Item("17").Cap1 <> 0 And oCONCEPTOS.Item("17").Cap2 = 0 Then
                    ' Unlike concept 10, the doubles rate for 17 uses the full SueldoDiario, not
                    ' SueldoDiario / 8, times 2 times Cap1.
                    oCONCEPTOS.Item("17").Total = oTRABAJADOR.SueldoDiario * 2 * oCONCEPTOS.Item("17").Cap1
                End If

                'triples
                If oCONCEPTOS.Item("17").Cap1 = 0 And oCONCEPTOS.Item("17").Cap2 <> 0 Then
                    oCONCEPTOS.Item("17").Total = oCONCEPTOS.Item("17").Cap2
                End If

                GravadoDiario = IIf(oCONCEPTOS.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                GravadoCinco = GravadoDiario * 5 * SALARIOS_MINIMOS

                'Calcula Monto Exento
                If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    oCONCEPTOS.Item("EX17").Total = oCONCEPTOS.Item("17").Total
                    oCONCEPTOS.Item("17").Exento = oCONCEPTOS.Item("17").Total
                    oCONCEPTOS.Item("17").Gravado = oCONCEPTOS.Item("17").Total - oCONCEPTOS.Item("17").Exento
                Else
                    ' The test adds the EX10 already granted, so 10 and 17 draw on one shared
                    ' ceiling. For example, ceiling 500, EX10 200 and a 17 Total of 800: 400 + 200
                    ' = 600 > 500, so the else branch runs.
                    If (oCONCEPTOS.Item("17").Total / 2 + oCONCEPTOS.Item("EX10").Total) <= GravadoCinco Then
                        oCONCEPTOS.Item("EX17").Total = oCONCEPTOS.Item("17").Total / 2
                        oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("17").Total / 2
                        oCONCEPTOS.Item("17").Exento = oCONCEPTOS.Item("17").Total / 2
                        oCONCEPTOS.Item("17").Gravado = oCONCEPTOS.Item("17").Total - oCONCEPTOS.Item("17").Exento
                    Else
                        ' Continuing the example, EX17 = 500 - 200 = 300, and PGR1 grows by 800 -
                        ' 300 = 500. The Exento of 17 mirrors EX17 so that Gravado = 500.
                        oCONCEPTOS.Item("EX17").Total = GravadoCinco - oCONCEPTOS.Item("EX10").Total
                        oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("17").Total - oCONCEPTOS.Item("EX17").Total
                        oCONCEPTOS.Item("17").Exento = GravadoCinco - oCONCEPTOS.Item("EX10").Total
                        oCONCEPTOS.Item("17").Gravado = oCONCEPTOS.Item("17").Total - oCONCEPTOS.Item("17").Exento
                    End If
                End If
            End If

            'EMERGENCIA
            If oCONCEPTOS.Item("18").Capturado = True Then

                'dobles
                If oCONCEPTOS.Item("18").Cap1 <> 0 And oCONCEPTOS.Item("18").Cap2 = 0 Then
                    oCONCEPTOS.Item("18").Total = oTRABAJADOR.SueldoDiario * 2 * oCONCEPTOS.Item("18").Cap1
                End If

                'triples
                If oCONCEPTOS.Item("18").Cap1 = 0 And oCONCEPTOS.Item("18").Cap2 <> 0 Then
                    oCONCEPTOS.Item("18").Total = oCONCEPTOS.Item("18").Cap2
                End If

                GravadoDiario = IIf(oCONCEPTOS.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                GravadoCinco = GravadoDiario * 5 * SALARIOS_MINIMOS

                'Calcula Monto Exento
                If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    oCONCEPTOS.Item("EX18").Total = oCONCEPTOS.Item("18").Total
                    oCONCEPTOS.Item("18").Exento = oCONCEPTOS.Item("18").Total
                    oCONCEPTOS.Item("18").Gravado = oCONCEPTOS.Item("18").Total - oCONCEPTOS.Item("18").Exento
                Else
                    ' Concept 18 sees the ceiling reduced by both EX10 and EX17 as they stand at
                    ' this point. If 17 was not computed in this call, EX17 holds whatever value
                    ' it had on entry.
                    If (oCONCEPTOS.Item("18").Total / 2 + oCONCEPTOS.Item("EX10").Total + oCONCEPTOS.Item("EX17").Total) <= GravadoCinco Then
                        oCONCEPTOS.Item("EX18").Total = oCONCEPTOS.Item("18").Total / 2
                        oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("18").Total / 2
                        oCONCEPTOS.Item("18").Exento = oCONCEPTOS.Item("18").Total / 2
                        oCONCEPTOS.Item("18").Gravado = oCONCEPTOS.Item("18").Total - oCONCEPTOS.Item("18").Exento
                    Else
                        ' Whatever remains of GravadoCinco after EX10 and EX17 becomes the exempt
                        ' part of 18. The rest of its Total goes to PGR1.
                        oCONCEPTOS.Item("EX18").Total = GravadoCinco - oCONCEPTOS.Item("EX10").Total - oCONCEPTOS.Item("EX17").Total
                        oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("18").Total - oCONCEPTOS.Item("EX18").Total
                        oCONCEPTOS.Item("18").Exento = GravadoCinco - oCONCEPTOS.Item("EX10").Total - oCONCEPTOS.Item("EX17").Total
                        oCONCEPTOS.Item("18").Gravado = oCONCEPTOS.Item("18").Total - oCONCEPTOS.Item("18").Exento
                    End If
                End If
            End If


        Catch ex As Exception
            ' Errors are only displayed. Any concepts already assigned before the failure keep
            ' their new values, and the caller goes on with the next step.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium, concept 19, from a day count in Cap2 (which takes priority) or
    ''' Cap1. Each counted day is exempt up to one daily UMA or SalarioMinimoDf unit, and the excess
    ''' is added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            Dim PRIMA_DOMINICAL_EXENTO As Double

            ' The premium is considered when either count is nonzero or the concept was flagged as
            ' captured. If Capturado is set with both counts at zero, neither inner branch assigns
            ' anything.
            If oCONCEPTOS.Item("19").Cap1 <> 0 Or oCONCEPTOS.Item("19").Cap2 <> 0 Or oCONCEPTOS.Item("19").Capturado = True Then
                If oCONCEPTOS.Item("19").Cap2 <> 0 Then
                    ' Cap2 days times the daily wage times the gPARAMS02.PrimaDominical factor.
                    ' For example, Cap2 = 2, SueldoDiario 400 and a factor of 0.25 give 200.
                    oCONCEPTOS.Item("19").Total = (oCONCEPTOS.Item("19").Cap2) * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    PRIMA_DOMINICAL_EXENTO = IIf(oCONCEPTOS.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The exempt limit scales with the day count. In the example, with a unit of
                    ' 100, the limit is 200. Since 200 > 200 is false, the whole 200 is exempt and
                    ' PGR1 is unchanged.
                    If oCONCEPTOS.Item("19").Total > PRIMA_DOMINICAL_EXENTO * oCONCEPTOS.Item("19").Cap2 Then
                        oCONCEPTOS.Item("EX19").Total = PRIMA_DOMINICAL_EXENTO * oCONCEPTOS.Item("19").Cap2
                        oCONCEPTOS.Item("PGR1").Total += (oCONCEPTOS.Item("19").Total - PRIMA_DOMINICAL_EXENTO * oCONCEPTOS.Item("19").Cap2)
                        oCONCEPTOS.Item("19").Exento = PRIMA_DOMINICAL_EXENTO * oCONCEPTOS.Item("19").Cap2
                        oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
                    Else
                        oCONCEPTOS.Item("EX19").Total = oCONCEPTOS.Item("19").Total
                        oCONCEPTOS.Item("19").Exento = oCONCEPTOS.Item("19").Total
                        oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
                    End If
                Else
                    If oCONCEPTOS.Item("19").Cap1 <> 0 Then
                        ' The Cap1 path first applies exclusion lists held as strings in
                        ' gPARAMS02. InStr matches substrings, so a code is excluded whenever it
                        ' appears anywhere inside the list text. An excluded worker gets Capturado
                        ' cleared, and the method exits before computing a Total.
                        If (InStr(gPARAMS02.NoPagaPrimaDominicalTT, oTRABAJADOR.TipoTrabajador.Trim) <> 0) Then
                            oCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        End If

                        If (InStr(gPARAMS02.NoPagaPrimaDominicalDepto, oTRABAJADOR.ClaveDepartamento.Trim) <> 0) Then
                            oCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        End If

                        If (InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, oTRABAJADOR.ClavePuesto.Trim) <> 0) Then
                            oCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Workers with Sunday as either rest day get no premium on the Cap1 path.
                        ' The Cap2 path above skips all four exclusion checks.
                        If oTRABAJADOR.Descanso1.Trim = "DOMINGO" Or oTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            oCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        End If

                        ' This is the same computation and exemption split as the Cap2 path, with
                        ' Cap1 as the day count.
                        oCONCEPTOS.Item("19").Total = (oCONCEPTOS.Item("19").Cap1) * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        PRIMA_DOMINICAL_EXENTO = IIf(oCONCEPTOS.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If oCONCEPTOS.Item("19").Total > PRIMA_DOMINICAL_EXENTO * oCONCEPTOS.Item("19").Cap1 Then
                            oCONCEPTOS.Item("EX19").Total = PRIMA_DOMINICAL_EXENTO * oCONCEPTOS.Item("19").Cap1
                            oCONCEPTOS.Item("PGR1").Total += (oCONCEPTOS.Item("19").Total - PRIMA_DOMINICAL_EXENTO * oCONCEPTOS.Item("19").Cap1)
                            oCONCEPTOS.Item("19").Exento = PRIMA_DOMINICAL_EXENTO * oCONCEPTOS.Item("19").Cap1
                            oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
                        Else
                            oCONCEPTOS.Item("EX19").Total = oCONCEPTOS.Item("19").Total
                            oCONCEPTOS.Item("19").Exento = oCONCEPTOS.Item("19").Total
                            oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay, concept 20A. It either takes captured values or derives
    ''' days from the time since the last anniversary. It then publishes the day count to DVAC and,
    ''' when concept 21 has no value of its own, copies it into 21 so that the vacation premium
    ''' method can use it.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS

            ' A captured 20A is Cap1 days at SueldoDiario, or the amount in Cap2 when Cap1 is
            ' zero. Its whole Total goes to PGR1 with nothing exempt.
            If oCONCEPTOS.Item("20A").Capturado = True Then
                If oCONCEPTOS.Item("20A").Cap1 <> 0 Then
                    oCONCEPTOS.Item("20A").Total = (oCONCEPTOS.Item("20A").Cap1) * oTRABAJADOR.SueldoDiario
                Else
                    oCONCEPTOS.Item("20A").Total = oCONCEPTOS.Item("20A").Cap2
                End If
                oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("20A").Total
                oCONCEPTOS.Item("20A").Exento = 0
                oCONCEPTOS.Item("20A").Gravado = oCONCEPTOS.Item("20A").Total - oCONCEPTOS.Item("20A").Exento
            Else
                ' The computed paths first clear Cap1 and Capturado of concept 21. The block near
                ' the end of this method can then refill 21 from the newly derived 20A days.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                    Dim Aniversario As Date
                    Dim DiasVigencia As Integer
                    Dim DiasProporcion As Double
                    Dim DiasProporcionDias As Integer
                    Dim SumDiasProporcion As Double
                    Dim MontoProporcion As Double
                    Dim MontoPrima As Double
                    Dim DiasProporcionBase As Double = 0

                    ' fnUltimoAniversario gives an anniversary of FechaIngreso. If the leaving
                    ' date falls before it, the anniversary is stepped back one year, so the
                    ' counted span starts at the anniversary on or before FechaBaja.
                    Aniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < Aniversario Then
                        Aniversario = DateAdd(DateInterval.Year, -1, Aniversario)
                    End If

                    ' Adding 1 counts both end dates. An anniversary of 1 March with FechaBaja on
                    ' 1 March gives 1 day, not 0.
                    DiasVigencia = DateDiff(DateInterval.Day, Aniversario, mFINIQUITO.FechaBaja) + 1

                    ' Days earned per calendar day, times days elapsed. For example,
                    ' PrestacionVacaciones 12 and DiasVigencia 73 give 12 / 365 * 73 = 2.4 days.
                    ' At SueldoDiario 400 that is 960.
                    DiasProporcion = oTRABAJADOR.PrestacionVacaciones / 365
                    DiasProporcionDias = DiasVigencia

                    SumDiasProporcion = DiasProporcionBase
                    SumDiasProporcion = SumDiasProporcion + (DiasProporcion * DiasProporcionDias)

                    MontoProporcion = SumDiasProporcion * oTRABAJADOR.SueldoDiario
                    MontoPrima = (MontoProporcion + oCONCEPTOS.Item("20A").Total) * (oTRABAJADOR.PrestacionPrimaVacacional / 100)

                    oCONCEPTOS.Item("20A").Cap1 = SumDiasProporcion
                    ' Cap1 stores the fractional day count and Total the amount. Only
                    ' MontoProporcion, the amount for the derived days, is added to PGR1.
                    oCONCEPTOS.Item("20A").Total = MontoProporcion

                    oCONCEPTOS.Item("PGR1").Total += MontoProporcion
                    oCONCEPTOS.Item("20A").Exento = 0
                    oCONCEPTOS.Item("20A").Gravado = oCONCEPTOS.Item("20A").Total - oCONCEPTOS.Item("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then         'TRABAJADORES EVENTUALES
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                    Dim DiasVigencia As Integer
                    Dim DiasProporcionDias As Integer
                    Dim DiasProporcion As Double

                    ' For finiquito code F09, whole years of service are found by integer division
                    ' of the inclusive day span by 365, with a floor of 1. For example, 800 days
                    ' gives 2, and 200 days gives 0, which becomes 1.
                    DiasVigencia = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    DiasVigencia = DiasVigencia \ 365
                    DiasVigencia = Decimal.Truncate(DiasVigencia)
                    DiasVigencia = IIf(DiasVigencia <= 0, 1, DiasVigencia)

                    DiasProporcion = 0

                    Dim dt As DataTable
                    Dim dr As DataRow

                    ' The vacation days come from the VACACIONES_DIF column of the first row
                    ' returned by FactoresDiferentes for that year count. A null column gives 0
                    ' days. A Nothing table leaves DiasProporcion at 0.
                    dt = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasVigencia)
                    If dt IsNot Nothing Then
                        ' A returned table with no rows makes Rows(0) throw. The Catch below shows
                        ' the message, and 20A is left as it was.
                        dr = dt.Rows(0)
                        DiasProporcion = IIf(IsDBNull(dr("VACACIONES_DIF")) = False, dr("VACACIONES_DIF"), 0)
                    End If

                    ' This branch sets Total, Exento and Gravado for 20A but does not add to PGR1,
                    ' unlike the non-F09 branch above.
                    oCONCEPTOS.Item("20A").Cap1 = DiasProporcion
                    oCONCEPTOS.Item("20A").Total = DiasProporcion * oTRABAJADOR.SueldoDiario
                    oCONCEPTOS.Item("20A").Exento = 0
                    oCONCEPTOS.Item("20A").Gravado = oCONCEPTOS.Item("20A").Total - oCONCEPTOS.Item("20A").Exento
                End If
            End If

            ' DVAC receives the vacation days, whichever path produced them.
            ' p_45A_ComplementoVales_FIN_ later adds DVAC into its worked-day count.
            mCONCEPTOS.Item("DVAC").Total = oCONCEPTOS.Item("20A").Cap1

            'PAGO DE PRIMA
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = oCONCEPTOS.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the worker's remaining vacation balance, concept 20B, at SueldoDiario. The balance
    ''' comes from Cap1 when captured, or from the global gdtVACACIONESSALDOS table when the
    ''' finiquito has PagaVac = "SI".
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim oFINIQUITO As CLS_FINIQUITO

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oFINIQUITO = mFINIQUITO

            Dim Saldo As Integer = 0
            Dim Prestacion As Integer = 0
            Dim Duracion As Integer = 0

            Dim dr() As DataRow

            ' The captured path keeps only Cap1 as the balance. Prestacion and Duracion stay 0, so
            ' Cap2 and Cap3 of 20B are reset to 0 by the writes after the If.
            If oCONCEPTOS.Item("20B").Capturado = True Then
                Saldo = oCONCEPTOS.Item("20B").Cap1
            Else
                If oFINIQUITO.PagaVac = "SI" Then
                    ' Looks up the worker's balance row by key. If no row matches, or PagaVac is
                    ' not "SI", all three values remain 0, and so does the Total.
                    dr = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & oFINIQUITO.ClaveTrabajador & "'")
                    If dr.Length > 0 Then
                        Saldo = dr(0).Item("SALDO")
                        Prestacion = dr(0).Item("PRESTACION")
                        Duracion = dr(0).Item("DURACION")

                        oCONCEPTOS.Item("20B").Cap1 = Saldo
                        oCONCEPTOS.Item("20B").Cap2 = Prestacion
                        oCONCEPTOS.Item("20B").Cap3 = Duracion
                    End If
                End If
            End If

            ' These writes run on every path, so Cap1 to Cap3 always reflect the locals used for
            ' the Total.
            oCONCEPTOS.Item("20B").Cap1 = Saldo
            oCONCEPTOS.Item("20B").Cap2 = Prestacion
            oCONCEPTOS.Item("20B").Cap3 = Duracion

            ' The whole balance amount is Gravado. Unlike 20A, it is not added to PGR1 here.
            oCONCEPTOS.Item("20B").Total = Saldo * oTRABAJADOR.SueldoDiario
            oCONCEPTOS.Item("20B").Exento = 0
            oCONCEPTOS.Item("20B").Gravado = oCONCEPTOS.Item("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches the vacation premium, concept 21. It uses the captured calculation when 21 is
    ''' flagged Capturado or has a Cap3, and the proportional one otherwise.
    ''' p_20A_VacacionesProporcion can set Capturado just before this call runs.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOSANUALES = mCONCEPTOSANUALES

            If oCONCEPTOS.Item("21").Capturado = True Or oCONCEPTOS.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oCONCEPTOSANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oCONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus, concept 30, then splits it into Exento and Gravado against an
    ''' annual limit of 30 daily units, less the EX30 already accumulated in mANUALES.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim oPERIODO As CLS_PERIODO
            Dim oTRABAJADOR As CLS_TRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO

            Dim Aniversario As Date
            Dim DiasVigencia As Integer
            Dim DiasAusentismosSS As Integer
            Dim DiasProporcion As Double
            Dim DiasProporcionDias As Integer
            Dim MontoProporcion As Double
            Dim MontoExento As Double

            ' A captured bonus is a plain amount: Cap1 first, then Cap2, else 0.
            If oCONCEPTOS.Item("30").Capturado = True Then
                If oCONCEPTOS.Item("30").Cap1 <> 0 Then
                    oCONCEPTOS.Item("30").Total = oCONCEPTOS.Item("30").Cap1
                ElseIf oCONCEPTOS.Item("30").Cap2 <> 0 Then
                    oCONCEPTOS.Item("30").Total = oCONCEPTOS.Item("30").Cap2
                Else
                    oCONCEPTOS.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The aguinaldo year runs from 1 January of the leaving year.
                    Aniversario = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    ' A worker hired during the leaving year counts from the hire date instead of
                    ' 1 January.
                    If mFINIQUITO.FechaIngreso >= Aniversario Then
                        Aniversario = mFINIQUITO.FechaIngreso
                    End If

                    '*** Obtiene los Dias Ausentismos SS ***
                    Dim NoPagaAus As DataTable
                    Dim NoPagaDr() As DataRow
                    Dim ExprPaga As String
                    Dim DiasNoPagaTodos As Integer

                    ' Absence rows of types F, P, X and S dated inside the counted span are
                    ' removed from the days. Each matching row counts as one day. The # delimiters
                    ' mark date literals inside a DataTable filter, written month first.
                    NoPagaAus = oTRABAJADOR.GetAusentismos
                    If NoPagaAus IsNot Nothing Then
                        ExprPaga = "(fecha_ausentismo>=#" & Format(Aniversario, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" + " AND (tipo_ausentismo IN ('F','P','X','S'))"
                        NoPagaDr = NoPagaAus.Select(ExprPaga)
                        DiasNoPagaTodos = NoPagaDr.Length
                    End If
                    '*** Obtiene los Dias Ausentismos SS ***

                    DiasVigencia = DateDiff(DateInterval.Day, Aniversario, mFINIQUITO.FechaBaja) + 1

                    ' For example, FechaBaja on 15 March of a non-leap year with an earlier hire
                    ' gives 74 days. Four absences leave 70. With PrestacionAguinaldo 15 that is
                    ' 15 / 365 * 70 = 2.877 days, about 1150.68 at SueldoDiario 400.
                    DiasVigencia = DiasVigencia - DiasNoPagaTodos
                    DiasProporcion = oTRABAJADOR.PrestacionAguinaldo / 365
                    DiasProporcionDias = DiasVigencia
                    MontoProporcion = DiasProporcion * DiasProporcionDias * oTRABAJADOR.SueldoDiario

                    oCONCEPTOS.Item("30").Cap1 = DiasProporcion * DiasProporcionDias
                    oCONCEPTOS.Item("30").Total = MontoProporcion
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    DiasVigencia = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    DiasVigencia = DiasVigencia \ 365
                    DiasVigencia = Decimal.Truncate(DiasVigencia)
                    DiasVigencia = IIf(DiasVigencia <= 0, 1, DiasVigencia)

                    DiasProporcionDias = 0

                    Dim dt As DataTable
                    Dim dr As DataRow

                    ' For F09 the bonus days come from the AGUINALDO_DIF column for the whole-year
                    ' count computed just above, using the same lookup as vacations in
                    ' p_20A_VacacionesProporcion. The Integer target drops any fractional days in
                    ' the value read.
                    dt = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasVigencia)
                    If dt IsNot Nothing Then
                        dr = dt.Rows(0)
                        DiasProporcionDias = IIf(IsDBNull(dr("AGUINALDO_DIF")) = False, dr("AGUINALDO_DIF"), 0)
                    End If
                    oCONCEPTOS.Item("30").Cap1 = DiasProporcionDias
                    oCONCEPTOS.Item("30").Total = (DiasProporcionDias) * oTRABAJADOR.SueldoDiario
                End If
            End If

            ' The limit is 30 daily units minus what was already exempted this year, floored at 0.
            ' For example, a unit of 100 gives 3000. With 1000 already accumulated, 2000 remains.
            MontoExento = IIf(oCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            MontoExento -= mANUALES.Item("EX30").AcumuladoAnual
            MontoExento = IIf(MontoExento < 0, 0, MontoExento)

            ' With 2000 remaining, a Total of 2500 gives Exento 2000 and Gravado 500. A Total of
            ' 1150.68 falls to the next branch and is fully exempt.
            If oCONCEPTOS.Item("30").Total > MontoExento And MontoExento > 0 Then
                oCONCEPTOS.Item("EX30").Total = MontoExento
                oCONCEPTOS.Item("30").Exento = MontoExento
                oCONCEPTOS.Item("30").Gravado = oCONCEPTOS.Item("30").Total - oCONCEPTOS.Item("30").Exento
            ElseIf oCONCEPTOS.Item("30").Total <= MontoExento And MontoExento > 0 Then
                oCONCEPTOS.Item("EX30").Total = oCONCEPTOS.Item("30").Total
                oCONCEPTOS.Item("30").Exento = oCONCEPTOS.Item("30").Total
                oCONCEPTOS.Item("30").Gravado = oCONCEPTOS.Item("30").Total - oCONCEPTOS.Item("30").Exento
            ElseIf MontoExento = 0 Then
                oCONCEPTOS.Item("EX30").Total = 0
                oCONCEPTOS.Item("30").Exento = 0
                oCONCEPTOS.Item("30").Gravado = oCONCEPTOS.Item("30").Total - oCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the severance amount, concept 32. For finiquito code F05 it uses Cap3 as the daily
    ''' rate, and otherwise SueldoDiario. When nothing was captured, it takes the first nonzero
    ''' finiquito figure in a fixed order.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTO = mCONCEPTOS.Item("32")

            ' The captured path applies only when the code is not F05. A captured F05 falls
            ' through to the Cap3-based block below. Within the captured path, Cap1 is a day
            ' count, while Cap2 and Cap3 are amounts.
            If oCONCEPTO.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = (oCONCEPTO.Cap1) * mTRABAJADOR.SueldoDiario
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                ' Priority runs from a ready amount (AntiguedadMonto), to months (times 30 days),
                ' to IndeminizacionDias, to AntiguedadDias. If all four are zero, the concept
                ' keeps its incoming Cap1 and Total.
                If mFINIQUITO.ClaveFiniquito <> "F05" Then   'INDEMNIZACION NORMAL 90 DIAS
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        oCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        oCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months are turned into 30-day units. For example, IndemnizacionMeses 3
                        ' gives Cap1 = 90, and at SueldoDiario 400 the Total is 36000.
                        oCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        oCONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        oCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        oCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        oCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        oCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else  'R E T R O A C T I V O
                    ' For F05 the same priority applies, but each day count is priced at Cap3. For
                    ' a ready amount, Cap1 becomes that amount divided by Cap3.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        oCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / oCONCEPTO.Cap3
                        oCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        oCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        oCONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * oCONCEPTO.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        oCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        oCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * oCONCEPTO.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        oCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        oCONCEPTO.Total = mFINIQUITO.AntiguedadDias * oCONCEPTO.Cap3
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 32A either from captured values or from a year count derived from
    ''' AntiguedadDias. The formula is then applied only for finiquito code F03 or for workers with
    ''' Antiguedad of at least 15. The whole Total is Gravado.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            oCONCEPTOS = mCONCEPTOS

            Dim Monto_Exento As Double = IIf(oCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Base_Indem As Double

            ' In the captured path Cap1 feeds Base_Indem and Cap2 becomes Total. The block below
            ' can still overwrite both when its conditions hold.
            If oCONCEPTOS.Item("32A").Capturado = True Then
                Base_Indem = oCONCEPTOS.Item("32A").Cap1
                oCONCEPTOS.Item("32A").Total = oCONCEPTOS.Item("32A").Cap2
            Else
                ' Years of service, rounded up when the fraction reaches 0.49, otherwise kept with
                ' its fraction. For example, 2025 days is 5.548 years, which rounds to 6. 1900
                ' days is 5.205 years and stays 5.205.
                Base_Indem = mFINIQUITO.AntiguedadDias
                Base_Indem = Base_Indem / 365
                If Base_Indem - Decimal.Truncate(Base_Indem) >= 0.49 Then
                    Base_Indem = Decimal.Add(Decimal.Truncate(Base_Indem), 1)
                Else
                    Base_Indem = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            ' Both conditions assign the same formula, so a worker meeting both gets that one
            ' result. When neither holds, the captured or incoming Total is kept.
            If Base_Indem > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = Base_Indem * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = Base_Indem * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If

            ' No exempt share is computed here. Exento is 0 and Gravado carries the whole Total.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is only ever set from a captured Cap1. Otherwise its Total is left as received.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.Item("32B").Capturado = True Then
                oCONCEPTOS.Item("32B").Total = oCONCEPTOS.Item("32B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium, concept 33. The daily base is capped at twice the UMA or
    ''' minimum-wage unit. The amount is either captured days at that base, or PrimaAntiguedad days
    ''' per rounded year of service.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            ' The unit is the daily UMA when AplicaUma is "SI", otherwise SalarioMinimoDf.
            ' Doubled, it is the highest daily rate this concept uses.
            Dim Monto_Exento As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Años As Double

            If mCONCEPTOS.Item("33").Capturado = True Then
                ' Captured days are priced at the lower of SueldoDiario and twice the unit. For
                ' example, with a unit of 100 and SueldoDiario 400, the rate is 200, and Cap1 = 12
                ' gives 2400.
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > Monto_Exento * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (Monto_Exento * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ' Computed only for finiquito code F03 here, or for Antiguedad of at least 15 in
                ' the block below. For other cases the Total keeps its incoming value.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Años = mFINIQUITO.Antiguedad
                    ' Years round up at a fraction of 0.49 and otherwise truncate. For example,
                    ' 7.6 becomes 8. With PrimaAntiguedad 12 and a capped rate of 200, the Total
                    ' is 200 * 12 * 8 = 19200.
                    If (Años - Decimal.Truncate(Años)) >= 0.49 Then
                        Años = Decimal.Add(Decimal.Truncate(Años), 1)
                    Else
                        Años = Decimal.Truncate(Años)
                    End If

                    If mTRABAJADOR.SueldoDiario > Monto_Exento * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (Monto_Exento * 2) * mFINIQUITO.PrimaAntiguedad * Años
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Años
                    End If
                End If

                ' This repeats the F03 block for long-service workers. When both apply, the second
                ' pass writes the same values again. Exento and Gravado are not set here;
                ' c_EXENTOS_INDEMNIZACION_ runs after this in ProcesarCalculoFiniquito.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Años = mFINIQUITO.Antiguedad
                    If (Años - Decimal.Truncate(Años)) >= 0.49 Then
                        Años = Decimal.Add(Decimal.Truncate(Años), 1)
                    Else
                        Años = Decimal.Truncate(Años)
                    End If

                    If mTRABAJADOR.SueldoDiario > Monto_Exento * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (Monto_Exento * 2) * mFINIQUITO.PrimaAntiguedad * Años
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Años
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 40B from a captured Cap1 and adds its Total to PGR1 as fully Gravado. The
    ''' addition happens even when nothing was captured, using the Total left by earlier steps.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc


            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR

            If oCONCEPTOS.Item("40B").Capturado = True Then
                oCONCEPTOS.Item("40B").Total = oCONCEPTOS.Item("40B").Cap1
            End If

            ' PGR1 is incremented with the value 40B has now. When p_41C_PREMIO_ASISTENCIA_CC_FIN_
            ' later overwrites 40B's Total, that new value is not added to PGR1 by this method.
            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("40B").Total
            oCONCEPTOS.Item("40B").Exento = 0
            oCONCEPTOS.Item("40B").Gravado = oCONCEPTOS.Item("40B").Total - oCONCEPTOS.Item("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 41A from Cap2, or from Cap1 when Cap2 is zero. It copies the amount into 53E
    ''' and adds the Total to PGR1 with nothing exempt.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR

            If oCONCEPTOS.Item("41A").Capturado = True Then
                If oCONCEPTOS.Item("41A").Cap2 <> 0 Then
                    oCONCEPTOS.Item("41A").Total = oCONCEPTOS.Item("41A").Cap2
                Else
                    oCONCEPTOS.Item("41A").Total = oCONCEPTOS.Item("41A").Cap1
                End If

                ' 53E receives the same amount only on the captured path. Otherwise 53E is left as
                ' it was.
                oCONCEPTOS.Item("53E").Total = oCONCEPTOS.Item("41A").Total
            End If

            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("41A").Total
            oCONCEPTOS.Item("41A").Exento = 0
            oCONCEPTOS.Item("41A").Gravado = oCONCEPTOS.Item("41A").Total - oCONCEPTOS.Item("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices captured days of concept 41C at SueldoDiario, writes the result into 40B as well, and
    ''' adds 41C's Total to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR

            If oCONCEPTOS.Item("41C").Capturado = True Then
                oCONCEPTOS.Item("41C").Total = oCONCEPTOS.Item("41C").Cap1 * oTRABAJADOR.SueldoDiario
                ' 40B is overwritten with 41C's amount and re-split with no exempt part.
                ' ProcesarCalculoFiniquito calls this after p_40B_PREMIO_PUNTUALIDAD_A_FIN_.
                oCONCEPTOS.Item("40B").Total = oCONCEPTOS.Item("41C").Total
                oCONCEPTOS.Item("40B").Exento = 0
                oCONCEPTOS.Item("40B").Gravado = oCONCEPTOS.Item("40B").Total - oCONCEPTOS.Item("40B").Exento
            End If

            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("41C").Total
            oCONCEPTOS.Item("41C").Exento = 0
            oCONCEPTOS.Item("41C").Gravado = oCONCEPTOS.Item("41C").Total - oCONCEPTOS.Item("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the worker's part of the savings fund, concept 44, as fully exempt. The value is a
    ''' captured amount, or the saldo "54" plus the current concept 42. EX44 is assigned, not added
    ''' to, so p_44A_LiquidacionFondoAhorroEmpresa must run after this for EX44 to hold both parts.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTO = mCONCEPTOS.Item("44")

            If oCONCEPTO.Capturado = True Then
                If (oCONCEPTO.Cap1) <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
                ' Captured amounts take the first nonzero of Cap1 to Cap3 and are wholly exempt.
                oCONCEPTO.Exento = oCONCEPTO.Total
                mCONCEPTOS.Item("EX44").Total = oCONCEPTO.Exento
            Else
                ' When no saldo "54" exists, Total and Exento keep whatever they held, and concept
                ' 42 is added on top of that.
                If mSALDOS.Item("54") IsNot Nothing Then
                    oCONCEPTO.Total = mSALDOS.Item("54").Saldo
                    oCONCEPTO.Exento = mSALDOS.Item("54").Saldo
                End If
                ' Adds the current period's concept 42 to the settled balance. For example, a
                ' saldo of 5000 plus 200 gives 5200, all exempt.
                oCONCEPTO.Total += mCONCEPTOS.Item("42").Total
                oCONCEPTO.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = oCONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the company part of the savings fund, concept 44A, the same way as
    ''' p_44_LiquidacionFondoAhorroTrabajador, using saldo "54A". Its exempt amount is added to EX44
    ''' rather than replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTO = mCONCEPTOS.Item("44A")

            If oCONCEPTO.Capturado = True Then
                If (oCONCEPTO.Cap1) <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If

                oCONCEPTO.Exento = oCONCEPTO.Total
                ' The += accumulates onto EX44. If p_44_LiquidacionFondoAhorroTrabajador runs
                ' afterwards, its plain assignment discards this part.
                mCONCEPTOS.Item("EX44").Total += oCONCEPTO.Exento
            Else
                If mSALDOS.Item("54A") IsNot Nothing Then
                    oCONCEPTO.Total = mSALDOS.Item("54A").Saldo
                    oCONCEPTO.Exento = mSALDOS.Item("54A").Saldo
                End If
                oCONCEPTO.Total += mCONCEPTOS.Item("42").Total
                oCONCEPTO.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total += oCONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function


    'VALES DESPENSA
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside the Try so the Catch message can include the worker's Clave.
        Dim oTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS

            Dim MontoExento As Double
            Dim ValesDiario As Double

            Dim ValesTotal As Double
            Dim LimiteMaximo As Double
            Dim ValesExcento As Double


            Dim DiasSalario As Integer
            Dim Dvig As Integer
            Dim TrabFechaBaja As Date
            Dim TrabFechaAlta As Date
            Dim MesFinPer As Integer
            Dim AñoFinPer As Integer
            Dim ExprTrab As String
            Dim ExprNuevoTrab As String
            Dim dtAltas As DataTable
            Dim drTrabAlta() As DataRow
            Dim dr As DataRow
            Dim DiasProporcion As Double

            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oANUALES = mANUALES

            'TRABAJADOR VIGENTE MES ANTERIOR
            Dim DvigMeses As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(oTRABAJADOR.Clave.Trim, oPERIODO.Ejercicio, oPERIODO.MesAcumula)

            'TRABAJADOR VIGENTE MES ACTUAL
            DvigMeses += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(oTRABAJADOR.Clave.Trim, oPERIODO.Ejercicio, oPERIODO.MesAcumula)

            ' The day count prefers DNOM whenever it is nonzero, and falls back to DVIG. If both
            ' are zero, no branch assigns and Dvig stays 0.
            If oCONCEPTOS.Item("DVIG").Total <> 0 And oCONCEPTOS.Item("DNOM").Total = 0 Then
                Dvig = oCONCEPTOS.Item("DVIG").Total
            ElseIf oCONCEPTOS.Item("DVIG").Total = 0 And oCONCEPTOS.Item("DNOM").Total <> 0 Then
                Dvig = oCONCEPTOS.Item("DNOM").Total
            ElseIf oCONCEPTOS.Item("DVIG").Total <> 0 And oCONCEPTOS.Item("DNOM").Total <> 0 Then
                Dvig = oCONCEPTOS.Item("DNOM").Total
            End If

            ' SEPD and DPEND days are added on top. For example, DNOM 10 plus SEPD 2 gives Dvig
            ' 12.
            Dvig = Dvig + oCONCEPTOS.Item("SEPD").Total + oCONCEPTOS.Item("DPEND").Total

            MontoExento = IIf(oCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The exempt limit works out to one daily UMA or minimum-wage unit per counted day: 30
            ' units, divided by 30, times Dvig. For example, a unit of 100 and Dvig 12 give 1200.
            LimiteMaximo = MontoExento * 30


            'FACTORES DIFERENTES
            LimiteMaximo = LimiteMaximo / 30 * Dvig

            ValesTotal = 0
            oCONCEPTOS.Item("45").Total = ValesTotal
            ' Concept 45 is reset to 0 first. A captured Cap1 is then the amount, and it is
            ' mirrored into 49 and EX49 as fully exempt, with no check against LimiteMaximo.
            If oCONCEPTOS.Item("45").Capturado = True Then
                ValesTotal = oCONCEPTOS.Item("45").Cap1
                oCONCEPTOS.Item("45").Total = ValesTotal
                oCONCEPTOS.Item("49").Total = oCONCEPTOS.Item("45").Total
                oCONCEPTOS.Item("EX49").Total = ValesTotal
                oCONCEPTOS.Item("49").Exento = ValesTotal
                oCONCEPTOS.Item("49").Gravado = oCONCEPTOS.Item("49").Total - oCONCEPTOS.Item("49").Exento
            Else
                ' The rate depends on whether TipoTrabajador starts with "S". For example,
                ' SueldoDiario 400, Dvig 12 and a rate of 0.1 give 480.
                ValesDiario = IIf(Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S", gPARAMS02.ValesDespensaSp, gPARAMS02.ValesDespensaCp)
                ValesTotal = oTRABAJADOR.SueldoDiario * Dvig * ValesDiario
                oCONCEPTOS.Item("45").Total = ValesTotal

                ' The exempt part is capped at LimiteMaximo. In the example, 480 <= 1200, so all
                ' of it is exempt. Concept 45 holds the gross value that d_53_VALES_DESPENSA_FIN
                ' reads later.
                ValesExcento = IIf(oCONCEPTOS.Item("45").Total <= LimiteMaximo, oCONCEPTOS.Item("45").Total, LimiteMaximo)
                oCONCEPTOS.Item("49").Total = oCONCEPTOS.Item("45").Total
                oCONCEPTOS.Item("EX49").Total = ValesExcento
                oCONCEPTOS.Item("49").Exento = ValesExcento
                oCONCEPTOS.Item("49").Gravado = oCONCEPTOS.Item("49").Total - oCONCEPTOS.Item("49").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & oTRABAJADOR.Clave.Trim & "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes a voucher complement, concept 45A, from captured amounts or from a day count. The
    ''' day count combines the current period with monthly accumulations from mANUALES. The result
    ''' is capped at a rounded 30-unit limit and added to PGR1 with nothing exempt.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oANUALES = mANUALES
            oPERIODO = mPERIODO

            oCONCEPTOS.Item("45A").Total = 0
            ' LoadKardexBasico is called on the worker before the day counts are read.
            oTRABAJADOR.LoadKardexBasico()

            ' Calendar length of the month holding the period's FechaInicial. It is used as the
            ' divisor when the category is not "C".
            Dim DiasDelMes As Double = _
            Date.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))

            Dim DiasTrab, AcumDiasTrab, DiasSS As Double

            ' Worked days for this run: vigencia, vacation, seventh-day and pending days, minus
            ' absences (DAUS), plus DIASO.
            DiasTrab = oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("DVAC").Total + _
            oCONCEPTOS.Item("SEPD").Total + oCONCEPTOS.Item("DPEND").Total

            DiasTrab = DiasTrab - oCONCEPTOS.Item("DAUS").Total
            DiasTrab = DiasTrab + oCONCEPTOS.Item("DIASO").Total

            ' The same formula over the monthly accumulations in mANUALES. DiasSS is the sum of
            ' the two totals.
            AcumDiasTrab = oANUALES.Item("DVIG").AcumuladoMensual + oANUALES.Item("DVAC").AcumuladoMensual + _
            oANUALES.Item("SEPD").AcumuladoMensual + oANUALES.Item("DPEND").AcumuladoMensual

            AcumDiasTrab = AcumDiasTrab - oANUALES.Item("DAUS").AcumuladoMensual
            AcumDiasTrab = AcumDiasTrab + oANUALES.Item("DIASO").AcumuladoMensual

            DiasSS = DiasTrab + AcumDiasTrab

            'POR TABLA SACAR PORCENTAJE --> BANDA INFORMATIVA
            Dim Monto_Exento As Double = IIf(oCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The limit is 30 daily units rounded to a whole amount. For example, a unit of 103.7
            ' gives 3111.
            Dim Tope_Exento As Double = Monto_Exento * 30
            Tope_Exento = Math.Round(Tope_Exento, 0)

            ' A captured Cap2 is used as the amount as-is, without the limit. Only the Cap1
            ' proration below is checked against Tope_Exento.
            If oCONCEPTOS.Item("45A").Capturado = True Then
                If oCONCEPTOS.Item("45A").Cap2 <> 0 Then
                    oCONCEPTOS.Item("45A").Total = oCONCEPTOS.Item("45A").Cap2
                Else
                    ' Cap1 is prorated only for company "004". For other companies with Cap2 at
                    ' zero, the Total stays at the 0 set on entry.
                    If oTRABAJADOR.ClaveCompania.Trim = "004" Then          'SUCURSAL DELICATESSEN
                        If oTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            oCONCEPTOS.Item("45A").Total = (oCONCEPTOS.Item("45A").Cap1 / 30) * DiasTrab
                        Else
                            oCONCEPTOS.Item("45A").Total = (oCONCEPTOS.Item("45A").Cap1 / DiasDelMes) * DiasTrab
                        End If
                    End If

                    ' The prorated amount, for example 3000 / 30 * 12 = 1200, is cut to
                    ' Tope_Exento when it exceeds it.
                    If oCONCEPTOS.Item("45A").Total > Tope_Exento Then
                        oCONCEPTOS.Item("45A").Total = Tope_Exento
                    End If
                End If
            Else
                ' The computed path applies only to company "006" with category "C". It pays 10%
                ' of SueldoDiario per day in DiasSS, capped. For example, 400 * 0.1 * 25 = 1000,
                ' below a limit of 3000.
                If oTRABAJADOR.ClaveCompania.Trim = "006" Then
                    If oTRABAJADOR.CategoriaFactor.Trim = "C" Then  'BANDA INFORMATIVA --> BASES_PORCENTAJE
                        oCONCEPTOS.Item("45A").Total = (oTRABAJADOR.SueldoDiario * 0.1) * DiasSS
                        If oCONCEPTOS.Item("45A").Total > Tope_Exento Then
                            oCONCEPTOS.Item("45A").Total = Tope_Exento
                        End If
                    End If
                End If
            End If

            ' Whatever 45A holds, including 0, is added to PGR1 as fully Gravado.
            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("45A").Total
            oCONCEPTOS.Item("45A").Exento = 0
            oCONCEPTOS.Item("45A").Gravado = oCONCEPTOS.Item("45A").Total - oCONCEPTOS.Item("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles concept 49Y from the first nonzero captured value, or else from saldo "64" when that
    ''' saldo exists. Without either, the Total is left as received.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_CONCEPTO
            Dim oCONCEPTOSGENERAL As CLS_COLLECTION_CONCEPTOS

            oCONCEPTOS = mCONCEPTOS.Item("49Y")
            oCONCEPTOSGENERAL = mCONCEPTOS

            If oCONCEPTOS.Capturado = True Then
                If (oCONCEPTOS.Cap1) <> 0 Then
                    oCONCEPTOS.Total = oCONCEPTOS.Cap1
                ElseIf oCONCEPTOS.Cap2 <> 0 Then
                    oCONCEPTOS.Total = oCONCEPTOS.Cap2
                ElseIf oCONCEPTOS.Cap3 <> 0 Then
                    oCONCEPTOS.Total = oCONCEPTOS.Cap3
                Else
                    oCONCEPTOS.Total = 0
                End If
            Else
                If mSALDOS.Item("64") IsNot Nothing Then
                    oCONCEPTOS.Total = mSALDOS.Item("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z is only ever set from captured values. Otherwise its Total is untouched.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_CONCEPTO
            Dim oCONCEPTOSGENERAL As CLS_COLLECTION_CONCEPTOS

            oCONCEPTOS = mCONCEPTOS.Item("49Z")
            oCONCEPTOSGENERAL = mCONCEPTOS

            If oCONCEPTOS.Capturado = True Then
                If (oCONCEPTOS.Cap1) <> 0 Then
                    oCONCEPTOS.Total = oCONCEPTOS.Cap1
                ElseIf oCONCEPTOS.Cap2 <> 0 Then
                    oCONCEPTOS.Total = oCONCEPTOS.Cap2
                ElseIf oCONCEPTOS.Cap3 <> 0 Then
                    oCONCEPTOS.Total = oCONCEPTOS.Cap3
                Else
                    oCONCEPTOS.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the tax calculation to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC. Being
    ''' Overridable, a derived class can replace it; ProcesarCalculoFiniquito calls it after the
    ''' earnings and the PGR1 accumulation are in place.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53 takes a captured Cap1, or else the gross value of concept 45 written by
    ''' p_45_ValesDespensa_FIN, with a negative value replaced by 0.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.Item("53").Capturado = True Then
                oCONCEPTOS.Item("53").Total = oCONCEPTOS.Item("53").Cap1
            Else

                If oCONCEPTOS.Item("45").Total < 0 Then
                    oCONCEPTOS.Item("53").Total = 0
                Else
                    oCONCEPTOS.Item("53").Total = oCONCEPTOS.Item("45").Total
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund refund, concept 54B, from captured values, or from both fund
    ''' balances plus two periods' worth of concept 42, minus what 54B already paid this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_CONCEPTO
            Dim oCONCEPTOSGENERAL As CLS_COLLECTION_CONCEPTOS
            Dim DevAcumuladoAnual As Double = mANUALES.Item("54B").AcumuladoAnual

            oCONCEPTOS = mCONCEPTOS.Item("54B")
            oCONCEPTOSGENERAL = mCONCEPTOS

            If oCONCEPTOS.Capturado = True Then
                If (oCONCEPTOS.Cap1) <> 0 Then
                    oCONCEPTOS.Total = oCONCEPTOS.Cap1
                ElseIf oCONCEPTOS.Cap2 <> 0 Then
                    oCONCEPTOS.Total = oCONCEPTOS.Cap2
                ElseIf oCONCEPTOS.Cap3 <> 0 Then
                    oCONCEPTOS.Total = oCONCEPTOS.Cap3
                Else
                    oCONCEPTOS.Total = 0
                End If
            Else
                If mSALDOS.Item("54") IsNot Nothing Then
                    ' For example, saldo 54 = 5000, saldo 54A = 5000, and 42 = 200 counted twice,
                    ' minus 1000 already paid, gives 9400. A missing 54A counts as 0. A missing 54
                    ' leaves the Total unchanged.
                    oCONCEPTOS.Total = ((mSALDOS.Item("54").Saldo) + (If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0)) + (oCONCEPTOSGENERAL.Item("42").Total * 2)) - (DevAcumuladoAnual)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the union dues, concept 58, which starts at 0 on every call. The value is a
    ''' captured Cap1, a fixed CuotaSindicalMonto, or a company-specific formula, and the computed
    ''' paths require a nonzero DVIG.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS

            Dim gUMA As Boolean
            Dim BaseSalarioMH As Double

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oANUALES = mANUALES

            'SINDICALIZADO
            gUMA = IIf(oCONCEPTOS.Item("58").AplicaUma = "SI", True, False)
            BaseSalarioMH = IIf(gUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            oCONCEPTOS.Item("58").Total = 0

            If oCONCEPTOS.Item("58").Capturado = True Then
                oCONCEPTOS.Item("58").Total = oCONCEPTOS.Item("58").Cap1
            Else

                If oCONCEPTOS.Item("DVIG").Total <> 0 Then
                    ' In VB, And binds tighter than Or. The test is therefore (category "S" and a
                    ' nonzero amount and a company outside the list) Or (company "005" with a
                    ' branch other than "005"). The second group gets the fixed amount regardless
                    ' of category or CuotaSindicalMonto.
                    If oTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And
                        (oTRABAJADOR.ClaveCompania.Trim <> "001" And oTRABAJADOR.ClaveCompania.Trim <> "002" And
                        oTRABAJADOR.ClaveCompania.Trim <> "003" And oTRABAJADOR.ClaveCompania.Trim <> "004" And
                        oTRABAJADOR.ClaveCompania.Trim <> "006" And oTRABAJADOR.ClaveCompania.Trim <> "012" And oTRABAJADOR.ClaveCompania.Trim <> "009") Or
                        (oTRABAJADOR.ClaveCompania.Trim = "005" And oTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        'SINDICALIZADO SUPERVISOR

                        oCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    Else
                        'SINDICALIZADO
                        If oTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If oTRABAJADOR.ClaveCompania.Trim = "003" Then
                                ' Company "003" pays 3% of SueldoDiario per payroll day. For
                                ' example, 400 * 0.03 * 15 DNOM gives 180.
                                oCONCEPTOS.Item("58").Total = (oTRABAJADOR.SueldoDiario * 0.03) * oCONCEPTOS.Item("DNOM").Total
                            End If

                            If oTRABAJADOR.ClaveCompania.Trim = "009" And oCONCEPTOS.Item("DNOM").Total > 0 Then
                                ' Company "009" pays twice CuotaSindicalMonto, less the monthly
                                ' accumulation of 58A, not 58. This assignment overrides the "003"
                                ' one only if both codes could match, which they cannot.
                                oCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - oANUALES.Item("58A").AcumuladoMensual
                            End If


                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For companies "009" and "012", category "S" and at least one payroll day, concept 58A is a
    ''' captured Cap1 or a top-up of the monthly total to 69.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO
            Dim oTRABAJADOR As CLS_TRABAJADORc

            oCONCEPTOS = mCONCEPTOS
            oANUALES = mANUALES
            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR

            If oTRABAJADOR.ClaveCompania.Trim = "009" Or oTRABAJADOR.ClaveCompania.Trim = "012" Then
                If oTRABAJADOR.CategoriaFactor.Trim = "S" And oCONCEPTOS.Item("DNOM").Total >= 1 Then
                    If oCONCEPTOS.Item("58A").Capturado = True Then
                        oCONCEPTOS.Item("58A").Total = oCONCEPTOS.Item("58A").Cap1
                    Else
                        ' For example, 40 already deducted this month gives 69 - 40 = 29. At 69 or
                        ' above, the Total is not assigned here and keeps its incoming value.
                        If oANUALES.Item("58A").AcumuladoMensual < 69 Then
                            oCONCEPTOS.Item("58A").Total = 69 - oANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as d_58A_SEGURO_VIDA_CROC_FIN_, applied to concept 58B with a monthly total of 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO
            Dim oTRABAJADOR As CLS_TRABAJADORc

            oCONCEPTOS = mCONCEPTOS
            oANUALES = mANUALES
            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR

            If oTRABAJADOR.ClaveCompania.Trim = "009" Or oTRABAJADOR.ClaveCompania.Trim = "012" Then
                If oTRABAJADOR.CategoriaFactor.Trim = "S" And oCONCEPTOS.Item("DNOM").Total >= 1 Then
                    If oCONCEPTOS.Item("58B").Capturado = True Then
                        oCONCEPTOS.Item("58B").Total = oCONCEPTOS.Item("58B").Cap1
                    Else
                        ' For example, 2 already deducted gives 3. At 5 or more, the Total is left
                        ' as received.
                        If oANUALES.Item("58B").AcumuladoMensual < 5 Then
                            oCONCEPTOS.Item("58B").Total = 5 - oANUALES.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts the housing insurance, concept 66, only when concept 56 has a nonzero Total. It
    ''' takes the first nonzero captured value, or tops the bimestral accumulation up to
    ''' gPARAMS02.PolizaSeguroInfonavit.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS

            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            oANUALES = mANUALES

            If oCONCEPTOS.Item("56").Total <> 0 Then            'INFONAVIT
                If oCONCEPTOS.Item("66").Capturado = True Then
                    If oCONCEPTOS.Item("66").Cap1 <> 0 Then
                        oCONCEPTOS.Item("66").Total = oCONCEPTOS.Item("66").Cap1
                    ElseIf oCONCEPTOS.Item("66").Cap2 <> 0 Then
                        oCONCEPTOS.Item("66").Total = oCONCEPTOS.Item("66").Cap2
                    ElseIf oCONCEPTOS.Item("66").Cap3 <> 0 Then
                        oCONCEPTOS.Item("66").Total = oCONCEPTOS.Item("66").Cap3
                    Else
                        ' With all three captures at zero, this assigns Cap1, which is zero, so
                        ' the Total ends at 0.
                        oCONCEPTOS.Item("66").Total = oCONCEPTOS.Item("66").Cap1
                    End If
                Else
                    ' For example, a policy of 30 with 10 already deducted in the bimester gives
                    ' 20. Once the accumulation reaches the policy amount, nothing more is
                    ' deducted.
                    If oANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        oCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - oANUALES.Item("66").AcumuladoBimestral
                    Else
                        oCONCEPTOS.Item("66").Total = 0
                    End If
                End If
            Else
                oCONCEPTOS.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function

    'SOBRE GIRO
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO

            ' Concept 99 is set only from a captured Cap1. Otherwise its Total is left as
            ' received.
            If oCONCEPTOS.Item("99").Capturado = True Then
                oCONCEPTOS.Item("99").Total = oCONCEPTOS.Item("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity days, concept DINCAP. It takes a captured Cap1, or counts rows of absence
    ''' type 'I' in a date window chosen by gPARAMS02.TipoCorteIncapacidades. Overridable so a
    ''' derived class can replace it.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO
            Dim DiasVigencia, DiasAusenMS As Integer

            DiasVigencia = 0
            DiasAusenMS = 0

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            If oCONCEPTOS.Item("DINCAP").Capturado = True Then
                oCONCEPTOS.Item("DINCAP").Total = oCONCEPTOS.Item("DINCAP").Cap1
            Else
                Dim CON_FECHA_INICIAL, CON_FECHA_FINAL As Date
                ' "A" selects the period's cut dates, FechaCorteInicial to FechaCorteFinal. Any
                ' other value uses FechaInicial to FechaFinal.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    CON_FECHA_INICIAL = oPERIODO.FechaCorteInicial
                    CON_FECHA_FINAL = oPERIODO.FechaCorteFinal
                Else
                    CON_FECHA_INICIAL = oPERIODO.FechaInicial
                    CON_FECHA_FINAL = oPERIODO.FechaFinal
                End If

                ' A last movement inside the window moves its start to that date, so days before
                ' the movement are not counted.
                If oTRABAJADOR.FechaUltimoMov >= CON_FECHA_INICIAL And oTRABAJADOR.FechaUltimoMov <= CON_FECHA_FINAL Then
                    CON_FECHA_INICIAL = oTRABAJADOR.FechaUltimoMov
                End If

                '*** Obtiene los Dias Ausentismos SS ***
                Dim NoPagaAus As DataTable
                Dim NoPagaDr() As DataRow
                Dim ExprPaga As String
                Dim DiasNoPagaTodos As Integer = 0

                NoPagaAus = oTRABAJADOR.GetAusentismos
                If NoPagaAus IsNot Nothing Then
                    ' Each row of type 'I' inside the window counts as one day. With no absence
                    ' table, the count stays 0.
                    ExprPaga = "(fecha_ausentismo>=#" & Format(CON_FECHA_INICIAL, "MM/dd/yyyy") & "#)" + " AND (fecha_ausentismo<=#" & Format(CON_FECHA_FINAL, "MM/dd/yyyy") & "#)" + " AND (tipo_ausentismo IN ('I'))"
                    NoPagaDr = NoPagaAus.Select(ExprPaga)
                    DiasNoPagaTodos = NoPagaDr.Length
                End If
                oCONCEPTOS.Item("DINCAP").Total = DiasNoPagaTodos

            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified-absence days, concept DIASF. It takes a captured Cap1 or counts the
    ''' worker's rows in the global gdtFALTAS table. The computed path runs only when
    ''' gPARAMS02.PagoVigencia is "NO"; otherwise DIASF is left as received.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            Dim DiasFalta As Integer = 0

            If oCONCEPTOS.Item("DIASF").Capturado = True Then
                oCONCEPTOS.Item("DIASF").Total = oCONCEPTOS.Item("DIASF").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim ExprTrab As String
                    Dim drFaltas() As DataRow

                    Dim CON_FECHA_INICIAL, CON_FECHA_FINAL As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        CON_FECHA_INICIAL = oPERIODO.FechaCorteInicial
                        CON_FECHA_FINAL = oPERIODO.FechaCorteFinal
                    Else
                        CON_FECHA_INICIAL = oPERIODO.FechaInicial
                        CON_FECHA_FINAL = oPERIODO.FechaFinal
                    End If

                    If oTRABAJADOR.FechaUltimoMov >= CON_FECHA_INICIAL And oTRABAJADOR.FechaUltimoMov <= CON_FECHA_FINAL Then
                        CON_FECHA_INICIAL = oTRABAJADOR.FechaUltimoMov
                    End If

                    ' Rows are matched by the worker's Clave in column cve146 only. The count is
                    ' the number of matching rows.
                    ExprTrab = "(cve146='" & oTRABAJADOR.Clave.Trim & "')"
                    drFaltas = gdtFALTAS.Select(ExprTrab)
                    DiasFalta = drFaltas.Length

                    ' For ClaveTipoNomina "1" the count is capped at 6. For example, 8 rows give
                    ' 6.
                    If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFalta > 6 Then
                        DiasFalta = 6
                    End If

                    oCONCEPTOS.Item("DIASF").Cap1 = DiasFalta
                    oCONCEPTOS.Item("DIASF").Total = DiasFalta
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try
    End Function


    'TRABAJADOR VIGENTE
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside the Try so the Catch message can include the worker's Clave.
        Dim oTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            Dim oPERIODO As CLS_PERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim DiasProporcion As Integer = 0

            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            ' A nonzero Cap1 counts as captured even when the Capturado flag is not set.
            If oCONCEPTOS.Item("DVIG").Cap1 <> 0 Or oCONCEPTOS.Item("DVIG").Capturado = True Then
                oCONCEPTOS.Item("DVIG").Total = oCONCEPTOS.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza = True Then
                    If (oTRABAJADOR.TipoTrabajador.Trim <> "SA" And oPERIODO.IsMesFin = True) Then
                        ' With PagoConfianza on, a worker not of type "SA" in a month-end period
                        ' of at least 15 days is capped at 15 worked days before vacation days are
                        ' subtracted. For example, DiasTrabajados 16 and DVAC 3 give 12.
                        If oPERIODO.Dias >= 15 And oTRABAJADOR.DiasTrabajados > 15 Then
                            oCONCEPTOS.Item("DVIG").Total = 15 - oCONCEPTOS.Item("DVAC").Total
                        Else
                            oCONCEPTOS.Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - oCONCEPTOS.Item("DVAC").Total
                        End If
                    Else
                        oCONCEPTOS.Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - oCONCEPTOS.Item("DVAC").Total
                    End If
                Else
                    oCONCEPTOS.Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - oCONCEPTOS.Item("DVAC").Total
                End If
            End If

            ' Subtracting DVAC can go below zero, so the result is floored at 0.
            If oCONCEPTOS.Item("DVIG").Total < 0 Then
                oCONCEPTOS.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of the listed types within the period's cut dates into DAUS, then subtracts
    ''' that count from DVIG, floored at 0. Because DVIG is reduced in place, a second call
    ''' subtracts the absences again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            Dim ExprTrab As String
            Dim drAUSENTISMO() As DataRow
            Dim dtAUSENTISMO As DataTable
            Dim DiasAusentismo As Integer
            Dim MesFinPer, AñoFinPer As Integer
            Dim InicioQuincena As Date
            Dim FinQuincena As Date

            MesFinPer = oPERIODO.FechaCorteFinal.Month.ToString - 1
            AñoFinPer = oPERIODO.FechaCorteFinal.Year.ToString

            If MesFinPer <= 0 Then
                MesFinPer = 12
                AñoFinPer = AñoFinPer - 1
            End If

            InicioQuincena = "23/" & MesFinPer & "/" & AñoFinPer

            FinQuincena = "22/" & oPERIODO.FechaCorteFinal.Month.ToString & "/" & _
            oPERIODO.FechaCorteFinal.Year.ToString

            dtAUSENTISMO = oTRABAJADOR.GetAusentismos
            If dtAUSENTISMO IsNot Nothing Then
                ' Each row of types F, I, O, P, R, S or PE between FechaCorteInicial and
                ' FechaCorteFinal counts as one day. With no absence table, the count stays 0.
                ExprTrab = "(fecha_ausentismo>=#" & Format(oPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#)" + " AND (fecha_ausentismo<=#" & Format(oPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#)" + " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                drAUSENTISMO = dtAUSENTISMO.Select(ExprTrab)
                DiasAusentismo = drAUSENTISMO.Length
            End If

            ' DAUS is overwritten, not accumulated, and DVIG must already hold its worked days
            ' before this runs.
            oCONCEPTOS.Item("DAUS").Total = 0
            oCONCEPTOS.Item("DAUS").Total = DiasAusentismo

            'Quitamos las faltas injustificadas a los dias trabajados
            oCONCEPTOS.Item("DVIG").Total -= oCONCEPTOS.Item("DAUS").Total
            If oCONCEPTOS.Item("DVIG").Total < 0 Then
                oCONCEPTOS.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the net pay, TOTA, to PERC minus DEDU rounded to a whole amount. The rounding
    ''' difference is stored in REDO and folded into DEDU, so that PERC - DEDU still equals TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim redondeo As Double
            Dim Diferencia As Double

            oCONCEPTOS = mCONCEPTOS
            oCONCEPTOS.Item("TOTA").Total = oCONCEPTOS.Item("PERC").Total - oCONCEPTOS.Item("DEDU").Total

            ' Math.Round with no mode uses banker's rounding. For example, 1234.56 becomes 1235
            ' and 1234.5 becomes 1234.
            redondeo = Math.Round(oCONCEPTOS.Item("TOTA").Total, 0)
            Diferencia = oCONCEPTOS.Item("TOTA").Total - redondeo
            Diferencia = Math.Round(Diferencia, 2)

            oCONCEPTOS.Item("REDO").Total = Diferencia
            oCONCEPTOS.Item("TOTA").Total = redondeo
            ' Continuing the example, REDO = 1234.56 - 1235 = -0.44. Adding it to DEDU gives PERC
            ' - DEDU = 1235.
            oCONCEPTOS.Item("DEDU").Total += oCONCEPTOS.Item("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function

    '- Control de Exentos de Concepto de Indemnizacion por Finiquitos y Retroactivo. -
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates the exempt split of the severance concepts to
            ' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. It expects the severance Totals to be set
            ' first.
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

#Region " Siguiente Detalle de Instrucciones Por Modificar en Conceptos del Sistema "

    'Funciones de Procesamiento de Percepciones (Metodo Mixto)    

    'NOTA: EN LAS FUNCIONES INICIALES SE DEBEN PODER RELACIONAR VARIABLES PARA QUE LOS CALCULOS FINALES SALGAN BIEN.
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        ' Runs the full termination calculation for one worker in a fixed order: day counters,
        ' earnings, exempt and taxable totals, balances and deductions, tax, deductions,
        ' provisions and final totals. All steps share and mutate the same mCONCEPTOS. The methods
        ' defined in this class catch their own errors, so a failing step leaves its concepts
        ' partly updated and the sequence continues.
        Try

            ' Day counters come first because the earnings below read DIASF, DINCAP, DAUS, DVAC,
            ' DVIG and DNOM.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'DIAS FALTA INJUSTIFICADA FINIQUITO
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)                'DIAS DE INCAPACIDAD FINIQUITO

            '--PREPARAR AQUI TODOS LOS CONCEPTOS EN FALTAS, PERMISOS, INCAPACIDADES, ZTA
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)                       'DIAS DE DESCANSO TRABAJADOS FINIQUITOS

            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)              'DIAS DE DESCANSO X VACACIONES
            ' DVAC is computed before DVIG, whose inherited calculation may subtract vacation
            ' days, as the DVIG methods in this class do.
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      'DIAS DE VACACIONES FINIQUITO
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The seventh-day counter runs only for weekly periods whose TipoNomina is not "6".
            ' Otherwise SEPD keeps its incoming value for the methods that add it into their day
            ' counts.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)                        'SEPTIMO DIA FINIQUITO
            End If

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")                    'SUELDO

            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)             'SEPTIMO DIA
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'FALTAS JUSTIFICADAS
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)               'INCAPACIDADES
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)       'INCAPACIDADES POR MATERNIDAD
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)               'INCAPACIDADES DE RT
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)      'PERMISO SOLIDARIO (INASISTENCIA PAGADA)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)        'PERMISO SIN SUELDO (INASISTENCIA NO PAGADA)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)              'RETARDOS
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)            'SUSPENDIDO
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)        'PERMISO CON SUELDO (LIC SINDICAL)


            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)             '---- COMISIONES ----
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)          'CUARTOS EXTRAS
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")    'DIAS PENDIENTES
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)      'Rembolso Infonavit
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)        'COMPENSACIONES DR
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)        'COMPENSACIONES EV

            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Overtime must run before the other PGR1 contributors read EX10, EX17 and EX18, and
            ' before c_PGR1_PERCEPCION_GRAVADA_ uses the accumulator.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)                          'HORAS EXTRAS FINIQUITO
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                   'COMPENSACION
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                   'COMPENSACION ISR
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     'COMPENISACION RENTA
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          'TURNOS DOBLES
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     'FONACOT
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                      'FESTIVO SINDICAL
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                    'PRIMA DOMINICAL

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                             'VACACIONES
            ' p_20A_VacacionesProporcion must precede p_21_PRIMA_VACACIONAL_FIN_, because it can
            ' fill concept 21's Cap1 and set its Capturado flag, which decides the branch p_21
            ' takes.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                   'PREMIO X PRODUCTIVIDAD
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  'GRATIFICACION 10 MAYO
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                               'DESCUENTO POR PAGO EN EXCESO
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                              'INCENTIVO
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                        'AYUDA DE GASOLINA
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                        'AYUDA POR DEFUNCION
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The year-end bonus reads EX30's annual accumulation from mANUALES to limit its
            ' exempt part.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)               'AGUINALDO
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)                               'INDEMNIZACION
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)                 'INDEMNIZACION 20 DIAS AÑO
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     'GRATIFICACION POR RETIRO
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)                           'PRIMA DE ANTIGUEDAD
            ' The severance concepts 32, 32A, 32B and 33 are all computed before their shared
            ' exemption step runs.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     'EXENTOS ANTIGUEDAD,RETROACTIVO,DINDEM

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)      'PREMIO PUNTUALIDAD

            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)      'PREMIO DE ASISTENCIA
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Runs after p_40B_PREMIO_PUNTUALIDAD_A_FIN_ and overwrites 40B's Total with 41C's
            ' amount.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 set here is read later by d_54B_DevFondoAhorroTrabajador and by the
            ' savings-fund settlement methods.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")       'FONDO DE AHORRO

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          'VALES GASOLINA
            ' p_45_ValesDespensa_FIN reads DVIG, DNOM, SEPD and DPEND, and
            ' p_45A_ComplementoVales_FIN_ reads DVAC, DAUS and DIASO, all of which are set by the
            ' day counters above.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     'SUBSIDIO POR INCAPACIDAD

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                   'AJUSTE SUELDOS NETOS

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'REMBOLSO INFONAVIT
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")         'PERCEPCIONES SATELITE                      
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                               'AJUSTE
            ' PERC, the exempt totals and PGR1 are totalled once all earnings have been written,
            ' before balances, deductions and tax use them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '--------------------------
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            'ISPT por último y anules que afectan ISPT

            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)        'ISPT SUBSIDIO EMPLEO
            ' The tax step comes first among the deductions, right after earnings and balances,
            ' passing the finiquito's AplicaPagoSubs flag through.
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          'BASE ISPT + PRIMA_DOMINICAL + PTU
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                                'FONACOT SUBSIDIO

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")               'IMSS
            ' Reads the gross concept 45 written earlier by p_45_ValesDespensa_FIN.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)                         'FONDO AHORRO
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                    'PENSION ALIMENTICIA

            ' The housing-credit deduction runs only when the worker has worked days.
            ' d_66_SEGURO_VIVIENDA_FIN_ depends on concept 56 being nonzero.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)       'CREDITO INFONAVIT
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The union deductions read DVIG, DNOM and the monthly 58A and 58B accumulations in
            ' mANUALES.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                            'CUOTA SINDICAL
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                       'COMEDOR EMPLEADOS
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                        'ANTICIPO DE SUELDO

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                      'SEGURO VIVIENDA

            End If

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                           'SOBRE GIRO
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                               'DEDUCCIONES SATELITE
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  'PROVISION DE AGUINALDO
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                 'PROVISION DE VACACIONES
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                         'PROVISION DE SAR
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                          'PROVISION PRIMA VACACIONES
            ' PERC is totalled again after the deduction phase, followed by DEDU, so that the
            ' final totals include any concepts changed since the first pass.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                         'PERCEPCIONES
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          'DEDUCCIONES
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                   'NOMINA ELECTRONICA
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                         'SUELDO NORMAL

        Catch ex As Exception
            ' Only exceptions that escape the called methods reach this handler. The ones defined
            ' in this class show their own messages and return normally.
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try
    End Sub

#End Region

End Class
