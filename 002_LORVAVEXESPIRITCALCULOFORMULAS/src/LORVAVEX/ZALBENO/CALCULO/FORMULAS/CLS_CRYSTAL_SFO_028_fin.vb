' Computes the concept amounts of an employee's final settlement and runs them, in a fixed order,
' over one concept collection keyed by codes such as "10", "20A", "30" or "PGR1". Each formula
' reads the Cap1 to Cap3 inputs and the Capturado flag of its concept. When nothing is captured it
' falls back to worker, period, settlement, balance or gPARAMS02 data, then writes Total and often
' Exento and Gravado back into the collection. Several formulas add taxable shares into PGR1 and
' exempt shares into EX entries, and day counts such as DVIG, DVAC and DAUS written by one step
' are read by later ones, so the call order in ProcesarCalculoFiniquito is part of the logic.
' Every method catches its own exceptions, shows the message in a MessageBox and returns, keeping
' whatever it had already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO
Imports LORVAVEX.ZALBENO.FUNCIONES
Imports LORVAVEX.ZALBENO.CALCULO.FINIQUITOS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
''' <summary>
''' Adds settlement variants of the concept formulas and the ProcesarCalculoFiniquito driver on top
''' of CLS_CRYSTAL_SFO_028. The three members marked Overridable (the tax step and the DINCAP and
''' DIASF counters) can be replaced in a further subclass without changing the driver.
''' </summary>
Public Class CLS_CRYSTAL_SFO_028_fin
    Inherits CLS_CRYSTAL_SFO_028

    Dim OPERACION As String 'Esta variable podra tener dos valores: "A"= SUMA; "S"= RESTA Para calculos de personalizados

    ''' <summary>
    ''' Prices concept 10 at double the hourly rate and concept 11 at triple the hourly rate, and
    ''' prices 17 and 18 as double days. Concepts 10, 17 and 18 are split into exempt and taxable
    ''' parts against one shared cap, in that order, while all of 11 is taxable. The taxable parts
    ''' go into PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mTrab As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim uFactorHExtras As Double
            Dim uFactorHExtrasDifesasEmergencia As Integer

            ' Only 10, 11 and EX10 are cleared here. 17, 18, EX17 and EX18 keep their incoming
            ' values unless their own branches below overwrite them, and the test for 18 reads
            ' EX17 as it stands.
            cCONCEPTOS.Item("10").Total = 0.0
            cCONCEPTOS.Item("11").Total = 0.0
            cCONCEPTOS.Item("EX10").Total = 0.0

            ' The cap multiplier comes from concept 10's Cap1 alone. A Cap1 below 9 (8.5, say)
            ' gives 1, and a Cap1 of 9 or more gives 2. The same multiplier is then used for 17
            ' and 18.
            uFactorHExtrasDifesasEmergencia = IIf(cCONCEPTOS.Item("10").Cap1 < 9, 1, 2)

            Dim uFactor As Double
            Dim uMontoTopeExento As Double

            ' Concept 10 is computed only when captured. Its Total stays at the 0 set above unless
            ' exactly one of Cap1 or Cap2 is nonzero.
            If cCONCEPTOS.Item("10").Capturado = True Then
                If cCONCEPTOS.Item("10").Cap1 <> 0.0 And cCONCEPTOS.Item("10").Cap2 = 0.0 Then
                    ' Cap1 is hours, and the hourly rate is the daily wage over 8, paid double.
                    ' With SueldoDiario 400 and Cap1 6: 400 / 8 = 50, times 2 = 100, times 6 =
                    ' 600.
                    cCONCEPTOS.Item("10").Total = (mTrab.SueldoDiario / 8) * 2 * cCONCEPTOS.Item("10").Cap1
                End If
                If cCONCEPTOS.Item("10").Cap1 = 0.0 And cCONCEPTOS.Item("10").Cap2 <> 0.0 Then
                    ' Cap2 on its own is taken as a ready amount. When both Cap1 and Cap2 are
                    ' nonzero, neither branch runs and Total stays 0.
                    cCONCEPTOS.Item("10").Total = cCONCEPTOS.Item("10").Cap2
                End If

                ' The cap base is UMA_Diario when the concept's Exento_UMA is set, and
                ' SalarioMinimoDf otherwise. Each of 17 and 18 chooses its base again from its own
                ' flag.
                uFactor = IIf(cCONCEPTOS.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap is base × 5 × multiplier. A base of 100 gives a cap of 500 with
                ' multiplier 1 and 1000 with multiplier 2.
                uMontoTopeExento = uFactor * 5 * uFactorHExtrasDifesasEmergencia
                ' When the daily wage is at or below SalarioMinimoDf, all of 10 is exempt and
                ' nothing is added to PGR1. This comparison always uses SalarioMinimoDf, even when
                ' the cap itself was built from UMA_Diario.
                If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ' EX10 records how much of the shared cap concept 10 has used. The tests for
                    ' 17 and 18 below subtract it to find what is left.
                    cCONCEPTOS.Item("EX10").Total = cCONCEPTOS.Item("10").Total
                    cCONCEPTOS.Item("10").Exento = cCONCEPTOS.Item("10").Total

                    cCONCEPTOS.Item("10").Gravado = cCONCEPTOS.Item("10").Total - _
                      cCONCEPTOS.Item("10").Exento
                Else
                    ' Above the minimum wage, half of Total is exempt up to the cap. With a Total
                    ' of 600 and a cap of 500: 300 ≤ 500, so 300 is exempt and 300 taxable. With a
                    ' Total of 1200: 600 > 500, so 500 is exempt and 700 taxable.
                    If cCONCEPTOS.Item("10").Total / 2 <= uMontoTopeExento Then
                        cCONCEPTOS.Item("EX10").Total = cCONCEPTOS.Item("10").Total / 2
                        ' PGR1 accumulates the taxable share, which in this branch is the other
                        ' half of Total.
                        cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + (cCONCEPTOS.Item("10").Total / 2)
                        cCONCEPTOS.Item("10").Exento = cCONCEPTOS.Item("10").Total / 2
                        cCONCEPTOS.Item("10").Gravado = cCONCEPTOS.Item("10").Total - _
                         cCONCEPTOS.Item("10").Exento
                    Else
                        ' In the capped branch, EX10 and Exento both equal the cap, and the whole
                        ' remainder, Total minus cap, goes into PGR1.
                        cCONCEPTOS.Item("EX10").Total = uMontoTopeExento
                        cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + _
                                                        (cCONCEPTOS.Item("10").Total - uMontoTopeExento)
                        cCONCEPTOS.Item("10").Exento = uMontoTopeExento
                        cCONCEPTOS.Item("10").Gravado = cCONCEPTOS.Item("10").Total - _
                         cCONCEPTOS.Item("10").Exento
                    End If
                End If
            End If
            ' Concept 11 is hours at three times the hourly rate, with no exemption. For example,
            ' 400 / 8 × 3 × 2 hours = 300, and all of it goes to Gravado and PGR1.
            If cCONCEPTOS.Item("11").Capturado = True Then
                cCONCEPTOS.Item("11").Total = mTrab.SueldoDiario / 8 * 3 * cCONCEPTOS.Item("11").Cap1
                cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + cCONCEPTOS.Item("11").Total
                cCONCEPTOS.Item("11").Exento = 0.0
                cCONCEPTOS.Item("11").Gravado = cCONCEPTOS.Item("11").Total - cCONCEPTOS.Item("11").Exento
            End If
            ' Concept 17 is priced from days rather than hours: Cap1 days at twice SueldoDiario,
            ' so 400 × 2 × 1.5 = 1200. Cap2 on its own is a ready amount. Because 17's Total is
            ' not reset first, it keeps its incoming value when both captures or neither are set.
            If cCONCEPTOS.Item("17").Capturado = True Then
                If cCONCEPTOS.Item("17").Cap1 <> 0.0 And cCONCEPTOS.Item("17").Cap2 = 0.0 Then
                    cCONCEPTOS.Item("17").Total = (mTrab.SueldoDiario * 2) * cCONCEPTOS.Item("17").Cap1
                End If
                If cCONCEPTOS.Item("17").Cap1 = 0.0 And cCONCEPTOS.Item("17").Cap2 <> 0.0 Then
                    cCONCEPTOS.Item("17").Total = cCONCEPTOS.Item("17").Cap2
                End If

                ' Concept 17 builds its cap from its own Exento_UMA flag, but with the multiplier
                ' taken from concept 10.
                uFactor = IIf(cCONCEPTOS.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                uMontoTopeExento = uFactor * 5 * uFactorHExtrasDifesasEmergencia
                ' A worker at or below SalarioMinimoDf gets all of 17 exempt, whatever 10 already
                ' used of the cap.
                If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    cCONCEPTOS.Item("EX17").Total = cCONCEPTOS.Item("17").Total
                    cCONCEPTOS.Item("17").Exento = cCONCEPTOS.Item("17").Total
                    cCONCEPTOS.Item("17").Gravado = cCONCEPTOS.Item("17").Total - cCONCEPTOS.Item("17").Exento
                Else
                    ' Concept 17 shares the cap with what 10 already exempted, so only cap − EX10
                    ' is left. With cap 500, EX10 300 and Total 800: 400 + 300 = 700 > 500, so 17
                    ' gets 200 exempt and 600 goes to PGR1.
                    If cCONCEPTOS.Item("17").Total / 2 + cCONCEPTOS.Item("EX10").Total <= uMontoTopeExento Then
                        cCONCEPTOS.Item("EX17").Total = cCONCEPTOS.Item("17").Total / 2
                        cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + (cCONCEPTOS.Item("17").Total / 2)
                        cCONCEPTOS.Item("17").Exento = cCONCEPTOS.Item("17").Total / 2
                        cCONCEPTOS.Item("17").Gravado = cCONCEPTOS.Item("17").Total - _
                         cCONCEPTOS.Item("17").Exento
                    Else
                        ' When EX10 already uses the whole cap, this leaves 0 exempt and all of 17
                        ' taxable.
                        cCONCEPTOS.Item("EX17").Total = uMontoTopeExento - cCONCEPTOS.Item("EX10").Total
                        ' The taxable share is Total minus EX17, so EX17 has to be assigned on the
                        ' line before this one.
                        cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + _
                               (cCONCEPTOS.Item("17").Total - cCONCEPTOS.Item("EX17").Total)
                        cCONCEPTOS.Item("17").Exento = uMontoTopeExento - cCONCEPTOS.Item("EX10").Total
                        cCONCEPTOS.Item("17").Gravado = cCONCEPTOS.Item("17").Total - _
                         cCONCEPTOS.Item("17").Exento
                    End If
                End If
            End If
            ' Concept 18 follows the same rules as 17, with the same double-day pricing, and its
            ' Total is likewise not reset first.
            If cCONCEPTOS.Item("18").Capturado = True Then
                If cCONCEPTOS.Item("18").Cap1 <> 0.0 And cCONCEPTOS.Item("18").Cap2 = 0.0 Then
                    cCONCEPTOS.Item("18").Total = (mTrab.SueldoDiario * 2) * cCONCEPTOS.Item("18").Cap1
                End If
                If cCONCEPTOS.Item("18").Cap1 = 0.0 And cCONCEPTOS.Item("18").Cap2 <> 0.0 Then
                    cCONCEPTOS.Item("18").Total = cCONCEPTOS.Item("18").Cap2
                End If

                uFactor = IIf(cCONCEPTOS.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                uMontoTopeExento = uFactor * 5 * uFactorHExtrasDifesasEmergencia
                If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    cCONCEPTOS.Item("EX18").Total = cCONCEPTOS.Item("18").Total
                    cCONCEPTOS.Item("18").Exento = cCONCEPTOS.Item("18").Total
                    cCONCEPTOS.Item("18").Gravado = cCONCEPTOS.Item("18").Total - _
                      cCONCEPTOS.Item("18").Exento
                Else
                    ' Concept 18 gets what is left after 10 and 17, that is cap − EX10 − EX17.
                    ' With cap 500, EX10 300 and EX17 200, nothing is left, so a Total of 400 for
                    ' 18 is fully taxable.
                    If cCONCEPTOS.Item("18").Total / 2 + _
                       cCONCEPTOS.Item("EX10").Total + cCONCEPTOS.Item("EX17").Total <= uMontoTopeExento Then
                        cCONCEPTOS.Item("EX18").Total = cCONCEPTOS.Item("18").Total / 2
                        cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + _
                               (cCONCEPTOS.Item("18").Total / 2)
                        cCONCEPTOS.Item("18").Exento = cCONCEPTOS.Item("18").Total / 2
                        cCONCEPTOS.Item("18").Gravado = cCONCEPTOS.Item("18").Total - _
                           cCONCEPTOS.Item("18").Exento
                    Else
                        ' The remaining cap is written to both EX18 and Exento, and Total − EX18
                        ' goes to PGR1.
                        cCONCEPTOS.Item("EX18").Total = _
                            uMontoTopeExento - cCONCEPTOS.Item("EX10").Total - cCONCEPTOS.Item("EX17").Total
                        cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + _
                          (cCONCEPTOS.Item("18").Total - cCONCEPTOS.Item("EX18").Total)
                        cCONCEPTOS.Item("18").Exento = _
                           uMontoTopeExento - cCONCEPTOS.Item("EX10").Total - cCONCEPTOS.Item("EX17").Total
                        cCONCEPTOS.Item("18").Gravado = cCONCEPTOS.Item("18").Total - _
                           cCONCEPTOS.Item("18").Exento
                    End If
                End If
            End If
        Catch exc As Exception
            ' On an exception the message is shown and the method returns early, keeping any
            ' concepts already written. The caller's sequence then continues with the next
            ' formula.
            MessageBox.Show("HORAS_EXTRAS_() : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 19 from a count of days, with Cap2 taking precedence over Cap1, at
    ''' SueldoDiario × PrimaDominical per day. One cap base per counted day is exempt, and only the
    ''' excess above that is added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uFactor As Double
            Dim uMontoTopeExento As Double

            ' The block runs when either count is nonzero or the concept is flagged as captured. A
            ' captured concept with both counts at 0 enters, but neither inner branch changes its
            ' Total.
            If cCONCEPTOS.Item("19").Cap1 <> 0.0 Or _
               cCONCEPTOS.Item("19").Cap2 <> 0.0 Or _
               cCONCEPTOS.Item("19").Capturado = True Then
                If cCONCEPTOS.Item("19").Cap2 <> 0.0 Then
                    ' With Cap2 2, SueldoDiario 400 and PrimaDominical 0.25: 2 × 400 × 0.25 = 200.
                    ' The Cap2 path skips the exclusion checks that the Cap1 path applies.
                    cCONCEPTOS.Item("19").Total = cCONCEPTOS.Item("19").Cap2 * cTRABAJADOR.SueldoDiario * _
                                                  gPARAMS02.PrimaDominical

                    uFactor = IIf(cCONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The exemption is one base per counted day. A base of 100 over 2 days gives
                    ' 200, so the 200 above is fully exempt. With SueldoDiario 500 the Total is
                    ' 250, leaving 50 for PGR1.
                    uMontoTopeExento = uFactor * cCONCEPTOS.Item("19").Cap2
                    ' The comparison is strict, so a Total exactly equal to the cap takes the
                    ' all-exempt branch.
                    If cCONCEPTOS.Item("19").Total > uMontoTopeExento Then
                        cCONCEPTOS.Item("EX19").Total = uMontoTopeExento
                        cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + _
                                                        (cCONCEPTOS.Item("19").Total - uMontoTopeExento)
                        cCONCEPTOS.Item("19").Exento = uMontoTopeExento
                        cCONCEPTOS.Item("19").Gravado = cCONCEPTOS.Item("19").Total - cCONCEPTOS.Item("19").Exento
                    Else
                        cCONCEPTOS.Item("EX19").Total = cCONCEPTOS.Item("19").Total
                        cCONCEPTOS.Item("19").Exento = cCONCEPTOS.Item("19").Total
                        cCONCEPTOS.Item("19").Gravado = cCONCEPTOS.Item("19").Total - cCONCEPTOS.Item("19").Exento
                    End If
                Else
                    If cCONCEPTOS.Item("19").Cap1 <> 0.0 Then
                        ' The exclusion lists are matched with InStr, which is a substring search.
                        ' The trimmed worker type is therefore excluded whenever its text appears
                        ' anywhere in NoPagaPrimaDominicalTT, and the department and position
                        ' checks below work the same way.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, cTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                            ' An excluded worker has Capturado cleared, and the method returns
                            ' without touching Total, EX19, Exento or Gravado.
                            cCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, cTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                            cCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, cTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                            cCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Workers with DOMINGO as either rest day are excluded the same way. The
                        ' match is exact after trimming, so case and spelling must agree.
                        If cTRABAJADOR.Descanso1.Trim = "DOMINGO" Or cTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            cCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Uses the same pricing and the same per-day cap as the Cap2 path, with
                        ' Cap1 as the day count.
                        cCONCEPTOS.Item("19").Total = cCONCEPTOS.Item("19").Cap1 * cTRABAJADOR.SueldoDiario * _
                                                      gPARAMS02.PrimaDominical
                        uFactor = IIf(cCONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        uMontoTopeExento = uFactor * cCONCEPTOS.Item("19").Cap1
                        If cCONCEPTOS.Item("19").Total > uMontoTopeExento Then
                            cCONCEPTOS.Item("EX19").Total = uMontoTopeExento
                            cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + _
                                                            (cCONCEPTOS.Item("19").Total - uMontoTopeExento)
                            cCONCEPTOS.Item("19").Exento = uMontoTopeExento
                            cCONCEPTOS.Item("19").Gravado = cCONCEPTOS.Item("19").Total - cCONCEPTOS.Item("19").Exento
                        Else
                            cCONCEPTOS.Item("EX19").Total = cCONCEPTOS.Item("19").Total
                            cCONCEPTOS.Item("19").Exento = cCONCEPTOS.Item("19").Total
                            cCONCEPTOS.Item("19").Gravado = cCONCEPTOS.Item("19").Total - cCONCEPTOS.Item("19").Exento
                        End If
                    End If
                End If
            End If

        Catch exc As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Prices proportional vacation days into concept 20A and copies the resulting day count into
    ''' DVAC. When concept 21 has no capture of its own, the days also go into 21's Cap1 with
    ''' Capturado set, which makes p_21_PRIMA_VACACIONAL_FIN_ take its captured branch later.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim uDiasDeAntigudad As Integer
            Dim uAniversario As Date
            Dim uFactor As Double
            Dim uVacacionesProporcion As Double
            Dim uVacacionesProporcionMonto As Double
            Dim uPrimaVacacional As Double
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cFINIQUITO As CLS_FINIQUITO = mFINIQUITO
            ' A captured 20A is Cap1 days × SueldoDiario when Cap1 is nonzero, and the Cap2 amount
            ' otherwise. Either way it is fully taxable and added into PGR1.
            If cCONCEPTOS.Item("20A").Capturado = True Then
                If cCONCEPTOS.Item("20A").Cap1 <> 0.0 Then
                    cCONCEPTOS.Item("20A").Total = cCONCEPTOS.Item("20A").Cap1 * cTRABAJADOR.SueldoDiario
                Else
                    ' With only Cap2 set, Cap1 stays 0, so DVAC and the days copied into 21 below
                    ' are also 0.
                    cCONCEPTOS.Item("20A").Total = cCONCEPTOS.Item("20A").Cap2
                End If
                cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + cCONCEPTOS.Item("20A").Total
                cCONCEPTOS.Item("20A").Exento = 0.0
                cCONCEPTOS.Item("20A").Gravado = cCONCEPTOS.Item("20A").Total - _
                                                    cCONCEPTOS.Item("20A").Exento
            Else

                ' Any settlement key other than "F09" counts days since the last anniversary. Key
                ' "F09" instead looks up a day count by whole years of service.
                If cFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    'Sacamos los dias de vacaciones proporcionales pendientes de liquidar
                    mCONCEPTOS.Item("21").Cap1 = 0.0
                    ' Concept 21 is cleared here, so the block at the end of the method refills it
                    ' from 20A whenever 21's Cap3 is 0.
                    mCONCEPTOS.Item("21").Capturado = False

                    uVacacionesProporcion = 0.0
                    ' If FechaBaja falls before the date that fnUltimoAniversario returns for the
                    ' hire date, the start of the count moves back one year.
                    uAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < uAniversario Then
                        uAniversario = DateAdd(DateInterval.Year, -1, uAniversario)
                    End If

                    ' The day count is inclusive: the same start and end day gives 1, and a start
                    ' and end 72 days apart give 73.
                    uDiasDeAntigudad = CInt(DateDiff(DateInterval.Day, uAniversario, mFINIQUITO.FechaBaja, _
                    FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)
                    ' Vacation days are earned per day of service. PrestacionVacaciones 12 over
                    ' 365, times 73 days, gives 2.4 days, which at SueldoDiario 400 is an amount
                    ' of 960.
                    uFactor = mTRABAJADOR.PrestacionVacaciones / 365
                    uVacacionesProporcion = uVacacionesProporcion + (uFactor * uDiasDeAntigudad)
                    uVacacionesProporcionMonto = uVacacionesProporcion * mTRABAJADOR.SueldoDiario
                    '---------------------------PRIMA VACACIONAL PROPORCIONAL
                    uPrimaVacacional = (uVacacionesProporcionMonto + cCONCEPTOS.Item("20A").Total) * _
                                    (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                    '---------------------------PRIMA VACACIONAL PROPORCIONAL------------------------

                    mCONCEPTOS.Item("20A").Cap1 = uVacacionesProporcion
                    mCONCEPTOS.Item("20A").Total = uVacacionesProporcionMonto
                    ' Only this non-"F09" path adds the amount into PGR1. The "F09" path below
                    ' sets Total, Exento and Gravado without changing PGR1.
                    cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + uVacacionesProporcionMonto

                    mCONCEPTOS.Item("20A").Exento = 0.0
                    mCONCEPTOS.Item("20A").Gravado = cCONCEPTOS.Item("20A").Total - _
                                                      cCONCEPTOS.Item("20A").Exento

                Else
                    If cFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        'esta sujeto a la ley de noviembre de 2019
                        mCONCEPTOS.Item("21").Cap1 = 0.0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim cANTIGUEDAD As Integer
                        ' Counts the inclusive days from hire to termination, which are reduced to
                        ' whole years below.
                        cANTIGUEDAD = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, _
                                                  FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        ' Integer division drops the fraction. 547 days and 548 days (1.501) both
                        ' give 1 year, so the truncation on the next line sees a whole number.
                        cANTIGUEDAD = cANTIGUEDAD \ 365 'antigudad cerrada o entera
                        cANTIGUEDAD = Convert.ToInt32(Decimal.Truncate(cANTIGUEDAD))
                        ' Service under one whole year is counted as 1, so 200 days still selects
                        ' the row for year 1.
                        cANTIGUEDAD = IIf(cANTIGUEDAD <= 0, 1, cANTIGUEDAD)

                        uVacacionesProporcion = 0.0

                        ' The first row of the returned table supplies VACACIONES_DIF as the day
                        ' count. A DBNull gives 0, and a Nothing table leaves the count at 0. A
                        ' table with no rows makes Rows(0) throw, and the catch reports it after
                        ' 21 has already been cleared.
                        Dim dTabla As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", cANTIGUEDAD)
                        If dTabla IsNot Nothing Then
                            Dim dRegistro As DataRow
                            dRegistro = dTabla.Rows(0)
                            uVacacionesProporcion = IIf(Not IsDBNull(dRegistro("VACACIONES_DIF")), _
                                                         dRegistro("VACACIONES_DIF"), 0)
                        End If

                        mCONCEPTOS.Item("20A").Cap1 = uVacacionesProporcion
                        ' With 15 table days and SueldoDiario 400, the Total is 6000, all of it
                        ' taxable.
                        mCONCEPTOS.Item("20A").Total = uVacacionesProporcion * cTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("20A").Exento = 0.0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total - _
                                                          mCONCEPTOS.Item("20A").Exento

                    End If
                End If
            End If

            ' DVAC takes 20A's day count in every path, replacing any earlier value.
            ' p_45A_ComplementoVales_FIN_ later reads DVAC among the worked days.
            mCONCEPTOS.Item("DVAC").Total = cCONCEPTOS.Item("20A").Cap1

            ' Concept 21 is filled only when it has no Cap3, is not captured and has no Cap1.
            ' After the non-captured paths above have cleared Cap1 and the flag, this reduces to
            ' 21's Cap3 being 0.
            If mCONCEPTOS.Item("21").Cap3 = 0.0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0.0 And mCONCEPTOS.Item("21").Capturado = False Then
                    ' 21's Cap1 receives the vacation days, and setting Capturado is what routes
                    ' p_21_PRIMA_VACACIONAL_FIN_ to its captured routine.
                    mCONCEPTOS.Item("21").Cap1 = cCONCEPTOS.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch exc As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Settles the pending vacation balance as concept 20B, priced at days × SueldoDiario and fully
    ''' taxable. The days, entitlement and duration come either from the capture or from the
    ''' worker's row in gdtVACACIONESSALDOS.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cFINIQUITO As CLS_FINIQUITO = mFINIQUITO
            Dim dRegistros() As DataRow

            Dim uVACACIONES As Double = 0
            Dim uPRESTACION As Double = 0
            Dim uDURACION As Double = 0

            ' A captured 20B keeps its own Cap1 to Cap3. A non-captured 20B reads the balance
            ' table only when the settlement's PagaVac is exactly "SI".
            If cCONCEPTOS.Item("20B").Capturado Then
                uVACACIONES = cCONCEPTOS.Item("20B").Cap1
                uPRESTACION = cCONCEPTOS.Item("20B").Cap2
                uDURACION = cCONCEPTOS.Item("20B").Cap3
            Else
                If cFINIQUITO.PagaVac = "SI" Then

                    ' Single quotes in the worker key are doubled so the filter literal stays
                    ' intact, and only the first matching row is used.
                    dRegistros = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(cFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                    ' With no matching row, or with PagaVac other than "SI", all three values stay
                    ' 0. The write-back below then sets Cap1 to Cap3 and Total to 0.
                    If dRegistros.Length > 0 Then
                        ' Each column is converted to Double on assignment. A DBNull in any of the
                        ' three columns throws, and the catch reports it before 20B is changed.
                        uVACACIONES = dRegistros(0)("SALDO")
                        uPRESTACION = dRegistros(0)("PRESTACION")
                        uDURACION = dRegistros(0)("DURACION")
                        cCONCEPTOS.Item("20B").Cap1 = uVACACIONES
                        cCONCEPTOS.Item("20B").Cap2 = uPRESTACION
                        cCONCEPTOS.Item("20B").Cap3 = uDURACION
                    End If

                End If
            End If

            ' In the captured path PRESTACION and DURACION come from Cap2 and Cap3, so they keep
            ' their captured values.
            cCONCEPTOS.Item("20B").Cap1 = uVACACIONES
            cCONCEPTOS.Item("20B").Cap2 = uPRESTACION
            cCONCEPTOS.Item("20B").Cap3 = uDURACION

            ' uVACACIONES keeps fractional days, so a captured 2.5 days gives 2.5 * 400 = 1000.
            cCONCEPTOS.Item("20B").Total = uVACACIONES * cTRABAJADOR.SueldoDiario

            cCONCEPTOS.Item("20B").Exento = 0.0
            ' Gravado takes the whole Total, and this method does not add 20B into PGR1.
            cCONCEPTOS.Item("20B").Gravado = cCONCEPTOS.Item("20B").Total

        Catch exc As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Chooses how concept 21 is computed: the captured routine when 21 is flagged as captured or
    ''' has a nonzero Cap3, and the proportional routine otherwise. Both routines receive the annual
    ''' concepts. This must run after p_20A_VacacionesProporcion, which may have marked 21 as
    ''' captured.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim oCollectionANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If cCONCEPTOS.Item("21").Capturado = True Or cCONCEPTOS.Item("21").Cap3 <> 0.0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(cTRABAJADOR, cPERIODO, cCONCEPTOS, oCollectionANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(cTRABAJADOR, cPERIODO, cCONCEPTOS, oCollectionANUALES)
            End If

        Catch exc As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 as a share of the worker's yearly PrestacionAguinaldo days, or from a
    ''' table for key "F09". The result is then split against an annual exemption of 30 cap bases,
    ''' less what EX30 has already accumulated this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADOR
            Dim cPERIODO As CLS_PERIODO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim dAniversario As Date

            Dim uDiasDeAntigudad As Integer
            Dim uFactor As Double
            Dim uAguinaldoProp As Double
            Dim uAguinaldoMonto As Double

            Dim uAguinaldoProp2 As Double

            Dim uEXENTA_UMAS As Double
            Dim uAusentismos As DataTable
            Dim dRegistros() As DataRow
            Dim uFiltro As String
            Dim uTotalInasistencia As Integer
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            cCONCEPTOS = mCONCEPTOS

            ' A captured 30 uses Cap1 directly as an amount, not as days, and falls back to Cap2.
            ' With neither set, Total is 0.
            If cCONCEPTOS.Item("30").Capturado Then

                If cCONCEPTOS.Item("30").Cap1 <> 0.0 Then
                    cCONCEPTOS.Item("30").Total = cCONCEPTOS.Item("30").Cap1
                ElseIf cCONCEPTOS.Item("30").Cap2 <> 0 Then
                    cCONCEPTOS.Item("30").Total = cCONCEPTOS.Item("30").Cap2
                Else
                    cCONCEPTOS.Item("30").Total = 0.0
                End If

            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The start is January 1 of the termination year.
                    dAniversario = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    ' A worker hired during the termination year counts from the hire date instead
                    ' of January 1.
                    If mFINIQUITO.FechaIngreso >= dAniversario Then
                        dAniversario = mFINIQUITO.FechaIngreso
                    End If

                    ' Absences of types F, P, X and S between the start and FechaBaja, both
                    ' inclusive, are counted and subtracted from the days. Without an absence
                    ' table the count stays at 0.
                    uAusentismos = cTRABAJADOR.GetAusentismos
                    If uAusentismos IsNot Nothing Then
                        ' Dates are written as #MM/dd/yyyy# literals, which is the form the
                        ' DataTable filter expression reads.
                        uFiltro = "(fecha_ausentismo>=#" & Format(dAniversario, "MM/dd/yyyy") & "#) " & _
                                  "AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) " & _
                                  "AND (tipo_ausentismo IN ('F','P','X','S'))"
                        dRegistros = uAusentismos.Select(uFiltro)
                        uTotalInasistencia = dRegistros.Length
                    End If

                    ' The day count is inclusive and has absences removed. A start and end 89 days
                    ' apart give 90 days, or 85 with 5 absences. PrestacionAguinaldo 15 then gives
                    ' 15 / 365 × 85 ≈ 3.49 days, about 1397.26 at 400 a day.
                    uDiasDeAntigudad = CInt(DateDiff(DateInterval.Day, dAniversario, mFINIQUITO.FechaBaja, _
                                                FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)
                    uDiasDeAntigudad = uDiasDeAntigudad - uTotalInasistencia

                    uFactor = cTRABAJADOR.PrestacionAguinaldo / 365
                    uAguinaldoProp = uDiasDeAntigudad
                    uAguinaldoMonto = uFactor * uAguinaldoProp * cTRABAJADOR.SueldoDiario
                    ' Cap1 records the equivalent days (3.49 in the example above), and Total
                    ' records the amount.
                    cCONCEPTOS.Item("30").Cap1 = uFactor * uAguinaldoProp
                    cCONCEPTOS.Item("30").Total = uAguinaldoMonto

                Else
                    If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        'sujeto a nueva ley noviembre de 2019

                        Dim cANTIGUEDAD As Integer
                        cANTIGUEDAD = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, _
                                                  FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        cANTIGUEDAD = cANTIGUEDAD \ 365 'antigudad cerrada o entera
                        cANTIGUEDAD = Convert.ToInt32(Decimal.Truncate(cANTIGUEDAD))
                        ' As in p_20A_VacacionesProporcion, whole years with a floor of 1 select
                        ' the row from FactoresDiferentes.
                        cANTIGUEDAD = IIf(cANTIGUEDAD <= 0, 1, cANTIGUEDAD)

                        uAguinaldoProp2 = 0.0

                        Dim uDIAS As Integer = 0
                        Dim dTabla As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", cANTIGUEDAD)
                        If dTabla IsNot Nothing Then
                            Dim dRegistro As DataRow
                            dRegistro = dTabla.Rows(0)
                            ' AGUINALDO_DIF is read into an Integer, so a fractional table value
                            ' is rounded half to even on assignment. An empty table makes Rows(0)
                            ' throw, and the catch leaves concept 30 as it was.
                            uDIAS = IIf(Not IsDBNull(dRegistro("AGUINALDO_DIF")), _
                                                         dRegistro("AGUINALDO_DIF"), 0)

                        End If

                        uAguinaldoProp2 = uDIAS

                        cCONCEPTOS.Item("30").Cap1 = uAguinaldoProp2
                        cCONCEPTOS.Item("30").Total = uAguinaldoProp2 * cTRABAJADOR.SueldoDiario

                    End If
                End If

            End If

            ' The annual exemption in money is 30 × UMA_Diario when Exento_UMA is set, and 30 ×
            ' SalarioMinimoDf otherwise. A base of 100 gives 3000.
            uEXENTA_UMAS = IIf(cCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' EX30's accumulation for the year reduces the exemption: 3000 − 1000 leaves 2000. A
            ' result below 0 is clamped to 0 on the next line.
            uEXENTA_UMAS = uEXENTA_UMAS - mANUALES.Item("EX30").AcumuladoAnual
            uEXENTA_UMAS = IIf(uEXENTA_UMAS < 0, 0, uEXENTA_UMAS)

            ' A total of 2400 against 2000 remaining gives 2000 exempt and 400 taxable. A total
            ' exactly equal to the remaining exemption is fully exempt. The taxable part is not
            ' added to PGR1 here.
            If cCONCEPTOS.Item("30").Total > uEXENTA_UMAS And uEXENTA_UMAS > 0.0 Then
                cCONCEPTOS.Item("EX30").Total = uEXENTA_UMAS
                cCONCEPTOS.Item("30").Exento = uEXENTA_UMAS
                cCONCEPTOS.Item("30").Gravado = cCONCEPTOS.Item("30").Total - _
                                                cCONCEPTOS.Item("30").Exento
            ElseIf cCONCEPTOS.Item("30").Total <= uEXENTA_UMAS And uEXENTA_UMAS > 0.0 Then
                cCONCEPTOS.Item("EX30").Total = cCONCEPTOS.Item("30").Total
                cCONCEPTOS.Item("30").Exento = cCONCEPTOS.Item("30").Total
                cCONCEPTOS.Item("30").Gravado = cCONCEPTOS.Item("30").Total - _
                                                cCONCEPTOS.Item("30").Exento
            ElseIf uEXENTA_UMAS = 0.0 Then
                ' With no exemption left, the whole Total is taxable. Because the remaining
                ' exemption is clamped at 0, the three branches together cover every case.
                cCONCEPTOS.Item("EX30").Total = 0.0
                cCONCEPTOS.Item("30").Exento = 0.0
                cCONCEPTOS.Item("30").Gravado = cCONCEPTOS.Item("30").Total - _
                                                cCONCEPTOS.Item("30").Exento
            End If

        Catch exc As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32 from a capture, or from the settlement's amount, month or day fields.
    ''' For settlement key "F05" the daily rate comes from 32's Cap3 instead of SueldoDiario. Exento
    ''' and Gravado are not set here; c_EXENTOS_INDEMNIZACION_ is called after this method in the
    ''' sequence.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim cCONCEPTO As CLS_CONCEPTO

            cCONCEPTO = mCONCEPTOS.Item("32")
            ' A capture counts only when the key is not "F05". A captured "F05" concept falls
            ' through to the "F05" branch below and is recomputed from the settlement fields.
            If cCONCEPTO.Capturado And Not mFINIQUITO.ClaveFiniquito = "F05" Then
                ' Captured values are tried in order: Cap1 as days × SueldoDiario, then Cap2 as an
                ' amount, then Cap3 as an amount.
                If cCONCEPTO.Cap1 <> 0.0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario

                ElseIf cCONCEPTO.Cap2 <> 0.0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap2

                ElseIf cCONCEPTO.Cap3 <> 0.0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap3

                Else
                    cCONCEPTO.Total = 0.0

                End If
            Else
                If Not mFINIQUITO.ClaveFiniquito = "F05" Then
                    ' The settlement fields are tried in a fixed order: AntiguedadMonto,
                    ' IndemnizacionMeses, IndeminizacionDias, then AntiguedadDias. The first
                    ' nonzero one wins, and if all are 0 the concept keeps its incoming Cap1 and
                    ' Total.
                    If mFINIQUITO.AntiguedadMonto <> 0.0 Then
                        ' Cap1 is the amount converted back to days at SueldoDiario, so 12000 /
                        ' 400 = 30.
                        cCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        cCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    Else
                        If mFINIQUITO.IndemnizacionMeses <> 0.0 Then
                            ' The days come from IndemnizacionMeses * 30. With 3 months and 400 a
                            ' day, that is 90 days and 36000.
                            cCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            cCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        Else
                            If mFINIQUITO.IndeminizacionDias <> 0.0 Then
                                cCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                                cCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                            Else
                                If mFINIQUITO.AntiguedadDias <> 0.0 Then
                                    cCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                                    cCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                                End If
                            End If
                        End If
                    End If
                Else
                    ' For key "F05", Cap3 serves as the daily rate. AntiguedadMonto 9000 with Cap3
                    ' 300 gives Cap1 of 30 days. IndemnizacionMeses 2 with Cap3 300 gives 60 days
                    ' and a Total of 18000.
                    If mFINIQUITO.AntiguedadMonto <> 0.0 Then
                        cCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / cCONCEPTO.Cap3
                        cCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    Else
                        If mFINIQUITO.IndemnizacionMeses <> 0.0 Then
                            cCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            cCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * cCONCEPTO.Cap3
                        Else
                            If mFINIQUITO.IndeminizacionDias <> 0.0 Then
                                cCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                                cCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * cCONCEPTO.Cap3
                            Else
                                If mFINIQUITO.AntiguedadDias <> 0.0 Then
                                    cCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                                    cCONCEPTO.Total = mFINIQUITO.AntiguedadDias * cCONCEPTO.Cap3
                                End If
                            End If
                        End If
                    End If

                End If
            End If

        Catch exc As Exception
            MessageBox.Show("p_32_Indemnizacion : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A, always fully taxable, either from its capture or from a year count
    ''' based on AntiguedadDias. The amount is computed only for settlement key "F03" or for workers
    ''' whose Antiguedad is 15 or more.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim uFactor As Double
            Dim uDiasdeIndeminizacion As Double
            uFactor = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' A captured concept takes its Total from Cap2 and uses Cap1 as the multiplier in the
            ' branches below. Those branches overwrite both Cap1 and Total when they apply.
            If mCONCEPTOS.Item("32A").Capturado Then
                uDiasdeIndeminizacion = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                uDiasdeIndeminizacion = mFINIQUITO.AntiguedadDias
                ' Converts the days into years as a fraction, so 2000 days / 365 ≈ 5.479.
                uDiasdeIndeminizacion = uDiasdeIndeminizacion / 365
                ' A fraction of 0.49 or more rounds up to the next whole year, so 2010 days (about
                ' 5.507) become 6. A smaller fraction keeps the unrounded value, so 5.479 stays
                ' 5.479 rather than becoming 5.
                If (uDiasdeIndeminizacion - Convert.ToDouble(Decimal.Truncate(uDiasdeIndeminizacion))) >= 0.49 Then
                    uDiasdeIndeminizacion = Convert.ToDouble(Decimal.Add(Decimal.Truncate(uDiasdeIndeminizacion), Decimal.One))
                Else
                    uDiasdeIndeminizacion = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            ' Nothing below runs for a zero or negative value, which leaves Total as captured or
            ' as it came in.
            If uDiasdeIndeminizacion > 0.0 Then


                ' Cap1 is years × (Antiguedad × 365), and Total is SueldoDiario × Cap1. With 1
                ' year and an Antiguedad of 2, Cap1 is 1 × 730 = 730, and the Total at 400 a day
                ' is 292000.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    'renuncia voluntaria
                    mCONCEPTOS.Item("32A").Cap1 = uDiasdeIndeminizacion * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                ' The same formula applies when the worker's Antiguedad is 15 or more, so a worker
                ' meeting either condition gets the same values. A worker meeting neither keeps
                ' the captured or incoming Total.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    'la ley dice que 13 años pero se esta validando para 15 años
                    'proprcional (de conformidad con el artículo 162, fracción III, y 95, fracción II de la L.F.T.).
                    'De acuerdo a una solicitud, se transmitió el siguiente criterio: "la vigencia de la nueva prestación" 
                    'aplica para cuando el trabajador cumpla una antigüedad mayor a los 15 años; y si cumplen antes de esa fecha, no se le descuenta esta deducción. 
                    'Ejemplo: el aguinaldo se debe pagar proporcional lo que significa que el trabajador solo recibirá un monto proporcional correspondiente a los días 
                    'que laboró entre el 1 de enero y la fecha de su renuncia, esto conforme al artículo 87 y 162, fracción III de la L.F.T.
                    mCONCEPTOS.Item("32A").Cap1 = uDiasdeIndeminizacion * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            ' Concept 32A always ends with Exento at 0 and Gravado equal to Total.
            mCONCEPTOS.Item("32A").Exento = 0.0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - _
                                             mCONCEPTOS.Item("32A").Exento


        Catch exc As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is set only from its capture, taking Cap1. Without a capture its Total is left
    ''' untouched, and no exempt or taxable split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cCONCEPTOS.Item("32B").Capturado Then
                cCONCEPTOS.Item("32B").Total = cCONCEPTOS.Item("32B").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 33 at a daily rate limited to twice the cap base, times PrimaAntiguedad
    ''' days, times the years of service. It is computed only when captured, for settlement key
    ''' "F03", or for workers whose Antiguedad is 15 or more.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim uFactor As Double
            Dim uAntiguedad As Double
            ' The base here depends on the concept's AplicaUma text being "SI", not on the
            ' Exento_UMA flag that other concepts use.
            uFactor = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0.0 Then
                    ' The daily rate is the lesser of SueldoDiario and twice the base. A base of
                    ' 100 sets a limit of 200, so SueldoDiario 400 pays 200 a day and 150 pays
                    ' 150. Cap1 of 12 days then gives 2400 or 1800.
                    If mTRABAJADOR.SueldoDiario > (uFactor * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (uFactor * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mCONCEPTOS.Item("33").Cap2 <> 0.0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0.0
                    End If
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    'rencucnia voluntaria
                    uAntiguedad = mFINIQUITO.Antiguedad
                    ' Years from the settlement's Antiguedad round up at a fraction of 0.49 or
                    ' more and are truncated otherwise, so 4.49 gives 5 and 4.48 gives 4.
                    If (uAntiguedad - Convert.ToDouble(Decimal.Truncate(uAntiguedad))) >= 0.49 Then
                        uAntiguedad = Convert.ToDouble(Decimal.Add(Decimal.Truncate(uAntiguedad), Decimal.One))
                    Else
                        uAntiguedad = Convert.ToDouble(Decimal.Truncate(uAntiguedad))
                    End If
                    ' Total is daily rate × PrimaAntiguedad × years, for example 200 × 12 × 5 =
                    ' 12000. Cap1 records PrimaAntiguedad.
                    If mTRABAJADOR.SueldoDiario > (uFactor * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((uFactor * 2) * mFINIQUITO.PrimaAntiguedad) * uAntiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * uAntiguedad
                    End If

                End If


                ' The 15-year test reads the worker's Antiguedad, while the years used in the
                ' amount come from the settlement's Antiguedad. For an "F03" settlement this
                ' recomputes the same values already set above.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    'la ley dice que 13 años pero se esta validando para 15 años
                    'proprcional (de conformidad con el artículo 162, fracción III, y 95, fracción II de la L.F.T.).
                    'De acuerdo a una solicitud, se transmitió el siguiente criterio: "la vigencia de la nueva prestación" 
                    'aplica para cuando el trabajador cumpla una antigüedad mayor a los 15 años; y si cumplen antes de esa fecha, no se le descuenta esta deducción. 
                    'Ejemplo: el aguinaldo se debe pagar proporcional lo que 
                    'significa que el trabajador solo recibirá un monto proporcional correspondiente a los días 
                    'que laboró entre el 1 de enero y la fecha de su renuncia, esto conforme al artículo 87 y 162, 
                    'fracción III de la L.F.T.
                    uAntiguedad = mFINIQUITO.Antiguedad
                    If (uAntiguedad - Convert.ToDouble(Decimal.Truncate(uAntiguedad))) >= 0.49 Then
                        uAntiguedad = Convert.ToDouble(Decimal.Add(Decimal.Truncate(uAntiguedad), Decimal.One))
                    Else
                        uAntiguedad = Convert.ToDouble(Decimal.Truncate(uAntiguedad))
                    End If
                    If mTRABAJADOR.SueldoDiario > (uFactor * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((uFactor * 2) * mFINIQUITO.PrimaAntiguedad) * uAntiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * uAntiguedad
                    End If
                End If
            End If

        Catch exc As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 40B takes Cap1 when captured and otherwise keeps its incoming Total. In both cases
    ''' that Total is added into PGR1 and made fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim cTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR

            If cCONCEPTOS.Item("40B").Capturado Then
                cCONCEPTOS.Item("40B").Total = cCONCEPTOS.Item("40B").Cap1
            End If

            ' ProcesarCalculoFiniquito calls this before p_41C_PREMIO_ASISTENCIA_CC_FIN_, which
            ' may overwrite 40B's Total, Exento and Gravado after this addition.
            cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + cCONCEPTOS.Item("40B").Total
            cCONCEPTOS.Item("40B").Exento = 0.0
            cCONCEPTOS.Item("40B").Gravado = cCONCEPTOS.Item("40B").Total - _
                                                cCONCEPTOS.Item("40B").Exento

        Catch exc As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 41A, when captured, takes the amount in Cap2 and falls back to Cap1, then mirrors
    ''' that amount into 53E. Its Total, captured or not, is added into PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' 16 / MARZO / 2017
            ' Premio asistencia , agregado para mandarlo capturado


            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim cTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR

            If cCONCEPTOS.Item("41A").Capturado Then

                If cCONCEPTOS.Item("41A").Cap2 <> 0.0 Then
                    cCONCEPTOS.Item("41A").Total = cCONCEPTOS.Item("41A").Cap2
                Else
                    cCONCEPTOS.Item("41A").Total = cCONCEPTOS.Item("41A").Cap1

                End If

                ' 53E receives the amount only in the captured path; otherwise 53E is left as it
                ' was.
                cCONCEPTOS.Item("53E").Total = cCONCEPTOS.Item("41A").Total

            End If
            cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + _
                                        cCONCEPTOS.Item("41A").Total
            cCONCEPTOS.Item("41A").Exento = 0.0
            cCONCEPTOS.Item("41A").Gravado = cCONCEPTOS.Item("41A").Total - _
                                                    cCONCEPTOS.Item("41A").Exento

        Catch exc As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 41C, when captured, is Cap1 days × SueldoDiario, for example 2 × 400 = 800. That
    ''' amount is also written to 40B, and 41C's Total is added into PGR1 whether captured or not.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim cTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR

            If cCONCEPTOS.Item("41C").Capturado Then
                cCONCEPTOS.Item("41C").Total = cCONCEPTOS.Item("41C").Cap1 * cTRABAJADOR.SueldoDiario

                ' 40B is assigned, not accumulated, so it ends equal to 41C. PGR1 is not changed
                ' for 40B at this point.
                cCONCEPTOS.Item("40B").Total = cCONCEPTOS.Item("41C").Total

                cCONCEPTOS.Item("40B").Exento = 0.0
                cCONCEPTOS.Item("40B").Gravado = cCONCEPTOS.Item("40B").Total - _
                                                    cCONCEPTOS.Item("40B").Exento
            End If

            cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + _
                                        cCONCEPTOS.Item("41C").Total
            cCONCEPTOS.Item("41C").Exento = 0.0
            cCONCEPTOS.Item("41C").Gravado = cCONCEPTOS.Item("41C").Total - _
                                                    cCONCEPTOS.Item("41C").Exento

        Catch exc As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Settles the worker's savings fund as concept 44, fully exempt, from a capture or from the
    ''' "54" balance plus this period's 42. EX44 is set to the exempt amount.
    ''' p_44A_LiquidacionFondoAhorroEmpresa adds to EX44 rather than setting it, so this method has
    ''' to run before that one.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim cCONCEPTO As CLS_CONCEPTO

            cCONCEPTO = mCONCEPTOS.Item("44")

            If cCONCEPTO.Capturado Then
                If cCONCEPTO.Cap1 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap1
                ElseIf cCONCEPTO.Cap2 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap2
                ElseIf cCONCEPTO.Cap3 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap3
                Else
                    cCONCEPTO.Total = 0.0
                End If
                cCONCEPTO.Exento = cCONCEPTO.Total

                mCONCEPTOS.Item("EX44").Total = cCONCEPTO.Exento
            Else
                ' The balance is used for both Total and Exento. With no "54" balance, both start
                ' from the values already on the concept before 42 is added.
                If Not mSALDOS.Item("54") Is Nothing Then
                    cCONCEPTO.Total = mSALDOS.Item("54").Saldo
                    cCONCEPTO.Exento = mSALDOS.Item("54").Saldo
                End If
                ' A balance of 5000 plus a 42 Total of 200 gives 5200, all of it exempt.
                cCONCEPTO.Total = cCONCEPTO.Total + mCONCEPTOS.Item("42").Total
                cCONCEPTO.Exento = cCONCEPTO.Exento + mCONCEPTOS.Item("42").Total

                mCONCEPTOS.Item("EX44").Total = cCONCEPTO.Exento
            End If

        Catch exc As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rules as p_44_LiquidacionFondoAhorroTrabajador, applied to concept 44A and
    ''' the "54A" balance. The difference is that its exempt amount is added to EX44 instead of
    ''' replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim cCONCEPTO As CLS_CONCEPTO

            cCONCEPTO = mCONCEPTOS.Item("44A")

            If cCONCEPTO.Capturado Then
                If cCONCEPTO.Cap1 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap1
                ElseIf cCONCEPTO.Cap2 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap2
                ElseIf cCONCEPTO.Cap3 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap3
                Else
                    cCONCEPTO.Total = 0.0
                End If
                cCONCEPTO.Exento = cCONCEPTO.Total
                mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + cCONCEPTO.Exento
            Else
                If Not mSALDOS.Item("54A") Is Nothing Then
                    cCONCEPTO.Total = mSALDOS.Item("54A").Saldo
                    cCONCEPTO.Exento = mSALDOS.Item("54A").Saldo
                End If
                ' Concept 42's Total is added here too, so when both methods run it is counted
                ' once in 44 and once in 44A.
                cCONCEPTO.Total = cCONCEPTO.Total + mCONCEPTOS.Item("42").Total
                cCONCEPTO.Exento = cCONCEPTO.Exento + mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + cCONCEPTO.Exento
            End If

        Catch exc As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 and mirrors it into 49, where the exempt part is recorded. A capture is
    ''' treated as wholly exempt. Otherwise the amount is SueldoDiario × days × a voucher factor,
    ''' and the exemption is limited to one cap base per day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' cTRABAJADOR is declared outside the Try, so the catch message can include the worker
        ' key.
        Dim cTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            Dim cPERIODO As CLS_PERIODO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim cANUALES As CLS_COLLECTION_CONCEPTOS
            Dim uDiasTrabajados As Integer
            Dim uFactor As Double
            Dim uEXENTA_UMAS As Double
            Dim uFactorVales As Double
            Dim uVale As Double
            Dim uValeMensualMonto As Double
            Dim uValeExento As Double

            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            cCONCEPTOS = mCONCEPTOS
            cANUALES = mANUALES


            Dim uDiasTrabajadosAnterior As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(cTRABAJADOR.Clave.Trim, _
                                                                                cPERIODO.Ejercicio, _
                                                                                cPERIODO.MesAcumula)

            uDiasTrabajadosAnterior = uDiasTrabajadosAnterior + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(cTRABAJADOR.Clave.Trim, _
                                                                                    cPERIODO.Ejercicio, _
                                                                                    cPERIODO.MesAcumula)


            ' The day count uses DNOM whenever DNOM is nonzero, and DVIG only when DNOM is 0. With
            ' both at 0 the count stays 0.
            If cCONCEPTOS.Item("DVIG").Total <> 0.0 And cCONCEPTOS.Item("DNOM").Total = 0.0 Then
                uDiasTrabajados = cCONCEPTOS.Item("DVIG").Total
            ElseIf cCONCEPTOS.Item("DVIG").Total = 0.0 And cCONCEPTOS.Item("DNOM").Total <> 0.0 Then
                uDiasTrabajados = cCONCEPTOS.Item("DNOM").Total
            ElseIf cCONCEPTOS.Item("DVIG").Total <> 0.0 And cCONCEPTOS.Item("DNOM").Total <> 0.0 Then
                uDiasTrabajados = cCONCEPTOS.Item("DNOM").Total
            End If

            ' SEPD and DPEND days are then added. The variable is an Integer, so a fractional
            ' total is rounded half to even on assignment, and 14.5 becomes 14.
            uDiasTrabajados = uDiasTrabajados + cCONCEPTOS.Item("SEPD").Total + cCONCEPTOS.Item("DPEND").Total

            uFactor = IIf(cCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            uEXENTA_UMAS = uFactor * 30

            ' Dividing the 30-base amount by 30 returns the base itself, so uVale is base × days,
            ' for example 100 × 15 = 1500.
            uFactorVales = uEXENTA_UMAS / 30
            uVale = uFactorVales * uDiasTrabajados

            uValeMensualMonto = 0.0
            ' Total for 45 is set to 0 first, so neither branch below builds on a leftover value.
            cCONCEPTOS.Item("45").Total = uValeMensualMonto

            If cCONCEPTOS.Item("45").Capturado Then
                ' A captured Cap1 is the amount, and it is made fully exempt on 49 without being
                ' compared with uVale.
                uValeMensualMonto = cCONCEPTOS.Item("45").Cap1
                cCONCEPTOS.Item("45").Total = uValeMensualMonto

                cCONCEPTOS.Item("49").Total = cCONCEPTOS.Item("45").Total

                cCONCEPTOS.Item("EX49").Total = uValeMensualMonto

                cCONCEPTOS.Item("49").Exento = uValeMensualMonto
                cCONCEPTOS.Item("49").Gravado = cCONCEPTOS.Item("49").Total - cCONCEPTOS.Item("49").Exento

            Else

                ' Worker types whose trimmed text starts with "S" use ValesDespensaSp; every other
                ' type uses ValesDespensaCp.
                If Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    uFactorVales = gPARAMS02.ValesDespensaSp
                Else
                    uFactorVales = gPARAMS02.ValesDespensaCp
                End If
                ' For example, SueldoDiario 400 × 15 days × a factor of 0.1 = 600.
                uValeMensualMonto = cTRABAJADOR.SueldoDiario * uDiasTrabajados * uFactorVales

                cCONCEPTOS.Item("45").Total = uValeMensualMonto

                ' The exempt part is the lesser of the amount and uVale. An amount of 600 against
                ' a uVale of 1500 is all exempt. An amount of 2000 gives 1500 exempt and 500
                ' taxable on 49.
                uValeExento = IIf(cCONCEPTOS.Item("45").Total <= uVale, _
                              cCONCEPTOS.Item("45").Total, uVale)

                cCONCEPTOS.Item("49").Total = cCONCEPTOS.Item("45").Total

                cCONCEPTOS.Item("EX49").Total = uValeExento

                cCONCEPTOS.Item("49").Exento = uValeExento
                cCONCEPTOS.Item("49").Gravado = cCONCEPTOS.Item("49").Total - cCONCEPTOS.Item("49").Exento

            End If

        Catch exc As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & cTRABAJADOR.Clave.Trim & "): " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A, which is fully taxable and added into PGR1. It is set from a Cap2
    ''' capture, from a company "004" capture priced from Cap1, or, without a capture, for company
    ''' "006" workers of factor category "C". Computed amounts are limited to 30 cap bases rounded
    ''' to whole units.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim uDiasDelMes As Double

            ' 45A starts at 0, so any case not handled below ends with a Total of 0, which still
            ' passes through the PGR1 step.
            cCONCEPTOS.Item("45A").Total = 0

            cTRABAJADOR.LoadKardexBasico()

            'Dias del mes
            uDiasDelMes = DateTime.DaysInMonth(DateAndTime.Year(cPERIODO.FechaInicial), DateAndTime.Month(cPERIODO.FechaInicial))

            Dim uDiasTrabajadosActual As Double
            Dim uDiasTrabajadosAnterior As Double
            Dim uDiasTotales As Double

            ' Current days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, for example 12 + 3 + 2 +
            ' 0 − 1 + 0 = 16. DVAC here is the value that p_20A_VacacionesProporcion left.
            uDiasTrabajadosActual = cCONCEPTOS.Item("DVIG").Total + cCONCEPTOS.Item("DVAC").Total + _
                                  cCONCEPTOS.Item("SEPD").Total + cCONCEPTOS.Item("DPEND").Total

            uDiasTrabajadosActual = uDiasTrabajadosActual - cCONCEPTOS.Item("DAUS").Total + _
                                     cCONCEPTOS.Item("DIASO").Total

            ' The prior-month figure uses the same concepts' AcumuladoMensual from the annual
            ' collection, and uDiasTotales adds the two figures together.
            uDiasTrabajadosAnterior = cANUALES.Item("DVIG").AcumuladoMensual + cANUALES.Item("DVAC").AcumuladoMensual + _
                                  cANUALES.Item("SEPD").AcumuladoMensual + cANUALES.Item("DPEND").AcumuladoMensual

            uDiasTrabajadosAnterior = uDiasTrabajadosAnterior - cANUALES.Item("DAUS").AcumuladoMensual + _
                                      cANUALES.Item("DIASO").AcumuladoMensual

            uDiasTotales = uDiasTrabajadosActual + uDiasTrabajadosAnterior

            'Exentas en Pesos
            '--------------------------------------------------------------------------
            Dim uFactor As Double
            Dim uEXENTA_UMAS As Double

            uFactor = IIf(cCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The limit is 30 bases rounded to whole units with Math.Round's default half-to-even
            ' rule, so 103.74 × 30 = 3112.2 becomes 3112.
            uEXENTA_UMAS = uFactor * 30
            uEXENTA_UMAS = System.Math.Round(uEXENTA_UMAS, 0)

            If cCONCEPTOS.Item("45A").Capturado Then
                ' A Cap2 amount is taken as it is, with no limit applied.
                If cCONCEPTOS.Item("45A").Cap2 <> 0.0 Then
                    cCONCEPTOS.Item("45A").Total = cCONCEPTOS.Item("45A").Cap2
                Else
                    ' Outside company "004", a captured 45A without a Cap2 keeps its Total of 0.
                    If cTRABAJADOR.ClaveCompania.Trim = "004" Then
                        If cTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            ' Category "C" prorates Cap1 over 30 days; any other category prorates
                            ' over the actual days in FechaInicial's month. Cap1 3000 with 16 days
                            ' gives 1600, or 3000 / 28 × 16 ≈ 1714.29 in a 28-day month.
                            cCONCEPTOS.Item("45A").Total = cCONCEPTOS.Item("45A").Cap1 / 30 * uDiasTrabajadosActual
                        Else
                            cCONCEPTOS.Item("45A").Total = cCONCEPTOS.Item("45A").Cap1 / uDiasDelMes * uDiasTrabajadosActual
                        End If
                    End If
                    If cCONCEPTOS.Item("45A").Total > uEXENTA_UMAS Then cCONCEPTOS.Item("45A").Total = uEXENTA_UMAS
                End If

            Else

                If cTRABAJADOR.ClaveCompania.Trim = "006" Then
                    If cTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Pays 10% of the daily wage per total day, so 400 × 0.1 × 45 = 1800, then
                        ' limits it to the rounded cap.
                        cCONCEPTOS.Item("45A").Total = cTRABAJADOR.SueldoDiario * 0.1 * uDiasTotales

                        If cCONCEPTOS.Item("45A").Total > uEXENTA_UMAS Then cCONCEPTOS.Item("45A").Total = uEXENTA_UMAS
                    End If
                End If

            End If

            cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Total + _
                                            cCONCEPTOS.Item("45A").Total
            cCONCEPTOS.Item("45A").Exento = 0.0
            cCONCEPTOS.Item("45A").Gravado = cCONCEPTOS.Item("45A").Total - _
                                             cCONCEPTOS.Item("45A").Exento

        Catch exc As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & exc.Message)
            Exit Function
        End Try
    End Function


    ''' <summary>
    ''' Concept 49Y comes from a capture, or, without one, from the "64" balance. No exempt or
    ''' taxable split is set here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim cCONCEPTO As CLS_CONCEPTO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            cCONCEPTO = mCONCEPTOS.Item("49Y")
            cCONCEPTOS = mCONCEPTOS

            ' Captured priority is Cap1, then Cap2, then Cap3. Without a capture, Total is set
            ' only when a "64" balance exists.
            If cCONCEPTO.Capturado Then
                If cCONCEPTO.Cap1 <> 0.0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap1
                ElseIf cCONCEPTO.Cap2 <> 0.0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap2
                ElseIf cCONCEPTO.Cap3 <> 0.0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap3
                Else
                    cCONCEPTO.Total = 0.0

                End If
            Else
                If Not mSALDOS.Item("64") Is Nothing Then
                    cCONCEPTO.Total = mSALDOS.Item("64").Saldo
                End If
            End If

        Catch exc As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z is set only when captured, using the same Cap1, Cap2, Cap3 priority as the other
    ''' captured concepts. Otherwise it is left untouched.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim cCONCEPTO As CLS_CONCEPTO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            cCONCEPTO = mCONCEPTOS.Item("49Z")
            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTO.Capturado Then
                If cCONCEPTO.Cap1 <> 0.0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap1
                ElseIf cCONCEPTO.Cap2 <> 0.0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap2
                ElseIf cCONCEPTO.Cap3 <> 0.0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap3
                Else
                    cCONCEPTO.Total = 0.0
                End If
            End If

        Catch exc As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Overridable wrapper that passes all its arguments, including the settlement's AplicaPagoSubs
    ''' flag, to CalculaISRFiniquitoIncisoC and reports any exception under its own name.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch exc As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 is the captured Cap1, or otherwise concept 45's Total floored at 0. It
    ''' therefore has to run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cCONCEPTOS.Item("53").Capturado Then
                cCONCEPTOS.Item("53").Total = cCONCEPTOS.Item("53").Cap1
            Else
                If cCONCEPTOS.Item("45").Total < 0.0 Then
                    cCONCEPTOS.Item("53").Total = 0.0
                Else
                    cCONCEPTOS.Item("53").Total = cCONCEPTOS.Item("45").Total
                End If
            End If

        Catch exc As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 54B from a capture or, when a "54" balance exists, from the balances, twice
    ''' this period's 42, and what 54B has already accumulated this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim uFondoAhorroAnual As Double
            Dim cCONCEPTO As CLS_CONCEPTO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            uFondoAhorroAnual = mANUALES.Item("54B").AcumuladoAnual
            cCONCEPTO = mCONCEPTOS.Item("54B")
            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTO.Capturado Then
                If cCONCEPTO.Cap1 <> 0.0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap1
                ElseIf cCONCEPTO.Cap2 <> 0.0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap2
                ElseIf cCONCEPTO.Cap3 <> 0.0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap3
                Else
                    cCONCEPTO.Total = 0.0
                End If

            Else
                ' Without a "54" balance the concept is left as it came in, even when a "54A"
                ' balance exists.
                If Not mSALDOS.Item("54") Is Nothing Then

                    ' Balance 54 plus 54A plus twice this period's 42, less what 54B already
                    ' accumulated this year. 5000 + 5000 + 400 − 1000 = 9400. Balance 54A is
                    ' added only when it exists.
                    cCONCEPTO.Total = mSALDOS.Item("54").Saldo + cCONCEPTOS.Item("42").Total * 2 - uFondoAhorroAnual
                    If Not mSALDOS.Item("54A") Is Nothing Then cCONCEPTO.Total = cCONCEPTO.Total + mSALDOS.Item("54A").Saldo

                End If
            End If

        Catch exc As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & exc.Message)
            Exit Function
        End Try
    End Function


    ''' <summary>
    ''' Computes deduction 58 from a capture, from the fixed CuotaSindicalMonto, or from
    ''' company-specific formulas. Total starts at 0 and stays 0 for any case not matched, and
    ''' whenever DVIG is 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim cPERIODO As CLS_PERIODO = mPERIODO

            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim uEXENTA_UMAS As Double
            Dim cANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES


            uEXENTA_UMAS = IIf(cCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            cCONCEPTOS.Item("58").Total = 0.0

            If cCONCEPTOS.Item("58").Capturado Then
                cCONCEPTOS.Item("58").Total = cCONCEPTOS.Item("58").Cap1
            Else
                ' Only workers with a nonzero DVIG get a computed amount.
                If cCONCEPTOS.Item("DVIG").Total <> 0.0 Then

                    ' And binds tighter than Or, so this reads as (category "S" and a nonzero
                    ' CuotaSindicalMonto and a company outside the listed keys) or (company "005"
                    ' with a ClaveSucursal other than "005"). The second part applies whatever the
                    ' category is.
                    If cTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0.0 And _
                       (cTRABAJADOR.ClaveCompania.Trim <> "001" And cTRABAJADOR.ClaveCompania.Trim <> "002" And _
                       cTRABAJADOR.ClaveCompania.Trim <> "003" And cTRABAJADOR.ClaveCompania.Trim <> "004" And _
                       cTRABAJADOR.ClaveCompania.Trim <> "006" And cTRABAJADOR.ClaveCompania.Trim <> "012" And cTRABAJADOR.ClaveCompania.Trim <> "009") _
                       Or cTRABAJADOR.ClaveCompania.Trim = "005" And (cTRABAJADOR.ClaveSucursal.Trim) <> "005" Then
                        ' A company "005" worker whose ClaveSucursal is not "005" therefore gets
                        ' CuotaSindicalMonto even in category "C".
                        cCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If cTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            ' For company "003" the amount is 3% of the daily wage per DNOM day,
                            ' for example 400 × 0.03 × 15 = 180.
                            If cTRABAJADOR.ClaveCompania.Trim = "003" Then
                                'Reglamentos salariales
                                '-----------------------------------------------------
                                cCONCEPTOS.Item("58").Total = cTRABAJADOR.SueldoDiario * 0.03 * cCONCEPTOS.Item("DNOM").Total
                            End If
                            ' For company "009" with payroll days, the amount is twice
                            ' CuotaSindicalMonto less 58A's monthly accumulation, for example 2 ×
                            ' 100 − 50 = 150.
                            If cTRABAJADOR.ClaveCompania.Trim = "009" And cCONCEPTOS.Item("DNOM").Total > 0.0 Then
                                cCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - cANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End If

        Catch exc As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Deduction 58A applies only to companies "009" and "012", to category "S" and to workers with
    ''' at least one DNOM day. Without a capture it tops 58A's monthly accumulation up to 69, so 40
    ''' already deducted gives 29.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If cTRABAJADOR.ClaveCompania.Trim = "009" Or cTRABAJADOR.ClaveCompania.Trim = "012" Then
                If cTRABAJADOR.CategoriaFactor.Trim = "S" And cCONCEPTOS.Item("DNOM").Total >= 1.0 Then
                    If cCONCEPTOS.Item("58A").Capturado Then
                        cCONCEPTOS.Item("58A").Total = cCONCEPTOS.Item("58A").Cap1
                    Else
                        ' At 69 or above, Total is not set here and keeps its incoming value.
                        If cANUALES.Item("58A").AcumuladoMensual < 69.0 Then
                            cCONCEPTOS.Item("58A").Total = 69.0 - cANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch exc As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rules as d_58A_SEGURO_VIDA_CROC_FIN_, applied to 58B with a monthly ceiling
    ''' of 5. An accumulation of 2 gives 3, and 5 or more leaves Total as it came in.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If cTRABAJADOR.ClaveCompania.Trim = "009" Or cTRABAJADOR.ClaveCompania.Trim = "012" Then
                If cTRABAJADOR.CategoriaFactor.Trim = "S" And cCONCEPTOS.Item("DNOM").Total >= 1.0 Then
                    If cCONCEPTOS.Item("58B").Capturado Then
                        cCONCEPTOS.Item("58B").Total = cCONCEPTOS.Item("58B").Cap1
                    Else
                        If cANUALES.Item("58B").AcumuladoMensual < 5.0 Then
                            cCONCEPTOS.Item("58B").Total = 5.0 - cANUALES.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch exc As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Deduction 66 is computed only when concept 56 has a nonzero Total, and is 0 otherwise.
    ''' Without a capture it tops 66's bimonthly accumulation up to PolizaSeguroInfonavit.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADOR
            Dim cPERIODO As CLS_PERIODO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim cANUALES As CLS_COLLECTION_CONCEPTOS

            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            cCONCEPTOS = mCONCEPTOS
            cANUALES = mANUALES


            If cCONCEPTOS.Item("56").Total <> 0 Then
                If cCONCEPTOS.Item("66").Capturado Then
                    If cCONCEPTOS.Item("66").Cap1 <> 0.0 Then
                        cCONCEPTOS.Item("66").Total = cCONCEPTOS.Item("66").Cap1
                    ElseIf cCONCEPTOS.Item("66").Cap2 <> 0.0 Then
                        cCONCEPTOS.Item("66").Total = cCONCEPTOS.Item("66").Cap2
                    ElseIf cCONCEPTOS.Item("66").Cap3 <> 0.0 Then
                        cCONCEPTOS.Item("66").Total = cCONCEPTOS.Item("66").Cap3
                    Else
                        ' This is reached only when Cap1, Cap2 and Cap3 are all 0, so Total
                        ' becomes 0.
                        cCONCEPTOS.Item("66").Total = cCONCEPTOS.Item("66").Cap1
                    End If
                Else
                    ' PolizaSeguroInfonavit 15 with 10 already accumulated gives 5; an
                    ' accumulation of 15 or more gives 0.
                    If cANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        cCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - cANUALES.Item("66").AcumuladoBimestral
                    Else
                        cCONCEPTOS.Item("66").Total = 0
                    End If
                End If
            Else
                cCONCEPTOS.Item("66").Total = 0
            End If

        Catch exc As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & exc.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Deduction 99 is set from its captured Cap1 only; otherwise its Total is untouched.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As CLS_PERIODO

            cCONCEPTOS = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO

            If cCONCEPTOS.Item("99").Capturado Then
                cCONCEPTOS.Item("99").Total = cCONCEPTOS.Item("99").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & exc.Message)
            Exit Function
        End Try
    End Function
    'LAS FORMULAS SON:
    'c_DINCAP_DiasIncapacidadEGFIN()
    'c_DIASF_DiasFaltaInjustificada_FIn
    'c_DVIG_DiasTrabajados_FIN
    'c_DAUS_DiasAusentismos_FIN
    'c_TOTA_NOMINA_EN_EFECTIVO_FIN()
    'c_EXENTOS_INDEMNIZACION_()
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts the incapacity days DINCAP as type "I" absence rows within a window. The window
        ' is the cut dates when TipoCorteIncapacidades is "A", and the period dates otherwise. It
        ' starts at FechaUltimoMov when that date falls inside it.
        Try


            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim cPERIODO As CLS_PERIODO
            Dim uIncapacidadEnFolio As Integer
            Dim uDiasCausadosEnFolio As Integer

            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            uIncapacidadEnFolio = 0
            uDiasCausadosEnFolio = 0

            Dim uDiasIncapacidad As Integer

            Dim dAusentismos As DataTable
            Dim dRegistros() As DataRow
            Dim uFiltro As String

            If cCONCEPTOS.Item("DINCAP").Capturado Then
                cCONCEPTOS.Item("DINCAP").Total = cCONCEPTOS.Item("DINCAP").Cap1
            Else
                Dim uPeriodoAusentimosInicial As Date
                Dim uPeriodoAusentimosFinal As Date
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    uPeriodoAusentimosInicial = cPERIODO.FechaCorteInicial
                    uPeriodoAusentimosFinal = cPERIODO.FechaCorteFinal
                Else
                    uPeriodoAusentimosInicial = cPERIODO.FechaInicial
                    uPeriodoAusentimosFinal = cPERIODO.FechaFinal
                End If

                ' A last movement on day 8 of a window running from day 1 to day 15 narrows the
                ' count to days 8 through 15.
                If cTRABAJADOR.FechaUltimoMov >= uPeriodoAusentimosInicial And _
                   cTRABAJADOR.FechaUltimoMov <= uPeriodoAusentimosFinal Then
                    uPeriodoAusentimosInicial = cTRABAJADOR.FechaUltimoMov
                End If

                uDiasIncapacidad = 0

                dAusentismos = cTRABAJADOR.GetAusentismos
                If dAusentismos IsNot Nothing Then
                    uFiltro = "(fecha_ausentismo>=#" & Format(uPeriodoAusentimosInicial, "MM/dd/yyyy") & "#) " & _
                              "AND (fecha_ausentismo<=#" & Format(uPeriodoAusentimosFinal, "MM/dd/yyyy") & "#) " & _
                              "AND (tipo_ausentismo IN ('I'))"

                    dRegistros = dAusentismos.Select(uFiltro)
                    ' Each matching row counts as one day, so two rows with the same date count as
                    ' two. Without an absence table the count is 0.
                    uDiasIncapacidad = dRegistros.Length
                End If

                cCONCEPTOS.Item("DINCAP").Total = uDiasIncapacidad

            End If

        Catch exc As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & exc.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Counts the unjustified absence days DIASF as the worker's rows in gdtFALTAS, but only when
    ''' PagoVigencia is "NO". Any other setting leaves DIASF as it came in.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ''''1.-DIAS DE FALTAS INJUSTIFICADAS
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim cPERIODO As CLS_PERIODO
            Dim uDiasFaltasInjustificadas As Integer

            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            uDiasFaltasInjustificadas = 0


            If cCONCEPTOS.Item("DIASF").Capturado Then
                cCONCEPTOS.Item("DIASF").Total = cCONCEPTOS.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim uFiltro As String

                    Dim dFALTAS() As DataRow
                    Dim uPeriodoAusentimosInicial As Date
                    Dim uPeriodoAusentimosFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        uPeriodoAusentimosInicial = cPERIODO.FechaCorteInicial
                        uPeriodoAusentimosFinal = cPERIODO.FechaCorteFinal
                    Else
                        uPeriodoAusentimosInicial = cPERIODO.FechaInicial
                        uPeriodoAusentimosFinal = cPERIODO.FechaFinal
                    End If

                    If cTRABAJADOR.FechaUltimoMov >= uPeriodoAusentimosInicial And _
                       cTRABAJADOR.FechaUltimoMov <= uPeriodoAusentimosFinal Then
                        uPeriodoAusentimosInicial = cTRABAJADOR.FechaUltimoMov
                    End If

                    ' Rows are selected by the trimmed worker key in cve146, with single quotes
                    ' doubled for the filter literal.
                    uFiltro = "(cve146='" & Replace(cTRABAJADOR.Clave.Trim, "'", "''") & "')"
                    dFALTAS = gdtFALTAS.Select(uFiltro)
                    uDiasFaltasInjustificadas = dFALTAS.Length

                    ' Workers with payroll type "1" are limited to 6 days, so 8 rows give 6.
                    If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And uDiasFaltasInjustificadas > 6 Then
                        uDiasFaltasInjustificadas = 6
                    End If
                    ' Both Cap1 and Total receive the count, so the result also appears in the
                    ' capture field.
                    cCONCEPTOS.Item("DIASF").Cap1 = uDiasFaltasInjustificadas

                    cCONCEPTOS.Item("DIASF").Total = uDiasFaltasInjustificadas
                End If
            End If

        Catch exc As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & exc.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Computes worked days DVIG net of vacation days DVAC, so DVAC has to be set first. A Cap1 or
    ''' a capture overrides the computation, and the result is never below 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            ''2.-DIAS TRABAJADOS VIGENTES 
            Dim cPERIODO As CLS_PERIODO
            Dim uDiasTrabajadosEnFolio As Integer
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            cCONCEPTOS = mCONCEPTOS
            uDiasTrabajadosEnFolio = 0

            ' A nonzero Cap1 is used even when Capturado is False.
            If cCONCEPTOS.Item("DVIG").Cap1 <> 0.0 Or cCONCEPTOS.Item("DVIG").Capturado Then
                cCONCEPTOS.Item("DVIG").Total = cCONCEPTOS.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    ' With PagoConfianza on, a worker whose type is not "SA" in a month-end period
                    ' is limited to 15 days when the period has 15 or more days and the worker
                    ' worked more than 15. DiasTrabajados 16 with DVAC 3 gives 12.
                    If cTRABAJADOR.TipoTrabajador.Trim <> "SA" And cPERIODO.IsMesFin Then
                        If cPERIODO.Dias >= 15 And cTRABAJADOR.DiasTrabajados > 15 Then
                            cCONCEPTOS.Item("DVIG").Total = 15 - cCONCEPTOS.Item("DVAC").Total
                        Else
                            cCONCEPTOS.Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - cCONCEPTOS.Item("DVAC").Total
                        End If
                    Else
                        cCONCEPTOS.Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - cCONCEPTOS.Item("DVAC").Total
                    End If
                Else
                    cCONCEPTOS.Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - cCONCEPTOS.Item("DVAC").Total

                End If
            End If

            ' A DVAC larger than the worked days would make DVIG negative, so it is clamped to 0.
            If cCONCEPTOS.Item("DVIG").Total < 0.0 Then
                cCONCEPTOS.Item("DVIG").Total = 0.0
            End If

        Catch exc As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & cTRABAJADOR.Clave.Trim & "): " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE within the cut dates into DAUS, then
    ''' subtracts them from DVIG, clamping at 0. DVIG is reduced in place, so calling this twice
    ''' subtracts the absences twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim cANUALES As CLS_COLLECTION_CONCEPTOS
            Dim cPERIODO As CLS_PERIODO
            Dim uDiasAusentesEnFolio As Integer
            Dim dSQL As DataTable
            Dim dRegistros() As DataRow
            Dim uFiltro As String

            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            cANUALES = mANUALES

            Dim uMes As Integer = CInt(cPERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim uAño As Integer = cPERIODO.FechaCorteFinal.Year.ToString
            If uMes <= 0 Then uMes = 12 : uAño = uAño - 1

            Dim uFechaIni As Date = New Date(uAño, uMes, 23)
            Dim uFechaFin As Date = New Date(cPERIODO.FechaCorteFinal.Year, cPERIODO.FechaCorteFinal.Month, 22)

            dSQL = cTRABAJADOR.GetAusentismos

            If dSQL IsNot Nothing Then

                ' Unlike DINCAP, this window is always the cut dates and is not narrowed by
                ' FechaUltimoMov.
                uFiltro = "(fecha_ausentismo>=#" & Format(cPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) " & _
                          "AND (fecha_ausentismo<=#" & Format(cPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) " & _
                          "AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                dRegistros = dSQL.Select(uFiltro)
                uDiasAusentesEnFolio = dRegistros.Length

            End If
            cCONCEPTOS.Item("DAUS").Total = 0.0

            cCONCEPTOS.Item("DAUS").Total = uDiasAusentesEnFolio

            ' DVIG 15 with 3 absences gives 12; 20 absences give 0 after the clamp below.
            cCONCEPTOS.Item("DVIG").Total = cCONCEPTOS.Item("DVIG").Total - cCONCEPTOS.Item("DAUS").Total

            If cCONCEPTOS.Item("DVIG").Total < 0.0 Then
                cCONCEPTOS.Item("DVIG").Total = 0.0
            End If

        Catch exc As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & exc.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net pay to whole units and carries the cents into a REDO deduction, so that PERC
    ''' − DEDU still equals the rounded TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uNetoCentavos As Double

            cCONCEPTOS.Item("TOTA").Total = cCONCEPTOS.Item("PERC").Total - cCONCEPTOS.Item("DEDU").Total
            'Corte al neto a Pagar y se redondea
            uNetoCentavos = System.Math.Round(cCONCEPTOS.Item("TOTA").Total, 0)
            'Se resta decimales del Neto a Pagar para redondearlo y trasladarlo como deducción
            uNetoCentavos = cCONCEPTOS.Item("TOTA").Total - uNetoCentavos
            ' PERC 5000 and DEDU 1234.56 give 3765.44, which rounds to 3765, with REDO 0.44 and
            ' DEDU 1235. A net of 3765.60 rounds up instead, giving REDO −0.40, and DEDU drops by
            ' 0.40.
            uNetoCentavos = System.Math.Round(uNetoCentavos, 2)
            'Redondeo Neto a Pagar
            cCONCEPTOS.Item("REDO").Total = uNetoCentavos
            ' Math.Round defaults to half-to-even, so 3764.50 becomes 3764 and 3765.50 becomes
            ' 3766.
            cCONCEPTOS.Item("TOTA").Total = System.Math.Round(cCONCEPTOS.Item("TOTA").Total, 0)
            'REDONDEO
            cCONCEPTOS.Item("DEDU").Total = cCONCEPTOS.Item("DEDU").Total + cCONCEPTOS.Item("REDO").Total

        Catch exc As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & exc.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Wrapper that passes its arguments to EXENTOS_INDEMNIZACION_G_ and reports any exception
    ''' under its own name.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch exc As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & exc.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Runs the whole settlement calculation on one concept collection. Day counters come first,
    ''' then perceptions, then the perception totals, tax and deductions, and finally provisions
    ''' with the PERC, DEDU and CHEQ totals. Each step reads what earlier steps wrote, so moving a
    ''' call can change the results.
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
            ' Day counters run before any amount formula, since the later formulas read DIASF,
            ' DINCAP, DVAC, DVIG, DNOM and related counts.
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
            ' c_DVAC_DiasDeVacaciones runs before the DVIG and DNOM counters. Its DVAC is later
            ' replaced by p_20A_VacacionesProporcion.
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' c_SEPD_SeptimoDia runs only for periods whose Categoria is "SEMANAL" and whose
            ' TipoNomina is not "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            'PERCEPCIONES 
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
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Overtime runs after the compensation formulas above and adds its taxable shares into
            ' PGR1 at this point.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, _
                               mPERIODO, _
                                 mCONCEPTOS, _
                                 mHORAsEXTRAS)

            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)


            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A_VacacionesProporcion must precede 20B and 21. It replaces DVAC and may mark 21
            ' as captured, which decides which routine p_21_PRIMA_VACACIONAL_FIN_ calls.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Concept 30 reads the annual EX30 accumulation from mANUALES to work out how much
            ' exemption is left.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Concepts 32, 32A, 32B and 33 are all computed before c_EXENTOS_INDEMNIZACION_ runs.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 41C runs after 40B, so its write to 40B is the value that remains at the end.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'CAMBIO DE POSICION PARA MEJOR CALCULO EN EL IMSS
            ' 45 runs before 45A and, further down, before d_53_VALES_DESPENSA_FIN, which copies
            ' 45's Total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'INCAPACIDAD POR MATERNIDAD
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Infonavit en nómina
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Generic perceptions are applied after the specific ones. The PERC, EXEN and PGR1
            ' totals are computed only once all perceptions are in.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The tax step runs after the perception totals and receives the settlement's
            ' AplicaPagoSubs flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Deduction 56 runs only when DVIG is above 0. d_66_SEGURO_VIVIENDA_FIN_ below has the
            ' same gate and also needs 56's Total to be nonzero.
            If mCONCEPTOS.Item("DVIG").Total > 0.0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0.0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If


            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'FINALES
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is computed a second time after the deductions and provisions, and DEDU and
            ' CHEQ follow from the final values.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch exc As Exception
            ' Each formula shown in this class catches its own errors. Only an exception escaping
            ' a called step reaches this handler, and it stops the remaining steps.
            MessageBox.Show("ProcesarCalculoFiniquito : " & exc.Message)
            Exit Sub
        End Try
    End Sub
End Class
End Namespace
