' Computes payroll earning concepts for one worker and period into a shared concepts collection
' keyed by concept code. Each public method reads the captured inputs of its concept (Capturado,
' Cap1 to Cap3), sets Total, adds the taxable part to the running PGR1 total and splits the amount
' into Exento and Gravado. Because PGR1 and EXEN are only added to, each method should run once
' per calculation, and p_04A needs the DVIG and SEPD totals computed before it. The overtime
' method merges time entries per week and hands each week to private helpers that return amount,
' exempt, taxable and accumulated exempt values, passing a shared exemption accumulator from one
' call to the next so the exempt share is capped. Errors are shown in a message box and swallowed,
' leaving any partial updates in place.
Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured 04A amount is used as is. Otherwise the amount is derived only for workers whose
    ''' CategoriaFactor starts with S, whose contract type is EVENTUAL and whose job key is in the
    ''' list. In every other case Total keeps whatever value it already held, and all of it is
    ''' taxable.
    ''' </summary>
    Public Function p_04A_DESPENSA_CONTRATO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("04A").Capturado = True Then
                    .Item("04A").Total = .Item("04A").Cap1
                Else
                    With mTRABAJADOR
                        If Mid(.CategoriaFactor, 1, 1) = "S" Then
                            'obtener informacion del trabajador       'se agrego 23/01/09
                            Call .GetTrabajadorDatosInfonavit()
                            If .TipoContratacion.Trim = "EVENTUAL" Then
                                ' The key is matched against whole comma-separated entries of the
                                ' list, so a fragment of an entry or an empty key does not match.
                                If InStr(",0627,0627A,0627B,0627C,0627D,0627E,0627F,0636,0636A,0636B,0636C,0636D,0636E,0636F,0636G,0617,0617A,0617B,0617C,0617D,0617E,0617F,0617G,0617H,", "," & .ClavePuesto.Trim & ",") > 0 Then
                                    ' Example: DVIG 100 and SEPD 50 give 150 × 9.863013698630137 =
                                    ' 1479.45. Both totals must already be computed when this
                                    ' method runs.
                                    mCONCEPTOS.Item("04A").Total = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total) * 9.863013698630137
                                End If
                            End If
                        End If
                    End With
                End If
                ' Runs on every path, so PGR1 receives the amount whether it was captured, derived
                ' or left over. Exento is forced to 0, which makes Gravado equal Total.
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending days come from one of two sources. The first is a captured count. The second applies
    ''' to a worker with no earnings in the previous period whose last movement, A or R, fell inside
    ''' that period; the days run from that movement to the start of this period. Days are
    ''' multiplied by 1.1666 when the period category starts with S, and the pay is days ×
    ''' SueldoDiario.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim DiasPend As Double
        Try
            With mCONCEPTOS
                ' Both totals are zeroed first, so when neither branch applies 0 is added to PGR1
                ' instead of an amount held over.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado = True Then
                    If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        ' Example: 6 captured days in an S period become 6.9996 days, which pay
                        ' 2099.88 at a daily wage of 300.
                        DiasPend = .Item("DPEND").Cap1 * 1.1666
                    Else
                        DiasPend = .Item("DPEND").Cap1
                    End If
                    .Item("DPEND").Total = DiasPend
                    .Item("05").Cap1 = DiasPend
                    .Item("05").Total = (DiasPend * mTRABAJADOR.SueldoDiario)
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' DayOfYear counts whole days here. Example: a last movement on the 10th
                        ' and a period start on the 15th of the same month give 5 days, or 5.833
                        ' in an S period.
                        DiasPend = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            DiasPend = DiasPend * 1.1666
                        End If
                        .Item("DPEND").Total = DiasPend
                        .Item("05").Cap1 = DiasPend
                        .Item("05").Total = (DiasPend * mTRABAJADOR.SueldoDiario)
                    End If
                End If
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    Public Function P_05A_DESC_FESTIVO_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' A captured 05A amount becomes Total. If nothing is captured, Total keeps its
                ' existing value. All of it is taxable.
                If .Item("05A").Capturado = True Then
                    .Item("05A").Total = .Item("05A").Cap1
                End If
                .Item("PGR1").Total += .Item("05A").Total
                .Item("05A").Exento = 0
                .Item("05A").Gravado = .Item("05A").Total - .Item("05A").Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("P_05A_DESC_FESTIVO_VAC : " & ex.Message)
        End Try
    End Function

    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' The first non-zero of Cap1, Cap2 and Cap3 wins. Example: Cap1 0, Cap2 250 and
                ' Cap3 90 give 250. If all three are zero, Total is left unchanged.
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function

    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Cap1 is a number of days paid at SueldoDiario and Cap2 is a flat amount.
                ' Example: 2 days at 300 plus 100 give 700. If nothing is captured, Total keeps
                ' its prior value.
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function

    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then
                    ' Each Cap1 unit pays twice the daily wage. Example: Cap1 2 at a wage of 300
                    ' with Cap2 0 gives 1200.
                    .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Merges the time-extra entries by week, then for each week computes concepts 10, 11, 17 and
    ''' 18, adding amounts, exempt parts and taxable parts into the collection. AcumExentosDobles is
    ''' shared across concepts 10, 17 and 18 and across weeks, so the order of the helper calls
    ''' decides how much of each amount can still be exempt.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' A Nothing collection ends the method before any total is touched; like every other path,
        ' it returns Nothing.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Only the Total of 10, EX10 and 11 is zeroed. Every other field updated
                    ' below, including Cap1, Exento and the 17, 18, EX17 and EX18 totals, is added
                    ' onto its existing value.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    Dim AcumExentosDobles As Double = 0
                    Dim col As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim Pasada As Integer
                    Dim i As CLS_TIEMPoEXTRA
                    Dim i_TIEMPOEXTRA As CLS_TIEMPoEXTRA

                    ' Each entry is merged only with the one just before it: a new weekly object
                    ' starts whenever Semana differs from the previous entry's. Entries must
                    ' therefore arrive ordered by week for each week to end up in a single object.
                    For Each i In mCONCEPTOSHrs
                        If i.Semana <> Pasada Then
                            i_TIEMPOEXTRA = New CLS_TIEMPoEXTRA
                            i_TIEMPOEXTRA.ClaveConcepto = i.Semana.ToString
                        Else
                            ' For the same week as the previous entry, the object already built
                            ' for that week is fetched by its week number text and summed into.
                            i_TIEMPOEXTRA = col(i.Semana.ToString)
                        End If
                        With i_TIEMPOEXTRA
                            .DescansoActuales += i.DescansoActuales
                            .DescansoAnteriores += i.DescansoAnteriores
                            .DescansoTotal += i.DescansoTotal

                            .FestivoActual += i.FestivoActual
                            .FestivoAnteriores += i.FestivoAnteriores
                            .FestivoTotal += i.FestivoTotal

                            .HorasExtraActuales += i.HorasExtraActuales
                            .HorasExtraAnteriores += i.HorasExtraAnteriores
                            .HorasExtraTotales += i.HorasExtraTotales

                            ' The merged week keeps the ClavePeriodo and Semana of the last entry
                            ' added to it.
                            .ClavePeriodo = i.ClavePeriodo
                            .Semana = i.Semana
                        End With
                        col.Add(i_TIEMPOEXTRA)
                        Pasada = i.Semana
                    Next

                    Dim NUM_EXENT As Integer
                    Dim Num_domingos As Double
                    Dim HorasExtra10 As Double()
                    Dim HorasExtraTriples01 As Double()
                    Dim FESTIVO As Double()
                    Dim DESCANSO As Double()


                    For Each i In col
                        Num_domingos = 1
                        ' Num_domingos is always 1 here, so the exempt limit passed to the 10 and
                        ' 18 helpers is five minimum wages per week.
                        NUM_EXENT = 9 * Num_domingos
                        ' Only the current hours are paid as double overtime.
                        i.HorasExtraDobles = i.HorasExtraActuales

                        If i_TIEMPOEXTRA.IsSemanaTrunca = False Then
                            '_____________________________________________________________________________________________
                            'P10
                            '_____________________________________________________________________________________________
                            HorasExtra10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, i.HorasExtraDobles, 0, CInt(Num_domingos), AcumExentosDobles)

                            .Item("10").Cap1 += i.HorasExtraDobles
                            .Item("10").Total += HorasExtra10(0)
                            .Item("EX10").Total += HorasExtra10(1)
                            .Item("PGR1").Total += HorasExtra10(2)
                            .Item("10").Exento += HorasExtra10(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            AcumExentosDobles += HorasExtra10(3)

                            '_____________________________________________________________________________________________
                            'P11
                            '_____________________________________________________________________________________________
                            HorasExtraTriples01 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, i.HorasExtraTriples)

                            .Item("11").Cap1 += i.HorasExtraTriples
                            .Item("11").Total += HorasExtraTriples01(0)
                            .Item("PGR1").Total += HorasExtraTriples01(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            '_____________________________________________________________________________________________
                            'P17 FESTIVO
                            '_____________________________________________________________________________________________
                            FESTIVO = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, i.FestivoActual, 0, Num_domingos, AcumExentosDobles)

                            .Item("17").Cap1 += i.FestivoActual
                            .Item("17").Total += FESTIVO(0)
                            .Item("EX17").Total += FESTIVO(1)
                            .Item("PGR1").Total += FESTIVO(2)
                            .Item("17").Exento += FESTIVO(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            AcumExentosDobles += FESTIVO(3)

                            '_____________________________________________________________________________________________
                            'P18 DESCANSO
                            '_____________________________________________________________________________________________
                            DESCANSO = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, i.DescansoActuales, 0, Num_domingos, AcumExentosDobles)

                            .Item("18").Cap1 += i.DescansoActuales
                            .Item("18").Total += DESCANSO(0)
                            .Item("EX18").Total += DESCANSO(1)
                            .Item("PGR1").Total += DESCANSO(2)
                            .Item("18").Exento += DESCANSO(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            AcumExentosDobles += DESCANSO(3)

                            '_____________________________________________________________________________________________
                        End If
                    Next
                    ' EX10, EX17 and EX18 are added to EXEN once, after all weeks, so each call
                    ' adds their full current totals.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total


                End With
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            Exit Function
        End Try
    End Function


    ''' <summary>
    ''' Pays each hour at three eighths of SueldoDiario. Example: a wage of 240 and 4 hours give 30
    ''' × 3 × 4 = 360. For zero or negative hours, all four slots stay 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim ArrReturn(0 To 3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ArrReturn(0) = (.SueldoDiario / 8) * 3 * Horas
                    ArrReturn(2) = ArrReturn(0)
                    ArrReturn(2) = ArrReturn(0)
                End If
                Return ArrReturn
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' The amount is the daily wage divided by 8, doubled, times Horas. The exempt part is then
    ''' clamped so that the running exempt total AcumEx never passes Exentos, which is SalarioMin ×
    ''' 5 × nExentos.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim SalarioMin, Exentos As Double
        Dim ArrReturn(0 To 4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    SalarioMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Example: a minimum wage of 100 and nExentos 1 give a limit of 500.
                    Exentos = SalarioMin * 5 * nExentos

                    ArrReturn(0) = (.SueldoDiario / 8) * 2 * Horas
                    ' At or below the minimum wage the whole amount is exempt. Otherwise half is
                    ' exempt, up to the limit. Example: a wage of 400 for 10 hours gives 1000, with
                    ' 500 exempt and 500 taxable.
                    If .SueldoDiario <= SalarioMin Then
                        ArrReturn(1) = ArrReturn(0)
                        ArrReturn(3) = ArrReturn(0)
                    Else
                        If ArrReturn(0) / 2 <= Exentos Then
                            ArrReturn(1) = ArrReturn(0) / 2
                            ArrReturn(2) = ArrReturn(0) / 2
                            ArrReturn(3) = ArrReturn(0) / 2
                        Else
                            ArrReturn(1) = Exentos
                            ArrReturn(2) = ArrReturn(0) - Exentos
                            ArrReturn(3) = Exentos
                        End If
                    End If

                    ' Example with a limit of 500: 12 hours at a wage of 400 give 1200, half is
                    ' 600, so 500 is exempt and 700 taxable. With AcumEx 200 the sum 700 passes
                    ' 500, so the exempt part drops to 300 and [3] becomes 500. With AcumEx 0, [3]
                    ' is 500.
                    If AcumEx + ArrReturn(3) > Exentos Then
                        ArrReturn(1) = Exentos - AcumEx
                        ' Once the limit is already used up, the difference is negative and is
                        ' floored to 0.
                        If ArrReturn(1) < 0 Then ArrReturn(1) = 0
                        ArrReturn(3) = Exentos
                    Else
                        ArrReturn(3) = AcumEx + ArrReturn(3)
                    End If
                End If
                Return ArrReturn
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Uses the same exemption split and cap as SUB_HORAS_EXTRAS_DOBLES_P_, but the amount is
    ''' SueldoDiario × Dias at single pay. Example: a wage of 300 and 2 days give 600. With a
    ''' minimum wage of 100 and nExentos 1 the limit is 500; half the amount is 300, so 300 is
    ''' exempt and 300 taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim SalarioMin, Exentos As Double
        Dim ArrReturn(0 To 4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    SalarioMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Exentos = SalarioMin * 5 * nExentos

                    ArrReturn(0) = .SueldoDiario * Dias
                    If .SueldoDiario <= SalarioMin Then
                        ArrReturn(1) = ArrReturn(0)
                        ArrReturn(3) = ArrReturn(0)
                    Else
                        If ArrReturn(0) / 2 <= Exentos Then
                            ArrReturn(1) = ArrReturn(0) / 2
                            ArrReturn(2) = ArrReturn(0) / 2
                            ArrReturn(3) = ArrReturn(0) / 2
                        Else
                            ArrReturn(1) = Exentos
                            ArrReturn(2) = ArrReturn(0) - Exentos
                            ArrReturn(3) = Exentos
                        End If
                    End If

                    If AcumEx + ArrReturn(3) > Exentos Then
                        ArrReturn(1) = Exentos - AcumEx
                        If ArrReturn(1) < 0 Then ArrReturn(1) = 0
                        ArrReturn(3) = Exentos
                    Else
                        ArrReturn(3) = AcumEx + ArrReturn(3)
                    End If
                End If
                Return ArrReturn
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Pays SueldoDiario × Dias × 2 and splits it like the other helpers. The limit, however, uses
    ''' the days rounded up instead of the nExentos argument.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim SalarioMin, Exentos As Double
        Dim ArrReturn(0 To 4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    SalarioMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Rounds Dias up to a whole count: 1.5 gives 2 and 2 stays 2. Example: a
                    ' minimum wage of 100 and 1.5 days give a limit of 1000. At a wage of 300 the
                    ' amount is 900 and half is 450, so 450 is exempt.
                    nExentos = IIf((Dias - Fix(CDec(Dias))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                    Exentos = SalarioMin * 5 * nExentos

                    ArrReturn(0) = .SueldoDiario * Dias * 2
                    If .SueldoDiario <= SalarioMin Then
                        ArrReturn(1) = ArrReturn(0)
                        ArrReturn(3) = ArrReturn(0)
                    Else
                        If ArrReturn(0) / 2 <= Exentos Then
                            ArrReturn(1) = ArrReturn(0) / 2
                            ArrReturn(2) = ArrReturn(0) / 2
                            ArrReturn(3) = ArrReturn(0) / 2
                        Else
                            ArrReturn(1) = Exentos
                            ArrReturn(2) = ArrReturn(0) - Exentos
                            ArrReturn(3) = Exentos
                        End If
                    End If

                    If AcumEx + ArrReturn(3) > Exentos Then
                        ArrReturn(1) = Exentos - AcumEx
                        If ArrReturn(1) < 0 Then ArrReturn(1) = 0
                        ArrReturn(3) = Exentos
                    Else
                        ArrReturn(3) = AcumEx + ArrReturn(3)
                    End If
                End If
                Return ArrReturn
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    'p_10A_HorasDobles
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' A captured 10A amount becomes Total; otherwise the prior value stays. All of it
                ' is taxable.
                If .Item("10A").Capturado = True Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Pays Cap1 days at SueldoDiario plus the flat Cap2. Example: 3 days at 300 plus
                ' 50 give 950. When Cap1 is zero, Total is not reset, so Cap2 is added to whatever
                ' it already held.
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                .Item("12").Total += .Item("12").Cap2
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    'P12A_BONOS_EJECT_2006
    Public Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' A captured 12A amount becomes Total; otherwise the prior value stays. All of it
                ' is taxable.
                If .Item("12A").Capturado = True Then
                    .Item("12A").Total = .Item("12A").Cap1
                End If
                .Item("PGR1").Total += .Item("12A").Total
                .Item("12A").Exento = 0
                .Item("12A").Gravado = .Item("12A").Total - .Item("12A").Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try
    End Function

    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Uses the same rule as concept 12: Cap1 days at the daily wage plus Cap2, with
                ' Total left unreset when Cap1 is zero.
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                .Item("13").Total += .Item("13").Cap2
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim Exentos, Gravado As Double
            With mCONCEPTOS
                ' Cap1 is the taxable part and Cap2 the exempt part; both default to 0. Example:
                ' 1000 and 200 give a Total of 1200, with 1000 going to PGR1 and 200 to EXEN.
                If .Item("14").Cap1 <> 0 Then
                    Gravado = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    Exentos = .Item("14").Cap2
                End If
                .Item("14").Total = Gravado + Exentos
                .Item("PGR1").Total += Gravado
                .Item("EXEN").Total += Exentos
                .Item("14").Exento = Exentos
                .Item("14").Gravado = Gravado
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Whether captured or not, Total ends as Cap1 × SueldoDiario, which is 0 when Cap1
                ' is 0, and then Cap2 is added. Example: Cap1 0 and Cap2 80 give 80.
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
            Exit Function
        Catch ex As Exception
            ' Any exception is shown and swallowed. The method returns Nothing, and updates made
            ' before the failure stay in the collection.
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function


End Class
