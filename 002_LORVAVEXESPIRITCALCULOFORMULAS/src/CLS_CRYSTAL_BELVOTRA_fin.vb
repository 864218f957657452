' Runs a settlement calculation for one worker as a long chain of formulas over one shared concept
' collection. ProcesarCalculoFiniquito first sets the day counters (DIASF, DINCAP, DAUS, DVAC,
' DVIG, DNOM and SEPD), then the earnings, then the exempt and taxable totals, tax, deductions,
' provisions and net totals. Later formulas read Totals that earlier ones wrote: 44 and 44A add
' 42.Total, d_53 copies 45.Total, p_21 branches on the 21 flags that p_20A sets, and
' c_EXENTOS_INDEMNIZACION_ splits 32, 32A and 33 after they exist. Because of this, the call order
' is part of the result. The CLS_FINIQUITO record supplies dates, a settlement key and seniority
' figures, and the annual collection supplies the amounts already accumulated, which the caps
' subtract.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.HORAS_EXTRA
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Imports System.Collections.Generic '<--- Referencia para Importar LIST

''' <summary>
''' Settlement versions of the concept formulas from CLS_CRYSTAL_BELVOTRA. Each concept lives in
''' CLS_COLLECTION_CONCEPTOS under a text key. Capturado and Cap1..Cap3 carry values typed by
''' the user, and Total, Exento and Gravado carry the result. PGR1, PGR2, PGR3 and EXEN are
''' running sums built with +=, so each method must run exactly once per calculation or its
''' share is counted twice. Every method catches its own exception and shows a message box, so
''' the calculation carries on with whatever that method had written so far.
''' </summary>
Public Class CLS_CRYSTAL_BELVOTRA_fin

    Inherits CLS_CRYSTAL_BELVOTRA

    Dim OPERACION As String


    ''' <summary>
    ''' Computes overtime concepts 10 and 11 and the related concepts 17 and 18. Concepts 10, 17 and
    ''' 18 share one exemption cap, q = 5 × GetSalarioMinimo_ × Conteo. Each exempt part goes to its
    ''' EX key and each taxable part is added to PGR1. Example: with SueldoDiario 400, 10.Cap1 = 6
    ''' and a minimum of 250, Conteo is 1 and q is 1250. Total = (400/8)×2×6 = 600. Half of it, 300,
    ''' fits under q, so 300 is exempt and 300 goes to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim cptHrX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim Conteo As Integer
        Dim A As Integer


        Try

            With cptHrX

                Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPERI As CLS_PERIODO = mPERIODO

                ' Only these three are zeroed. EX17 and EX18 keep whatever Total they held on
                ' entry, and the EXEN sums at the end add that value when 17 or 18 is not
                ' captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                Dim SDL As Double
                Dim Cap_1 As Double
                Dim Cap_2 As Double
                Dim Cap_3 As Double
                Dim LimSalarioMin As Double
                Dim q As Double
                Dim Factor As Integer

                ' Conteo doubles the cap once 10.Cap1 reaches 9. Cap1 = 8 gives q = 5 × minimum,
                ' and Cap1 = 10 gives q = 10 × minimum. The same Conteo is also used for the caps
                ' of 17 and 18.
                Conteo = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado = True Then
                    '-----------------------------------------------------------------
                    LimSalarioMin = GetSalarioMinimo_(mTRAB, mPERI)
                    q = (5 * LimSalarioMin * Conteo)
                    ' Cap1 is used as a Boolean here, so any nonzero count selects the rate
                    ' formula. A zero count falls back to Cap2, which is taken as an amount that
                    ' was typed in.
                    If .Item("10").Cap1 Then
                        .Item("10").Total = ((mTRAB.SueldoDiario / 8) * 2) * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' At or below the minimum, the whole amount is exempt, Gravado becomes 0 and
                    ' nothing is added to PGR1.
                    If mTRAB.SueldoDiario <= LimSalarioMin Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else

                        ' Only half of the amount is eligible for exemption. Example: with Total
                        ' 3000 and q 1250, half is 1500, which is more than q. So 1250 is exempt
                        ' and 3000 − 1250 = 1750 is added to PGR1.
                        If .Item("10").Total / 2 <= q Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += (.Item("10").Total) / 2
                            .Item("10").Exento = (.Item("10").Total) / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = q
                            .Item("PGR1").Total += (.Item("10").Total - q)
                            .Item("10").Exento = q
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                '-------------------------------------------------------------------------------------------------------------

                If .Item("11").Capturado = True Then
                    ' Concept 11 is paid at three times the hourly rate and is fully taxable.
                    ' There is no Cap2 fallback. Example: with SueldoDiario 400 the rate is 150
                    ' per unit, so 4 units give 600, all of it added to PGR1.
                    .Item("11").Total = ((mTRAB.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                '-------------------------------------------------------------------------------------------------------------

                If .Item("17").Capturado = True Then
                    ' Concept 17 has its own q, computed the same way, but its rate is
                    ' SueldoDiario × 2 per unit of Cap1, with no division by 8.
                    LimSalarioMin = GetSalarioMinimo_(mTRAB, mPERI)
                    q = (5 * LimSalarioMin * Conteo)
                    If .Item("17").Cap1 Then
                        .Item("17").Total = mTRAB.SueldoDiario * 2 * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    If mTRAB.SueldoDiario <= LimSalarioMin Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else

                        ' EX10 is added in the test so that 10 and 17 together never exempt more
                        ' than q. Example: q 1250, EX10 300 and 17.Total 2400 give 1200 + 300 =
                        ' 1500, which is more than q. So EX17 = 950 and PGR1 gains 2400 − 950 =
                        ' 1450.
                        If (.Item("17").Total / 2 + .Item("EX10").Total) <= q Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = (.Item("17").Total) / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = q - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = q - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                '-------------------------------------------------------------------------------------------------------------

                If .Item("18").Capturado = True Then
                    LimSalarioMin = GetSalarioMinimo_(mTRAB, mPERI)
                    q = (5 * LimSalarioMin * Conteo)
                    If .Item("18").Cap1 Then
                        .Item("18").Total = mTRAB.SueldoDiario * 2 * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    If mTRAB.SueldoDiario <= LimSalarioMin Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else

                        ' Concept 18 gets only what is left of q after EX10 and EX17. It reads
                        ' whatever EX17 currently holds.
                        If (.Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total) <= q Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = (.Item("18").Total) / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = q - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = q - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

                ' These are additions to EXEN, not assignments. They take place after all three
                ' branches, whichever of them ran.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With



        Catch ex As Exception

            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes concept 19 from the first nonzero capture in this order: Cap3 as an amount, then
    ''' Cap2 as a count, then Cap1 as a count. The exempt cap is GetSalarioMinimo_ times the count.
    ''' The excess goes to PGR1 and the exempt part goes to EX19 and then into EXEN. Example: Cap2 =
    ''' 2, SueldoDiario 400 and a PrimaDominical of 0.25 give 200. With a minimum of 250 the cap is
    ''' 500, so all 200 is exempt.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Const Turnos As Integer = 5
            Dim FACTOR_TRAB As Double
            Dim LimSalMin As Double
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO

            With mCONCEPTOS

                FACTOR_TRAB = .Item("DVIG").Total - .Item("DAUS").Total

                ' If only Capturado is set and all three Caps are zero, no inner branch matches,
                ' and 19 and EX19 keep their incoming values.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado Then

                    ' In the Cap3 path the cap is still LimSalMin × Cap2. A typed amount with Cap2
                    ' = 0 therefore has a cap of 0, and all of it goes to PGR1.
                    If .Item("19").Cap3 <> 0 Then
                        .Item("19").Total = .Item("19").Cap3
                        LimSalMin = GetSalarioMinimo_(mTRAB, mPERI)
                        If .Item("19").Total > (LimSalMin * .Item("19").Cap2) Then
                            .Item("EX19").Total = (LimSalMin * .Item("19").Cap2)
                            .Item("PGR1").Total += (.Item("19").Total - (LimSalMin * .Item("19").Cap2))
                            .Item("19").Exento = (LimSalMin * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap2 <> 0 Then
                        ' The count in Cap2 is paid directly at SueldoDiario × PrimaDominical
                        ' each. None of the exclusion checks of the Cap1 path apply here.
                        .Item("19").Total = .Item("19").Cap2 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
                        LimSalMin = GetSalarioMinimo_(mTRAB, mPERI)

                        If .Item("19").Total > (LimSalMin * .Item("19").Cap2) Then
                            .Item("EX19").Total = (LimSalMin * .Item("19").Cap2)
                            .Item("PGR1").Total += (.Item("19").Total - (LimSalMin * .Item("19").Cap2))
                            .Item("19").Exento = (LimSalMin * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ' Only the Cap1 path checks the exclusion lists and the rest days before it
                    ' pays.
                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' Only a whole key of the exclusion list exits; a blank key never
                        ' does. These early exits skip the EXEN update at the end as well.
                        If mTRAB.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRAB.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                        If mTRAB.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRAB.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If mTRAB.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRAB.ClavePuesto.Trim & ",") <> 0 Then Exit Function


                        ' The comparison is with the trimmed text of either rest day, and it must
                        ' be exactly "DOMINGO".
                        If (mTRAB.Descanso1.Trim = "DOMINGO" Or mTRAB.Descanso2.Trim = "DOMINGO") Then
                            'Si el descanso es en domingo no se paga la prima dominical
                            Exit Function

                        Else
                            'paga la prima durante la semana
                            .Item("19").Total = .Item("19").Cap1 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical

                        End If

                        LimSalMin = GetSalarioMinimo_(mTRAB, mPERI)
                        ' The cap scales with the number of counted days in Cap1. Example: with 3
                        ' days and a minimum of 250, up to 750 is exempt.
                        If .Item("19").Total > (LimSalMin * .Item("19").Cap1) Then
                            .Item("EX19").Total = (LimSalMin * .Item("19").Cap1)
                            .Item("PGR1").Total += (.Item("19").Total - (LimSalMin * .Item("19").Cap1))
                            .Item("19").Exento = (LimSalMin * .Item("19").Cap1)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
                ' EX19 is not reset in this method. When no branch sets it, the value it held on
                ' entry is added to EXEN.
                .Item("EXEN").Total += .Item("EX19").Total

            End With

        Catch ex As Exception

            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 20A and its day count in Cap1, mirrors that count into DVAC, and seeds concept
    ''' 21 so that p_21 later takes its captured path. A typed capture pays Cap1 days ×
    ''' SueldoDiario, or else the amount in Cap2. Keys other than F09 prorate from the last
    ''' anniversary. F09 reads VACACIONES_DIF from the FactoresDiferentes table.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim mDias As Integer
            Dim mDiasPend As Double
            Dim mPrestacionVacaciones As Double
            Dim mDiasPorPagar As Double
            Dim intDiasPend As Integer
            Dim dtDatos As DataTable
            Dim dtrDatos As DataRow
            Dim mPrestacionVacacionesMonto As Double
            Dim mTotal As Double
            Dim mFchaAniversario As DateTime

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            With mCPTS

                ' The captured path adds all of 20A to PGR1, with no exempt part.
                If .Item("20A").Capturado = True Then

                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRAB.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If

                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    'F09 Vacaciones Proporcion
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        Dim mDiasPor As Double = 0
                        'antiguedad en días trabajados.  Obtener propocionales dias vigente - ausentismos

                        'Fecha Aniversario..saber si cumple o no años de antiguedad
                        mFchaAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        'si la fecha de baja es menor a la fecha de cumpleaños le restamos un año ya que estamos en la 
                        'antiguedad del ultimo año pasado ejm. fecha ingreso 10/05/2005 fecha baja 08/05/2008
                        'se observa que . tiene 2 años y 2 dias de antiguedad pero para calcular sus derechos solo es lo del ultimo aniversario
                        'que seria 3 dias.
                        If mFINIQUITO.FechaBaja < mFchaAniversario Then
                            ' When the leaving date falls before the anniversary date, one year is
                            ' subtracted so that the count starts from the anniversary already
                            ' passed.
                            mFchaAniversario = DateAdd(DateInterval.Year, -1, mFchaAniversario)
                        End If
                        ' The day count includes both ends. Example: an anniversary of 1 March and
                        ' leaving on 30 March give 29 + 1 = 30 days. With PrestacionVacaciones 12
                        ' that is 12/365 × 30 ≈ 0.986 days, about 394.52 at a SueldoDiario of 400.
                        mDias = DateDiff(DateInterval.Day, mFchaAniversario, mFINIQUITO.FechaBaja) + 1

                        'Divisor de año
                        mPrestacionVacaciones = mTRAB.PrestacionVacaciones / 365

                        mDiasPorPagar = mDiasPor
                        mDiasPorPagar += mPrestacionVacaciones * mDias

                        '*****************Dias Pagados monto
                        mPrestacionVacacionesMonto = mDiasPorPagar * mTRAB.SueldoDiario
                        '*****************Dias Pagados monto
                        mTotal = (mPrestacionVacacionesMonto + .Item("20A").Total) * (mTRAB.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the fractional days rather than the amount. DVAC and 21.Cap1
                        ' below copy this value.
                        .Item("20A").Cap1 = mDiasPorPagar

                        .Item("20A").Total = mPrestacionVacacionesMonto

                        .Item("PGR1").Total += mPrestacionVacacionesMonto
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                        'HACER CERO LA PRIMA VACACIONAL
                        mCONCEPTOS.Item("21").Cap1 = 0
                        ' 21 is cleared here and is set again at the end of the method, with
                        ' 21.Cap1 equal to the prorated days and Capturado = True, as long as
                        ' 21.Cap3 is 0.
                        mCONCEPTOS.Item("21").Capturado = False

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        'factores a FONACOTA
                        intDiasPend = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' This is integer division into whole years. Example: 801 inclusive days
                        ' give 2, and anything under 365 gives 0, which the next line raises to 1.
                        intDiasPend = intDiasPend \ 365

                        intDiasPend = IIf(intDiasPend <= 0, 1, intDiasPend)

                        mDiasPend = 0

                        ' The first row's VACACIONES_DIF gives the days to pay. A DBNull value
                        ' counts as 0.
                        dtDatos = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", intDiasPend)

                        If Not dtDatos Is Nothing Then
                            ' If the table comes back with no rows, Rows(0) throws, and the Catch
                            ' ends the method before DVAC and 21 are updated.
                            dtrDatos = dtDatos.Rows(0)
                            mDiasPend = IIf(Not IsDBNull(dtrDatos("VACACIONES_DIF")), dtrDatos("VACACIONES_DIF"), 0)
                        End If

                        ' Unlike the other two paths, the F09 path adds nothing to PGR1.
                        .Item("20A").Cap1 = mDiasPend
                        .Item("20A").Total = mDiasPend * mTRAB.SueldoDiario

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If

                End If

                ' DVAC receives the vacation days. p_45A adds DVAC to its day count.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ' 21 is filled in only when it has neither a Cap3 nor a capture. A count that was
                ' captured by hand is left as it is.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then

                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If

                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Routes concept 21 to one of two inherited formulas. If 21 is flagged as captured or has a
    ''' Cap3, it goes to the captured formula, and otherwise to the proportional one. Because p_20A
    ''' can set 21.Capturado, which path runs depends on p_20A running first.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim oCptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeri As CLS_PERIODO = mPERIODO
            Dim cptoAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            With oCptos

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(oTrab, oPeri, oCptos, cptoAnuales)

                Else

                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTrab, oPeri, oCptos, cptoAnuales)


                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 30 and splits it into EX30 and a taxable part added to PGR2, not PGR1. A
    ''' capture takes Cap1, then Cap2, as an amount. Keys other than F09 prorate
    ''' PrestacionAguinaldo/365 over the days worked this year, less absences. F09 reads
    ''' AGUINALDO_DIF from FactoresDiferentes. The exempt limit is 30 × GetSalarioMinimo_, less the
    ''' EX30 already accumulated this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim mDias As Integer
            Dim mDiasFalt As Integer
            Dim dtrDiasFac As DataRow
            Dim dtDiasFac As DataTable
            Dim dtTotalAncAño As DataTable
            Dim drTotalAncAño As DataRow()
            Dim SQL As String
            Dim mAguinaldo As Double
            Dim intDiasPend As Integer
            Dim dtDatos As DataTable
            Dim dtrDatos As DataRow
            Dim mMontoAguinaldoLegal As Double

            With mCONCEPTOS

                Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPERI As CLS_PERIODO = mPERIODO

                If .Item("30").Capturado = True Then

                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        Dim mFchAuxiliar As DateTime
                        ' The count starts on 1 January of the leaving year.
                        mFchAuxiliar = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        ' A worker hired during the leaving year is counted from the hire date
                        ' instead of 1 January.
                        If mFINIQUITO.FechaIngreso >= mFchAuxiliar Then mFchAuxiliar = mFINIQUITO.FechaIngreso
                        '*****Checar si se ha generado el aguinaldo segun ausentismos
                        dtTotalAncAño = mTRAB.GetAusentismos

                        If Not dtTotalAncAño Is Nothing Then
                            ' The dates are written month first inside # delimiters so that
                            ' DataTable.Select reads them as date literals. Only absence types F,
                            ' P, X and S are counted, and each matching row counts as one day.
                            SQL = "(fecha_ausentismo>=#" & Format(mFchAuxiliar, "MM/dd/yyyy") & "#) AND " & _
                                  "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                  "(tipo_ausentismo IN ('F','P','X','S'))"

                            drTotalAncAño = dtTotalAncAño.Select(SQL)
                            mDiasFalt = drTotalAncAño.Length
                        End If
                        '*****Checar si se ha generado el aguinaldo segun ausentismos
                        mDias = DateDiff(DateInterval.Day, mFchAuxiliar, mFINIQUITO.FechaBaja)
                        mDias = mDias - mDiasFalt

                        ' The count includes the start day. Example: from 1 January to 31 March of
                        ' a non-leap year, DateDiff gives 89. Less 2 absences that is 87, plus 1
                        ' gives 88. With PrestacionAguinaldo 15 that is 15/365 × 88 ≈ 3.616 days,
                        ' about 1446.58 at 400.
                        If mFINIQUITO.FechaBaja >= mFchAuxiliar Then
                            mDias += 1
                        Else
                            mDias = 0
                        End If

                        Dim mAguinaldoDia As Double

                        mAguinaldoDia = (mTRAB.PrestacionAguinaldo / 365)
                        mDias = mDias
                        mAguinaldo = ((mAguinaldoDia * mDias) * mTRAB.SueldoDiario)

                        ' Cap1 stores the fractional days, and Total stores the amount.
                        .Item("30").Cap1 = mAguinaldoDia * mDias
                        .Item("30").Total = mAguinaldo
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        intDiasPend = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' This is the same whole-year count as in p_20A, raised to at least 1. The
                        ' looked-up AGUINALDO_DIF is assigned to an Integer day count.
                        intDiasPend = intDiasPend \ 365

                        intDiasPend = IIf(intDiasPend <= 0, 1, intDiasPend)

                        mDias = 0

                        dtDatos = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", intDiasPend)

                        If Not dtDatos Is Nothing Then
                            dtrDatos = dtDatos.Rows(0)
                            mDias = IIf(Not IsDBNull(dtrDatos("AGUINALDO_DIF")), dtrDatos("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = mDias
                        .Item("30").Total = mDias * mTRAB.SueldoDiario
                    End If

                End If

                ' The limit is reduced by what was already exempt this year and floored at 0.
                ' Example: a minimum of 250 gives 7500. With 5000 already exempt, 2500 is left. A
                ' Total of 3000 then gives EX30 = 2500, and PGR2 gains 500.
                mMontoAguinaldoLegal = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mMontoAguinaldoLegal -= (mANUALES.Item("EX30").AcumuladoAnual)
                mMontoAguinaldoLegal = IIf(mMontoAguinaldoLegal < 0, 0, mMontoAguinaldoLegal)


                ' Both branches add to PGR2. In the else branch the amount added is 0, because the
                ' whole Total is exempt.
                If .Item("30").Total > mMontoAguinaldoLegal Then
                    .Item("EX30").Total = mMontoAguinaldoLegal
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mMontoAguinaldoLegal
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = (.Item("30").Total)
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets the Total and day count of concept 32 only. Exento, Gravado and the running sums are
    ''' left to c_EXENTOS_INDEMNIZACION_ and to later steps. For keys other than F05, the rate is
    ''' SueldoDiario. For F05, the rate is whatever is in 32.Cap3. From the settlement record the
    ''' first nonzero value wins, in this order: AntiguedadMonto, IndemnizacionMeses × 30 days,
    ''' IndeminizacionDias, AntiguedadDias. If none of them is set, Total keeps its incoming value.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            With mCONCEPTOS.Item("32")

                ' For F05 the Capturado flag is ignored, and the settlement figures are always
                ' used with Cap3 as the rate.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else

                        .Total = 0

                    End If

                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then

                    ' A fixed amount is turned back into days for display. Example:
                    ' AntiguedadMonto 36000 at a SueldoDiario of 400 gives Cap1 = 90.
                    ' IndemnizacionMeses 3 gives Cap1 = 90 and Total = 36000 in the same way.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then 'meses
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then 'dias
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else

                    ' Example: Cap3 300 with IndeminizacionDias 20 gives Cap1 = 20 and Total =
                    ' 6000.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then 'meses
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then 'dias
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                    End If
                End If

            End With


        Catch ex As Exception

            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 32A. A capture takes Cap1, then Cap2, as an amount. Without a capture, the key
    ''' F03 or a worker Antiguedad of at least 15 applies the same formula: years from
    ''' AntiguedadDias/365, rounded up once the fraction reaches 0.49, times Antiguedad × 365 days,
    ''' times SueldoDiario. The whole Total is added to PGR3. Exento is set to 0 here, and
    ''' c_EXENTOS_INDEMNIZACION_ replaces it later.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try

            Dim mCptoAcum As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mLimSalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS.Item("32A").Capturado = True Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If
            Else

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    'La gente que liquida por baja voluntaria y que no ha cumplido su año laboral
                    '*****************************************************************************
                    Dim mAnt As Double

                    mAnt = mFINIQUITO.AntiguedadDias
                    mAnt = mAnt / 365

                    ' A fraction of 0.49 or more rounds up to the next whole year, and a smaller
                    ' one keeps the exact fractional value. Example: 912 days give 912/365 ≈
                    ' 2.4986, which becomes 3. With Antiguedad 2.5, Cap1 is 3 × 912.5 = 2737.5.
                    If (mAnt - Convert.ToDouble(Decimal.Truncate(Convert.ToDecimal(mAnt)))) >= 0.49 Then
                        mAnt = Decimal.Truncate(mAnt) + Decimal.One
                    Else
                        mAnt = (mFINIQUITO.AntiguedadDias / 365)
                    End If

                    mCONCEPTOS.Item("32A").Cap1 = (mAnt * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1


                End If

                ' This block is separate from the F03 block. When both apply, it writes the same
                ' formula again, with the same result.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Dim mAnt As Double
                    mAnt = mFINIQUITO.AntiguedadDias
                    mAnt = mAnt / 365
                    If (mAnt - Convert.ToDouble(Decimal.Truncate(Convert.ToDecimal(mAnt)))) >= 0.49 Then
                        mAnt = Decimal.Truncate(mAnt) + Decimal.One
                    Else
                        mAnt = (mFINIQUITO.AntiguedadDias / 365)
                    End If

                    mCONCEPTOS.Item("32A").Cap1 = (mAnt * (mTRABAJADOR.Antiguedad * 365))

                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

            End If

            ' This runs for captured and computed values alike. If neither condition applies, the
            ' incoming 32A.Total is added as well.
            mCptoAcum.Item("PGR3").Total += mCptoAcum.Item("32A").Total

            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception

            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Takes 32B from Cap1, then Cap2, when it is captured, and otherwise leaves Total as it came
    ''' in. In either case Total is added to PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS.Item("32B").Capturado = True Then

                If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                Else
                    mCONCEPTOS.Item("32B").Total = 0
                End If

            End If

            ' The addition runs whether or not 32B was captured.
            mCONCEPTOS.Item("PGR2").Total += mCTS.Item("32B").Total

            mCONCEPTOS.Item("32B").Exento = 0
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

        Catch ex As Exception

            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 33 with a daily base that is capped at twice gPARAMS02.SalarioMinimoZona. A
    ''' capture pays Cap1 days at that base, or else the amount in Cap2. Otherwise, F03 or an
    ''' Antiguedad of at least 15 gives base × PrimaAntiguedad × rounded years. Nothing is added to
    ''' a PGR sum here, and c_EXENTOS_INDEMNIZACION_ sets the exempt split.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim XTotalAntiguedad As Double
            Dim mAnt As Double
            Dim mSalario As Double

            ' A SueldoDiario above twice this value is paid at twice this value. Example: with a
            ' value of 250 the cap is 500, so a wage of 600 is paid at 500.
            mSalario = gPARAMS02.SalarioMinimoZona

            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then

                    'Antiguedad Salario minimo
                    '*****************************
                    If mTRABAJADOR.SueldoDiario > (mSalario * 2) Then
                        'Antiguedad Salario super Minimo
                        mCONCEPTOS.Item("33").Total = (mCONCEPTOS.Item("33").Cap1 * (mSalario * 2))
                    Else
                        mCONCEPTOS.Item("33").Total = (mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario)
                    End If


                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    'La gente que liquida por baja voluntaria y que no ha cumplido su año laboral
                    '*****************************************************************************
                    mAnt = mFINIQUITO.Antiguedad

                    ' Unlike 32A, a fraction under 0.49 is truncated down to whole years. Example:
                    ' 4.3 becomes 4 and 4.6 becomes 5.
                    If (mAnt - Convert.ToDouble(Decimal.Truncate(Convert.ToDecimal(mAnt)))) >= 0.49 Then
                        mAnt = Decimal.Truncate(mAnt) + Decimal.One
                    Else
                        mAnt = Decimal.Truncate(mAnt)
                    End If

                    'Antiguedad Salario minimo
                    '*****************************
                    If mTRABAJADOR.SueldoDiario > (mSalario * 2) Then
                        'Antiguedad Salario super Minimo
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: with a base of 500, PrimaAntiguedad 12 and 5 years, the Total
                        ' is 500 × 12 × 5 = 30000. Cap1 shows PrimaAntiguedad rather than days.
                        mCONCEPTOS.Item("33").Total = ((mSalario * 2) * mFINIQUITO.PrimaAntiguedad * mAnt)
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAnt)
                        '*****************************************************************************
                    End If

                End If

                ' When both this block and the F03 block apply, this one writes the same values
                ' again.
                If mTRABAJADOR.Antiguedad >= 15 Then

                    mAnt = mFINIQUITO.Antiguedad

                    If (mAnt - Convert.ToDouble(Decimal.Truncate(Convert.ToDecimal(mAnt)))) >= 0.49 Then
                        mAnt = Decimal.Truncate(mAnt) + Decimal.One
                    Else
                        mAnt = Decimal.Truncate(mAnt)
                    End If

                    If mTRABAJADOR.SueldoDiario > (mSalario * 2) Then
                        Dim XAntiguedad As Double

                        'Antiguedad Salario super Minimo
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((mSalario * 2) * mFINIQUITO.PrimaAntiguedad * mAnt)
                    Else
                        Dim XAntiguedad As Double
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAnt)
                    End If

                End If

            End If

        Catch ex As Exception

            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Takes 40B.Total from Cap1 when it is captured, and otherwise keeps the incoming Total. In
    ''' either case it adds the Total to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mAnt As Double
            Dim mVaca As Double
            Dim mDias As Double
            Dim mAcumulaMesAnterior As Double
            Dim mSemanas As Integer
            Dim mSemanas2 As Integer
            Dim mSumaSueldo As Double
            Dim mEXTRAS As Double
            Dim mSumaEXTRAS As Double
            Dim mSalARIO As Double
            Dim mFALTAS As Double
            Dim Suspensiones As Double
            Dim mPERMISOSINSUELDO As Double
            Dim Retardos As Double
            Dim mBONO As Double
            Dim mSUMADIAS As Double
            Dim A_CUENTA_PRIMA As Double
            Dim Ausentismo As Double
            Dim Incapacidades As Double
            Dim LimSalARIO As Double
            Dim FaltasMedia As Double
            Dim Eventual As Double
            Dim propor As Double
            Dim tipoeventual As Double
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS

                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If


                ' p_41C runs after this method and may overwrite 40B.Total. That later value is
                ' not added to PGR1 by this method.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Takes 41A from Cap2, or else Cap1, when it is captured, copies the result into 53E, and adds
    ''' 41A.Total to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mVaca As Double
            Dim Conta As Double
            Dim Limite As Double
            Dim rConteo As Double
            Dim RR As Double
            Dim mJSTS As String
            Dim mNOMI As Double
            Dim sem1 As Double
            Dim sem2 As Double
            Dim sem3 As Double
            Dim sem4 As Double
            Dim A As Double
            Dim B As Double
            Dim B1 As Double
            Dim B2 As Double
            Dim Suspen As Double
            Dim Falta As Double
            Dim i As Double
            Dim DDomingos As Double
            Dim DRetardos As Double
            Dim DSuspension As Double
            Dim DDOMINGO As String
            Dim DFALTA As String
            Dim Puntualidad As Boolean
            Dim SueldoMensual As Double
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS

                If .Item("41A").Capturado = True Then

                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    ' 53E changes only on a capture. Without one, 53E keeps its incoming value.
                    mCONCEPTOS.Item("53E").Total = mCONCEPTOS.Item("41A").Total

                End If

                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' When 41C is captured, it pays Cap1 days × SueldoDiario and copies that amount into 40B with
    ''' no exempt part. 41C.Total is then added to PGR1 in either case.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mVaca As Double
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS

                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRAB.SueldoDiario
                    ' This write into 40B happens after p_40B has already added 40B to PGR1 in the
                    ' call order.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If


                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 44 as a fully exempt amount and starts EX44. A capture takes the first nonzero
    ''' Cap as the amount. Otherwise the balance under key 54 is taken, plus 42.Total from the
    ''' current run.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim mFON_AHO As CLS_CONCEPTO = mCONCEPTOS.Item("44")

            With mCONCEPTOS

                If mFON_AHO.Capturado = True Then

                    If mFON_AHO.Cap1 <> 0 Then
                        mFON_AHO.Total = mFON_AHO.Cap1
                    ElseIf mFON_AHO.Cap2 <> 0 Then
                        mFON_AHO.Total = mFON_AHO.Cap2
                    ElseIf mFON_AHO.Cap3 <> 0 Then
                        mFON_AHO.Total = mFON_AHO.Cap3
                    Else
                        mFON_AHO.Total = 0
                    End If

                    mFON_AHO.Exento = mFON_AHO.Total
                    ' This is an assignment, so EX44 starts here. p_44A adds to it, which means
                    ' this method must run first.
                    .Item("EX44").Total = mFON_AHO.Exento

                Else
                    ' Without a 54 balance, Total and Exento keep their incoming values before 42
                    ' is added.
                    If mSALDOS("54") IsNot Nothing Then
                        mFON_AHO.Total = mSALDOS("54").Saldo
                        mFON_AHO.Exento = mSALDOS("54").Saldo
                    End If

                    ' Example: a balance of 5000 and 42.Total of 300 give 44.Total = 44.Exento =
                    ' EX44 = 5300.
                    mFON_AHO.Total += .Item("42").Total
                    mFON_AHO.Exento += .Item("42").Total
                    .Item("EX44").Total = mFON_AHO.Exento
                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Works like p_44, but for concept 44A with the balance under key 54A. It again adds 42.Total
    ''' from the current run. Its exempt part is added on top of the EX44 that p_44 set.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim mFON_AHO As CLS_CONCEPTO = mCONCEPTOS.Item("44A")

            With mCONCEPTOS

                If mFON_AHO.Capturado = True Then

                    If mFON_AHO.Cap1 <> 0 Then
                        mFON_AHO.Total = mFON_AHO.Cap1
                    ElseIf mFON_AHO.Cap2 <> 0 Then
                        mFON_AHO.Total = mFON_AHO.Cap2
                    ElseIf mFON_AHO.Cap3 <> 0 Then
                        mFON_AHO.Total = mFON_AHO.Cap3
                    Else
                        mFON_AHO.Total = 0
                    End If
                    mFON_AHO.Exento = mFON_AHO.Total
                    ' Using += here relies on p_44 having already assigned EX44 in this run.
                    .Item("EX44").Total += mFON_AHO.Exento
                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        mFON_AHO.Total = mSALDOS("54A").Saldo
                        mFON_AHO.Exento = mSALDOS("54A").Saldo
                    End If

                    mFON_AHO.Total += .Item("42").Total
                    mFON_AHO.Exento += .Item("42").Total
                    .Item("EX44").Total += mFON_AHO.Exento

                End If

            End With


        Catch ex As Exception

            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 45 from a day count and a wage factor, then splits it into EX49 and a taxable
    ''' part added to PGR1. The limit is gPARAMS02.SalarioMinimoZona times the days. The local Monto
    ''' is capped and rounded, but 45.Total, Exento and the running sums are all computed from
    ''' 45.Total as it was set before the cap.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' This is declared outside the Try so that the Catch can include the worker key in its
        ' message.
        Dim mTRAB As CLS_TRABAJADORc

        Try

            Dim mAnt As Double
            Dim mVaca As Double
            Dim mDias As Double
            Dim mAcumulaMesAnterior As Double
            Dim mSemanas As Integer
            Dim mSemanas2 As Integer
            Dim mSumaSueldo As Double
            Dim mEXTRAS As Double
            Dim mSumaEXTRAS As Double
            Dim mSalARIO As Double
            Dim mFALTAS As Double
            Dim Suspensiones As Double
            Dim mPERMISOSINSUELDO As Double
            Dim Retardos As Double
            Dim mBONO As Double
            Dim mSUMADIAS As Double
            Dim A_CUENTA_PRIMA As Double
            Dim Ausentismo As Double
            Dim Incapacidades As Double
            Dim LimSalARIO As Double
            Dim FaltasMedia As Double
            Dim Eventual As Double
            Dim propor As Double
            Dim tipoeventual As Double
            Dim Suspension As Double
            Dim TVales As Double
            Dim mVales As Integer
            Dim Diferencia As Double
            Dim mPERI As CLS_PERIODO = mPERIODO
            mTRAB = mTRABAJADOR
            Dim mCptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUS As CLS_COLLECTION_CONCEPTOS = mANUALES

            mSumaSueldo = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRAB.Clave.Trim, mPERI.Ejercicio, mPERI.MesAcumula)
            mSumaSueldo += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRAB.Clave.Trim, mPERI.Ejercicio, mPERI.MesAcumula)

            ' DNOM takes priority whenever it is nonzero, and DVIG is used only when DNOM is 0. If
            ' both are 0, mVales stays 0.
            If mCptos.Item("DVIG").Total <> 0 And mCptos.Item("DNOM").Total = 0 Then
                ' mVales is an Integer, so the Double day count is rounded on assignment.
                mVales = mCptos.Item("DVIG").Total
            ElseIf mCptos.Item("DVIG").Total = 0 And mCptos.Item("DNOM").Total <> 0 Then
                mVales = mCptos.Item("DNOM").Total
            ElseIf mCptos.Item("DVIG").Total <> 0 And mCptos.Item("DNOM").Total <> 0 Then
                mVales = mCptos.Item("DNOM").Total
            End If

            ' Seventh days and pending days are added to the vouchered days.
            mVales = mVales + mCptos("SEPD").Total + mCptos("DPEND").Total

            '------------------------------------------------------------------------------------
            Dim Vales_Monto As Double = gPARAMS02.SalarioMinimoZona
            Dim vales_max As Double = (Vales_Monto * 30)

            ' (x × 30) / 30 equals x, so the limit is one minimum per day. Example: a value of 250
            ' with 15 days gives 3750.
            vales_max = ((Vales_Monto * 30) / 30) * mVales

            '--------------------------------------------
            Dim Monto As Double = 0
            Dim FactorSueldo As Double = 0
            Dim LimiteMonto As Double = 0
            Dim Formula As Double = 0
            Dim MontoMax As Double = 0
            Dim XMontoMax As Double = 0
            Dim drFACTOr As DataRow
            '--------------------------------------------
            mCptos("45").Total = Monto

            If mCptos("45").Capturado Then

                Monto = mCptos("45").Cap1

            Else
                ' Only the first character of the trimmed TipoTrabajador is tested. "S" selects
                ' ValesDespensaSp, and anything else selects ValesDespensaCp.
                If Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "S" Then
                    FactorSueldo = gPARAMS02.ValesDespensaSp
                Else
                    FactorSueldo = gPARAMS02.ValesDespensaCp
                End If
                '*********************************************
                Monto = (mTRAB.SueldoDiario * mVales) * FactorSueldo

            End If

            ' The exempt split below works from this unrounded value.
            mCptos("45").Total = Monto

            ' If Monto is 0 or Cap2 is nonzero, there is no split at all, and EX49, EXEN and PGR1
            ' are not touched.
            If Monto <> 0 And mCptos("45").Cap2 = 0 Then

                If vales_max > 0 Then
                    ' The cap compares this amount plus the vouchers already given this month
                    ' against the limit.
                    If (Monto + mANUS("45").AcumuladoMensual) > vales_max Then
                        Monto = vales_max
                    End If
                End If

                'REDONDEO A ENTERO
                If (Monto - Convert.ToDouble(Decimal.Truncate(Convert.ToDecimal(Monto)))) > 0.5 Then
                    Monto = Decimal.Truncate(Monto) + Decimal.One
                Else
                    Monto = Decimal.Truncate(Monto)
                End If

                'EXENTO..............
                MontoMax = IIf((mCptos("45").Total + mANUALES("45").AcumuladoMensual) <= vales_max, mCptos("45").Total, Math.Max(vales_max - mANUALES("45").AcumuladoMensual, 0))
                'EXENTO..............
                mCptos("EX49").Total = MontoMax
                ' Exempt is 45.Total while it plus the vouchers already given this month fits
                ' under the limit. Otherwise the exempt part is what is left of the limit after
                ' this month's earlier vouchers. Example: a limit of 1500, 1200 already given
                ' and 600 now give an exempt 300, and 45.Total − 300 goes to PGR1.
                mCptos("EXEN").Total += mCptos("EX49").Total
                mCptos("PGR1").Total += mCptos("45").Total - mCptos("EX49").Total
                mCptos("45").Exento = MontoMax
                mCptos("45").Gravado = mCptos("45").Total - mCptos("45").Exento

                '--------------------------------------------------


            End If

        Catch ex As Exception

            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRAB.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 45A from a typed capture only, and the result is always fully taxable and added
    ''' to PGR1. Cap2 is paid as an amount. Otherwise Cap1 is taken as a monthly figure, prorated
    ''' over this month's days and capped at 30 minimum days. Without a capture 45A stays 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mVALESFONACOT As Double
            Dim mDias_mes As Double
            Dim mDias As Double
            Dim mDias_pend As Double
            Dim mDiasTotal As Double
            Dim mMONTO As Double
            Dim mSalMinZona As Double
            Dim mSalMinZona_30 As Double
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO

            With mCONCEPTOS

                ' 45A is zeroed first, so a worker without a capture adds 0 to PGR1.
                .Item("45A").Total = 0

                mTRAB.LoadKardexBasico()

                mDias_mes = Date.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))

                'Acumulado del mes
                mDias = ((.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total) - .Item("DAUS").Total) + .Item("DIASO").Total
                'Acumulado anual
                mDias_pend = ((mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual) - mANUALES.Item("DAUS").AcumuladoMensual) + mANUALES.Item("DIASO").AcumuladoMensual

                mDiasTotal = mDias + mDias_pend

                mSalMinZona = GetSalarioMinimo_(mTRAB, mPERI)

                ' The cap is 30 × GetSalarioMinimo_, rounded to a whole number by Math.Round, with
                ' halves going to even. Example: a minimum of 250 gives 7500.
                mSalMinZona_30 = (mSalMinZona * 30)

                'Redondear a Entero
                mSalMinZona_30 = Math.Round(mSalMinZona_30, 0)

                ' The days come from DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. Example: Cap1 900
                ' with 15 days gives 900/30 × 15 = 450, which is under a cap of 7500.
                If .Item("45A").Capturado Then
                    'CALCULO POR TASA CAPTURADO POR PORCENTAJE
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2

                    Else 'CALCULO POR TASA CAPTURADO POR $$$$$$

                        'Prorrateo los días y saco el departo que esta cobrando
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDias
                        'Si el prorrateo es mayor al tope de 30 días de salario mínimo de la zona se paga el tope
                        If .Item("45A").Total > mSalMinZona_30 Then .Item("45A").Total = mSalMinZona_30

                    End If

                Else

                End If

                ' No exempt part is set for 45A.
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                '------------------------------------------------------------------------------------------------------

            End With

        Catch ex As Exception

            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 49Y from the first nonzero Cap when captured, and otherwise from the balance
    ''' under key 64. No exempt split or running sum is updated here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim mCAJ_AHO As CLS_CONCEPTO = mCONCEPTOS.Item("49Y")

            With mCONCEPTOS

                If mCAJ_AHO.Capturado = True Then

                    If mCAJ_AHO.Cap1 <> 0 Then
                        mCAJ_AHO.Total = mCAJ_AHO.Cap1
                    ElseIf mCAJ_AHO.Cap2 <> 0 Then
                        mCAJ_AHO.Total = mCAJ_AHO.Cap2
                    ElseIf mCAJ_AHO.Cap3 <> 0 Then
                        mCAJ_AHO.Total = mCAJ_AHO.Cap3
                    Else
                        mCAJ_AHO.Total = 0
                    End If

                Else
                    ' Without a 64 balance, 49Y keeps its incoming Total.
                    If mSALDOS("64") IsNot Nothing Then
                        mCAJ_AHO.Total = mSALDOS("64").Saldo
                    End If

                End If

            End With

        Catch ex As Exception

            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 49Z from the first nonzero Cap, or 0, when it is captured. Otherwise it leaves
    ''' 49Z exactly as it came in.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim mCONC_CAJ As CLS_CONCEPTO = mCONCEPTOS.Item("49Z")

            With mCONCEPTOS

                If mCONC_CAJ.Capturado = True Then

                    If mCONC_CAJ.Cap1 <> 0 Then
                        mCONC_CAJ.Total = mCONC_CAJ.Cap1
                    ElseIf mCONC_CAJ.Cap2 <> 0 Then
                        mCONC_CAJ.Total = mCONC_CAJ.Cap2
                    ElseIf mCONC_CAJ.Cap3 <> 0 Then
                        mCONC_CAJ.Total = mCONC_CAJ.Cap3
                    Else
                        mCONC_CAJ.Total = 0
                    End If

                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Projects the monthly tax: IMP1 from the table returned by GetTablaImpuestos113, and CRED
    ''' from the table returned by GetTablaImpuestos115. Both are computed on PGR1 for this run plus
    ''' the PGR1 already accumulated this month, and each subtracts what was already withheld or
    ''' credited this month. A positive difference goes to 51. A zero or negative difference is
    ''' prorated by days into 51A. Captures of IMP1, CRED, 51 or 51A override the computed values.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTRAB As CLS_TRABAJADORc

        Try
            '*******************PROYECTANDO*******************
            Dim VariantCompañia As Integer
            mTRAB = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO
            '*******************PROYECTANDO*******************
            Dim mPagosProvision As Integer
            Dim mPagosAFuturo As Integer
            Dim Proyección_PGR1 As Double
            Dim CALCULO_Q As Double
            Dim mTablaISR_A As CLS_TABLAS_IMPUESTOS
            Dim mTablaISR_B As CLS_TABLAS_IMPUESTOS
            Dim mTablaISR_C As CLS_TABLAS_IMPUESTOS
            Dim impuesto As Double
            Dim credito As Double
            Dim Subsidio As Double
            Dim TPeriodo As Double
            Dim mPGR1 As Double
            Dim TQ As Double
            Dim ValorDiasTrab As Double
            Dim NumPer As Integer
            Dim TotPer As Double
            Dim LimiteInf As Double
            Dim SuperExidente As Double
            Dim Diferencia As Double

            Dim PorExce As Double

            Dim xQ As Double
            Dim CantExcedente As Double
            Dim MontoExcedente As Double

            '*******************PROYECTANDO*******************

            With mCONCEPTOS
                NumPer = (mPERI.SecuenciasMes - mPERI.SecuenciaActual) + 1
                ' These are the paid days: worked days, vacation days, seventh days and pending
                ' days. They are used only to prorate a negative result into 51A.
                ValorDiasTrab = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total)

                If NumPer <= 0 Then NumPer = 1

                ' A captured PGR1 replaces both PGR1.Total and the base, and the monthly
                ' accumulation is not added to it.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    TotPer = .Item("PGR1").Total
                Else
                    TotPer = .Item("PGR1").Total + mANUALES("PGR1").AcumuladoMensual

                End If


                '**************************************************************

                mTablaISR_A = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotPer)
                ' All three tables are looked up by the same base TotPer. The one from
                ' GetTablaImpuestos114 is not read below.
                mTablaISR_B = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotPer)
                mTablaISR_C = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotPer)

                If .Item("IMP1").Capturado Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    ' Example: TotPer 10000, LimiteInferior 8000, Excedente 20 and CuotaFija 700
                    ' give 2000 × 0.20 + 700 = 1100. With 300 already withheld this month, IMP1 =
                    ' 800.
                    LimiteInf = mTablaISR_A.LimiteInferior
                    SuperExidente = mTablaISR_A.CuotaFija
                    PorExce = (mTablaISR_A.Excedente / 100)

                    Proyección_PGR1 = (TotPer - LimiteInf) * PorExce + SuperExidente
                    .Item("IMP1").Total = Proyección_PGR1 - mANUALES("IMP1").AcumuladoMensual
                End If


                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    '******************************************************************
                    credito = mTablaISR_C.CuotaFija
                    ' CRED is the CuotaFija of the table from GetTablaImpuestos115, less the CRED
                    ' already applied this month.
                    .Item("CRED").Total = credito - mANUALES("CRED").AcumuladoMensual
                    '******************************************************************
                End If

                '******************************************************************
                impuesto = .Item("IMP1").Total - .Item("CRED").Total
                '******************************************************************
                If impuesto > 0 Then
                    ' 51 and 51A never both hold a computed value. One of them is always set to 0.
                    .Item("51").Total = impuesto
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0

                    ' A negative result stays negative and is scaled from 30 days down to the days
                    ' paid. Example: −300 over 15 days gives 51A = −150.
                    impuesto = (impuesto / 30) * ValorDiasTrab
                    .Item("51A").Total = impuesto
                End If
                '******************************************************************
                If .Item("51").Capturado = True Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                ' 51A is checked last, so if both 51 and 51A are captured, 51A wins and 51 becomes
                ' 0.
                If .Item("51A").Capturado = True Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If

                '-----------------------------------------------------------------------------
            End With

        Catch ex As Exception

            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRAB.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Copies 45.Total into deduction 53 and floors it at 0, unless 53 is captured, in which case
    ''' Cap1 is used. It must run after p_45.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If

            End With

        Catch ex As Exception

            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets 54B from the first nonzero Cap when it is captured. Otherwise, when a 54 balance
    ''' exists, it combines the 54 and 54A balances, twice 42.Total, and the 54B already accumulated
    ''' this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim mAcumuladoAnuales As Double
            mAcumuladoAnuales = mANUALES("54B").AcumuladoAnual

            Dim mFON_AHO_EMPL As CLS_CONCEPTO = mCONCEPTOS.Item("54B")

            With mCONCEPTOS

                If mFON_AHO_EMPL.Capturado = True Then

                    If mFON_AHO_EMPL.Cap1 <> 0 Then
                        mFON_AHO_EMPL.Total = mFON_AHO_EMPL.Cap1
                    ElseIf mFON_AHO_EMPL.Cap2 <> 0 Then
                        mFON_AHO_EMPL.Total = mFON_AHO_EMPL.Cap2
                    ElseIf mFON_AHO_EMPL.Cap3 <> 0 Then
                        mFON_AHO_EMPL.Total = mFON_AHO_EMPL.Cap3
                    Else
                        mFON_AHO_EMPL.Total = 0
                    End If

                Else
                    If mSALDOS("54") IsNot Nothing Then
                        ' Example: balances of 5000 and 5000, 42.Total of 300 and 1000 already
                        ' accumulated this year give 5000 + 5000 + 600 − 1000 = 9600. Only the 54
                        ' entry is checked for Nothing.
                        mFON_AHO_EMPL.Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (.Item("42").Total * 2) - (mAcumuladoAnuales)
                    End If

                End If

            End With

        Catch ex As Exception

            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets deduction 58, which starts at 0. A capture takes Cap1. Otherwise, only workers with
    ''' DVIG days get either the flat gPARAMS02.CuotaSindicalMonto or 3% of wages over the days
    ''' present. Workers who match neither rule keep 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim mDiasFac As Double
            Dim SueldoMin As Double
            Dim mAcumula As Double
            Dim mDiasTrabIMSS As Double
            Dim mAcumulaMesAnterior As Double
            Dim mCta_SINDI As Double
            Dim MontoVale As Double
            Dim MontoCValeAuto As Double
            Dim MontoCValeGas As Double
            Dim MontoFResta As Double
            Dim DiasAguinaldo As Integer
            Dim Aguinaldo As Double
            Dim SueldoMensualIMSS As Double
            Dim mDiasFacturables As Double
            Dim IMSS As Double
            Dim DiasConMenosDiasAus As Double
            Dim mAcumulaMesAnterior_ As Double
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            SueldoMin = gPARAMS02.SalarioMinimoZona

            mCPTS.Item("58").Total = 0

            If mCPTS.Item("58").Capturado = True Then

                mCPTS.Item("58").Total = mCPTS.Item("58").Cap1

            Else
                If mCPTS.Item("DVIG").Total <> 0 Then

                    ' And binds tighter than Or. The flat amount therefore applies either to
                    ' category "S" with a nonzero amount in a company outside the listed keys, or
                    ' to company "005" with a branch other than "005", whatever its category.
                    If (mTRAB.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0) And _
                      (mTRAB.ClaveCompania.Trim <> "001" And mTRAB.ClaveCompania.Trim <> "002" And _
                       mTRAB.ClaveCompania.Trim <> "003" And mTRAB.ClaveCompania.Trim <> "004" And _
                       mTRAB.ClaveCompania.Trim <> "006" And mTRAB.ClaveCompania.Trim <> "012" And mTRAB.ClaveCompania.Trim <> "009") _
                      Or ((mTRAB.ClaveCompania.Trim = "005" And mTRAB.ClaveSucursal.Trim <> "005")) Then
                        'Se cobra monto juntamente con pasta
                        mCPTS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRAB.CategoriaFactor.Trim = "S" Then

                        ' The days are DVIG + DPEND − DAUS. Example: 14 days at a SueldoDiario of
                        ' 400 give 400 × 0.03 × 14 = 168.
                        mAcumulaMesAnterior = ((mCPTS.Item("DVIG").Total + mCPTS.Item("DPEND").Total) - mCPTS.Item("DAUS").Total)
                        mCPTS.Item("58").Total = (mTRAB.SueldoDiario * 0.03 * mAcumulaMesAnterior)

                    End If


                End If
            End If

        Catch ex As Exception

            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Applies deduction 58A only to companies "009" and "012", category "S", with at least one
    ''' DNOM day. Without a capture it tops the month's deductions up to 69.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUS As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            If mTRAB.ClaveCompania.Trim = "009" Or mTRAB.ClaveCompania.Trim = "012" Then

                If mTRAB.CategoriaFactor.Trim = "S" And mCPTS.Item("DNOM").Total >= 1 Then

                    If mCPTS.Item("58A").Capturado = True Then

                        mCPTS.Item("58A").Total = mCPTS.Item("58A").Cap1

                    Else
                        ' Example: 40 already deducted this month gives 69 − 40 = 29. At 69 or
                        ' more, 58A keeps its incoming Total.
                        If mANUS.Item("58A").AcumuladoMensual < 69 Then
                            mCPTS.Item("58A").Total = 69 - mANUS.Item("58A").AcumuladoMensual
                        End If
                    End If

                End If

            End If

        Catch ex As Exception

            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Works like 58A but with a monthly ceiling of 5. It uses the same company, category and DNOM
    ''' checks.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUS As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            If mTRAB.ClaveCompania.Trim = "009" Or mTRAB.ClaveCompania.Trim = "012" Then

                If mTRAB.CategoriaFactor.Trim = "S" And mCPTS.Item("DNOM").Total >= 1 Then

                    If mCPTS.Item("58B").Capturado = True Then

                        mCPTS.Item("58B").Total = mCPTS.Item("58B").Cap1

                    Else
                        ' Example: 3 already deducted this month gives 2. At 5 or more, 58B keeps
                        ' its incoming Total.
                        If mANUS.Item("58B").AcumuladoMensual < 5 Then
                            mCPTS.Item("58B").Total = 5 - mANUS.Item("58B").AcumuladoMensual
                        End If
                    End If

                End If

            End If

        Catch ex As Exception

            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets deduction 66 only when concept 56 has a nonzero Total, and otherwise sets it to 0. A
    ''' capture takes the first nonzero Cap. Otherwise it charges what is left of
    ''' gPARAMS02.PolizaSeguroInfonavit after the two-month accumulation.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUS As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR


            If mCPTS.Item("56").Total <> 0 Then

                If mCPTS.Item("66").Capturado = True Then
                    If mCPTS.Item("66").Cap1 <> 0 Then
                        mCPTS.Item("66").Total = mCPTS.Item("66").Cap1

                    ElseIf mCPTS.Item("66").Cap2 <> 0 Then
                        mCPTS.Item("66").Total = mCPTS.Item("66").Cap2
                    ElseIf mCPTS.Item("66").Cap3 <> 0 Then
                        mCPTS.Item("66").Total = mCPTS.Item("66").Cap3
                    Else
                        ' Si se captura 0 anula el seguro
                        mCPTS.Item("66").Total = mCPTS.Item("66").Cap1

                    End If
                Else
                    ' Example: a policy amount of 15 with 10 already deducted this two-month
                    ' period leaves 5. Once the accumulation reaches the amount, 0 is charged.
                    If mANUS.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        mCPTS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUS.Item("66").AcumuladoBimestral
                    Else
                        mCPTS.Item("66").Total = 0

                    End If
                End If
            Else
                mCPTS.Item("66").Total = 0
            End If

        Catch ex As Exception

            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Copies 99.Cap1 into its Total when 99 is captured. Otherwise 99 stays as it came in.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mCPTS.Item("99").Capturado = True Then
                mCPTS.Item("99").Total = mCPTS.Item("99").Cap1
            End If

        Catch ex As Exception

            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)

        End Try

    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'CLAVE PARA AUSENTISMOS.......................
            Dim mKEY As String

            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim dtDiasFac As DataTable
            Dim dtrDiasFac As DataRow
            Dim mEJER As Integer
            Dim mDiasFalt As Integer
            Dim mDiasFaltAnt As Integer
            Dim mDiasFac As Integer
            Dim M As Integer
            Dim drDiasFac As DataRow()
            Dim FSTD, FSTH As DateTime
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim dtDiasTot As DataTable
            Dim SQL As String

            M = 0
            mDiasFaltAnt = 0
            mDiasFalt = 0

            If mCPTS.Item("DINCAP").Capturado = True Then
                mCPTS.Item("DINCAP").Total = mCPTS.Item("DINCAP").Cap1
            Else

                ' The "A" setting uses the cut-off dates of the period, and any other value uses
                ' the period's own start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then

                    FSTD = mPERI.FechaCorteInicial
                    FSTH = mPERI.FechaCorteFinal

                Else

                    FSTD = mPERI.FechaInicial
                    FSTH = mPERI.FechaFinal

                End If

                ' A last movement that falls inside the window moves the start forward, so that
                ' days before it are not counted.
                If mTRAB.FechaUltimoMov >= FSTD And mTRAB.FechaUltimoMov <= FSTH Then FSTD = mTRAB.FechaUltimoMov

                dtDiasTot = mTRAB.GetAusentismos

                If Not (dtDiasTot Is Nothing) Then

                    SQL = "(fecha_ausentismo>=#" & Format(FSTD, "MM/dd/yyyy") & "#) AND " & _
                          "(fecha_ausentismo<=#" & Format(FSTH, "MM/dd/yyyy") & "#) AND " & _
                          "(tipo_ausentismo IN ('I'))"

                    ' Each matching row counts as one day. Without an absence table, the count
                    ' stays 0.
                    drDiasFac = dtDiasTot.Select(SQL)
                    mDiasFalt = drDiasFac.Length

                End If
                mCPTS.Item("DINCAP").Total = mDiasFalt


            End If


        Catch ex As Exception

            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Counts the unjustified absences into DIASF. This happens only when gPARAMS02.PagoVigencia is
    ''' "NO", unless DIASF is captured, in which case Cap1 is used. Otherwise DIASF is left
    ''' unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mEJER As Integer

            Dim mDiasFalt As Integer
            Dim mDiasFac As Integer

            Dim FSTD, FSTH As DateTime
            Dim drDiasFac As DataRow()
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim SQL As String
            Dim mRows As DataRow()

            mDiasFac = 0

            If mCPTS.Item("DIASF").Capturado = True Then
                mCPTS.Item("DIASF").Total = mCPTS.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then '-------------------------
                    ' Para que se puedan pagar faltas injustificadas

                    If gPARAMS02.TipoCorteAusentismo = "A" Then

                        FSTD = mPERI.FechaCorteInicial
                        FSTH = mPERI.FechaCorteFinal

                    Else

                        FSTD = mPERI.FechaInicial
                        FSTH = mPERI.FechaFinal

                    End If

                    If mTRAB.FechaUltimoMov >= FSTD And mTRAB.FechaUltimoMov <= FSTH Then FSTD = mTRAB.FechaUltimoMov

                    SQL = "(cve146='" & mTRAB.Clave.Trim & "')"
                    ' The count takes every row of MOD_TABLAS.gdtFALTAS whose cve146 equals the
                    ' trimmed worker key. FSTD and FSTH are not part of this filter.
                    mRows = MOD_TABLAS.gdtFALTAS.Select(SQL)
                    mDiasFac = mRows.Length

                    ' For ClaveTipoNomina "1" the count is limited to 6. Example: 8 rows give 6.
                    If mTRAB.ClaveTipoNomina.Trim = "1" And mDiasFac > 6 Then
                        mDiasFac = 6
                    End If

                    mCPTS.Item("DIASF").Cap1 = mDiasFac
                    mCPTS.Item("DIASF").Total = mDiasFac
                End If
            End If
            '-------------------------------------------------------------------




        Catch ex As Exception

            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets DVIG as DiasTrabajados less DVAC, floored at 0, unless Cap1 is nonzero or DVIG is
    ''' captured. With gPARAMS02.PagoConfianza set, a worker whose type is not "SA", in a month-end
    ''' period, is limited to 15 days before DVAC is taken off. DVAC must already be set.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mTRAB As CLS_TRABAJADORc
        Dim Otros_Dias As Integer = 0

        Try

            mTRAB = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO

            With mCONCEPTOS

                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else


                    If gPARAMS02.PagoConfianza = True Then

                        If mTRAB.TipoTrabajador.Trim <> "SA" And mPERI.IsMesFin Then

                            ' Example: period Dias 16, DiasTrabajados 16 and DVAC 3 give 15 − 3 =
                            ' 12. With DiasTrabajados 14 the result would be 14 − 3 = 11.
                            If mPERI.Dias >= 15 And mTRAB.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
                            End If

                        Else
                            .Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
                        End If

                    Else
                        .Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total

                    End If

                End If

                ' The floor also catches DVAC being larger than the days worked.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If

            End With


        Catch ex As Exception

            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Counts the absence rows of types F, I, O, P, R, S and PE between the cut-off dates into
    ''' DAUS, then takes them off DVIG. It must run after DVIG is set and only once, or the absences
    ''' are taken off twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            Dim ANOD As Integer


            Dim mDiasOtros As Integer
            Dim drDiasFac As DataRow()
            Dim dtDiasTot As DataTable

            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            Dim SQL As String

            dtDiasTot = mTRAB.GetAusentismos
            If Not (dtDiasTot Is Nothing) Then

                SQL = "(fecha_ausentismo>=#" & Format(mPERI.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                      "(fecha_ausentismo<=#" & Format(mPERI.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                      "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                ' Each matching row counts as one day. Without an absence table, DAUS becomes 0.
                drDiasFac = dtDiasTot.Select(SQL)
                mDiasOtros = drDiasFac.Length

            End If

            mCONCEPTOS.Item("DAUS").Total = 0
            mCONCEPTOS.Item("DAUS").Total = mDiasOtros

            ' Example: DVIG 12 with 3 absences becomes 9. More absences than days floor DVIG at 0.
            mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total

            If mCONCEPTOS.Item("DVIG").Total < 0 Then
                mCONCEPTOS.Item("DVIG").Total = 0
            End If

        Catch ex As Exception

            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets TOTA to PERC − DEDU, rounded to a whole number, and moves the rounding difference into
    ''' REDO and DEDU. This keeps PERC − DEDU equal to the rounded TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Existia en la forma frmLiquidaciones
        Try

            Dim mREDONDA As Double
            Dim mNUM_REDONDA As Double
            Dim mCptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Example: PERC 5000.40 and DEDU 1200 give 3800.40. That rounds to 3800, so REDO is
            ' 0.40 and DEDU becomes 1200.40. For 3800.60 the result is 3801, REDO is −0.40 and
            ' DEDU becomes 1199.60.
            mCptos.Item("TOTA").Total = mCptos.Item("PERC").Total - mCptos.Item("DEDU").Total

            '*******************************************

            mNUM_REDONDA = Math.Round(mCptos.Item("TOTA").Total, 0)
            '*********
            mREDONDA = mCptos.Item("TOTA").Total - mNUM_REDONDA
            mREDONDA = Math.Round(mREDONDA, 2)
            '*********
            mCptos.Item("REDO").Total = mREDONDA
            mCptos.Item("TOTA").Total = mNUM_REDONDA
            '*******************************************
            mCptos.Item("DEDU").Total += mCptos.Item("REDO").Total


        Catch ex As Exception

            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Splits 32, 32A and 33 into exempt and taxable parts under one shared limit of
    ''' gPARAMS02.SalarioMinimoDf × 90 × rounded years. If their sum fits, everything is exempt.
    ''' Otherwise the limit is filled in this order: 32 first, then 32A, then 33. The exempt parts
    ''' go to EX32, EX32A and EX33. No running sum is changed here.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim AntiguedadTrabX As Integer
            Dim IndemTotGravado As Double
            Dim Temp As Double
            Dim A_CUENTA_GRAVADOS As Double
            Dim Zeta As Double
            Dim AutoInc As Double
            Dim LI As Integer

            '************************************************

            Dim IndemTotGravado_ As Double
            Dim IndemTotExento_ As Double
            Dim IndemTotExento As Double
            Dim IndemTotPropExento As Double
            Dim dpto As Integer
            Dim IndemConc_ As Double
            Dim LimSalM As Double

            Dim LimSalD As Double
            Dim ExtraIndemn_ As Double
            Dim PrimaAntg_ As Double
            Dim Extra_ As Double
            Dim ExentoSalm_ As Double
            Dim IndemnizacionBase As Double

            Dim ExentoPrimaAntiguedad As Double
            Dim PrimaAntiguedadBase As Double

            '****************************************************
            AntiguedadTrabX = Math.Round(mTRABAJADOR.Antiguedad, 0)

            ' Math.Round with no digits rounds halves to even, so 2.5 years counts as 2 and 3.5
            ' counts as 4.
            LimSalM = gPARAMS02.SalarioMinimoDf
            ' Example: 250 × 90 × 4 years = 90000. Zero years gives a limit of 0, and then nothing
            ' is exempt.
            LimSalD = LimSalM * 90 * AntiguedadTrabX
            IndemTotGravado = mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total
            IndemConc_ = mCONCEPTOS("32").Total
            PrimaAntg_ = mCONCEPTOS("32A").Total
            Extra_ = mCONCEPTOS("33").Total
            ExentoSalm_ = 0
            ExtraIndemn_ = 0
            ExentoPrimaAntiguedad = 0
            If IndemTotGravado > 0 Then

                ' Example: with a limit of 90000, 32 = 60000, 32A = 20000 and 33 = 30000 add up to
                ' 110000. The exempt parts are 60000, then 20000, then the remaining 10000. The
                ' taxable parts are 0, 0 and 20000.
                If IndemTotGravado <= LimSalD Then
                    ExentoSalm_ = IndemConc_
                    ExtraIndemn_ = PrimaAntg_
                    ExentoPrimaAntiguedad = Extra_

                Else

                    ' When 32 alone reaches the limit, it takes all of it, and 32A and 33 get no
                    ' exempt part.
                    If IndemConc_ >= (LimSalD) Then
                        ExentoSalm_ = LimSalD
                    Else
                        ExentoSalm_ = IndemConc_

                        ' EXENTOS PRIMA ANTIGUEDAD
                        If PrimaAntg_ >= (LimSalD - ExentoSalm_) Then
                            ExtraIndemn_ = (LimSalD - ExentoSalm_)
                        Else
                            ExtraIndemn_ = PrimaAntg_

                            ' EXTRAS INDEMNIZACIONES
                            If Extra_ >= (LimSalD - ExentoSalm_ - ExtraIndemn_) Then
                                ExentoPrimaAntiguedad = (LimSalD - ExentoSalm_ - ExtraIndemn_)
                            Else
                                ExentoPrimaAntiguedad = Extra_
                            End If

                        End If

                    End If

                End If

            Else
                ExentoSalm_ = 0
                ExtraIndemn_ = 0
                ExentoPrimaAntiguedad = 0
            End If
            ' ExtraIndemn_ holds the exempt part of 32A, and ExentoPrimaAntiguedad holds that of
            ' 33, as the assignments below show.
            mCONCEPTOS("EX32").Total = ExentoSalm_
            mCONCEPTOS("EX32A").Total = ExtraIndemn_
            mCONCEPTOS("EX33").Total = ExentoPrimaAntiguedad

            mCONCEPTOS("32").Exento = ExentoSalm_
            mCONCEPTOS("32A").Exento = ExtraIndemn_
            mCONCEPTOS("33").Exento = ExentoPrimaAntiguedad

            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento


        Catch ex As Exception

            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Runs the full settlement for one worker by calling the formulas in a fixed order on the same
    ''' collections. Day counters come first, then earnings, exemption splits, the gravado and
    ''' exento totals, tax, deductions, provisions and totals. Almost every called formula catches
    ''' its own errors, so a failure in one leaves its concepts partly set and the sequence goes on.
    ''' LiqPrestamos is passed only to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mFINIQUITO As CLS_FINIQUITO,
                                   ByVal LiqPrestamos As Boolean)

        Try
            Dim NumeroFormula As Integer
            ' The day counters must come first, because the money formulas below read DIASF, DAUS,
            ' DVAC, DVIG, DNOM and SEPD.
            Me.c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--------------------------------------------------------
            Me.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--
            Me.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--------------------------------------------------------
            Me.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--------------------------------------------------------
            If mPERIODO.Categoria.Trim = "SEMANAL" And (mPERIODO.TipoNomina.ToString.Trim <> "6") Then
                ' SEPD is computed only for "SEMANAL" periods whose TipoNomina is not "6".
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' The earnings formulas follow. Several of them add to PGR1 and EXEN, so each must
            ' appear once in this list.
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '**************************************************************************************************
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
            '**************************************************************************************************
            Me.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '********************************************************************

            Me.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Me.p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            '******************************************************************************************
            Me.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A must run before p_21, because it sets the 21 flags that decide which formula
            ' p_21 uses.
            Me.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            Me.p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 32, 32A and 33 are all computed before c_EXENTOS_INDEMNIZACION_ splits them.
            Me.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_40B adds 40B to PGR1 before p_41C may write 40B again.
            Me.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_42 sets 42.Total, which p_44 and p_44A add to the fund amounts.
            Me.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Me.p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '*****************************************************************************
            Me.p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Me.p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            '*****************************************************************************
            Me.p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Me.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Me.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '*****************************************************************************
            Me.p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '*****************************************************************************
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' Percepciones are totalled here and again near the end, after the deductions and
            ' provisions.
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The PGR1 step runs before the tax step, which reads PGR1.
            Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '****************************************************************************

            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Settings 1 and 3 call the same projection, and 2 calls the inherited
            ' d_51_ISPT_Proyecta. Any other value computes no tax here.
            Select Case gPARAMS02.ISPTProyectaPeriodo
                Case 1
                    d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    Me.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    Me.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            End Select

            '****************************************************************************
            '****************************************************************************
            Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            '****************************************************************************
            Me.d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            '****************************************************************************
            Me.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '- ***********************************************

            '****************************************************************************
            'Solo Proceso si tiene dias vigentes
            If mCONCEPTOS.Item("DVIG").Total > 0 Then

                ' The 56 deduction runs only when there are days in force. d_66 uses the same
                ' check and also reads 56.Total.
                Me.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            End If
            '****************************************************************************
            Me.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '****************************************************************************

            Me.d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Me.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '****************************************************************************
            'Solo Proceso si tiene dias vigentes
            If mCONCEPTOS.Item("DVIG").Total > 0 Then

                Me.d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            End If
            '****************************************************************************

            Me.d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The provisions follow all earnings and deductions, just before the final totals.
            Me.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '****************************************************************************
            Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' This catches only errors that escape a called formula. The rest of the sequence is
            ' then skipped.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
