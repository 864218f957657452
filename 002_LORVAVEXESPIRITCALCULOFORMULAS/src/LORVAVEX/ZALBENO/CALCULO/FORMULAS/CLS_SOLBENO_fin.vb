' Computes the settlement payroll for one worker by filling entries of a concept collection keyed
' by short codes, each with Cap1–Cap3 inputs and Total, Exento and Gravado outputs. Most
' perception methods turn captured inputs or settlement data into a Total. They then split it into
' an exempt part, capped by a daily value from gPARAMS02 times a count, and a taxable remainder,
' booking the exempt part under an EX-prefixed concept. Accumulators such as PGR1, EXEN and EX44
' are added to with +=, and many methods read Totals written by earlier ones, so results depend on
' call order. ProcesarCalculoFiniquito fixes that order: day counts, perceptions, aggregate
' totals, deductions, provisions, then final totals.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Math
Imports System.Windows
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CALCULO.FINIQUITOS
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS
Imports System

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS


    ''' <summary>
    ''' Settlement formulas built on CLS_SOLBENO. Each method reads and writes the concept collection by
    ''' concept code. Cap1, Cap2 and Cap3 are inputs, and the Capturado flag makes manual input take
    ''' precedence. Errors are shown in a message box and swallowed, so the calculation keeps going
    ''' with whatever values are already present.
    ''' </summary>
    Public Class CLS_SOLBENO_fin

        Inherits CLS_SOLBENO

        Private OPERACION As String

        ''' <summary>
        ''' Prices the captured concepts 10, 11, 17 and 18. Concepts 10, 17 and 18 are split into
        ''' exempt and taxable parts that share one limit, used up in that order. Concept 11 is
        ''' always fully taxable. Taxable parts are added to PGR1, and exempt parts go to EX10, EX17
        ''' and EX18.
        ''' </summary>
        Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)


            Try
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vTrabajador As CLS_TRABAJADOR = mTRABAJADOR
                Dim vPeriodo As CLS_PERIODO = mPERIODO
                ' Only 10, 11 and EX10 are zeroed here. 17, 18, EX17 and EX18 are not, so an
                ' uncaptured 17 or 18 keeps whatever values it already held, and their limits
                ' still subtract EX10 from this run.
                vConceptos("10").Total = 0
                vConceptos("11").Total = 0
                vConceptos("EX10").Total = 0
                ' The multiplier comes from concept 10's Cap1 alone and is reused for 17 and 18. A
                ' Cap1 of 6 gives 1, and a Cap1 of 9 or more gives 2, which doubles every limit
                ' below.
                Dim vNumHorasTS As Integer = IIf(vConceptos("10").Cap1 < 9, 1, 2)
                Dim vTopeDiario As Double
                Dim vTope As Double
                If vConceptos("10").Capturado Then
                    ' Cap1 is read as hours and Cap2 as a ready amount, and exactly one of them
                    ' must be non-zero; otherwise Total stays at the zero set above. Example:
                    ' SueldoDiario 400 and Cap1 3 give 400 / 8 × 2 × 3 = 300.
                    If (vConceptos("10").Cap1 <> 0 And vConceptos("10").Cap2 = 0) Then
                        vConceptos("10").Total = vTrabajador.SueldoDiario / 8.0# * 2 * vConceptos("10").Cap1
                    End If
                    If (vConceptos("10").Cap1 = 0 And vConceptos("10").Cap2 <> 0) Then
                        vConceptos("10").Total = vConceptos("10").Cap2
                    End If
                    ' The daily base is UMA_Diario when the concept's Exento_UMA flag is set and
                    ' SalarioMinimoDf otherwise, and the limit is five bases per multiplier step.
                    ' Example: a base of 100 with multiplier 1 gives a limit of 500; with
                    ' multiplier 2 it gives 1000.
                    vTopeDiario = IIf(vConceptos("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    vTope = vTopeDiario * 5 * vNumHorasTS
                    ' A worker earning at or below SalarioMinimoDf has the whole Total exempt, and
                    ' nothing is added to PGR1. This test always uses the minimum wage, even when
                    ' the limit itself was built on UMA_Diario.
                    If vTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        vConceptos("EX10").Total = vConceptos("10").Total
                        vConceptos("10").Exento = vConceptos("10").Total
                        vConceptos("10").Gravado = vConceptos("10").Total - vConceptos("10").Exento
                    Else

                        ' Above the minimum wage, half of Total is exempt up to the limit and the
                        ' rest is taxable. Example with limit 500: a Total of 300 gives EX10 150
                        ' and PGR1 += 150. A Total of 1200 has a half of 600, which passes the
                        ' limit, so EX10 is 500 and PGR1 += 700.
                        If vConceptos("10").Total / 2.0# <= vTope Then
                            vConceptos("EX10").Total = vConceptos("10").Total / 2.0#
                            vConceptos("PGR1").Total += vConceptos("10").Total / 2.0#
                            vConceptos("10").Exento = vConceptos("10").Total / 2.0#
                            vConceptos("10").Gravado = vConceptos("10").Total - vConceptos("10").Exento
                        Else
                            vConceptos("EX10").Total = vTope
                            vConceptos("PGR1").Total += vConceptos("10").Total - vTope
                            vConceptos("10").Exento = vTope
                            vConceptos("10").Gravado = vConceptos("10").Total - vConceptos("10").Exento
                        End If
                    End If
                End If


                If vConceptos("11").Capturado Then
                    ' Concept 11 is priced at three times the hourly rate for Cap1 hours, ignores
                    ' Cap2, and is added whole to PGR1 with no exempt part. Example: SueldoDiario
                    ' 400 and Cap1 2 give 400 / 8 × 3 × 2 = 300.
                    vConceptos("11").Total = vTrabajador.SueldoDiario / 8.0# * 3 * vConceptos("11").Cap1
                    vConceptos("PGR1").Total += vConceptos("11").Total
                    vConceptos("11").Exento = 0
                    vConceptos("11").Gravado = vConceptos("11").Total - vConceptos("11").Exento
                End If

                '/////////////
                '' DOBLES
                '/////////////
                If vConceptos("17").Capturado Then
                    If (vConceptos("17").Cap1 <> 0 And vConceptos("17").Cap2 = 0) Then
                        ' Unlike concept 10, Cap1 here multiplies the full daily wage rather than
                        ' an hourly rate: SueldoDiario 400 and Cap1 1 give 800.
                        vConceptos("17").Total = vTrabajador.SueldoDiario * 2 * vConceptos("17").Cap1
                    End If
                    If (vConceptos("17").Cap1 = 0 And vConceptos("17").Cap2 <> 0) Then
                        vConceptos("17").Total = vConceptos("17").Cap2
                    End If
                    ' The daily base follows this concept's own Exento_UMA flag, but the
                    ' multiplier is still the one derived from concept 10's Cap1.
                    vTopeDiario = IIf(vConceptos("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    vTope = vTopeDiario * 5 * vNumHorasTS

                    If vTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        vConceptos("EX17").Total = vConceptos("17").Total
                        vConceptos("17").Exento = vConceptos("17").Total
                        vConceptos("17").Gravado = vConceptos("17").Total - vConceptos("17").Exento
                    Else

                        ' The limit is shared with concept 10, so the exempt part already booked
                        ' in EX10 counts against it. Example: limit 500, EX10 150, Total 800.
                        ' Since 400 + 150 exceeds 500, EX17 becomes 350 and PGR1 receives the
                        ' other 450.
                        If vConceptos("17").Total / 2.0# + vConceptos("EX10").Total <= vTope Then
                            vConceptos("EX17").Total = vConceptos("17").Total / 2.0#
                            vConceptos("PGR1").Total += vConceptos("17").Total / 2.0#
                            vConceptos("17").Exento = vConceptos("17").Total / 2.0#
                            vConceptos("17").Gravado = vConceptos("17").Total - vConceptos("17").Exento
                        Else
                            vConceptos("EX17").Total = vTope - vConceptos("EX10").Total
                            vConceptos("PGR1").Total += vConceptos("17").Total - vConceptos("EX17").Total
                            vConceptos("17").Exento = vTope - vConceptos("EX10").Total
                            vConceptos("17").Gravado = vConceptos("17").Total - vConceptos("17").Exento
                        End If
                    End If
                End If

                '////////////////
                '/// EXTRAS TRIPLES
                '////////////////
                If vConceptos("18").Capturado Then
                    If (vConceptos("18").Cap1 <> 0 And vConceptos("18").Cap2 = 0) Then
                        ' Priced with the same formula as concept 17, daily wage × 2 × Cap1, with
                        ' Cap2 as the alternative ready amount.
                        vConceptos("18").Total = vTrabajador.SueldoDiario * 2 * vConceptos("18").Cap1
                    End If
                    If (vConceptos("18").Cap1 = 0 And vConceptos("18").Cap2 <> 0) Then
                        vConceptos("18").Total = vConceptos("18").Cap2
                    End If

                    vTopeDiario = IIf(vConceptos("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    vTope = vTopeDiario * 5 * vNumHorasTS

                    If vTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        vConceptos("EX18").Total = vConceptos("18").Total
                        vConceptos("18").Exento = vConceptos("18").Total
                        vConceptos("18").Gravado = vConceptos("18").Total - vConceptos("18").Exento
                    Else


                        ' This is the third user of the shared limit, so EX10 and EX17 are both
                        ' subtracted first. Example: limit 1000, EX10 300, EX17 500, Total 600.
                        ' Since 300 + 800 exceeds 1000, EX18 is 200 and PGR1 gets 400.
                        If vConceptos("18").Total / 2.0# + vConceptos("EX10").Total + vConceptos("EX17").Total <= vTope Then
                            vConceptos("EX18").Total = vConceptos("18").Total / 2.0#
                            vConceptos("PGR1").Total += vConceptos("18").Total / 2.0#
                            vConceptos("18").Exento = vConceptos("18").Total / 2.0#
                            vConceptos("18").Gravado = vConceptos("18").Total - vConceptos("18").Exento
                        Else
                            vConceptos("EX18").Total = vTope - vConceptos("EX10").Total - vConceptos("EX17").Total
                            vConceptos("PGR1").Total += vConceptos("18").Total - vConceptos("EX18").Total
                            vConceptos("18").Exento = vTope - vConceptos("EX10").Total - vConceptos("EX17").Total
                            vConceptos("18").Gravado = vConceptos("18").Total - vConceptos("18").Exento
                        End If
                        ' TOPES QUE SE HAYAN REBASADO
                        If (vConceptos("EX18").Total <= 0) Then
                            ' EX18.Total is floored at zero when the earlier exempt parts have
                            ' reached or passed the limit. Concept 18's Exento and Gravado were
                            ' written before this check and keep their values.
                            vConceptos("EX18").Total = 0.0#
                        End If
                    End If
                End If
            Catch vError As System.Exception
                MessageBox.Show("HORAS_EXTRAS_() : " & vError.Message)
            End Try
        End Function

        '////////////////////////////////////////////
        '//  grupo 19 /////////////////////////
        '////////////////////////////////////////////
        Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            ' Prices concept 19 from one of three inputs, in priority order: Cap3 as an amount,
            ' Cap2 as a count, or Cap1 as a count subject to eligibility checks. In every branch
            ' the exempt limit is the daily UMA or minimum wage times a count. The excess goes to
            ' PGR1 and the exempt part to EX19.
            Try
                Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPeriodo As CLS_PERIODO = mPERIODO
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vDiasTrab As Double = vConceptos("DVIG").Total - vConceptos("DAUS").Total
                Dim vTope As Double


                ' Entered when any input is non-zero or the concept is flagged as captured. If
                ' none of the inner branches applies, Total, EX19 and the split keep their prior
                ' values.
                If vConceptos("19").Cap1 <> 0 Or vConceptos("19").Cap2 <> 0 Or vConceptos("19").Cap3 <> 0 Or vConceptos("19").Capturado Then
                    If vConceptos("19").Cap3 <> 0 Then
                        vConceptos("19").Total = vConceptos("19").Cap3
                        vTope = IIf(vConceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' With an amount in Cap3, the limit count is still Cap2, so Cap3 with Cap2
                        ' at zero gives a limit of 0 and the whole amount is taxable. Example:
                        ' Cap3 500, Cap2 2 and a daily base of 100 give a limit of 200, so EX19 is
                        ' 200 and PGR1 += 300.
                        If vConceptos("19").Total > vTope * vConceptos("19").Cap2 Then
                            vConceptos("EX19").Total = vTope * vConceptos("19").Cap2
                            vConceptos("PGR1").Total += vConceptos("19").Total - (vTope * vConceptos("19").Cap2)
                            vConceptos("19").Exento = vTope * vConceptos("19").Cap2
                            vConceptos("19").Gravado = vConceptos("19").Total - vConceptos("19").Exento
                        Else
                            vConceptos("EX19").Total = vConceptos("19").Total
                            vConceptos("19").Exento = vConceptos("19").Total
                            vConceptos("19").Gravado = vConceptos("19").Total - vConceptos("19").Exento
                        End If
                    ElseIf vConceptos("19").Cap2 <> 0 Then
                        ' Example: Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give 200. With
                        ' a daily base of 100 the limit is 200, and since 200 is not greater than
                        ' 200 the amount is wholly exempt.
                        vConceptos("19").Total = vConceptos("19").Cap2 * vTrabajador.SueldoDiario * gPARAMS02.PrimaDominical

                        vTope = IIf(vConceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If vConceptos("19").Total > vTope * vConceptos("19").Cap2 Then
                            vConceptos("EX19").Total = vTope * vConceptos("19").Cap2
                            vConceptos("PGR1").Total += vConceptos("19").Total - (vTope * vConceptos("19").Cap2)
                            vConceptos("19").Exento = vTope * vConceptos("19").Cap2
                            vConceptos("19").Gravado = vConceptos("19").Total - vConceptos("19").Exento
                        Else
                            vConceptos("EX19").Total = vConceptos("19").Total
                            vConceptos("19").Exento = vConceptos("19").Total
                            vConceptos("19").Gravado = vConceptos("19").Total - vConceptos("19").Exento
                        End If
                    ElseIf vConceptos("19").Cap1 <> 0 Then
                        ' InStr matches the trimmed worker code anywhere inside the parameter
                        ' string, so a code that is a substring of a listed code also excludes the
                        ' worker. Any exclusion jumps to SALIR, past the EXEN update.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, vTrabajador.TipoTrabajador.Trim) <> 0 Then GoTo SALIR
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, vTrabajador.ClaveDepartamento.Trim) <> 0 Then GoTo SALIR
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, vTrabajador.ClavePuesto.Trim) <> 0 Then GoTo SALIR
                        ' A worker whose Descanso1 or Descanso2 is "DOMINGO" also gets nothing
                        ' from the Cap1 route.
                        If vTrabajador.Descanso1.Trim() = "DOMINGO" Or vTrabajador.Descanso2.Trim() = "DOMINGO" Then GoTo SALIR

                        vConceptos("19").Total = vConceptos("19").Cap1 * vTrabajador.SueldoDiario * gPARAMS02.PrimaDominical

                        vTope = IIf(vConceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If vConceptos("19").Total > vTope * vConceptos("19").Cap1 Then
                            vConceptos("EX19").Total = vTope * vConceptos("19").Cap1
                            vConceptos("PGR1").Total += vConceptos("19").Total - vTope * vConceptos("19").Cap1
                            vConceptos("19").Exento = vTope * vConceptos("19").Cap1
                            vConceptos("19").Gravado = vConceptos("19").Total - vConceptos("19").Exento
                        Else
                            vConceptos("EX19").Total = vConceptos("19").Total
                            vConceptos("19").Exento = vConceptos("19").Total
                            vConceptos("19").Gravado = vConceptos("19").Total - vConceptos("19").Exento
                        End If
                    End If
                End If
                ' EXEN receives whatever EX19 holds whenever SALIR is not taken. That includes a
                ' value left from earlier when no branch above ran.
                vConceptos("EXEN").Total += vConceptos("EX19").Total
SALIR:
            Catch vError As System.Exception
                MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & vError.Message)
            End Try
        End Function


        Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mFINIQUITO As CLS_FINIQUITO)
            ' Sets concept 20A, fully taxable, from captured input or from the settlement dates.
            ' It records the day count in DVAC and seeds concept 21 with the same days. The
            ' non-F09 route prorates PrestacionVacaciones over the days since the last
            ' anniversary. The F09 route reads a days value from a factors table by whole years of
            ' service.
            Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Try
                If vConceptos("20A").Capturado Then
                    If vConceptos("20A").Cap1 <> 0 Then
                        ' Captured input is Cap1 days at the daily wage, otherwise Cap2 as an
                        ' amount. On the amount route Cap1 can stay 0, and that 0 then flows into
                        ' DVAC and concept 21 below.
                        vConceptos("20A").Total = (vConceptos("20A").Cap1) * vTrabajador.SueldoDiario
                    Else
                        vConceptos("20A").Total = vConceptos("20A").Cap2
                    End If
                    vConceptos("20A").Exento = 0
                    vConceptos("20A").Gravado = vConceptos("20A").Total - vConceptos("20A").Exento
                Else
                    Dim vFechaUltimoAniversario As Date
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                        Dim vAcumuladoAnual As Double = 0
                        Dim vDiasPagarProporsion As Integer
                        Dim vPorcentajeVacaciones As Double
                        Dim vDiasVacacionesAcumulados As Double

                        vFechaUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        ' If FechaBaja falls before the anniversary date obtained from the hire
                        ' date, the start moves back one year. This keeps the count from starting
                        ' after the leaving date.
                        If mFINIQUITO.FechaBaja < vFechaUltimoAniversario Then
                            vFechaUltimoAniversario = DateAdd(DateInterval.Year, -1, vFechaUltimoAniversario)
                        End If

                        ' The count is inclusive of both ends: an anniversary on 1 March and
                        ' FechaBaja on 31 March give 30 + 1 = 31 days.
                        vDiasPagarProporsion = DateDiff(DateInterval.Day, vFechaUltimoAniversario, mFINIQUITO.FechaBaja) + 1

                        ' Days earned are the yearly entitlement divided by 365, times the days
                        ' counted, starting from zero. Example: PrestacionVacaciones 12 and 73
                        ' days give 12 / 365 × 73 = 2.4 days, which at SueldoDiario 400 is 960.
                        vPorcentajeVacaciones = vTrabajador.PrestacionVacaciones / 365.0#
                        vDiasVacacionesAcumulados = vAcumuladoAnual
                        vDiasVacacionesAcumulados = vDiasVacacionesAcumulados + (vPorcentajeVacaciones * vDiasPagarProporsion)
                        Dim mImporteDias As Double = vDiasVacacionesAcumulados * vTrabajador.SueldoDiario
                        Dim mPrimaVacacional As Double = (mImporteDias + vConceptos("20A").Total) * (vTrabajador.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the fractional day count so that DVAC and concept 21 receive
                        ' it below.
                        vConceptos("20A").Cap1 = vDiasVacacionesAcumulados
                        vConceptos("20A").Total = mImporteDias
                        vConceptos("20A").Exento = 0
                        vConceptos("20A").Gravado = vConceptos("20A").Total - vConceptos("20A").Exento
                        ' Clearing 21's Cap1 and Capturado lets the seeding step below write this
                        ' run's days into concept 21, provided its Cap3 is zero.
                        mCONCEPTOS("21").Cap1 = 0
                        mCONCEPTOS("21").Capturado = False
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then

                        ' Whole years are the inclusive days integer-divided by 365, with a
                        ' minimum of 1. Example: 800 days give 2, and 200 days give 0, which is
                        ' raised to 1. The Truncate step leaves an Integer unchanged.
                        Dim vAniosTrabajador As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        vAniosTrabajador = vAniosTrabajador \ 365
                        vAniosTrabajador = Convert.ToInt32(System.Decimal.Truncate(vAniosTrabajador))

                        vAniosTrabajador = IIf(vAniosTrabajador <= 0, 1, vAniosTrabajador)

                        Dim mFactores As DataTable
                        Dim mConcepto As DataRow
                        Dim vDiasVacaciones As Double

                        vDiasVacaciones = 0.0#

                        ' Only the first row of the returned table is read. A table with no rows
                        ' makes Rows(0) throw, and the Catch then also skips the DVAC and concept
                        ' 21 updates below.
                        mFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", vAniosTrabajador)
                        If mFactores IsNot Nothing Then
                            mConcepto = mFactores.Rows(0)
                            ' A DBNull VACACIONES_DIF counts as 0 days, and so does a table of
                            ' Nothing.
                            vDiasVacaciones = IIf(IsDBNull(mConcepto("VACACIONES_DIF")) = False, mConcepto("VACACIONES_DIF"), 0)
                        End If

                        vConceptos("20A").Cap1 = vDiasVacaciones
                        vConceptos("20A").Total = vDiasVacaciones * vTrabajador.SueldoDiario
                        vConceptos("20A").Exento = 0
                        vConceptos("20A").Gravado = vConceptos("20A").Total - vConceptos("20A").Exento
                    End If


                End If
                ' DVAC takes 20A's day count after either route, so later day-based steps see
                ' these days.
                mCONCEPTOS("DVAC").Total = vConceptos("20A").Cap1
                ' Concept 21 is seeded only when its Cap3, Cap1 and Capturado are all empty.
                ' Marking it captured sends the concept 21 calculation down its captured route
                ' with these days.
                If mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False Then
                    If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                        mCONCEPTOS("21").Cap1 = vConceptos("20A").Cap1
                        mCONCEPTOS("21").Capturado = True
                    End If
                End If


            Catch vError As System.Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & vError.Message)
            End Try
        End Function
        Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mFINIQUITO As CLS_FINIQUITO)
            ' Pays the remaining balance as concept 20B, fully taxable. The days come from
            ' captured Cap1 or, when PagaVac is "SI", from the SALDO of the first row for the
            ' worker in gdtVACACIONESSALDOS, priced at the daily wage.
            Try
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPeriodo As CLS_PERIODO = mPERIODO
                Dim vFiniquito As CLS_FINIQUITO = mFINIQUITO

                Dim mVacaciones() As DataRow
                Dim vSaldo As Integer = 0
                Dim vPrestacion As Integer = 0
                Dim vDuracion As Integer = 0

                If vConceptos("20B").Capturado Then
                    ' Captured mode keeps only Cap1. Cap2 and Cap3 are overwritten with zero
                    ' further down, because vPrestacion and vDuracion stay 0 on this path.
                    vSaldo = vConceptos("20B").Cap1
                Else
                    If vFiniquito.PagaVac = "SI" Then
                        ' The worker key is concatenated into the filter inside single quotes, and
                        ' only the first matching row is used. The columns are converted to
                        ' Integer implicitly, so a DBNull value raises an exception that the Catch
                        ' reports.
                        mVacaciones = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & vFiniquito.ClaveTrabajador & "'")
                        If mVacaciones.Length > 0 Then
                            vSaldo = mVacaciones(0)("SALDO")
                            vPrestacion = mVacaciones(0)("PRESTACION")
                            vDuracion = mVacaciones(0)("DURACION")

                            vConceptos("20B").Cap1 = vSaldo
                            vConceptos("20B").Cap2 = vPrestacion
                            vConceptos("20B").Cap3 = vDuracion
                        End If
                    End If
                End If
                ' These writes run on every path. With no captured value, with PagaVac other than
                ' "SI", or with no matching row, Cap1 to Cap3 and Total all end at 0.
                vConceptos("20B").Cap1 = vSaldo
                vConceptos("20B").Cap2 = vPrestacion
                vConceptos("20B").Cap3 = vDuracion
                ' Example: a balance of 6 days at SueldoDiario 400 pays 2400, all of it taxable.
                vConceptos("20B").Total = vSaldo * vTrabajador.SueldoDiario
                vConceptos("20B").Exento = 0
                vConceptos("20B").Gravado = vConceptos("20B").Total

            Catch vError As System.Exception
                MessageBox.Show("p_20B_LiqSaldoVacaciones : " & vError.Message)
            End Try
        End Function

        Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPeriodo As CLS_PERIODO = mPERIODO
                Dim vAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                ' Chooses between the captured and the proportional routines for concept 21.
                ' p_20A_VacacionesProporcion can set Capturado beforehand. Cap2 is filled with the
                ' worker's f_pvaca only before the captured routine runs.
                If vConceptos("21").Capturado Or vConceptos("21").Cap3 <> 0 Then
                    vConceptos("21").Cap2 = vTrabajador.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(vTrabajador, vPeriodo, vConceptos, vAnuales)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(vTrabajador, vPeriodo, vConceptos, vAnuales)
                End If
            Catch vError As System.Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & vError.Message)
            End Try
        End Function

        Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mFINIQUITO As CLS_FINIQUITO)
            ' Computes concept 30 from captured input, from days worked in the leaving year, or
            ' for F09 from a factors table. Whatever the route, Total is then split against a
            ' limit of 30 daily values, reduced by the exempt part already accumulated this year
            ' in EX30.
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTrabajador As CLS_TRABAJADOR = mTRABAJADOR
            Dim vPeriodo As CLS_PERIODO = mPERIODO
            Try
                ' Captured input is Cap1 days at the daily wage, else Cap2 as an amount, else 0.
                ' The exempt split below still applies.
                If vConceptos("30").Capturado Then
                    If vConceptos("30").Cap1 <> 0 Then
                        vConceptos("30").Total = vTrabajador.SueldoDiario * (vConceptos("30").Cap1)
                    ElseIf vConceptos("30").Cap2 <> 0 Then
                        vConceptos("30").Total = (vConceptos("30").Cap2)
                    Else
                        vConceptos("30").Total = 0
                    End If
                Else
                    Dim vDiasTrabajados As Integer
                    Dim vFechaUltimoAniversario As Date
                    ' Settlement types other than F09 count days from 1 January of the leaving
                    ' year, or from the hire date if later, minus unpaid absences.
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                        Dim vPorcentajeAguinaldo As Double
                        Dim vDiasAguinaldoAcumulado As Integer
                        vFechaUltimoAniversario = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        If mFINIQUITO.FechaIngreso >= vFechaUltimoAniversario Then
                            vFechaUltimoAniversario = mFINIQUITO.FechaIngreso
                        End If

                        Dim gtAusentismos = vTrabajador.GetAusentismos()
                        Dim mVigencia As DataRow() = Nothing
                        Dim mNumeroDias As Integer
                        Dim vFiltro As String

                        ' ////////////////////////////////////////////
                        If gtAusentismos IsNot Nothing Then
                            ' DataTable.Select date literals use # delimiters in MM/dd/yyyy order.
                            ' Each matching row of type F, P, X or S counts as one absent day.
                            ' With no absence table, mNumeroDias keeps its default of 0.
                            vFiltro = "(fecha_ausentismo>=#" & Format(vFechaUltimoAniversario, "MM/dd/yyyy") & "#) AND " & _
                                      "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                      "(tipo_ausentismo IN ('F','P','X','S'))"
                            mVigencia = gtAusentismos.Select(vFiltro)
                            mNumeroDias = mVigencia.Length
                        End If

                        ' Absences are subtracted before the inclusive +1. Example: from 1 January
                        ' to 31 March of a non-leap year DateDiff is 89; with 4 absences that is
                        ' 85, and adding 1 gives 86. A FechaBaja before the start yields 0.
                        vDiasTrabajados = DateDiff(DateInterval.Day, vFechaUltimoAniversario, mFINIQUITO.FechaBaja)
                        vDiasTrabajados = vDiasTrabajados - mNumeroDias
                        If (mFINIQUITO.FechaBaja >= vFechaUltimoAniversario) Then
                            vDiasTrabajados = vDiasTrabajados + 1
                        Else
                            vDiasTrabajados = 0
                        End If
                        ' Days earned are PrestacionAguinaldo / 365 per day worked. Example: 15 /
                        ' 365 × 86 ≈ 3.53 days, which at SueldoDiario 400 is about 1413.70. Cap1
                        ' keeps the fractional days.
                        vPorcentajeAguinaldo = vTrabajador.PrestacionAguinaldo / 365.0#
                        vDiasAguinaldoAcumulado = vDiasTrabajados
                        Dim mImporteAguinaldo As Double = vPorcentajeAguinaldo * vDiasAguinaldoAcumulado * vTrabajador.SueldoDiario
                        vConceptos("30").Cap1 = vPorcentajeAguinaldo * vDiasAguinaldoAcumulado
                        vConceptos("30").Total = mImporteAguinaldo
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then

                        ' Uses the same whole-year count as the F09 route of concept 20A:
                        ' inclusive days integer-divided by 365, with a minimum of 1.
                        Dim vAniosTrabajador As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        vAniosTrabajador = vAniosTrabajador \ 365
                        vAniosTrabajador = Convert.ToInt32(System.Decimal.Truncate(vAniosTrabajador))
                        vAniosTrabajador = IIf(vAniosTrabajador <= 0, 1, vAniosTrabajador)

                        Dim mFactores As DataTable
                        Dim mConcepto As DataRow
                        Dim vDiasAguinaldos As Integer

                        vDiasAguinaldos = 0
                        mFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", vAniosTrabajador)
                        If mFactores IsNot Nothing Then
                            mConcepto = mFactores.Rows(0)
                            ' vDiasAguinaldos is an Integer, so a fractional AGUINALDO_DIF is
                            ' rounded on assignment. DBNull or a table of Nothing gives 0, and an
                            ' empty table throws at Rows(0).
                            vDiasAguinaldos = IIf(IsDBNull(mConcepto("AGUINALDO_DIF")) = False, mConcepto("AGUINALDO_DIF"), 0)
                        End If

                        vConceptos("30").Cap1 = vDiasAguinaldos
                        vConceptos("30").Total = vDiasAguinaldos * vTrabajador.SueldoDiario
                    End If

                End If

                'TOPE EXENTO
                Dim mTopeExento As Double
                ' Example: a daily base of 100 gives 3000. With 1000 already exempt this year the
                ' remaining limit is 2000, so a Total of 2500 splits into 2000 exempt and 500
                ' taxable. A negative remainder is floored at 0.
                mTopeExento = IIf(vConceptos("30").Exento_UMA, gPARAMS02.UMA_Diario * 30.0#, gPARAMS02.SalarioMinimoDf * 30.0#)
                mTopeExento -= mANUALES("EX30").AcumuladoAnual
                mTopeExento = IIf(mTopeExento < 0, 0, mTopeExento)
                ' A Total equal to the remaining limit is wholly exempt.
                If vConceptos("30").Total > mTopeExento And mTopeExento > 0 Then
                    vConceptos("EX30").Total = mTopeExento
                    vConceptos("30").Exento = mTopeExento
                    vConceptos("30").Gravado = vConceptos("30").Total - vConceptos("30").Exento
                ElseIf vConceptos("30").Total <= mTopeExento And mTopeExento > 0 Then
                    vConceptos("EX30").Total = vConceptos("30").Total
                    vConceptos("30").Exento = vConceptos("30").Total
                    vConceptos("30").Gravado = vConceptos("30").Total - vConceptos("30").Exento
                ElseIf mTopeExento = 0 Then
                    vConceptos("EX30").Total = 0
                    vConceptos("30").Exento = 0
                    vConceptos("30").Gravado = vConceptos("30").Total - vConceptos("30").Exento
                End If
            Catch vError As System.Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " & vError.Message)
            End Try
        End Function

        'p_32_Indemnizacion
        Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
            Try
                ' Prices concept 32. Capture is honoured only when the settlement code is not F05;
                ' F05 always takes the computed route, which uses Cap3 as the daily rate instead
                ' of SueldoDiario. No Exento or Gravado is written here.
                Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("32")
                If mConcepto.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = (mConcepto.Cap2)
                        Else
                            mConcepto.Total = 0
                        End If
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' The first non-zero settlement field wins, in this order:
                        ' AntiguedadMonto, IndemnizacionMeses as 30-day months,
                        ' IndeminizacionDias, then AntiguedadDias. If all are zero, Cap1 and Total
                        ' keep their prior values. Example: 3 months at SueldoDiario 400 give Cap1
                        ' 90 and Total 36000.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap1 backs the day count out of the amount. This is Double division,
                            ' so a zero SueldoDiario gives an infinite or NaN Cap1 rather than an
                            ' exception.
                            mConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            mConcepto.Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            mConcepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            mConcepto.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            mConcepto.Cap1 = mFINIQUITO.IndeminizacionDias
                            mConcepto.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            mConcepto.Cap1 = mFINIQUITO.AntiguedadDias
                            mConcepto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' For F05, Cap3 must already hold the daily rate. With Cap3 at zero, the
                        ' amount route gives a non-finite Cap1 and the other routes give a Total
                        ' of 0.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            mConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / mConcepto.Cap3
                            mConcepto.Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            mConcepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            mConcepto.Total = mFINIQUITO.IndemnizacionMeses * 30 * mConcepto.Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            mConcepto.Cap1 = mFINIQUITO.IndeminizacionDias
                            mConcepto.Total = mFINIQUITO.IndeminizacionDias * mConcepto.Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            mConcepto.Cap1 = mFINIQUITO.AntiguedadDias
                            mConcepto.Total = mFINIQUITO.AntiguedadDias * mConcepto.Cap3
                        End If
                    End If
                End If
            Catch vError As System.Exception
                MessageBox.Show("p_32_Indemnizacion : " & vError.Message)
            End Try
        End Function

        'p_32A_INDEMNIZACION_20_DIAS_AÑO_
        Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mFINIQUITO As CLS_FINIQUITO)
            Try
                Dim vTopeDiario As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim vAntig As Double

                ' Captured input is Cap1 days at the daily wage, else Cap2 as an amount, else 0.
                ' On every path the concept ends fully taxable.
                If mCONCEPTOS("32A").Capturado Then
                    If mCONCEPTOS("32A").Cap1 <> 0 Then
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                    Else
                        If mCONCEPTOS("32A").Cap2 <> 0 Then
                            mCONCEPTOS("32A").Total = (mCONCEPTOS("32A").Cap2)
                        Else
                            mCONCEPTOS("32A").Total = 0
                        End If
                    End If
                Else


                    ' For F03, years of service are AntiguedadDias / 365, rounded up to the next
                    ' whole year when the fraction is 0.49 or more and left fractional otherwise.
                    ' Example: 1642 days give 4.4986, raised to 5; 1600 days give 4.3836, kept as
                    ' is.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        vAntig = mFINIQUITO.AntiguedadDias
                        vAntig = vAntig / 365.0#
                        If vAntig - Convert.ToDouble(System.Decimal.Truncate(vAntig)) >= 0.49 Then
                            vAntig = Convert.ToDouble(System.Decimal.Truncate(vAntig) + 1)
                        Else
                            vAntig = mFINIQUITO.AntiguedadDias / 365.0#
                        End If

                        ' Cap1 is the rounded years times the worker's Antiguedad times 365, and
                        ' Total is that many days at the daily wage. Example: 5 years and an
                        ' Antiguedad of 2 give Cap1 3650, and at SueldoDiario 400 a Total of
                        ' 1460000.
                        mCONCEPTOS("32A").Cap1 = vAntig * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                    End If

                    ' This block runs for any settlement code whenever the worker's Antiguedad is
                    ' 15 or more, and it uses the same formula. For F03 it therefore rewrites the
                    ' same values. For other uncaptured codes below 15, Total keeps its prior
                    ' value.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        vAntig = mFINIQUITO.AntiguedadDias
                        vAntig = vAntig / 365.0#
                        If vAntig - Convert.ToDouble(System.Decimal.Truncate(vAntig)) >= 0.49 Then
                            vAntig = Convert.ToDouble(System.Decimal.Truncate(vAntig) + 1)
                        Else
                            vAntig = mFINIQUITO.AntiguedadDias / 365.0#
                        End If

                        mCONCEPTOS("32A").Cap1 = vAntig * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                    End If
                End If

                ' Exento is zeroed on every path, including when neither block above wrote a
                ' Total.
                mCONCEPTOS("32A").Exento = 0
                mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

            Catch vError As System.Exception
                MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & vError.Message)
            End Try
        End Function
        Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Only a captured Cap1 amount sets Total. Otherwise concept 32B keeps its prior
                ' values, and no exempt split or PGR1 entry is made here.
                If vConceptos("32B").Capturado Then
                    vConceptos("32B").Total = vConceptos("32B").Cap1
                End If
            Catch vError As System.Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & vError.Message)
            End Try
        End Function


        Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mFINIQUITO As CLS_FINIQUITO)

            Try
                ' The daily wage used here is capped at twice the daily UMA or minimum wage,
                ' chosen by whether the concept's AplicaUma is "SI".
                Dim vTopeDiario As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim vAntig As Double

                If mCONCEPTOS("33").Capturado Then
                    If mCONCEPTOS("33").Cap1 <> 0 Then
                        ' Example: a daily base of 100 caps the rate at 200. SueldoDiario 400
                        ' exceeds the cap, so Cap1 12 gives 12 × 200 = 2400, while SueldoDiario
                        ' 150 would give 1800.
                        If mTRABAJADOR.SueldoDiario > vTopeDiario * 2.0# Then
                            mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (vTopeDiario * 2.0#)
                        Else
                            mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                    Else
                        mCONCEPTOS("33").Total = 0
                    End If
                Else
                    ' Computed only for F03, as the capped daily rate × PrimaAntiguedad × the
                    ' settlement's Antiguedad, which is stored in Cap1. Example: 200 × 12 × 5 =
                    ' 12000. Other uncaptured codes keep their prior values, and Exento and
                    ' Gravado are not written here.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        vAntig = mFINIQUITO.Antiguedad
                        If mTRABAJADOR.SueldoDiario > vTopeDiario * 2.0# Then
                            mCONCEPTOS("33").Cap1 = vAntig
                            mCONCEPTOS("33").Total = (vTopeDiario * 2.0#) * mFINIQUITO.PrimaAntiguedad * vAntig
                        Else
                            mCONCEPTOS("33").Cap1 = vAntig
                            mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * vAntig
                        End If
                    End If
                End If
            Catch vError As System.Exception
                MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & vError.Message)
            End Try
        End Function

        Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR

                ' /////////////  NUEVAS REGLAS /////////////
                If vConceptos("40B").Capturado Then
                    ' A captured Cap1 replaces Total. Otherwise whatever Total already holds is
                    ' used, including a copy written by p_41C_PREMIO_ASISTENCIA_CC_FIN_.
                    vConceptos("40B").Total = vConceptos("40B").Cap1
                End If

                ' The whole Total goes to PGR1 as taxable, so each call adds it again.
                vConceptos("PGR1").Total += vConceptos("40B").Total
                vConceptos("40B").Exento = 0
                vConceptos("40B").Gravado = vConceptos("40B").Total - vConceptos("40B").Exento

            Catch vError As System.Exception
                MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & vError.Message)
            End Try
        End Function

        Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR

                If vConceptos("41A").Capturado Then
                    ' Cap2 takes priority over Cap1 as the amount. The result is mirrored into 53E
                    ' only when the concept is captured.
                    If vConceptos("41A").Cap2 <> 0 Then 'cantidad
                        vConceptos("41A").Total = vConceptos("41A").Cap2
                    Else
                        vConceptos("41A").Total = vConceptos("41A").Cap1 'monto
                    End If
                    vConceptos("53E").Total = vConceptos("41A").Total
                End If

                ' Added whole to PGR1 on every call, captured or not, with no exempt part.
                vConceptos("PGR1").Total += vConceptos("41A").Total
                vConceptos("41A").Exento = 0
                vConceptos("41A").Gravado = vConceptos("41A").Total - vConceptos("41A").Exento
            Catch vError As System.Exception
                MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & vError.Message)
            End Try
        End Function

        Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR

                If vConceptos("41C").Capturado Then
                    ' Cap1 days are priced at the daily wage. The same amount is copied into 40B
                    ' with its split, so a later uncaptured p_40B_PREMIO_PUNTUALIDAD_A_FIN_ adds
                    ' it to PGR1 under 40B as well.
                    vConceptos("41C").Total = vConceptos("41C").Cap1 * vTrabajador.SueldoDiario
                    vConceptos("40B").Total = vConceptos("41C").Total

                    vConceptos("40B").Exento = 0
                    vConceptos("40B").Gravado = vConceptos("40B").Total - vConceptos("40B").Exento
                End If

                vConceptos("PGR1").Total += vConceptos("41C").Total
                vConceptos("41C").Exento = 0
                vConceptos("41C").Gravado = vConceptos("41C").Total - vConceptos("41C").Exento
            Catch vError As System.Exception
                MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & vError.Message)
            End Try
        End Function


        Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("44")
                ' Concept 44 is fully exempt. EX44 is assigned here with =, while
                ' p_44A_LiquidacionFondoAhorroEmpresa adds to it with +=. This method must
                ' therefore run first, or the 44A part is overwritten.
                If mConcepto.Capturado Then
                    ' Captured input takes the first non-zero of Cap1, Cap2 and Cap3 as the
                    ' amount.
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = (mConcepto.Cap2)
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = (mConcepto.Cap3)
                    Else
                        mConcepto.Total = 0
                    End If
                    mConcepto.Exento = mConcepto.Total
                    mCONCEPTOS("EX44").Total = mConcepto.Exento
                Else
                    ' Uncaptured, the amount is the 54 balance plus this period's concept 42
                    ' Total. Example: a balance of 5000 and 42 of 200 give 5200, all exempt.
                    ' Without a 54 balance, 42 is added to whatever Total and Exento already held.
                    If mSALDOS("54") IsNot Nothing Then
                        mConcepto.Total = mSALDOS("54").Saldo
                        mConcepto.Exento = mSALDOS("54").Saldo
                    End If
                    mConcepto.Total += mCONCEPTOS("42").Total
                    mConcepto.Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = mConcepto.Exento
                End If


            Catch vError As System.Exception
                MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & vError.Message)
            End Try
        End Function

        Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("44A")
                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = (mConcepto.Cap2)
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = (mConcepto.Cap3)
                    Else
                        mConcepto.Total = 0
                    End If
                    mConcepto.Exento = mConcepto.Total
                    mCONCEPTOS("EX44").Total += mConcepto.Exento
                Else
                    ' Works like concept 44 but uses the 54A balance, also adds concept 42, and
                    ' accumulates into EX44. Example: a 54A balance of 5000 and 42 of 200 give
                    ' 5200. After a 5200 concept 44, EX44 reaches 10400.
                    If mSALDOS("54A") IsNot Nothing Then
                        mConcepto.Total = mSALDOS("54A").Saldo
                        mConcepto.Exento = mSALDOS("54A").Saldo
                    End If
                    mConcepto.Total += mCONCEPTOS("42").Total
                    mConcepto.Exento += mCONCEPTOS("42").Total

                    mCONCEPTOS("EX44").Total += mConcepto.Exento
                End If


            Catch vError As System.Exception
                MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & vError.Message)
            End Try
        End Function

        Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim vTrabajador As CLS_TRABAJADORc
            Try
                Dim vPeriodo As CLS_PERIODO = mPERIODO
                vTrabajador = mTRABAJADOR
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALESc As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' ************************************************
                Dim vVigenciaMesAnterior As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(vTrabajador.Clave.Trim, vPeriodo.Ejercicio, vPeriodo.MesAcumula)
                Dim vVigenciaMes As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(vTrabajador.Clave.Trim, vPeriodo.Ejercicio, vPeriodo.MesAcumula)
                Dim vDiasVigencia As Double = vVigenciaMesAnterior + vVigenciaMes
                ' ######################################################
                Dim mTrab_Dias As Integer
                Dim vTope As Double

                ' The day count is DVIG when only DVIG is set, and DNOM when DNOM is set, alone or
                ' together with DVIG. With both zero it stays 0. mTrab_Dias is an Integer, so
                ' fractional day Totals are rounded on assignment.
                If vConceptos("DVIG").Total <> 0 And vConceptos("DNOM").Total = 0 Then
                    mTrab_Dias = vConceptos("DVIG").Total
                ElseIf vConceptos("DVIG").Total = 0 And vConceptos("DNOM").Total <> 0 Then
                    mTrab_Dias = vConceptos("DNOM").Total
                Else
                    If vConceptos("DVIG").Total <> 0 And vConceptos("DNOM").Total <> 0 Then
                        mTrab_Dias = vConceptos("DNOM").Total
                    End If

                End If

                ' Example: DNOM 15, SEPD 2 and DPEND 0 give 17 days.
                mTrab_Dias = mTrab_Dias + vConceptos("SEPD").Total + vConceptos("DPEND").Total
                ' /////
                Dim vTopeDiario As Double = IIf(vConceptos("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The multiplication and division by 30 cancel, so the limit is the daily base
                ' times the days: 100 × 17 = 1700.
                vTope = vTopeDiario * 30
                vTope = (vTope / 30) * mTrab_Dias

                ' PORCIENTOS
                Dim vPorcienP As Double = 0
                Dim mVales_det As Double = 0
                ' Total is zeroed first, so an exception before the amount is known leaves 0
                ' rather than an older value.
                vConceptos("45").Total = mVales_det
                If vConceptos("45").Capturado Then
                    mVales_det = vConceptos("45").Cap1
                Else
                    ' Uncaptured, the rate is ValesDespensaSp when the worker type starts with "S"
                    ' and ValesDespensaCp otherwise. Example: 400 × 17 × 0.1 = 680.
                    If Mid(vTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                        vPorcienP = gPARAMS02.ValesDespensaSp
                    Else
                        vPorcienP = gPARAMS02.ValesDespensaCp
                    End If
                    mVales_det = vTrabajador.SueldoDiario * mTrab_Dias * vPorcienP
                End If
                vConceptos("45").Total = mVales_det
                ' The cap, the rounding and the exempt booking run only for a non-zero amount with
                ' Cap2 at zero. A non-zero Cap2 leaves the unrounded Total with nothing booked to
                ' EX49, EXEN or PGR1.
                If mVales_det <> 0 And vConceptos("45").Cap2 = 0 Then
                    If vTope > 0 Then
                        ' When this amount plus the AcumuladoMensual of 45 in mANUALES passes the
                        ' limit, the amount becomes the full limit, not the room left under it.
                        If (mVales_det + mANUALESc("45").AcumuladoMensual) > vTope Then
                            mVales_det = vTope
                        End If
                    End If
                    ' Cents above 0.5 round up, and anything else, including exactly 0.5, rounds
                    ' down. For example, 680.51 becomes 681 and 680.50 becomes 680.
                    Dim vCentavos As Double = mVales_det - Convert.ToDouble(System.Decimal.Truncate(mVales_det))
                    If vCentavos > 0.5 Then
                        mVales_det = Convert.ToDouble(System.Decimal.Truncate(mVales_det) + 1)
                    Else
                        mVales_det = Convert.ToDouble(System.Decimal.Truncate(mVales_det))
                    End If
                    vConceptos("45").Total = mVales_det


                    ' The exempt part is based on the capped, rounded Total and is booked under
                    ' EX49 and concept 49, not concept 45.
                    Dim mExento As Double = IIf((vConceptos("45").Total + mANUALESc("45").AcumuladoMensual) <= vTope, vConceptos("45").Total, vTope)
                    vConceptos("EX49").Total = mExento
                    ' Example: Total 681, with 1500 already accumulated this month and a limit of
                    ' 1700. The cap sets the amount to 1700, and the sum then exceeds 1700, so the
                    ' exempt part is 1700. EXEN gains 1700 and PGR1 gains 0.
                    vConceptos("EXEN").Total += vConceptos("EX49").Total
                    vConceptos("PGR1").Total += vConceptos("45").Total - vConceptos("EX49").Total
                    vConceptos("49").Exento = mExento
                    vConceptos("49").Gravado = vConceptos("49").Total - vConceptos("49").Exento
                End If
            Catch vError As System.Exception
                MessageBox.Show("p_45_ValesDespensa_FIN " & vTrabajador.Clave.Trim() & "): " & vError.Message)
            End Try
        End Function

        Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUALESc As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim vPeriodo As CLS_PERIODO = mPERIODO
                ' Total is zeroed first, so an uncaptured concept always ends at 0 and adds
                ' nothing to PGR1.
                vConceptos("45A").Total = 0
                vTrabajador.LoadKardexBasico()
                Dim mDiasMes As Double = DateTime.DaysInMonth(Year(vPeriodo.FechaInicial), Month(vPeriodo.FechaInicial))
                ' calcular dias base manual

                Dim mDiasBaseManual As Double = vConceptos("DVIG").Total + vConceptos("DVAC").Total + vConceptos("SEPD").Total + vConceptos("DPEND").Total
                mDiasBaseManual = mDiasBaseManual - vConceptos("DAUS").Total
                mDiasBaseManual = mDiasBaseManual + vConceptos("DIASO").Total
                ' dias nomina
                Dim mDiasBaseNomina As Double = mANUALESc("DVIG").AcumuladoMensual + mANUALESc("DVAC").AcumuladoMensual + mANUALESc("SEPD").AcumuladoMensual + mANUALESc("DPEND").AcumuladoMensual
                mDiasBaseNomina = mDiasBaseNomina - mANUALESc("DAUS").AcumuladoMensual
                mDiasBaseNomina = mDiasBaseNomina + mANUALESc("DIASO").AcumuladoMensual
                'calcula dias total
                Dim mDiasTotales As Double
                mDiasTotales = mDiasBaseManual + mDiasBaseNomina
                Dim vTopeDiario As Double = IIf(vConceptos("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The monthly limit is 30 daily values rounded to a whole number with Math.Round's
                ' default banker's rounding: 103.74 × 30 = 3112.2 gives 3112.
                Dim vTope As Double = vTopeDiario * 30
                vTope = Math.Round(vTope, 0)
                If vConceptos("45A").Capturado Then
                    ' A Cap2 amount is used as is, without the cap. Otherwise Cap1 is a monthly
                    ' amount prorated over 30 days by the manual base days and then capped.
                    ' Example: Cap1 3000 and 20 days give 2000.
                    If vConceptos("45A").Cap2 <> 0 Then
                        vConceptos("45A").Total = vConceptos("45A").Cap2
                    Else
                        vConceptos("45A").Total = (vConceptos("45A").Cap1 / 30) * mDiasBaseManual
                        If vConceptos("45A").Total > vTope Then
                            vConceptos("45A").Total = vTope
                        End If
                    End If
                End If
                ' The whole Total is taxable and is added to PGR1.
                vConceptos("PGR1").Total += vConceptos("45A").Total
                vConceptos("45A").Exento = 0
                vConceptos("45A").Gravado = vConceptos("45A").Total - vConceptos("45A").Exento
            Catch vError As System.Exception
                MessageBox.Show("p_45A_ComplementoVales : " & vError.Message)
            End Try
        End Function

        Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("49Y")
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' A captured Cap1 is the amount. Uncaptured, the 64 balance is used, or the prior
                ' Total is kept when there is no balance. No exempt split or PGR1 entry is made.
                If mConcepto.Capturado Then
                    mConcepto.Total = mConcepto.Cap1
                Else
                    If mSALDOS("64") IsNot Nothing Then
                        mConcepto.Total = mSALDOS("64").Saldo
                    End If
                End If
            Catch vError As System.Exception
                MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & vError.Message)
            End Try
        End Function

        Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("49Z")
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Only a captured Cap1 sets the Total; otherwise it keeps its prior value.
                If mConcepto.Capturado Then
                    mConcepto.Total = mConcepto.Cap1
                End If
            Catch vError As System.Exception
                MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & vError.Message)
            End Try
        End Function


        Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                                  ByVal AplicaPagoSubs As Boolean)
            ' Overridable, so a derived formula class can replace this step. Here it only forwards
            ' all arguments, including the AplicaPagoSubs flag taken from the settlement, to
            ' CalculaISRFiniquitoIncisoC.
            Try
                CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
            Catch vError As System.Exception
                MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & vError.Message)
            End Try
        End Function

        Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' A captured Cap1 wins. Otherwise the deduction mirrors concept 45's Total, with a
                ' negative Total taken as 0.
                If vConceptos("53").Capturado Then
                    vConceptos("53").Total = vConceptos("53").Cap1
                Else
                    If vConceptos("45").Total < 0 Then
                        vConceptos("53").Total = 0
                    Else
                        vConceptos("53").Total = vConceptos("45").Total
                    End If
                End If
            Catch vError As System.Exception
                MessageBox.Show("d_53_VALES_DESPENSA_ : " & vError.Message)
            End Try
        End Function

        Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                ' /////////////////
                Dim vAcumFALA As Double = mANUALES("54B").AcumuladoAnual
                ' /////////////////
                Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("54B")
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Captured input takes the first non-zero of Cap1, Cap2 and Cap3 as the amount.
                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = (mConcepto.Cap2)
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = (mConcepto.Cap3)
                    Else
                        mConcepto.Total = 0
                    End If

                Else
                    ' Without a 54 balance the Total keeps its prior value, even when a 54A
                    ' balance exists.
                    If mSALDOS("54") IsNot Nothing Then
                        ' The refund is both fund balances plus twice this period's contribution
                        ' 42, minus what was already refunded this year. Example: 5000 + 5000 + 2
                        ' × 200 − 1000 = 9400. A missing 54A balance counts as 0.
                        mConcepto.Total = (mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + (vConceptos("42").Total * 2)) - vAcumFALA
                    End If
                End If
            Catch vError As System.Exception
                MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & vError.Message)
            End Try
        End Function

        'CUOTA SINDICAL
        Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vPeriodo As CLS_PERIODO = mPERIODO
                Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUALESc As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim vTopeDiario As Double = IIf(vConceptos("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Total is zeroed first, so a worker with DVIG at zero or a CategoriaFactor other
                ' than "S" ends with no deduction.
                vConceptos("58").Total = 0
                If vConceptos("58").Capturado Then
                    vConceptos("58").Total = vConceptos("58").Cap1
                Else
                    If vConceptos("DVIG").Total <> 0 Then
                        ' For CategoriaFactor "S", a non-zero CuotaSindicalMonto is charged as a
                        ' flat amount. Otherwise the charge is 3 percent of the daily wage per day
                        ' of DVIG + DPEND − DAUS. Example: 400 × 0.03 × 14 = 168.
                        If vTrabajador.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                            vConceptos("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else
                            If vTrabajador.CategoriaFactor.Trim = "S" Then
                                Dim vDiasSind As Double = (vConceptos("DVIG").Total + vConceptos("DPEND").Total - vConceptos("DAUS").Total)
                                vConceptos("58").Total = vTrabajador.SueldoDiario * 0.03 * vDiasSind
                            End If
                        End If
                    End If
                End If

            Catch vError As System.Exception
                MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & vError.Message)
            End Try
        End Function

        'd_58A_SEGURO_VIDA_CROC_FIN_
        Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALESc As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim vPeriodo As CLS_PERIODO = mPERIODO
                Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                ' Applies only to companies "009" and "012", with CategoriaFactor "S" and at least
                ' one DNOM day.
                If vTrabajador.ClaveCompania.Trim = "009" Or vTrabajador.ClaveCompania.Trim = "012" Then
                    If vTrabajador.CategoriaFactor.Trim = "S" And vConceptos("DNOM").Total >= 1 Then
                        ' The single-line If nests the second If inside the Else. A captured Cap1
                        ' wins; otherwise the deduction tops the AcumuladoMensual up to 69, so 40
                        ' already taken gives 29. At 69 or more the Total is left as it was, not
                        ' zeroed.
                        If vConceptos("58A").Capturado Then vConceptos("58A").Total = vConceptos("58A").Cap1 Else If mANUALESc.Item("58A").AcumuladoMensual < 69 Then vConceptos("58A").Total = 69 - mANUALESc.Item("58A").AcumuladoMensual
                    End If
                End If
            Catch vError As System.Exception
                MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & vError.Message)
            End Try
        End Function
        'd_58B_OTROS_DESCUENTOS_SINDICAL_FIN_
        Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                             ByVal mPERIODO As CLS_PERIODO, _
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALESc As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim vPeriodo As CLS_PERIODO = mPERIODO
                Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                If vTrabajador.ClaveCompania.Trim = "009" Or vTrabajador.ClaveCompania.Trim = "012" Then
                    If vTrabajador.CategoriaFactor.Trim = "S" And vConceptos("DNOM").Total >= 1 Then
                        ' Uses the same top-up rule as 58A with a ceiling of 5. For example, 2
                        ' already taken this month gives 3, and 5 or more leaves the Total
                        ' unchanged.
                        If vConceptos("58B").Capturado Then vConceptos("58B").Total = vConceptos("58B").Cap1 Else If mANUALESc.Item("58B").AcumuladoMensual < 5 Then vConceptos("58B").Total = 5 - mANUALESc.Item("58B").AcumuladoMensual
                    End If
                End If
            Catch vError As System.Exception
                MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & vError.Message)
            End Try
        End Function


        Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPeriodo As CLS_PERIODO = mPERIODO
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALESc As CLS_COLLECTION_CONCEPTOS = mANUALES

                ' Charged only when concept 56 has a non-zero Total. A captured Cap1 wins;
                ' otherwise AcumuladoBimestral is topped up to PolizaSeguroInfonavit. For example,
                ' a policy of 15 with 10 taken gives 5, and at or above the policy amount the
                ' Total is 0.
                If vConceptos("56").Total <> 0 Then
                    If vConceptos("66").Capturado Then vConceptos("66").Total = vConceptos("66").Cap1 Else If mANUALESc("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then vConceptos("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALESc("66").AcumuladoBimestral Else vConceptos("66").Total = 0
                Else
                    vConceptos("66").Total = 0
                End If
            Catch vError As System.Exception
                MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & vError.Message)
            End Try
        End Function

        Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vPeriodo As CLS_PERIODO = mPERIODO
                Dim mDiasIncapPagados As Integer = 0
                Dim mTotalDiasPagadosMOV As Integer = 0
                If vConceptos("DINCAP").Capturado Then
                    vConceptos("DINCAP").Total = vConceptos("DINCAP").Cap1
                Else

                    Dim vDesdeFecha As Date
                    Dim vHastaFecha As Date
                    Dim mVigencia As DataRow()
                    Dim vFiltro As String
                    Dim mNumeroDias As Integer = 0

                    ' A TipoCorteIncapacidades of "A" selects the period's cut dates; any other
                    ' value selects its own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        vDesdeFecha = vPeriodo.FechaCorteInicial
                        vHastaFecha = vPeriodo.FechaCorteFinal
                    Else
                        vDesdeFecha = vPeriodo.FechaInicial
                        vHastaFecha = vPeriodo.FechaFinal
                    End If
                    ' A last movement inside the window moves the window's start to that date, so
                    ' earlier days are not counted.
                    If vTrabajador.FechaUltimoMov >= vDesdeFecha And vTrabajador.FechaUltimoMov <= vHastaFecha Then
                        vDesdeFecha = vTrabajador.FechaUltimoMov
                    End If

                    Dim gtAusentismos = vTrabajador.GetAusentismos()
                    ' ////////////////////////////////////////////
                    If gtAusentismos IsNot Nothing Then
                        ' Each matching row counts as one day. With no absence table the count
                        ' stays 0.
                        vFiltro = "(fecha_ausentismo>=#" & Format(vDesdeFecha, "MM/dd/yyyy") & "#) AND " & _
                                  "(fecha_ausentismo<=#" & Format(vHastaFecha, "MM/dd/yyyy") & "#) AND " & _
                                  "(tipo_ausentismo IN ('I'))"
                        mVigencia = gtAusentismos.Select(vFiltro)
                        mNumeroDias = mVigencia.Length
                    End If

                    vConceptos("DINCAP").Total = mNumeroDias
                End If
            Catch vError As System.Exception
                MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & vError.Message)
            End Try
        End Function

        Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vPeriodo As CLS_PERIODO = mPERIODO
                Dim vFaltas As Integer = 0
                ' A captured Cap1 wins. Uncaptured counting runs only when PagoVigencia is "NO";
                ' otherwise DIASF keeps its prior values.
                If vConceptos("DIASF").Capturado Then
                    vConceptos("DIASF").Total = vConceptos("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mVigencia() As DataRow
                        Dim vSql As String

                        Dim vFechaDesde As Date
                        Dim vFechaHasta As Date
                        Dim mTotalDiasPagadosFaltaRtP As Integer = 0

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vFechaDesde = vPeriodo.FechaCorteInicial
                            vFechaHasta = vPeriodo.FechaCorteFinal
                        Else
                            vFechaDesde = vPeriodo.FechaInicial
                            vFechaHasta = vPeriodo.FechaFinal
                        End If

                        If vTrabajador.FechaUltimoMov >= vFechaDesde And vTrabajador.FechaUltimoMov <= vFechaHasta Then
                            vFechaDesde = vTrabajador.FechaUltimoMov
                        End If

                        ' Each row of gdtFALTAS whose cve146 equals the trimmed worker key counts
                        ' as one day. The key is concatenated into the filter inside single
                        ' quotes.
                        vSql = "(cve146='" & vTrabajador.Clave.Trim() & "')"
                        mVigencia = gdtFALTAS.Select(vSql)

                        mTotalDiasPagadosFaltaRtP = mVigencia.Length

                        vFaltas = mTotalDiasPagadosFaltaRtP
                        ' ////
                        If vTrabajador.ClaveTipoNomina.Trim() = "1" And mTotalDiasPagadosFaltaRtP > 6 Then
                            mTotalDiasPagadosFaltaRtP = 6
                        End If
                        vConceptos("DIASF").Cap1 = mTotalDiasPagadosFaltaRtP
                        vConceptos("DIASF").Total = mTotalDiasPagadosFaltaRtP
                        ' ////
                    End If
                End If
            Catch vError As System.Exception
                MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & vError.Message)
            End Try
        End Function


        Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim vTrabajador As CLS_TRABAJADORc
            Dim vDiasVigencia As Integer = 0
            Try
                vTrabajador = mTRABAJADOR
                Dim vPeriodo As CLS_PERIODO = mPERIODO
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' ######################################################
                If vConceptos("DVIG").Cap1 <> 0 Or vConceptos("DVIG").Capturado Then
                    vConceptos("DVIG").Total = vConceptos("DVIG").Cap1
                Else
                    ' With PagoConfianza on, a worker type other than "SA" in a month-end period
                    ' of at least 15 days who worked more than 15 days is limited to 15 days minus
                    ' DVAC. Every other case uses DiasTrabajados minus DVAC. Example: 16 days
                    ' worked and DVAC 3 give 12. DVAC must already be computed.
                    If gPARAMS02.PagoConfianza Then
                        If vTrabajador.TipoTrabajador.Trim <> "SA" And vPeriodo.IsMesFin Then
                            If vPeriodo.Dias >= 15 And vTrabajador.DiasTrabajados > 15 Then
                                vConceptos("DVIG").Total = 15 - vConceptos("DVAC").Total
                            Else
                                vConceptos("DVIG").Total = vTrabajador.DiasTrabajados - vConceptos("DVAC").Total
                            End If
                        Else
                            vConceptos("DVIG").Total = vTrabajador.DiasTrabajados - vConceptos("DVAC").Total
                        End If
                    Else
                        vConceptos("DVIG").Total = vTrabajador.DiasTrabajados - vConceptos("DVAC").Total
                    End If
                End If
                ' A negative result, such as DVAC greater than the days worked, is floored at 0.
                If vConceptos("DVIG").Total < 0 Then
                    vConceptos("DVIG").Total = 0
                End If
            Catch vError As System.Exception
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & vTrabajador.Clave.Trim() & "): " & vError.Message)
            End Try
        End Function

        Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vPeriodo As CLS_PERIODO = mPERIODO

                Dim vTotalDiasPagadosAusentismos As Integer
                Dim vFecha2, vFecha3 As Date
                Dim vMesTemp As Integer = CInt(vPeriodo.FechaCorteFinal.Month.ToString()) - 1
                Dim vAnoTemp As Integer = vPeriodo.FechaCorteFinal.Year.ToString()

                If vMesTemp <= 0 Then
                    vMesTemp = 12
                    vAnoTemp = vAnoTemp - 1
                End If

                vFecha2 = New Date(vAnoTemp, vMesTemp, 23)
                vFecha3 = New Date(vPeriodo.FechaCorteFinal.Year, vPeriodo.FechaCorteFinal.Month, 22)
                Dim vFiltro As String
                Dim mAusentismo As DataTable = vTrabajador.GetAusentismos()
                Dim mVigencia() As DataRow

                ' ////////////////////////////////////////////
                If mAusentismo IsNot Nothing Then
                    ' Counts one day per absence row of type F, I, O, P, R, S or PE between the
                    ' period's cut dates. With no table the count stays 0.
                    vFiltro = "(fecha_ausentismo>=#" & Format(vPeriodo.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " &
                              "(fecha_ausentismo<=#" & Format(vPeriodo.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " &
                              "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    mVigencia = mAusentismo.Select(vFiltro)
                    vTotalDiasPagadosAusentismos = mVigencia.Length
                End If
                vConceptos("DAUS").Total = 0
                vConceptos("DAUS").Total = vTotalDiasPagadosAusentismos
                ' DAUS is subtracted from DVIG directly, and DVIG is floored at 0. This must
                ' therefore run once and after DVIG is set, because a second call would subtract
                ' again.
                vConceptos("DVIG").Total -= vConceptos("DAUS").Total
                If vConceptos("DVIG").Total < 0 Then
                    vConceptos("DVIG").Total = 0
                End If
            Catch vError As System.Exception
                MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & vError.Message)
            End Try
        End Function

        Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' The net is rounded to a whole amount, and the difference goes into REDO and is
                ' added to DEDU, so PERC minus DEDU still equals TOTA. Example: 1000.40 − 200.00 =
                ' 800.40 gives TOTA 800, REDO 0.40 and DEDU 200.40. A net of 800.60 gives 801 and
                ' REDO −0.40, and Math.Round's banker's rounding turns 800.50 into 800.
                vConceptos("TOTA").Total = vConceptos("PERC").Total - vConceptos("DEDU").Total
                Dim vTotalRedondeado As Double = Math.Round(vConceptos("TOTA").Total, 0)

                Dim vRedondeoAcumulado As Double
                vRedondeoAcumulado = vConceptos("TOTA").Total - vTotalRedondeado
                vRedondeoAcumulado = Math.Round(vRedondeoAcumulado, 2)

                vConceptos("REDO").Total = vRedondeoAcumulado
                vConceptos("TOTA").Total = vTotalRedondeado
                vConceptos("DEDU").Total += vConceptos("REDO").Total
            Catch vError As System.Exception
                MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & vError.Message)
            End Try
        End Function

        Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                ' Forwards to EXENTOS_INDEMNIZACION_G_. The settlement run calls it right after
                ' concepts 32, 32A, 32B and 33 have their Totals.
                EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Catch vError As System.Exception
                MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & vError.Message)
            End Try
        End Function

        Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO, _
                                            ByVal LiqPrestamos As Boolean)
            ' Runs the whole settlement for one worker in a fixed order: day counters,
            ' perceptions, aggregate totals, deductions, provisions, then final totals. Each step
            ' reads Totals left in mCONCEPTOS by earlier ones. The per-concept methods report
            ' their own errors, so one failing concept does not stop the sequence.
            Try
                ' Day counters come first because the wage, concept 45 and deduction steps read
                ' DVIG, DNOM, DAUS, DVAC and the other day concepts.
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

                ' SEPD is computed only for periods whose Categoria is "SEMANAL". For other
                ' periods it keeps its prior value, which the concept 45 and 45A steps still add
                ' into their day counts.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' The same "F" argument is passed here and to p_42_FondoAhorro,
                ' fnAplicaPercepciones and fnAplicaSaldoSyDeducciones.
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
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_20A_VacacionesProporcion runs before the concept 21 call, so its seeded Cap1
                ' and Capturado are in place. Its write to DVAC comes after the day counters have
                ' run.
                p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Runs after all four of concepts 32, 32A, 32B and 33 have been priced.
                c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                ' Concept 44 comes before 44A because the first assigns EX44 and the second adds
                ' to it. Both read concept 42, which p_42_FondoAhorro has just computed.
                p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' Reads DVIG, DNOM, SEPD and DPEND from the day counters, and adds to EXEN and
                ' PGR1 before the aggregate totals below.
                p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' suma las percepciones gravadas y no gravadas
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' These totals are computed before the deductions so the later steps can use them.
                ' c_PERC_PERCEPCIONES_ is called again after the provisions.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' The AplicaPagoSubs flag comes from the settlement record rather than from the
                ' period.
                d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_56_CreditoInfonavit runs only when DVIG is positive. The same test guards
                ' d_66_SEGURO_VIVIENDA_FIN_ below, which itself charges only when concept 56 has a
                ' Total.
                If mCONCEPTOS("DVIG").Total > 0 Then
                    d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mCONCEPTOS("DVIG").Total > 0 Then
                    d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '///////////  TOTALES
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Deductions are totalled after every deduction and provision step, and before the
                ' final net and cheque steps.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Catch vError As System.Exception
                MessageBox.Show("ProcesarCalculoFiniquito : " & vError.Message)
            End Try
        End Sub

    End Class

End Namespace
