' Computes payroll earning concepts for one worker and period. It reads captured inputs (Cap1,
' Cap2, Capturado) from a concept collection keyed by code and writes each concept's Total, Exento
' and Gravado back into that same collection. Most procedures derive an amount from the worker's
' SueldoDiario and add it into the PGR1 concept; where part of the amount is exempt, that part
' also goes into an EX-prefixed concept and, for some codes, into EXEN. The overtime procedure
' first merges time-extra records per week and splits the hours into double and triple portions.
' It then passes one running exempt accumulator through the doubles, holiday and rest-day helpers,
' so all three draw on a shared cap. Each procedure traps exceptions raised inside its Try block
' and shows them in a message box, and any changes made before the error stay in place.
Imports Minetra.MinetraOleDb
Imports Minetra
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.WellelixCalculos
Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' When the concept is captured, Total is Cap1 days at SueldoDiario plus Cap2 as a flat amount.
    ''' Otherwise the Total already stored is kept and is still added to PGR1. Exento is forced to
    ''' zero, so all of it is taxable. Example: Cap1 2, SueldoDiario 300 and Cap2 50 give a Total of
    ''' 650.
    ''' </summary>
    Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = (.Item("07").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("07").Cap2
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as concept 07, but each Cap1 unit is worth twice SueldoDiario.
    ''' Example: Cap1 1.5, SueldoDiario 300 and Cap2 0 give 900. An uncaptured concept keeps its
    ''' stored Total, which is still added to PGR1.
    ''' </summary>
    Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Turns the weekly time-extra records into concepts 10 (double hours), 11 (triple hours), 17
    ''' and 18, with their exempt parts in EX10, EX17 and EX18. At the end it adds those three
    ''' exempt totals to EXEN. PGR1 receives the taxable slot returned by each helper.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Returns before any concept is reset when no time-extra collection is passed. This check
        ' sits outside the Try block.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Only the totals of 10, EX10 and 11 are cleared here. Concepts 17, 18, EX17,
                    ' EX18 and every Cap1 are added onto whatever they already hold.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    ' Running exempt accumulator shared by the doubles, holiday and rest-day
                    ' helpers across all weeks. Each helper caps its exempt amount against it and
                    ' hands back the new value in slot 3.
                    Dim nAcumDescansoDoble As Double = 0

                    Dim SemanaAnterior As Integer
                    Dim mTIEMPOEXTRA As CLS_TIEMPoEXTRA

                    ' In the first pass, consecutive records with the same Semana are summed into
                    ' one record per week, keyed by the week number as text. Only neighbours are
                    ' merged, so the input is expected to be ordered by week.
                    Dim TEColl As New CLS_TIEMPoEXTRA_COLLECTION
                    For Each T As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        ' A week different from the previous one starts a fresh record. A repeat
                        ' of the previous week reuses the record already stored under that week's
                        ' key.
                        If T.Semana <> SemanaAnterior Then
                            mTIEMPOEXTRA = New CLS_TIEMPoEXTRA
                            mTIEMPOEXTRA.ClaveConcepto = T.Semana.ToString
                        Else
                            mTIEMPOEXTRA = TEColl(T.Semana.ToString)
                        End If
                        With mTIEMPOEXTRA
                            .DescansoActuales += T.DescansoActuales
                            .DescansoAnteriores += T.DescansoAnteriores
                            .DescansoTotal += T.DescansoTotal
                            .FestivoActual += T.FestivoActual
                            .FestivoAnteriores += T.FestivoAnteriores
                            .FestivoTotal += T.FestivoTotal
                            .HorasExtraActuales += T.HorasExtraActuales
                            .HorasExtraAnteriores += T.HorasExtraAnteriores
                            .HorasExtraTotales += T.HorasExtraTotales
                        End With
                        ' The period key and week number come from the last record merged into the
                        ' week.
                        mTIEMPOEXTRA.ClavePeriodo = T.ClavePeriodo
                        mTIEMPOEXTRA.Semana = T.Semana
                        TEColl.Add(mTIEMPOEXTRA)
                        SemanaAnterior = T.Semana
                    Next

                    ' In the second pass, each week's current hours are split into a double part
                    ' and a triple part, priced, and allocated to concepts.
                    For Each T As CLS_TIEMPoEXTRA In TEColl
                        Dim nExentos As Double = 1
                        ' nNumDoble is the number of hours per week paid double; with nExentos at
                        ' 1 it is 9. Example: 12 current hours give 9 double and 3 triple, while 5
                        ' hours give 5 double and 0 triple.
                        Dim nNumDoble As Integer = (9 * nExentos)
                        With T
                            .HorasExtraDobles += IIf(T.HorasExtraActuales >= nNumDoble, nNumDoble, T.HorasExtraActuales)

                            .HorasExtraTriples += IIf(T.HorasExtraActuales >= nNumDoble, T.HorasExtraActuales - nNumDoble, 0)
                        End With
                        If mTIEMPOEXTRA.IsSemanaTrunca = False Then
                            ' MontoAnterior is passed as 0 and the running accumulator as AcumEx.
                            ' The result holds the pay in slot 0, the exempt part in slot 1, the
                            ' taxable part for PGR1 in slot 2 and the updated accumulator in slot
                            ' 3.
                            Dim alis() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, T.HorasExtraDobles, 0, nExentos, nAcumDescansoDoble)

                            ' Cap1 of concepts 10 and 11 accumulates the hour counts across all
                            ' weeks.
                            .Item("10").Cap1 += T.HorasExtraDobles
                            .Item("10").Total += (alis(0))
                            .Item("EX10").Total += alis(1)
                            .Item("PGR1").Total += alis(2)
                            .Item("10").Exento += alis(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            ' The accumulator only advances when there were hours. A helper called
                            ' with zero hours returns all zeros, so taking its slot 3 would reset
                            ' the running total.
                            If T.HorasExtraDobles > 0 Then nAcumDescansoDoble = alis(3)
                            ' Triple hours have no exempt part: slot 1 stays zero, and the full
                            ' amount reaches PGR1 through slot 2.
                            Dim _II() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, T.HorasExtraTriples)
                            .Item("11").Cap1 += T.HorasExtraTriples
                            .Item("11").Total += _II(0)
                            .Item("PGR1").Total += _II(2)
                            ' Exento of 11 is set to zero on each week, so its Gravado always
                            ' equals the accumulated Total.
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' SUB_FESTIVO_ recomputes its own exempt multiplier from the day
                            ' count, but it still caps against the same shared accumulator used
                            ' for double hours.
                            Dim _I() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, T.FestivoActual, 0, nExentos, nAcumDescansoDoble)
                            .Item("17").Cap1 += T.FestivoActual
                            .Item("17").Total += _I(0)
                            .Item("EX17").Total += _I(1)
                            .Item("PGR1").Total += _I(2)
                            .Item("17").Exento += _I(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            If T.FestivoActual > 0 Then nAcumDescansoDoble = _I(3)


                            ' Rest days use the multiplier passed in, which is 1 here, so their
                            ' cap stays at five times the SM value whatever the day count.
                            Dim nLocal() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, T.DescansoActuales, 0, nExentos, nAcumDescansoDoble)
                            .Item("18").Cap1 += T.DescansoActuales
                            .Item("18").Total += nLocal(0)
                            .Item("EX18").Total += nLocal(1)
                            .Item("PGR1").Total += nLocal(2)
                            .Item("18").Exento += nLocal(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            If T.DescansoActuales > 0 Then nAcumDescansoDoble = nLocal(3)
                        End If
                    Next

                    ' Exempt totals reach EXEN only here, once after all weeks. This includes any
                    ' EX17 or EX18 amounts present before this run, because those were not
                    ' cleared.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Horas at three times one eighth of SueldoDiario. Example: SueldoDiario 400 and 3 hours
    ''' give 450. Slot 2 mirrors slot 0 and slots 1 and 3 stay zero. Zero or negative hours return
    ''' all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim vRETORNO(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    vRETORNO(0) = (.SueldoDiario / 8) * 3 * Horas
                    vRETORNO(2) = vRETORNO(0)

                    vRETORNO(2) = vRETORNO(0)
                End If
            End With
            Return vRETORNO
        Catch ex As Exception
            ' After the message, the function ends without reaching Return, so the caller receives
            ' Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices Horas at twice one eighth of SueldoDiario and tests the result against LIMITEEXENTO,
    ''' which is five times SM times nExentos. If SueldoDiario does not exceed SM, the whole amount
    ''' is exempt and slot 2 stays zero. Otherwise half the amount is exempt, up to the limit, and
    ''' the rest is taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim vRETORNO(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim LIMITEEXENTO As Double = SM * 5 * nExentos
                        vRETORNO(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                        If mTRABAJADOR.SueldoDiario <= SM Then
                            vRETORNO(1) = vRETORNO(0)
                            vRETORNO(3) = vRETORNO(0)
                        ElseIf (vRETORNO(0) / 2) <= LIMITEEXENTO Then
                            vRETORNO(1) = vRETORNO(0) / 2
                            vRETORNO(2) = vRETORNO(0) / 2
                            vRETORNO(3) = vRETORNO(0) / 2
                        Else
                            vRETORNO(1) = LIMITEEXENTO          'EXE
                            vRETORNO(2) = vRETORNO(0) - LIMITEEXENTO 'GRA
                            vRETORNO(3) = LIMITEEXENTO
                        End If
                        ' Slot 3 comes in as this call's exempt contribution and goes out as the
                        ' new running total, capped at the limit; once the cap is crossed, the
                        ' exempt part shrinks to what remained. Example: with SM 200 the limit is
                        ' 1000. SueldoDiario 400 and 9 hours pay 900, of which half is 450. With
                        ' AcumEx 900, 900 plus 450 exceeds 1000, so exempt becomes 100 and the
                        ' accumulator becomes 1000.
                        If (AcumEx + vRETORNO(3)) > LIMITEEXENTO Then
                            vRETORNO(1) = LIMITEEXENTO - AcumEx
                            ' Clamps the exempt part to zero when the accumulator is already above
                            ' this call's limit. This can happen after the holiday helper, whose
                            ' limit grows with days, has pushed the shared total past five times
                            ' SM.
                            If vRETORNO(1) < 0 Then vRETORNO(1) = 0
                            vRETORNO(3) = LIMITEEXENTO
                        Else
                            vRETORNO(3) = AcumEx + vRETORNO(3)
                        End If

                    End If
                End With
            End With
            Return vRETORNO
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same exempt allocation and accumulator capping as the doubles helper, but each day
    ''' is priced at twice SueldoDiario. Example: with SueldoDiario 400, 1 day gives 800. If
    ''' SueldoDiario exceeds SM and 400 fits under the limit, 400 of it is exempt.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim vRETORNO(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim LIMITEEXENTO As Double = SM * 5 * nExentos
                        vRETORNO(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias
                        If mTRABAJADOR.SueldoDiario <= SM Then
                            vRETORNO(1) = vRETORNO(0)
                            vRETORNO(3) = vRETORNO(0)
                        ElseIf (vRETORNO(0) / 2) <= LIMITEEXENTO Then
                            vRETORNO(1) = vRETORNO(0) / 2
                            vRETORNO(2) = vRETORNO(0) / 2
                            vRETORNO(3) = vRETORNO(0) / 2
                        Else
                            vRETORNO(1) = LIMITEEXENTO          'EXE
                            vRETORNO(2) = vRETORNO(0) - LIMITEEXENTO 'GRA
                            vRETORNO(3) = LIMITEEXENTO
                        End If
                        If (AcumEx + vRETORNO(3)) > LIMITEEXENTO Then
                            vRETORNO(1) = LIMITEEXENTO - AcumEx
                            If vRETORNO(1) < 0 Then vRETORNO(1) = 0
                            vRETORNO(3) = LIMITEEXENTO
                        Else
                            vRETORNO(3) = AcumEx + vRETORNO(3)
                        End If

                    End If
                End With
            End With
            Return vRETORNO
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like SUB_DESCANSO_, except the nExentos argument is replaced by the day count rounded
    ''' up. This makes the exempt limit grow with the number of days.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim vRETORNO(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Rounds positive Dias up to a whole number: 1.5 gives 2, 2 gives 2, and
                        ' 0.25 gives 1. Example: with SM 200, 1.5 days give a limit of 2000.
                        nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                        Dim LIMITEEXENTO As Double = SM * 5 * nExentos
                        vRETORNO(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias
                        If mTRABAJADOR.SueldoDiario <= SM Then
                            vRETORNO(1) = vRETORNO(0)
                            vRETORNO(3) = vRETORNO(0)
                        ElseIf (vRETORNO(0) / 2) <= LIMITEEXENTO Then
                            vRETORNO(1) = vRETORNO(0) / 2
                            vRETORNO(2) = vRETORNO(0) / 2
                            vRETORNO(3) = vRETORNO(0) / 2
                        Else
                            vRETORNO(1) = LIMITEEXENTO          'EXE
                            vRETORNO(2) = vRETORNO(0) - LIMITEEXENTO 'GRA
                            vRETORNO(3) = LIMITEEXENTO
                        End If
                        If (AcumEx + vRETORNO(3)) > LIMITEEXENTO Then
                            vRETORNO(1) = LIMITEEXENTO - AcumEx
                            If vRETORNO(1) < 0 Then vRETORNO(1) = 0
                            vRETORNO(3) = LIMITEEXENTO
                        Else
                            vRETORNO(3) = AcumEx + vRETORNO(3)
                        End If

                    End If
                End With
            End With
            Return vRETORNO
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is taken as the amount itself rather than as a count; an uncaptured
    ''' concept keeps its stored Total. All of it is taxable and added to PGR1.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = (.Item("10A").Cap1)
                End If


                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A nonzero Cap1 is a day count priced at SueldoDiario and replaces Total; when Cap1 is zero,
    ''' the stored Total stays. Capturado is not consulted. Example: Cap1 2, SueldoDiario 300 and
    ''' Cap2 100 give 700.
    ''' </summary>
    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If Not .Item("12").Cap1 = 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    ' Cap2 is added with +=, onto either the fresh day amount or the stored Total.
                    .Item("12").Total += .Item("12").Cap2
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Applies the same rule as p_12_ANTICIPO_SUELDO_ to concept 13. Nonzero Cap1 days at
    ''' SueldoDiario replace Total, Cap2 is added on top, and the whole amount is taxable.
    ''' </summary>
    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    If Not .Item("13").Cap1 = 0 Then
                        .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("13").Total += .Item("13").Cap2
                    .Item("PGR1").Total += .Item("13").Total
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Cap1 is read as the taxable amount and Cap2 as the exempt amount, each defaulting to zero,
    ''' and Total is their sum. Only the taxable part goes to PGR1 and only the exempt part to EXEN.
    ''' Example: Cap1 500 and Cap2 200 give Total 700, add 500 to PGR1 and add 200 to EXEN.
    ''' </summary>
    Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim nImporteGravado As Double
            Dim nImporteExento As Double
            With mCONCEPTOS
                If Not .Item("14").Cap1 = 0 Then nImporteGravado = .Item("14").Cap1
                If Not .Item("14").Cap2 = 0 Then nImporteExento = .Item("14").Cap2

                ' 2006-05-08 11:02 p.m.
                .Item("14").Total = nImporteGravado + nImporteExento
                .Item("PGR1").Total += nImporteGravado

                .Item("EXEN").Total += nImporteExento

                ' 2006-05-08 10:49 p.m.
                .Item("14").Exento = nImporteExento
                .Item("14").Gravado = nImporteGravado

            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Both branches give Cap1 times twice SueldoDiario, which is zero when Cap1 is zero, whether
    ''' or not the concept is captured. Cap2 is then added and everything is taxable. Example: Cap1
    ''' 2, SueldoDiario 300 and Cap2 0 give 1200.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If Not .Item("15").Cap1 = 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else

                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Applies the same rule as p_12_ANTICIPO_SUELDO_ to concept 16: nonzero Cap1 days at
    ''' SueldoDiario replace Total, and Cap2 is added on top.
    ''' </summary>
    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If Not .Item("16").Cap1 = 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("16").Total += .Item("16").Cap2
                    .Item("PGR1").Total += .Item("16").Total

                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Total is always overwritten with Cap1 as a plain amount, whether or not it was captured. The
    ''' whole amount is taxable.
    ''' </summary>
    Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("16A").Total = .Item("16A").Cap1
                    .Item("PGR1").Total += .Item("16A").Total

                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 16B follows the same rule as 16A: Total is reset to Cap1, all of it is taxable, and
    ''' it is added to PGR1.
    ''' </summary>
    Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("16B").Total = .Item("16B").Cap1
                    .Item("PGR1").Total += .Item("16B").Total

                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Prices Cap1 days at twice SueldoDiario and adds Cap2. Half the total is then exempt, up to
    ''' five times SM for fewer than two days or ten times SM otherwise. The full total, including
    ''' the exempt half, goes to PGR1.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                        .Item("PGR1").Total += .Item("17").Total

                        .Item("17").Exento = 0

                        ' Example with SM 200 and SueldoDiario 400: Cap1 1 gives Total 800 and a
                        ' half of 400, under the 1000 cap, so Exento is 400. Cap1 3 gives 2400 and
                        ' a half of 1200, under the 2000 cap, so Exento is 1200.
                        If .Item("17").Cap1 < 2 Then ' Si es una dia sola
                            If ((.Item("17").Total / 2) > (SM * 5)) Then
                                .Item("17").Exento = SM * 5
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        Else
                            ' From two days on, the cap is ten times SM however many more days
                            ' there are. A count of 1.5 is below 2 and so stays in the five-times
                            ' branch.
                            If ((.Item("17").Total / 2) > (SM * 10)) Then
                                .Item("17").Exento = SM * 10
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        End If

                        ' EX17 is assigned rather than added to, replacing any value
                        ' p_10_HORAS_EXTRAS_ stored there. This procedure does not add to EXEN.
                        .Item("EX17").Total = .Item("17").Exento
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Performs the same computation as p_17_FESTIVOTRABAJADO_ for concept 18 and EX18. Cap1 days
    ''' are priced at twice SueldoDiario plus Cap2, and half is exempt under a cap of five or ten
    ''' times SM, depending on whether Cap1 is below 2.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                        .Item("PGR1").Total += .Item("18").Total

                        .Item("18").Exento = 0
                        If .Item("18").Cap1 < 2 Then ' Si es una dia sola
                            If ((.Item("18").Total / 2) > (SM * 5)) Then
                                .Item("18").Exento = SM * 5
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        Else
                            If ((.Item("18").Total / 2) > (SM * 10)) Then
                                .Item("18").Exento = SM * 10
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        End If

                        ' EX18 is assigned, replacing any earlier value, and this procedure leaves
                        ' EXEN unchanged.
                        .Item("EX18").Total = .Item("18").Exento
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function


End Class
