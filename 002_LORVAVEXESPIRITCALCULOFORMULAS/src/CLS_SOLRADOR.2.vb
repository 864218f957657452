' Computes payroll concept amounts for one worker into the keyed concept collection mCONCEPTOS.
' Each p_ method works on one or a few concept keys: it derives Total from the captured inputs
' Cap1 to Cap3, many of them priced from mTRABAJADOR.SueldoDiario, then splits Total into Exento
' and Gravado and adds an amount onto the shared PGR1 item. p_10_HORAS_EXTRAS_ groups time-extra
' records by week and sends each week through private helpers. These helpers return an array of
' values and share one running exempt total, so the order of weeks matters. PGR1 and EXEN are
' increased with += rather than set, so every call adds its amount again.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES
Partial Public Class CLS_SOLRADOR  :  Implements I_FORMULARIO


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the Total of concept 06. Comparing a
    ''' Double with Nothing compares it with 0, so a zero capture counts as absent. Example: Cap1 0,
    ''' Cap2 150, Cap3 80 gives Total 150. When all three are 0, Total keeps whatever it held before
    ''' the call. The amount is fully taxable.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                  , ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                  , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> Nothing Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> Nothing Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> Nothing Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            ' Any exception is shown in a message box and swallowed, as in every method here, so
            ' the caller goes on with whatever fields were already updated.
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When concept 07 is captured, Total is Cap1 times SueldoDiario plus the fixed Cap2; for
    ''' example Cap1 2, SueldoDiario 300, Cap2 50 gives 650. When not captured, the previous Total
    ''' is kept and still added to PGR1.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_07_NivelacionPuesto, but at twice the daily wage: Cap1 1.5, SueldoDiario 300,
    ''' Cap2 0 gives 900.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works in two passes. The first merges records into one accumulator per week, and the second
    ''' splits each week's hours and posts pay and exempt amounts into concepts 10, 11, 17 and 18.
    ''' Being Overridable, it can be replaced in a derived class. It exits at once when no record
    ''' collection is given.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                  , ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing = True Then Exit Function
        Try

            With mPERIODO
                With mCONCEPTOS
                    ' Only the Totals of 10, EX10 and 11 are zeroed. Cap1 and Exento of 10, and
                    ' all of 17, EX17, 18 and EX18, receive += below, so they build on what they
                    ' held before this call.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    ' sem carries the exempt amount already granted. It spans all weeks and is
                    ' shared by SUB_HORAS_EXTRAS_DOBLES_P_, SUB_FESTIVO_ and SUB_DESCANSO_, each
                    ' of which checks it against its own cap.
                    Dim sem As Double = 0
                    Dim NewConsult As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim SemanaActual As Integer
                    Dim TempTiempoExtra As CLS_TIEMPoEXTRA
                    For Each ConsultE As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                        ' SemanaActual starts at 0. A new accumulator, keyed by the week number as
                        ' text, is made whenever Semana differs from the previous record;
                        ' otherwise the one for that week is fetched back from NewConsult. Records
                        ' of one week therefore merge only when they arrive one after another.
                        If ConsultE.Semana <> SemanaActual Then
                            TempTiempoExtra = New CLS_TIEMPoEXTRA
                            TempTiempoExtra.ClaveConcepto = ConsultE.Semana.ToString
                        Else
                            TempTiempoExtra = NewConsult.Item(ConsultE.Semana.ToString)
                        End If

                        ' Every counter of the record is summed into the week's accumulator. The
                        ' period key and week number then take the last record's values.
                        With TempTiempoExtra
                            .DescansoActuales += ConsultE.DescansoActuales
                            .DescansoAnteriores += ConsultE.DescansoAnteriores
                            .DescansoTotal += ConsultE.DescansoTotal
                            .FestivoActual += ConsultE.FestivoActual
                            .FestivoAnteriores += ConsultE.FestivoAnteriores
                            .FestivoTotal += ConsultE.FestivoTotal
                            .HorasExtraActuales += ConsultE.HorasExtraActuales
                            .HorasExtraAnteriores += ConsultE.HorasExtraAnteriores
                            .HorasExtraTotales += ConsultE.HorasExtraTotales
                        End With
                        TempTiempoExtra.ClavePeriodo = ConsultE.ClavePeriodo
                        TempTiempoExtra.Semana = ConsultE.Semana
                        NewConsult.Add(TempTiempoExtra)
                        SemanaActual = ConsultE.Semana
                    Next
                    ' Each iteration handles one grouped week. sem is the exempt amount already
                    ' used; it is passed to each helper and takes each returned element 3 when larger.
                    For Each ConsultE As CLS_TIEMPoEXTRA In NewConsult
                        ' With Factor 1, the weekly limit on doubled hours is 9. Factor also goes
                        ' to the doubled-hours and SUB_DESCANSO_ helpers as nExentos.
                        Dim Factor As Double = 1
                        Dim HorasMaximas As Integer = CInt(9 * Factor)
                        With ConsultE
                            ' Hours up to the limit count as doubles and the rest as triples: 12
                            ' actual hours give 9 doubles and 3 triples, and 6 give 6 and 0.
                            .HorasExtraDobles += IIf(ConsultE.HorasExtraActuales >= HorasMaximas, HorasMaximas, ConsultE.HorasExtraActuales)
                            .HorasExtraTriples += IIf(ConsultE.HorasExtraActuales >= HorasMaximas, (ConsultE.HorasExtraActuales - HorasMaximas), 0)
                        End With
                        ' Posting runs only when IsSemanaTrunca of TempTiempoExtra is False.
                        ' TempTiempoExtra is the accumulator last touched by the grouping pass.
                        If TempTiempoExtra.IsSemanaTrunca = False Then
                            ' In the result, element 0 is the pay, 1 the exempt part, 2 the part
                            ' added to PGR1, and 3 the new running exempt total. nExentos is
                            ' CInt(Factor), so the cap is five times the GetSalarioMinimo_ value.
                            Dim val() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, ConsultE.HorasExtraDobles, 0, CInt(Factor), sem)
                            With mCONCEPTOS
                                ' Gravado of 10 is recomputed from its running Total and Exento
                                ' after each week, while PGR1 receives only element 2.
                                .Item("10").Cap1 += ConsultE.HorasExtraDobles
                                .Item("10").Total += val(0)
                                .Item("EX10").Total += val(1)
                                .Item("PGR1").Total += val(2)
                                .Item("10").Exento += val(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End With
                            ' Math.Max keeps sem from shrinking. Each helper returns in element 3
                            ' either AcumEx plus its own exempt part, or its cap.
                            sem = Math.Max(sem, val(3))
                            ' Tripled hours carry no exemption: the whole amount goes to concept
                            ' 11 and to PGR1, and Exento stays 0.
                            Dim val2() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, ConsultE.HorasExtraTriples)
                            With mCONCEPTOS
                                .Item("11").Cap1 += ConsultE.HorasExtraTriples
                                .Item("11").Total += val2(0)
                                .Item("PGR1").Total += val2(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            End With
                            ' SUB_FESTIVO_ works out its own cap from FestivoActual, so the Factor
                            ' passed here is replaced inside it.
                            Dim val5() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, ConsultE.FestivoActual, 0, Factor, sem)
                            With mCONCEPTOS
                                .Item("17").Cap1 += ConsultE.FestivoActual
                                .Item("17").Total += val5(0)
                                .Item("EX17").Total += val5(1)
                                .Item("PGR1").Total += val5(2)
                                .Item("17").Exento += val5(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End With
                            sem = Math.Max(sem, val5(3))
                            ' SUB_DESCANSO_ amounts are posted the same way, into 18 and EX18,
                            ' using the same shared sem.
                            Dim val3() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, ConsultE.DescansoActuales, 0, Factor, sem)
                            With mCONCEPTOS
                                .Item("18").Cap1 += ConsultE.DescansoActuales
                                .Item("18").Total += val3(0)
                                .Item("EX18").Total += val3(1)
                                .Item("PGR1").Total += val3(2)
                                .Item("18").Exento += val3(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            End With
                            sem = Math.Max(sem, val3(3))
                        End If
                    Next
                    ' The exempt totals gathered in EX10, EX17 and EX18 go to EXEN once, after
                    ' every week has been posted.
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
    ''' Prices each hour at three times one eighth of SueldoDiario: SueldoDiario 400 and 3 hours
    ''' give 50 * 3 * 3 = 450 in elements 0 and 2. All elements stay 0 when Horas is not positive.
    ''' Elements 1 and 3 are always 0, so the caller's running exempt total is untouched. The array
    ''' has four elements, indexes 0 to 3.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal Horas As Double) As Double()
        Dim DatoTipoControl(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    DatoTipoControl(0) = (.SueldoDiario / 8) * 3 * Horas
                    DatoTipoControl(2) = DatoTipoControl(0)
                    DatoTipoControl(2) = DatoTipoControl(0)
                End If
            End With
            SUB_HORAS_EXTRAS_TRIPLES_01_ = DatoTipoControl
        Catch ex As Exception
            ' After a caught exception the function returns Nothing, as the other helpers do, and
            ' the caller's indexing of that result then fails inside the caller's own Try.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices doubled hours at SueldoDiario / 8 * 2 per hour and splits the pay into exempt and
    ''' taxable parts under the cap Exento2 = Limite * 5 * nExentos, with Limite taken from
    ''' GetSalarioMinimo_. MontoAnterior is not read. The result has five elements, and index 4 is
    ''' never set; every element is 0 when Horas is not positive.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal Horas As Double _
                                               , ByVal MontoAnterior As Double _
                                               , ByVal nExentos As Integer _
                                               , ByVal AcumEx As Double) As Double()
        Try
            Dim Limite As Double
            Dim Exento2 As Double
            Dim DatoTipoControl(4) As Double
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Limite = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Exento2 = Limite * 5 * nExentos
                        DatoTipoControl(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas

                        ' There are three cases. If SueldoDiario is at or below Limite, the whole
                        ' pay is exempt and element 2 stays 0. Otherwise half is exempt when that
                        ' half fits under Exento2, and if it does not, exactly Exento2 is exempt
                        ' and the rest is taxable. Example: Limite 200, SueldoDiario 400, 9 hours
                        ' and nExentos 1 give Exento2 1000 and pay 900, so 450 is exempt and 450
                        ' taxable.
                        If mTRABAJADOR.SueldoDiario <= Limite Then
                            DatoTipoControl(1) = DatoTipoControl(0)
                            DatoTipoControl(3) = DatoTipoControl(0)
                        ElseIf (DatoTipoControl(0) / 2 <= Exento2) Then
                            DatoTipoControl(1) = DatoTipoControl(0) / 2
                            DatoTipoControl(2) = DatoTipoControl(0) / 2
                            DatoTipoControl(3) = DatoTipoControl(0) / 2
                        Else
                            DatoTipoControl(1) = Exento2
                            DatoTipoControl(2) = DatoTipoControl(0) - Exento2
                            DatoTipoControl(3) = Exento2
                        End If
                        ' Applies the cap across calls, with AcumEx being the exempt amount
                        ' already granted. Continuing the example, AcumEx 0 gives element 3 = 450
                        ' and AcumEx 450 gives 900. With AcumEx 900 the sum exceeds 1000, so
                        ' element 1 drops to 100 and element 3 becomes 1000. A negative remainder
                        ' is clamped to 0, and element 2 is not changed by this step.
                        If AcumEx + DatoTipoControl(3) > Exento2 Then
                            DatoTipoControl(1) = Exento2 - AcumEx
                            If DatoTipoControl(1) < 0 Then DatoTipoControl(1) = 0
                            DatoTipoControl(3) = Exento2
                        Else
                            DatoTipoControl(3) = AcumEx + DatoTipoControl(3)
                        End If
                    End If
                End With
            End With
            SUB_HORAS_EXTRAS_DOBLES_P_ = DatoTipoControl
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split and running-cap step as SUB_HORAS_EXTRAS_DOBLES_P_, but the pay is SueldoDiario *
    ''' 2 per unit of Dias, and nExentos arrives as a Double. Example: SueldoDiario 400, Dias 1,
    ''' Limite 200 and nExentos 1 give pay 800 and cap 1000, so 400 is exempt and 400 taxable before
    ''' the running-cap step.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                             , ByVal mPERIODO As CLS_PERIODO _
                             , ByVal Dias As Double _
                             , ByVal MontoAnterior As Double _
                             , ByVal nExentos As Double _
                             , ByVal AcumEx As Double) As Double()
        Try
            Dim Limite As Double
            Dim Exento2 As Double
            Dim DatoTipoControl(4) As Double
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Limite = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Exento2 = Limite * 5 * nExentos
                        DatoTipoControl(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= Limite Then
                            DatoTipoControl(1) = DatoTipoControl(0)
                            DatoTipoControl(3) = DatoTipoControl(0)
                        ElseIf (DatoTipoControl(0) / 2 <= Exento2) Then
                            DatoTipoControl(1) = DatoTipoControl(0) / 2
                            DatoTipoControl(2) = DatoTipoControl(0) / 2
                            DatoTipoControl(3) = DatoTipoControl(0) / 2
                        Else
                            DatoTipoControl(1) = Exento2
                            DatoTipoControl(2) = DatoTipoControl(0) - Exento2
                            DatoTipoControl(3) = Exento2
                        End If
                        If AcumEx + DatoTipoControl(3) > Exento2 Then
                            DatoTipoControl(1) = Exento2 - AcumEx
                            If DatoTipoControl(1) < 0 Then DatoTipoControl(1) = 0
                            DatoTipoControl(3) = Exento2
                        Else
                            DatoTipoControl(3) = AcumEx + DatoTipoControl(3)
                        End If
                    End If
                End With
            End With
            SUB_DESCANSO_ = DatoTipoControl
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except that the nExentos argument is overwritten before use.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal Dias As Double _
                            , ByVal MontoAnterior As Double _
                            , ByVal nExentos As Double _
                            , ByVal AcumEx As Double) As Double()
        Try
            Dim Limite As Double
            Dim Exento2 As Double
            Dim DatoTipoControl(4) As Double
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Limite = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' nExentos becomes Dias rounded up to a whole number, so 1.5 gives 2 and 2
                        ' gives 2. The cap therefore grows by Limite * 5 for each started unit;
                        ' with Limite 200 and Dias 1.5, Exento2 is 2000. Dias is widened to
                        ' Decimal for Truncate.
                        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        Exento2 = Limite * 5 * nExentos
                        DatoTipoControl(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= Limite Then
                            DatoTipoControl(1) = DatoTipoControl(0)
                            DatoTipoControl(3) = DatoTipoControl(0)
                        ElseIf (DatoTipoControl(0) / 2 <= Exento2) Then
                            DatoTipoControl(1) = DatoTipoControl(0) / 2
                            DatoTipoControl(2) = DatoTipoControl(0) / 2
                            DatoTipoControl(3) = DatoTipoControl(0) / 2
                        Else
                            DatoTipoControl(1) = Exento2
                            DatoTipoControl(2) = DatoTipoControl(0) - Exento2
                            DatoTipoControl(3) = Exento2
                        End If
                        If AcumEx + DatoTipoControl(3) > Exento2 Then
                            DatoTipoControl(1) = Exento2 - AcumEx
                            If DatoTipoControl(1) < 0 Then DatoTipoControl(1) = 0
                            DatoTipoControl(3) = Exento2
                        Else
                            DatoTipoControl(3) = AcumEx + DatoTipoControl(3)
                        End If
                    End If
                End With
            End With
            SUB_FESTIVO_ = DatoTipoControl
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Horas dobles sin validar con la ley
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                   , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' When captured, Cap1 is copied straight into Total of concept 10A, with no hour pricing
        ' and no exemption. When not captured, the previous Total is kept and still added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado = True Then
                    .Item("10A").Total = .Item("10A").Cap1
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
    ''' Anticipo sobre el sueldo
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total is Cap1 times SueldoDiario when Cap1 is nonzero, and Cap2 is then always added:
        ' Cap1 3, SueldoDiario 250, Cap2 100 gives 850. With Cap1 0, the prior Total is kept and
        ' Cap2 is added onto it.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("12").Cap1 <> Nothing Then .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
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

    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same rule as p_12_ANTICIPO_SUELDO_, applied to concept 13, and fully taxable.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("13").Cap1 <> Nothing Then .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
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

    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cap1 is the taxable part and Cap2 the exempt part, and Total is their sum. Here PGR1
        ' gets only the taxable part and EXEN the exempt part, and Gravado is assigned directly.
        ' Example: Cap1 1000, Cap2 300 gives Total 1300, PGR1 +1000 and EXEN +300.
        Try
            With mCONCEPTOS
                Dim CantidadExenta As Double
                Dim CantidadGravada As Double

                If .Item("14").Cap1 <> Nothing Then CantidadGravada = .Item("14").Cap1
                If .Item("14").Cap2 <> Nothing Then CantidadExenta = .Item("14").Cap2

                .Item("14").Total = CantidadGravada + CantidadExenta
                .Item("PGR1").Total += CantidadGravada
                .Item("EXEN").Total += CantidadExenta

                .Item("14").Exento = CantidadExenta
                .Item("14").Gravado = CantidadGravada
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total is Cap1 times twice SueldoDiario, plus Cap2. Capturado only matters when Cap1 is
        ' 0, and both branches then give 0 before Cap2 is added. Example: Cap1 1, SueldoDiario
        ' 300, Cap2 50 gives 650.
        Try
            With mCONCEPTOS
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> Nothing Then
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

    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same rule as p_12_ANTICIPO_SUELDO_, applied to concept 16.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Cap1 <> Nothing Then .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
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

    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
     , ByVal mPERIODO As CLS_PERIODO _
     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total is always overwritten with Cap1, whether or not it was captured, and is fully
        ' taxable.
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
    ''' Same as p_16A_EVENTOS_, applied to concept 16B.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
     , ByVal mPERIODO As CLS_PERIODO _
     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Pays Cap1 at twice SueldoDiario plus Cap2 and adds the full Total to PGR1. Half of Total is
    ''' exempt up to a cap built from the GetSalarioMinimo_ value SM: 5 * SM when Cap1 is below 2,
    ''' else 10 * SM.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SM As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        SM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                        .Item("PGR1").Total += .Item("17").Total
                        .Item("17").Exento = 0

                        ' Example with SM 100, SueldoDiario 800, Cap1 1 and Cap2 0: Total is 1600,
                        ' and half of it, 800, exceeds 500, so Exento is 500 and Gravado 1100.
                        ' With Cap1 3, Total is 4800, and half of it, 2400, exceeds 1000, so
                        ' Exento is 1000.
                        If .Item("17").Cap1 < 2 Then
                            If (.Item("17").Total / 2) > (SM * 5) Then
                                .Item("17").Exento = (SM * 5)
                            Else
                                .Item("17").Exento = (.Item("17").Total / 2)
                            End If
                        Else
                            If (.Item("17").Total / 2) > (SM * 10) Then
                                .Item("17").Exento = (SM * 10)
                            Else
                                .Item("17").Exento = (.Item("17").Total / 2)
                            End If
                        End If
                        ' EX17 is assigned rather than added to, which replaces any earlier value.
                        ' EXEN is not updated here.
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
    ''' Same rule as p_17_FESTIVOTRABAJADO_, applied to concept 18 and EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SM As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        SM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                        .Item("PGR1").Total += .Item("18").Total
                        .Item("18").Exento = 0

                        If .Item("18").Cap1 < 2 Then
                            If (.Item("18").Total / 2) > (SM * 5) Then
                                .Item("18").Exento = (SM * 5)
                            Else
                                .Item("18").Exento = (.Item("18").Total / 2)
                            End If
                        Else
                            If (.Item("18").Total / 2) > (SM * 10) Then
                                .Item("18").Exento = (SM * 10)
                            Else
                                .Item("18").Exento = (.Item("18").Total / 2)
                            End If
                        End If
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
