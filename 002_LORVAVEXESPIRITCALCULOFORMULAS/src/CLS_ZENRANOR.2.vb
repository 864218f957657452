' Payroll earning formulas: each public p_ method reads one concept's captured inputs (Capturado,
' Cap1, Cap2) from the mCONCEPTOS collection, prices them with the worker's SueldoDiario, and
' writes that concept's Total, Exento and Gravado. Every method also adds into shared accumulator
' items, chiefly PGR1 and, for exempt amounts, EXEN, so each should run once per worker and period
' against a collection whose accumulators start where the caller intends. p_10_HORAS_EXTRAS_
' groups time entries into weekly buckets, splits hours into double and triple, and passes each
' amount through private helpers that return an array of pay, exempt part, taxable part and
' running exempt total. That method adds into concepts 17 and 18, while p_17_FESTIVOTRABAJADO_ and
' p_18_DESCANSOTRABAJADO_ overwrite the same Total and EX items, so call order decides what
' remains. Any exception is shown in a MessageBox and the items already updated keep their new
' values.
Option Strict Off
Partial Public Class CLS_ZENRANOR
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "Despensa"
    ''' <summary>
    ''' Prices concept 08 only when it was captured; otherwise the existing Total is kept and still
    ''' added to PGR1. Nothing is returned, and all results live in mCONCEPTOS.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'p_08_DescDespensa

        With mCONCEPTOS
            Try
                '--------------------
                If .Item("08").Capturado Then
                    ' Cap1 counts days at double daily pay and Cap2 is a flat extra, e.g. Cap1 2,
                    ' SueldoDiario 300, Cap2 50 gives 2*600+50 = 1250.
                    .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + .Item("08").Cap2
                End If
                ' PGR1 is only ever added to, so calling this twice for one worker counts concept
                ' 08 twice.
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                ' With no exempt part, the whole Total is taxable.
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            Catch ex As Exception
                ' The error is only displayed; PGR1 may already hold this concept's amount when a
                ' later step fails.
                MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
            End Try
        End With
    End Function

#End Region


#Region " HORAS EXTRAS "

    ''' <summary>
    ''' Rebuilds concepts 10 (double hours), 11 (triple hours), 17 and 18 from the time entries, one
    ''' weekly bucket at a time, and adds exempt parts into EXEN. IMSS carries the running exempt
    ''' total from one helper call to the next, so doubles, holiday and rest-day amounts share one
    ''' cap per call.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' Week number of the previous entry; entries are merged only while consecutive ones share
        ' the same Semana.
        Dim p As Integer

        ' With no time entries, none of the concepts is touched, not even the resets below.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Only 10, EX10 and 11 are zeroed; 17, 18, EX17, EX18 and EXEN keep their
                    ' current values and are added to.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    ' Running exempt total returned as element 3 by each helper and passed back in
                    ' as AcumEx. It is declared outside the week loop, so it also carries over
                    ' from one week to the next.
                    Dim IMSS As Double = 0

                    Dim mMYTECC As CLS_TIEMPoEXTRA_COLLECTION
                    mMYTECC = New CLS_TIEMPoEXTRA_COLLECTION

                    Dim mMyCCONCEPTOHRS As CLS_TIEMPoEXTRA

                    ' First pass: sums the entries of each week into one bucket in mMYTECC.
                    For Each mTIEMPO As CLS_TIEMPoEXTRA In CType(mCONCEPTOSHrs, System.Collections.ICollection)

                        ' A change of week starts a new bucket whose ClaveConcepto is the week
                        ' number as text; an unchanged week reuses the bucket fetched by that same
                        ' text.
                        If mTIEMPO.Semana <> p Then
                            mMyCCONCEPTOHRS = New CLS_TIEMPoEXTRA
                            mMyCCONCEPTOHRS.ClaveConcepto = mTIEMPO.Semana.ToString()
                        Else
                            mMyCCONCEPTOHRS = mMYTECC.Item(mTIEMPO.Semana.ToString())
                        End If

                        With mMyCCONCEPTOHRS
                            .DescansoActuales += mTIEMPO.DescansoActuales
                            .DescansoAnteriores += mTIEMPO.DescansoAnteriores
                            .DescansoTotal += mTIEMPO.DescansoTotal

                            .FestivoActual += mTIEMPO.FestivoActual
                            .FestivoAnteriores += mTIEMPO.FestivoAnteriores
                            .FestivoTotal += mTIEMPO.FestivoTotal

                            .HorasExtraActuales += mTIEMPO.HorasExtraActuales
                            .HorasExtraAnteriores += mTIEMPO.HorasExtraAnteriores
                            .HorasExtraTotales += mTIEMPO.HorasExtraTotales
                            ' Period key and week come from the last entry merged into the bucket.
                            mMyCCONCEPTOHRS.ClavePeriodo = mTIEMPO.ClavePeriodo

                            mMyCCONCEPTOHRS.Semana = mTIEMPO.Semana
                        End With

                        ' New buckets are added only after their first entry has been summed in;
                        ' reused buckets are already in the collection.
                        If mTIEMPO.Semana <> p Then mMYTECC.Add(mMyCCONCEPTOHRS)

                        p = mTIEMPO.Semana
                    Next

                    ' Second pass: prices each weekly bucket.
                    For Each mTIEMPO As CLS_TIEMPoEXTRA In CType(mMYTECC, System.Collections.ICollection)
                        Dim NoExtras As Double
                        NoExtras = 1
                        ' Weekly threshold of double hours; with NoExtras at 1 it is 9 hours.
                        Dim hrs As Integer = (NoExtras * 9)

                        ' Hours up to the threshold are double and the rest triple, e.g. 12 actual
                        ' hours give 9 double and 3 triple; 7 hours give 7 double and 0 triple.
                        mTIEMPO.HorasExtraDobles += IIf(mTIEMPO.HorasExtraActuales >= hrs, hrs, mTIEMPO.HorasExtraActuales)
                        mTIEMPO.HorasExtraTriples += IIf(mTIEMPO.HorasExtraActuales >= hrs, _
                                                      mTIEMPO.HorasExtraActuales - hrs, 0)

                        If mMyCCONCEPTOHRS.IsSemanaTrunca = False Then

                            ' NoExtras goes in as nExentos, so the exempt cap is five times the
                            ' value GetSalarioMinimo_ returns, and IMSS is the exempt amount
                            ' already used.
                            Dim Res() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTIEMPO.HorasExtraDobles, 0, NoExtras, IMSS)

                            'CAPTURADO EN PERIODOS ANTERIORES(N)
                            .Item("10").Cap1 += mTIEMPO.HorasExtraDobles

                            .Item("10").Total += Res(0)

                            .Item("EX10").Total += Res(1)
                            .Item("PGR1").Total += Res(2)
                            ' When the helper reports no exempt part, one cent is booked as exempt
                            ' instead, so Exento grows by 0.01 for such a week even when its pay
                            ' is zero.
                            .Item("10").Exento += IIf(Res(1) = 0, 0.01, Res(1))
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' The running exempt total advances only when double hours were paid
                            ' this week; with no double hours the helper returns zeros.
                            If mTIEMPO.HorasExtraDobles > 0 Then IMSS = Res(3)

                            '---------------------

                            Dim Res4() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTIEMPO.HorasExtraTriples)
                            'CAPTURADO EN PERIODOS ANTERIORES

                            .Item("11").Cap1 += mTIEMPO.HorasExtraTriples

                            'HORAS TRIPLES
                            .Item("11").Total += Res4(0) 'HORAS TRIPLES

                            ' Triple hours enter PGR1 in full because the helper sets no exempt
                            ' part.
                            .Item("PGR1").Total += Res4(2)
                            ' Exento is reset rather than accumulated, so concept 11 stays fully
                            ' taxable across all weeks.
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            '---------------------

                            Dim Res3() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTIEMPO.FestivoActual, 0, NoExtras, _
                                                              IMSS)
                            'CAPTURADO EN PERIODOS ANTERIORES
                            .Item("17").Cap1 += mTIEMPO.FestivoActual

                            '                      FESTIVO
                            '                      FESTIVO  EXENTO
                            '                      FESTIVO  GRAVADO
                            .Item("17").Total += Res3(0)

                            ' A zero Total skips the exempt booking and keeps IMSS unchanged.
                            If Not .Item("17").Total = 0 Then
                                .Item("17").Exento += IIf(Res3(1) = 0, 0.01, Res3(1))
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                ' EX17 is overwritten with the concept's accumulated Exento, not
                                ' added to, so it always mirrors Exento.
                                .Item("EX17").Total = .Item("17").Exento

                                IMSS = Res3(3)
                            End If

                            ' Rest days worked follow holidays and use the exempt total left after
                            ' both earlier calls.
                            Dim Res5() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTIEMPO.DescansoActuales, 0, NoExtras, _
                                                         IMSS)
                            'CAPTURADO EN PERIODOS ANTERIORES
                            .Item("18").Cap1 += mTIEMPO.DescansoActuales

                            .Item("18").Total += Res5(0)

                            '                      DESCANSO TRABAJADO
                            '                      DESCANSO TRABAJADO EXENTO
                            '                      DESCANSO TRABAJADO GRAVADO
                            If Not .Item("18").Total = 0 Then
                                .Item("18").Exento += IIf(Res5(1) = 0, 0.01, Res5(1))
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                ' Unlike EX17, EX18 accumulates each week's exempt part, which
                                ' excludes the one-cent substitute added to Exento.
                                .Item("EX18").Total += Res5(1)

                                IMSS = Res5(3)
                            End If
                        End If
                    Next

                    ' Exempt totals of the three concepts are folded into EXEN once, after all
                    ' weeks; EX17 and EX18 include whatever they held before this method ran.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            End With


        Catch ex As Exception
            ' Concepts already updated for earlier weeks keep their values after the message.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Triple-time pay: hours times three times a day's pay split over 8 hours, with no exempt
    ''' part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal Horas As Double) As Double()


        ' Four elements, indexes 0 to 3; only 0 (pay) and 2 (taxable) are ever set.
        Dim sresultado(3) As Double 'ARREGLO CON LOS RESULTADO

        Try

            With mTRABAJADOR
                '--------------------------------
                If Horas > 0 Then
                    ' E.g. SueldoDiario 400 and 2 hours give 400/8*3*2 = 300, reported as both pay
                    ' and taxable.
                    sresultado(0) = (.SueldoDiario / 8) * 3 * Horas
                    sresultado(2) = sresultado(0)

                    sresultado(2) = sresultado(0)
                End If '---------------------------------------
            End With

            ' Zero or negative hours return all zeros. After an exception the function ends
            ' without a Return and yields Nothing, so the caller's Res4(0) fails and lands in its
            ' own Catch.
            Return sresultado

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Double-time pay split into exempt and taxable parts under a cap of five times sSalMinGen per
    ''' nExentos, reduced by the exempt amount AcumEx already used. Returns pay (0), exempt (1),
    ''' taxable (2) and the new running exempt total (3); element 4 stays zero.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                               ByVal Horas As Double, _
                                               ByVal MontoAnterior As Double, _
                                               ByVal nExentos As Integer, _
                                               ByVal AcumEx As Double) As Double()

        Dim sSalMinGen As Double
        Dim MontoEx As Double
        Dim sresultado(4) As Double 'ARREGLO CON LOS RESULTADOS

        Try

            With mTRABAJADOR

                If Horas > 0 Then
                    ' sSalMinGen is the value GetSalarioMinimo_ returns for this worker and
                    ' period.
                    sSalMinGen = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' Exempt ceiling for this call, e.g. sSalMinGen 100 and nExentos 1 give 500.
                    MontoEx = sSalMinGen * 5 * nExentos

                    ' Day's pay split over 8 hours, doubled, times hours: SueldoDiario 400 and 9
                    ' hours give 900.
                    sresultado(0) = (.SueldoDiario / 8) * 2 * Horas
                    ' A daily wage at or under sSalMinGen makes the whole amount exempt, with the
                    ' taxable part left at zero.
                    If .SueldoDiario <= sSalMinGen Then
                        sresultado(1) = sresultado(0)
                        sresultado(3) = sresultado(0)
                    Else
                        ' Otherwise half the pay is exempt up to the ceiling: 900 gives 450 exempt
                        ' and 450 taxable under a 500 ceiling; 1200 gives 500 exempt and 700
                        ' taxable.
                        If (sresultado(0) / 2) <= MontoEx Then
                            sresultado(1) = (sresultado(0) / 2)
                            sresultado(2) = (sresultado(0) / 2)
                            sresultado(3) = (sresultado(0) / 2)
                        Else
                            sresultado(1) = MontoEx
                            sresultado(2) = sresultado(0) - MontoEx
                            sresultado(3) = MontoEx
                        End If
                    End If

                    ' Applies the ceiling to the running total: with AcumEx 200 and 450 exempt,
                    ' 650 exceeds 500, so exempt becomes 300, taxable 600, and the running total
                    ' 500.
                    If AcumEx + sresultado(3) > MontoEx Then
                        sresultado(1) = MontoEx - AcumEx
                        ' An AcumEx already above the ceiling leaves no exempt part rather than a
                        ' negative one.
                        If sresultado(1) < 0 Then sresultado(1) = 0
                        sresultado(2) = sresultado(0) - sresultado(1)
                        sresultado(3) = MontoEx
                    Else
                        sresultado(3) = AcumEx + sresultado(3)
                    End If
                End If

            End With
            ' Zero or negative hours return all zeros. After an exception the function yields
            ' Nothing.
            Return sresultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Rest-day pay at double the daily wage, split into exempt and taxable parts with the same
    ''' ceiling and running-total rules as the double-hours helper.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal Dias As Double, _
                                   ByVal MontoAnterior As Double, _
                                   ByVal nExentos As Double, _
                                   ByVal AcumEx As Double) As Double()

        Dim sSalMinGen As Double
        Dim MontoEx As Double
        Dim sresultado(4) As Double 'ARREGLO CON LOS RESULTADOS

        Try

            With mTRABAJADOR

                If Dias > 0 Then
                    sSalMinGen = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' MontoAnterior is not read; only nExentos and sSalMinGen set the ceiling.
                    MontoEx = sSalMinGen * 5 * nExentos
                    ' Priced by whole days, not hours: SueldoDiario 400 and 1 day give 800.
                    sresultado(0) = (.SueldoDiario) * 2 * Dias
                    If .SueldoDiario <= sSalMinGen Then
                        sresultado(1) = sresultado(0)
                        sresultado(3) = sresultado(0)
                    Else
                        If (sresultado(0) / 2) <= MontoEx Then
                            sresultado(1) = (sresultado(0) / 2)
                            sresultado(2) = (sresultado(0) / 2)
                            sresultado(3) = (sresultado(0) / 2)
                        Else
                            sresultado(1) = MontoEx
                            sresultado(2) = sresultado(0) - MontoEx
                            sresultado(3) = MontoEx
                        End If
                    End If
                    ' When the ceiling clips the exempt part, element 2 keeps its earlier value;
                    ' the caller reads only elements 0, 1 and 3.
                    If AcumEx + sresultado(3) > MontoEx Then
                        sresultado(1) = MontoEx - AcumEx
                        If sresultado(1) < 0 Then sresultado(1) = 0
                        sresultado(3) = MontoEx
                    Else
                        sresultado(3) = AcumEx + sresultado(3)
                    End If
                End If

            End With
            Return sresultado
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Holiday pay at double the daily wage; same split as the rest-day helper, except that the
    ''' ceiling is scaled by the number of days begun rather than by the nExentos argument.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                  ByVal Dias As Double, _
                                  ByVal MontoAnterior As Double, _
                                  ByVal nExentos As Double, _
                                  ByVal AcumEx As Double) As Double()

        Dim sSalMinGen As Double
        Dim MontoEx As Double
        Dim sresultado(4) As Double 'ARREGLO CON LOS RESULTADOS

        Try

            With mTRABAJADOR

                If Dias > 0 Then
                    sSalMinGen = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' Rounds any fraction of a day up: 1.5 days give 2, and 2 days stay 2. The
                    ' value passed in is always replaced when Dias is positive.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                    ' E.g. sSalMinGen 100 and 1.5 days give a ceiling of 100*5*2 = 1000.
                    MontoEx = sSalMinGen * 5 * nExentos

                    sresultado(0) = (.SueldoDiario) * 2 * Dias
                    If .SueldoDiario <= sSalMinGen Then
                        sresultado(1) = sresultado(0)
                        sresultado(3) = sresultado(0)
                    Else
                        If (sresultado(0) / 2) <= MontoEx Then
                            sresultado(1) = (sresultado(0) / 2)
                            sresultado(2) = (sresultado(0) / 2)
                            sresultado(3) = (sresultado(0) / 2)
                        Else
                            sresultado(1) = MontoEx
                            sresultado(2) = sresultado(0) - MontoEx
                            sresultado(3) = MontoEx
                        End If
                    End If
                    If AcumEx + sresultado(3) > MontoEx Then
                        sresultado(1) = MontoEx - AcumEx
                        If sresultado(1) < 0 Then sresultado(1) = 0
                        sresultado(3) = MontoEx
                    Else
                        sresultado(3) = AcumEx + sresultado(3)
                    End If
                End If

            End With
            Return sresultado
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Eventos Especiales"


    ''' <summary>
    ''' Takes the captured amount of concept 10A as its Total with no pricing; when not captured,
    ''' the previous Total is added to PGR1 again.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Try
                '--------------------

                'SE VA A CAPTURAR EL MONTO DE CADA COSA
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            Catch ex As Exception
                MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
            End Try
        End With
    End Function
#End Region


#Region "Bonificaciones"

    ''' <summary>
    ''' Anticipo: Cap1 days at the daily wage plus the flat amount Cap2, all taxable.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                '--------------------
                If .Item("12").Cap1 <> 0 Then
                    ' E.g. Cap1 3, SueldoDiario 400 and Cap2 100 give 1200 + 100 = 1300.
                    .Item("12").Total = (.Item("12").Cap1 * mTRABAJADOR.SueldoDiario)

                End If
                ' With Cap1 at zero, Total is not reset, so Cap2 is added on top of whatever Total
                ' already held.
                .Item("12").Total += .Item("12").Cap2
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            Catch ex As Exception
                MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Same pricing as p_12_ANTICIPO_SUELDO_ for concept 13: Cap1 days at the daily wage plus Cap2,
    ''' fully taxable, with Total kept and increased when Cap1 is zero.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                '--------------------
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = (.Item("13").Cap1 * mTRABAJADOR.SueldoDiario)
                End If
                .Item("13").Total += .Item("13").Cap2
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

            Catch ex As Exception
                MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Splits concept 14 into a taxable part from Cap1, added to PGR1, and an exempt part from
    ''' Cap2, added to EXEN; Total is their sum, e.g. 700 and 300 give 1000.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                '--------------------
                Dim IMSS As Double = 0
                Dim ISPT As Double = 0
                If Not .Item("14").Cap1 = 0 Then IMSS = .Item("14").Cap1
                If Not .Item("14").Cap2 = 0 Then ISPT = .Item("14").Cap2

                .Item("14").Total = IMSS + ISPT
                .Item("PGR1").Total += IMSS
                .Item("EXEN").Total += ISPT
                .Item("14").Exento = ISPT
                .Item("14").Gravado = IMSS

            Catch ex As Exception
                MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Double shifts: Cap1 shifts at twice the daily wage plus Cap2, fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                '--------------------
                If .Item("15").Capturado Then
                    ' Both branches give the same result: a zero Cap1 yields zero either way, so
                    ' Capturado does not change the amount.
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))

                End If
                ' E.g. Cap1 2, SueldoDiario 400 and Cap2 50 give 1600 + 50 = 1650.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            Catch ex As Exception
                MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Same pricing as p_12_ANTICIPO_SUELDO_ for concept 16, including keeping and increasing Total
    ''' when Cap1 is zero.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                '--------------------
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = (.Item("16").Cap1 * mTRABAJADOR.SueldoDiario)
                End If
                .Item("16").Total += .Item("16").Cap2
                .Item("PGR1").Total += .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento

            Catch ex As Exception
                MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
            End Try
        End With
    End Function
#End Region


#Region "EVENTOS ESPECIALES"
    ''' <summary>
    ''' Uses Cap1 of concept 16A directly as a fully taxable Total; unlike the methods above, Total
    ''' is always overwritten.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                '--------------------
                .Item("16A").Total = .Item("16A").Cap1
                .Item("PGR1").Total += .Item("16A").Total
                'en .Item("PGR1") guardamos el monto grabalde ISPT 
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            Catch ex As Exception
                MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Uses Cap1 of concept 16B directly as a fully taxable Total, always overwritten.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                '--------------------
                .Item("16B").Total = .Item("16B").Cap1
                .Item("PGR1").Total += .Item("16B").Total
                'en .Item("PGR1") guardamos el monto grabalde ISPT 
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            Catch ex As Exception
                MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
            End Try
        End With
    End Function
#End Region

#Region "DESCANSOS"

    ''' <summary>
    ''' Holiday worked: Cap1 days at twice the daily wage plus Cap2. The whole Total goes to PGR1,
    ''' and the exempt part is computed afterwards. Total and EX17 are overwritten, replacing
    ''' anything p_10_HORAS_EXTRAS_ put there.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim sSalMinGen As Double

        With mCONCEPTOS
            Try
                '--------------------
                sSalMinGen = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                'CONCEPTO GRAVADO DEL ISPT
                .Item("PGR1").Total += .Item("17").Total
                'DIAS FESTIVOS EXENTO
                .Item("17").Exento = 0
                ' Under two days the exempt ceiling is five times sSalMinGen, otherwise ten times.
                ' With sSalMinGen 100 and SueldoDiario 400: 1 day gives Total 800 and exempt 400;
                ' 3 days give Total 2400, half is 1200, capped to 1000.
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > sSalMinGen * 5 Then
                        .Item("17").Exento = (sSalMinGen * 5)
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > (sSalMinGen * 10) Then
                        .Item("17").Exento = (sSalMinGen * 10)
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If
                ' EX17 is set but not added to EXEN here.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

            Catch ex As Exception
                MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Rest day worked: same pricing and exempt rules as the holiday method, applied to concept 18
    ''' and EX18, which are overwritten.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim sSalMinGen As Double

        With mCONCEPTOS
            Try
                '--------------------
                sSalMinGen = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                'CONCEPTO GRAVADO DEL ISPT
                .Item("PGR1").Total += .Item("18").Total
                'DESCANSO TRABAJADO EXENTO
                .Item("18").Exento = 0
                ' E.g. with sSalMinGen 100 and SueldoDiario 400, 2 days give Total 1600; half is
                ' 800, under the ceiling of 1000, so 800 is exempt.
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > sSalMinGen * 5 Then
                        .Item("18").Exento = (sSalMinGen * 5)
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > (sSalMinGen * 10) Then
                        .Item("18").Exento = (sSalMinGen * 10)
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If
                ' EX18 is set but not added to EXEN here.
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

            Catch ex As Exception
                MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
            End Try
        End With
    End Function


#End Region

End Class
