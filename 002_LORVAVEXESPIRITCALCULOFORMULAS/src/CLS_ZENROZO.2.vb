' Computes overtime, holiday-worked, rest-day-worked, double-shift and meal-voucher pay for one
' worker in one period. Each result goes into entries of the concept collection under codes such
' as "10", "11", "17", "18", "12" and "15", with their Total, Exento and Gravado fields and the
' EX-prefixed exempt totals. p_10_HORAS_EXTRAS_ merges the time records by week and splits hours
' into double and triple. It then passes each week through the private helpers, which return
' arrays of total, exempt, taxed and running exempt amounts. One exempt budget per week is drawn
' down in a fixed order: double hours, then holidays, then rest days. Each method catches its own
' errors and shows them in a message box instead of rethrowing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_ZENROZO : Implements I_FORMULARIO
    ''' <summary>
    ''' Calculates concepts 10 (double hours), 11 (triple hours), 17 (holiday) and 18 (rest day),
    ''' plus their exempt totals, from the worker's time records. Any exception, including one from
    ''' indexing a helper's result, is shown in a message box and ends the calculation partway
    ''' through.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time records the method returns before touching any concept, so totals from an
        ' earlier run stay as they were.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Dim i, semanaactual, semana, nExentos As Integer
        Dim OBJ_TIEMPOEXTRA As CLS_TIEMPoEXTRA = Nothing
        Dim OBJ_HORAS As CLS_TIEMPoEXTRA

        Dim AcumEx, SalarioMinimo, MontoExentoDoble, MontoExento, DiasA As Double
        Dim MY_HORASEXTRA_DOBLE(), MY_HORASEXTRA_TRIPLES() As Double
        Dim MY_DESCANSO() As Double
        Dim MY_FESTIVO() As Double

        With mPERIODO
            With mTRABAJADOR
                With mCONCEPTOS
                    Try
                        ' Only concepts 10, EX10 and 11 are zeroed here; 17, 18, EX17 and EX18 are
                        ' added onto whatever they already hold.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        'Inicia PARA PAGO DOBLE
                        'MONTOS & VARIABLES
                        AcumEx = 0

                        'SUMA HORAS EXTRAS TOTALES
                        ' ARMA COLECCION PARA ORDENAR
                        Dim TIEMPOEXTRA_COLL As New CLS_TIEMPoEXTRA_COLLECTION

                        ' i counts every record read, not every week, and is later passed on as
                        ' DiasA.
                        i = 0
                        ' Records are merged only while consecutive ones share the same Semana, so
                        ' the input must be ordered by week for each week to end up as a single
                        ' entry.
                        For Each OBJ_HORAS In mCONCEPTOSHrs
                            i = i + 1
                            If Not (OBJ_HORAS.Semana = semana) Then
                                OBJ_TIEMPOEXTRA = New CLS_TIEMPoEXTRA
                                OBJ_TIEMPOEXTRA.ClaveConcepto = OBJ_HORAS.Semana.ToString
                            Else
                                ' Later records of the same week are summed into the object
                                ' already created for that week, fetched by its ClaveConcepto key,
                                ' which is the week number as text.
                                OBJ_TIEMPOEXTRA = TIEMPOEXTRA_COLL.Item(OBJ_HORAS.Semana.ToString)
                            End If

                            With OBJ_TIEMPOEXTRA
                                .DescansoActuales += OBJ_HORAS.DescansoActuales
                                .DescansoAnteriores += OBJ_HORAS.DescansoAnteriores
                                .DescansoTotal += OBJ_HORAS.DescansoTotal
                                .FestivoActual += OBJ_HORAS.FestivoActual
                                .FestivoAnteriores += OBJ_HORAS.FestivoAnteriores
                                .FestivoTotal += OBJ_HORAS.FestivoTotal
                                .HorasExtraActuales += OBJ_HORAS.HorasExtraActuales
                                .HorasExtraAnteriores += OBJ_HORAS.HorasExtraAnteriores
                                .HorasExtraTotales += OBJ_HORAS.HorasExtraTotales
                                .HorasExtra_fijas += OBJ_HORAS.HorasExtra_fijas
                            End With
                            OBJ_TIEMPOEXTRA.ClavePeriodo = OBJ_HORAS.ClavePeriodo
                            OBJ_TIEMPOEXTRA.Semana = OBJ_HORAS.Semana
                            ' Add runs for every record, including ones merged into an object that
                            ' is already in the collection.
                            TIEMPOEXTRA_COLL.Add(OBJ_TIEMPOEXTRA)
                            semana = OBJ_HORAS.Semana
                        Next
                        ' semana is cleared so that the second loop starts with no current week
                        ' and resets AcumEx on its first entry.
                        semana = Nothing

                        ' The GetSalarioMinimo_ value is read once here; each helper reads it
                        ' again for itself.
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' For each weekly entry the exempt budget is reset to five times the
                        ' GetSalarioMinimo_ value. Double hours, then holiday, then rest day draw
                        ' from it in that order, so reordering the three blocks changes which
                        ' concept gets the exempt share.
                        For Each OBJ_HORAS In TIEMPOEXTRA_COLL
                            'POR GRAVAR
                            MontoExentoDoble = SalarioMinimo * 5

                            'PARA PAGO DOBLE
                            If (OBJ_HORAS.Semana <> semana) Then
                                ' AcumEx carries the running exempt amount across the three
                                ' helpers of one week and is cleared only when the week number
                                ' changes.
                                AcumEx = 0 'Acumulado de horas extras exentas
                            End If
                            ' DiasA is the count of entries read in the grouping loop, not a
                            ' number of days. SUB_FESTIVO_ replaces it with its own rounded
                            ' day count.
                            DiasA = i
                            nExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            ' The first 9 extra hours are paid double and any hours above that
                            ' triple. For example, 12 actual hours give 9 double and 3 triple, and
                            ' 7 hours give 7 double and 0 triple.
                            semanaactual = 9
                            'SEPARA DOBLE DE TRIPLES
                            With OBJ_HORAS
                                ' The split is added with += onto HorasExtraDobles and
                                ' HorasExtraTriples of the merged object, which start from
                                ' whatever the grouping loop left in them.
                                .HorasExtraDobles += IIf(OBJ_HORAS.HorasExtraActuales >= semanaactual, semanaactual, OBJ_HORAS.HorasExtraActuales)
                                .HorasExtraTriples += IIf(OBJ_HORAS.HorasExtraActuales >= semanaactual, OBJ_HORAS.HorasExtraActuales - semanaactual, 0)
                            End With

                            ' LLENA CONCEPTOS
                            If Not OBJ_TIEMPOEXTRA.IsSemanaTrunca Then

                                'HORAS EXTRAS DOBLES
                                MY_HORASEXTRA_DOBLE = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR:=mTRABAJADOR, _
                                                                                mPERIODO:=mPERIODO, _
                                                                                Horas:=OBJ_HORAS.HorasExtraDobles, _
                                                                                MontoAnterior:=0, _
                                                                                nExentos:=DiasA, _
                                                                                AcumEx:=AcumEx)

                                ' Cap1 gathers the hours and Total gathers the money. Gravado is
                                ' recalculated each time as Total minus Exento, so it always
                                ' reflects the sums so far.
                                .Item("10").Cap1 += OBJ_HORAS.HorasExtraDobles
                                .Item("10").Total += MY_HORASEXTRA_DOBLE(0)
                                ' Index 3 is the helper's accumulated exempt total. Taking it as
                                ' AcumEx raises the figure the holiday and rest-day helpers
                                ' compare against their caps.
                                If OBJ_HORAS.HorasExtraDobles > 0 Then AcumEx = MY_HORASEXTRA_DOBLE(3)
                                ' Index 1 is the helper's exempt amount for this call, already
                                ' limited by its own cap and by AcumEx.
                                MontoExento = MY_HORASEXTRA_DOBLE(1)

                                ' Exemption is limited to what is left of the week's budget. With
                                ' a budget of 1250 and a helper exempt of 450, 450 is exempted and
                                ' 800 remains. With a helper exempt of 1300, only 1250 is exempted
                                ' and the budget drops to 0.
                                If MontoExento >= MontoExentoDoble Then
                                    .Item("EX10").Total += MontoExentoDoble
                                    .Item("10").Exento += MontoExentoDoble
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    MontoExentoDoble = 0
                                Else
                                    ' When the helper's exempt amount fits within the budget, all
                                    ' of it is taken and the budget is reduced by it, but never
                                    ' below zero.
                                    .Item("EX10").Total += MY_HORASEXTRA_DOBLE(1)
                                    .Item("10").Exento += MY_HORASEXTRA_DOBLE(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    MontoExentoDoble = MontoExentoDoble - MY_HORASEXTRA_DOBLE(1)
                                    MontoExentoDoble = IIf(MontoExentoDoble <= 0, 0, MontoExentoDoble)
                                End If

                                'HORAS EXTRAS TRIPLES
                                MY_HORASEXTRA_TRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, OBJ_HORAS.HorasExtraTriples)
                                ' Triple hours count as fully taxable: Exento is forced to 0, so
                                ' Gravado equals the running Total of concept 11.
                                .Item("11").Cap1 += OBJ_HORAS.HorasExtraTriples
                                .Item("11").Total += MY_HORASEXTRA_TRIPLES(0)
                                ' Triple-hour pay does not draw on MontoExentoDoble or AcumEx.
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                'SE SACA GLOBAL EN RESUMEN 1


                                'FESTIVO TRABAJADO
                                MY_FESTIVO = SUB_FESTIVO_(mTRABAJADOR:=mTRABAJADOR, _
                                                            mPERIODO:=mPERIODO, _
                                                            Dias:=OBJ_HORAS.FestivoActual, _
                                                            MontoAnterior:=0, _
                                                            nExentos:=DiasA, _
                                                            AcumEx:=AcumEx)

                                ' Holiday days are passed as Dias, and SUB_FESTIVO_ pays each day
                                ' at twice the daily wage.
                                .Item("17").Cap1 += OBJ_HORAS.FestivoActual
                                .Item("17").Total += MY_FESTIVO(0)
                                ' AcumEx is taken from the holiday result only when holiday days
                                ' were worked; otherwise it keeps the figure carried over from
                                ' double hours.
                                If OBJ_HORAS.FestivoActual > 0 Then AcumEx = MY_FESTIVO(3)
                                MontoExento = MY_FESTIVO(1)

                                ' When the budget is already used up but concept 17 has a total,
                                ' 0.01 is recorded as exempt and the budget stays at 0, so a
                                ' nonzero exempt value still appears.
                                If MontoExento >= MontoExentoDoble Then
                                    If MontoExentoDoble > 0 Then
                                        .Item("EX17").Total += MontoExentoDoble
                                        .Item("17").Exento += MontoExentoDoble
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoExentoDoble = 0
                                    ElseIf .Item("17").Total <> 0 Then
                                        .Item("EX17").Total += 0.01
                                        .Item("17").Exento += 0.01
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoExentoDoble = 0
                                    End If

                                Else
                                    ' When the helper reports no exempt amount but concept 17 has
                                    ' a total, the same 0.01 is recorded and the budget is set to
                                    ' 0.
                                    If MY_FESTIVO(1) <> 0 Then
                                        .Item("EX17").Total += MY_FESTIVO(1)
                                        .Item("17").Exento += MY_FESTIVO(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoExentoDoble = MontoExentoDoble - MY_FESTIVO(1)
                                        MontoExentoDoble = IIf(MontoExentoDoble <= 0, 0, MontoExentoDoble)
                                    ElseIf .Item("17").Total <> 0 Then
                                        .Item("EX17").Total += 0.01
                                        .Item("17").Exento += 0.01
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoExentoDoble = 0
                                    End If
                                End If


                                'DESCANSO TRABAJADO
                                MY_DESCANSO = SUB_DESCANSO_(mTRABAJADOR:=mTRABAJADOR, _
                                                            mPERIODO:=mPERIODO, _
                                                            Dias:=OBJ_HORAS.DescansoActuales, _
                                                            MontoAnterior:=0, _
                                                            nExentos:=Math.Ceiling(OBJ_HORAS.DescansoActuales), _
                                                            AcumEx:=AcumEx)

                                ' Rest days follow the same budget rules as double hours, without
                                ' the 0.01 step. The nExentos passed in is the number of rest days
                                ' rounded up, for example 1.5 becomes 2.
                                .Item("18").Cap1 += OBJ_HORAS.DescansoActuales
                                .Item("18").Total += MY_DESCANSO(0)
                                ' AcumEx now holds the running exempt total after rest days, which
                                ' the next entry of the same week starts from.
                                If OBJ_HORAS.DescansoActuales > 0 Then AcumEx = MY_DESCANSO(3)
                                MontoExento = MY_DESCANSO(1)

                                ' A budget already at 0 adds 0 to EX18 and to the Exento of
                                ' concept 18.
                                If MontoExento >= MontoExentoDoble Then
                                    .Item("EX18").Total += MontoExentoDoble
                                    .Item("18").Exento += MontoExentoDoble
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    MontoExentoDoble = 0
                                Else
                                    .Item("EX18").Total += MY_DESCANSO(1)
                                    .Item("18").Exento += MY_DESCANSO(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    MontoExentoDoble = MontoExentoDoble - MY_DESCANSO(1)
                                    MontoExentoDoble = IIf(MontoExentoDoble <= 0, 0, MontoExentoDoble)
                                End If

                                ' semana is updated only for entries that run through this block.
                                ' The next entry's week is compared with the last one processed
                                ' here to decide whether AcumEx resets.
                                semana = OBJ_HORAS.Semana
                            End If
                        Next

                        ' The three exempt subtotals are added onto EXEN, so calling this method
                        ' twice adds them a second time.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    Catch ex As Exception
                        MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function


    ''' <summary>
    ''' Returns a five-element array: 0 the pay at twice the hourly rate, 1 the exempt part, 2 the
    ''' taxed part, and 3 the running exempt total including AcumEx. With zero or negative hours
    ''' every element stays 0. On an exception a message box is shown and no array is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim MY_HORASEXTRA_DOBLE(4) As Double
        Try
            With mPERIODO
                With mTRABAJADOR
                    If Horas > 0 Then
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The cap is 10 times the GetSalarioMinimo_ value when Categoria starts
                        ' with "Q", and 5 times otherwise. For example, 250 gives 2500 or 1250.
                        Dim Diasnueva As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Dim montonews As Double = SalarioMinimo * Diasnueva

                        ' The hourly rate is the daily wage divided by 8 and paid double. A wage
                        ' of 400 and 9 hours gives 400 / 8 * 2 * 9 = 900.
                        MY_HORASEXTRA_DOBLE(0) = .SueldoDiario / 8 * 2 * Horas

                        ' A daily wage at or below the GetSalarioMinimo_ value makes the whole
                        ' amount exempt, and index 2 stays 0.
                        If .SueldoDiario <= SalarioMinimo Then
                            MY_HORASEXTRA_DOBLE(1) = MY_HORASEXTRA_DOBLE(0)
                            MY_HORASEXTRA_DOBLE(3) = MY_HORASEXTRA_DOBLE(0)
                        Else
                            ' Above that wage, half the pay is exempt up to the cap. With 900 pay
                            ' and a cap of 1250, 450 is exempt and 450 taxed. With 3000 pay, 1250
                            ' is exempt and 1750 taxed.
                            If (MY_HORASEXTRA_DOBLE(0) / 2 <= montonews) Then
                                MY_HORASEXTRA_DOBLE(1) = MY_HORASEXTRA_DOBLE(0) / 2
                                MY_HORASEXTRA_DOBLE(2) = MY_HORASEXTRA_DOBLE(0) / 2
                                MY_HORASEXTRA_DOBLE(3) = MY_HORASEXTRA_DOBLE(0) / 2
                            Else
                                MY_HORASEXTRA_DOBLE(1) = montonews
                                MY_HORASEXTRA_DOBLE(2) = MY_HORASEXTRA_DOBLE(0) - montonews
                                MY_HORASEXTRA_DOBLE(3) = montonews
                            End If
                        End If

                        ' The running total may not go past the cap. With AcumEx 1000, a new
                        ' exempt of 450 and a cap of 1250, exempt becomes 250 and index 3 becomes
                        ' 1250. With AcumEx 200, index 3 becomes 650 and the exempt stays 450.
                        If AcumEx + MY_HORASEXTRA_DOBLE(3) > montonews Then
                            MY_HORASEXTRA_DOBLE(1) = montonews - AcumEx
                            MY_HORASEXTRA_DOBLE(1) = IIf(MY_HORASEXTRA_DOBLE(1) < 0, 0, MY_HORASEXTRA_DOBLE(1))
                            MY_HORASEXTRA_DOBLE(3) = montonews
                        Else
                            MY_HORASEXTRA_DOBLE(3) = AcumEx + MY_HORASEXTRA_DOBLE(3)
                        End If
                    End If
                End With
            End With
            Return MY_HORASEXTRA_DOBLE
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns a four-element array with the pay at three times the hourly rate in index 0 and the
    ''' same amount in index 2. With zero or negative hours every element is 0. A daily wage of 400
    ''' and 3 hours gives 400 / 8 * 3 * 3 = 450.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim MY_HORASEXTRA_TRIPLES(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    MY_HORASEXTRA_TRIPLES(0) = .SueldoDiario / 8 * 3 * Horas
                    MY_HORASEXTRA_TRIPLES(2) = MY_HORASEXTRA_TRIPLES(0)
                    MY_HORASEXTRA_TRIPLES(2) = MY_HORASEXTRA_TRIPLES(0)
                End If
            End With
            Return MY_HORASEXTRA_TRIPLES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the double-hours helper, but counts whole days at twice the daily wage, and its
    ''' cap grows with the number of days. Its array uses the same layout: 0 total, 1 exempt, 2
    ''' taxed, 3 running exempt.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim MY_FESTIVO(4) As Double
        Try
            Dim SalarioMinimo As Double
            With mPERIODO
                With mTRABAJADOR
                    If Dias > 0 Then
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The nExentos argument is replaced by Dias rounded up, using Decimal
                        ' truncation. 1.5 gives 2, 2 gives 2, and 0.2 gives 1.
                        nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))

                        ' The cap is five times the GetSalarioMinimo_ value for each rounded day.
                        ' A value of 250 and 2 days gives 2500.
                        Dim montonews As Double = SalarioMinimo * 5 * nExentos
                        ' A daily wage of 400 and 1.5 days gives 400 * 2 * 1.5 = 1200.
                        MY_FESTIVO(0) = .SueldoDiario * 2 * Dias

                        If .SueldoDiario <= SalarioMinimo Then
                            MY_FESTIVO(1) = MY_FESTIVO(0)
                            MY_FESTIVO(3) = MY_FESTIVO(0)
                        Else
                            If (MY_FESTIVO(0) / 2 <= montonews) Then
                                MY_FESTIVO(1) = MY_FESTIVO(0) / 2
                                MY_FESTIVO(2) = MY_FESTIVO(0) / 2
                                MY_FESTIVO(3) = MY_FESTIVO(0) / 2
                            Else
                                MY_FESTIVO(1) = montonews
                                MY_FESTIVO(2) = MY_FESTIVO(0) - montonews
                                MY_FESTIVO(3) = montonews
                            End If
                        End If

                        ' This is the same accumulation rule as for double hours. The exempt
                        ' amount is cut to whatever room is left under the cap after AcumEx, and
                        ' never goes below zero.
                        If AcumEx + MY_FESTIVO(3) > montonews Then
                            MY_FESTIVO(1) = montonews - AcumEx
                            MY_FESTIVO(1) = IIf(MY_FESTIVO(1) < 0, 0, MY_FESTIVO(1))
                            MY_FESTIVO(3) = montonews
                        Else
                            MY_FESTIVO(3) = AcumEx + MY_FESTIVO(3)
                        End If
                    End If
                End With
            End With
            Return MY_FESTIVO
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Has the same result layout and rules as SUB_FESTIVO_, except the day multiplier for the cap
    ''' comes from the nExentos argument instead of being derived from Dias.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim MY_DESCANSO(4) As Double
        Try
            Dim SalarioMinimo As Double
            With mPERIODO
                With mTRABAJADOR
                    If Dias > 0 Then
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Here the cap is five minimum wages times nExentos as passed in. When
                        ' called from p_10_HORAS_EXTRAS_, that is the rest days worked, rounded up.
                        Dim montonews As Double = SalarioMinimo * 5 * nExentos
                        ' Each rest day is paid at twice the daily wage.
                        MY_DESCANSO(0) = .SueldoDiario * 2 * Dias

                        ' At or below the GetSalarioMinimo_ value the full amount is exempt. Above
                        ' it, half is exempt up to the cap.
                        If .SueldoDiario <= SalarioMinimo Then
                            MY_DESCANSO(1) = MY_DESCANSO(0)
                            MY_DESCANSO(3) = MY_DESCANSO(0)
                        Else
                            If (MY_DESCANSO(0) / 2 <= montonews) Then
                                MY_DESCANSO(1) = MY_DESCANSO(0) / 2
                                MY_DESCANSO(2) = MY_DESCANSO(0) / 2
                                MY_DESCANSO(3) = MY_DESCANSO(0) / 2
                            Else
                                MY_DESCANSO(1) = montonews
                                MY_DESCANSO(2) = MY_DESCANSO(0) - montonews
                                MY_DESCANSO(3) = montonews
                            End If
                        End If

                        ' Because AcumEx arrives already holding the double-hour and holiday
                        ' amounts, this check can shrink the rest-day exempt amount even when the
                        ' rest-day pay alone fits under the cap.
                        If AcumEx + MY_DESCANSO(3) > montonews Then
                            MY_DESCANSO(1) = montonews - AcumEx
                            MY_DESCANSO(1) = IIf(MY_DESCANSO(1) < 0, 0, MY_DESCANSO(1))
                            MY_DESCANSO(3) = montonews
                        Else
                            MY_DESCANSO(3) = AcumEx + MY_DESCANSO(3)
                        End If
                    End If
                End With
            End With
            Return MY_DESCANSO
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same layout and accumulation rules as SUB_HORAS_EXTRAS_DOBLES_P_, with two
    ''' differences: the daily wage is divided by 7 instead of 8, and the cap is always five times
    ''' the GetSalarioMinimo_ value, whatever the category.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim SalarioMinimo As Double
        Dim MY_HORASEXTRA_FIJAS(4) As Double
        Try
            With mPERIODO
                With mTRABAJADOR
                    If Horas > 0 Then
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim montonews As Double = SalarioMinimo * 5
                        ' A daily wage of 350 and 4 hours gives 350 / 7 * 2 * 4 = 400.
                        MY_HORASEXTRA_FIJAS(0) = .SueldoDiario / 7 * 2 * Horas

                        If .SueldoDiario <= SalarioMinimo Then
                            MY_HORASEXTRA_FIJAS(1) = MY_HORASEXTRA_FIJAS(0)
                            MY_HORASEXTRA_FIJAS(3) = MY_HORASEXTRA_FIJAS(0)
                        Else
                            If (MY_HORASEXTRA_FIJAS(0) / 2 <= montonews) Then
                                MY_HORASEXTRA_FIJAS(1) = MY_HORASEXTRA_FIJAS(0) / 2
                                MY_HORASEXTRA_FIJAS(2) = MY_HORASEXTRA_FIJAS(0) / 2
                                MY_HORASEXTRA_FIJAS(3) = MY_HORASEXTRA_FIJAS(0) / 2
                            Else
                                MY_HORASEXTRA_FIJAS(1) = montonews
                                MY_HORASEXTRA_FIJAS(2) = MY_HORASEXTRA_FIJAS(0) - montonews
                                MY_HORASEXTRA_FIJAS(3) = montonews
                            End If
                        End If

                        If AcumEx + MY_HORASEXTRA_FIJAS(3) > montonews Then
                            MY_HORASEXTRA_FIJAS(1) = montonews - AcumEx
                            MY_HORASEXTRA_FIJAS(1) = IIf(MY_HORASEXTRA_FIJAS(1) < 0, 0, MY_HORASEXTRA_FIJAS(1))
                            MY_HORASEXTRA_FIJAS(3) = montonews
                        Else
                            MY_HORASEXTRA_FIJAS(3) = AcumEx + MY_HORASEXTRA_FIJAS(3)
                        End If
                    End If
                End With
            End With
            Return MY_HORASEXTRA_FIJAS
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 12 and its exempt total only when concept 12 was captured and the period is the
    ''' first of a month. Otherwise the concept is left exactly as it came in.
    ''' </summary>
    Function p_12_TiketRestaurant(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' The base is the daily UMA when the worker's Aplica_Uma is "SI", and the
                        ' minimum wage from the global parameters otherwise.
                        Dim SALARIO_MINIMO As Double = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim ValorMensual As Double = SALARIO_MINIMO * 30.4
                        ' The monthly limit is the base times 30.4, spread over 30 days and
                        ' multiplied by the sum of the five day-count concepts. A base of 100 and
                        ' 15 days gives 100 * 30.4 / 30 * 15 = 1520.
                        ValorMensual = ValorMensual / 30 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        If .Item("12").Capturado Then
                            If mPERIODO.IsMesInicio Then
                                .Item("12").Total = .Item("12").Cap1
                                ' The captured amount is exempt up to the monthly limit, and the
                                ' rest is taxed. With a limit of 1520, a voucher of 2000 gives
                                ' 1520 exempt and 480 taxed.
                                If .Item("12").Total > ValorMensual Then
                                    .Item("12").Exento = ValorMensual
                                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                                Else
                                    .Item("12").Exento = .Item("12").Total
                                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                                End If
                                .Item("EX12").Total = .Item("12").Exento
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_TiketRestaurant : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 15 as fully taxed pay for double shifts.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured entry uses Cap1 as days paid at twice the daily wage. When Cap1 is 0,
                ' Cap2 is used as a fixed amount, and when both are 0 the total is 0.
                If .Item("15").Capturado Then
                    If (.Item("15").Cap1 <> 0) Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    ElseIf .Item("15").Cap2 <> 0 Then
                        .Item("15").Total = .Item("15").Cap2
                    Else
                        .Item("15").Total = 0
                    End If

                Else
                    ' An entry that was not captured still takes its total from Cap1 days at twice
                    ' the daily wage.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 17 from Cap1 holiday days at twice the daily wage plus Cap2 as an extra amount.
    ''' It also adds the total to PGR1, so each call raises PGR1 again.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                        .Item("PGR1").Total += .Item("17").Total
                        .Item("17").Exento = 0

                        ' Half of the total is exempt, capped at 5 times the GetSalarioMinimo_
                        ' value when Cap1 is below 2 and at 10 times otherwise. With a value of
                        ' 250 and a wage of 400, 1 day gives 800 with 400 exempt. 4 days give
                        ' 3200, whose half of 1600 fits under the 2500 cap.
                        If .Item("17").Cap1 < 2 Then
                            If (.Item("17").Total / 2) > (SalarioMinimo * 5) Then
                                .Item("17").Exento = SalarioMinimo * 5
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        Else
                            If (.Item("17").Total / 2) > (SalarioMinimo * 10) Then
                                .Item("17").Exento = SalarioMinimo * 10
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        End If
                        ' EX17 is assigned, not added to, so running this after p_10_HORAS_EXTRAS_
                        ' replaces the holiday exemption that method accumulated.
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
    ''' Sets concept 18 with the same exemption rule as holidays. The total is recalculated only for
    ''' a captured entry; otherwise the existing Total is kept and only its exempt and taxed split
    ''' is redone.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Cap1 days at twice the daily wage take precedence over Cap2. A captured
                        ' entry with neither set gets a total of 0.
                        If .Item("18").Capturado Then
                            If .Item("18").Cap1 <> 0 Then
                                .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2
                            ElseIf .Item("18").Cap2 <> 0 Then
                                .Item("18").Total = .Item("18").Cap2
                            Else
                                .Item("18").Total = 0
                            End If
                        End If

                        .Item("18").Exento = 0
                        ' The cap tier depends on Cap1 even when the total came from Cap2. A
                        ' Cap2-only entry therefore has Cap1 of 0 and always uses the 5-times cap.
                        If .Item("18").Cap1 < 2 Then
                            If (.Item("18").Total / 2) > (SalarioMinimo * 5) Then
                                .Item("18").Exento = SalarioMinimo * 5
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        Else
                            If (.Item("18").Total / 2) > (SalarioMinimo * 10) Then
                                .Item("18").Exento = SalarioMinimo * 10
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        End If
                        ' EX18 is assigned, not added to, so it replaces any rest-day exemption
                        ' accumulated by p_10_HORAS_EXTRAS_ in the same collection.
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
