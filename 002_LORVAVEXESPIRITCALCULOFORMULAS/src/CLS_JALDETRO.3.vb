' Computes individual payroll concepts for one worker and period. Each method reads captured
' inputs (Capturado, Cap1, Cap2) from an item of the concepts collection keyed by a code and
' writes back that item's Total, Exento and Gravado. Amounts are also added to shared collector
' items: PGR1 for totals or taxable parts, and EX10, EX15, EX17, EX18 or EXEN for exempt parts.
' Because most collectors are accumulated with additions, they must be initialised before these
' methods run, and a method run twice in one calculation counts its concept twice. The exemption
' limits computed here come from the daily UMA in gPARAMS02, usually as half of the amount capped
' at a multiple of that UMA. Errors are caught and shown in a message box, not rethrown, so any
' writes made before the error stay in place.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Splits a worked-holiday payment into an array of five values. Element 0 is the total at
    ''' double pay, 1 the exempt part, 2 the taxable part, and 3 the running exempt sum after adding
    ''' AcumEx. Element 4 is never assigned and stays zero. The incoming nExentos value is ignored
    ''' because it is overwritten before use.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                  ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()

        Dim UMA As Double
        Dim Exento As Double

        Dim mPER As CLS_PERIODO
        Dim MontoPagar(4) As Double

        Try
            With mTRABAJADOR
                mPER = mPERIODO

                ' When Dias is zero or negative nothing is computed, and the returned array holds
                ' all zeros.
                If Dias > 0 Then
                    UMA = gPARAMS02.UMA_Diario

                    ' Rounds a fractional day count up to whole days for the exemption limit. For
                    ' example, Dias 2.5 has a fraction of 0.5, so nExentos becomes 2 + 1 = 3,
                    ' while Dias 2 stays 2.
                    nExentos = IIf((Dias - Fix(CDec(Dias))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))

                    ' The limit is 5 UMA per rounded day. With a UMA of 100 and 3 days, Exento is
                    ' 1500.
                    Exento = UMA * 5 * nExentos
                    ' The total pays double the daily wage for each day, including the fractional
                    ' part. A daily wage of 200 over 2.5 days gives 1000.
                    MontoPagar(0) = .SueldoDiario * 2 * Dias

                    ' A worker earning no more than the UMA gets the whole amount exempt.
                    ' Otherwise half is exempt, up to Exento, and the rest is taxable. In the
                    ' example, half of 1000 is 500, which is within 1500, so elements 1, 2 and 3
                    ' each become 500.
                    If .SueldoDiario <= UMA Then
                        MontoPagar(1) = MontoPagar(0)
                        MontoPagar(3) = MontoPagar(0)
                    ElseIf MontoPagar(0) / 2 <= Exento Then
                        MontoPagar(1) = MontoPagar(0) / 2
                        MontoPagar(2) = MontoPagar(0) / 2
                        MontoPagar(3) = MontoPagar(0) / 2
                    Else
                        MontoPagar(1) = Exento
                        MontoPagar(2) = MontoPagar(0) - Exento
                        MontoPagar(3) = Exento
                    End If

                    'valida el monto exento acumulado de trimestres

                    If (AcumEx + MontoPagar(3)) > Exento Then
                        ' If the earlier accumulated exemption plus this one would pass the limit,
                        ' only the remaining room is exempt, floored at zero, and the running sum
                        ' is pinned at the limit. With AcumEx 1200, 1200 + 500 exceeds 1500, so
                        ' element 1 becomes 300 and element 3 becomes 1500. The taxable element 2
                        ' is not changed here.
                        MontoPagar(1) = Exento - AcumEx
                        If MontoPagar(1) < 0 Then MontoPagar(1) = 0
                        MontoPagar(3) = Exento
                    Else
                        MontoPagar(3) = AcumEx + MontoPagar(3)
                    End If
                End If

                ' This is reached both after a calculation and when Dias is not positive; in the
                ' second case the array holds all zeros.
                SUB_FESTIVO_ = MontoPagar

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                ' Exento and Gravado are reset on every call. Total is not, so when the item is
                ' not captured, an existing Total still gets added to PGR1 below.
                .Item("10A").Exento = 0
                .Item("10A").Gravado = 0
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1

                End If
                If .Item("10A").Total <> 0 Then

                    'Para no sumar cuando no se haga el calculo
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("10A").Total
                    .Item("10A").Exento = 0
                    ' Exento is forced to zero, so the whole Total becomes taxable and the EX10
                    ' addition on the next line adds nothing.
                    .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
                    .Item("EX10").Total = .Item("EX10").Total + .Item("10A").Exento
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    Public Function p_10B_HorasDoblesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            Dim UMA As Double
            Dim Exento As Double
            With mTRABAJADOR
                With mPERIODO
                    ' Only the innermost With applies to a leading dot, so .Item always refers to
                    ' mCONCEPTOS here and the worker must be named in full.
                    With mCONCEPTOS

                        'UMA del salario diario
                        UMA = gPARAMS02.UMA_Diario

                        'Exento
                        Exento = UMA * 5 * 1
                        ' These resets run before the capture check, so an uncaptured 10B ends
                        ' with zero exempt and zero taxable parts even if it already has a Total.
                        .Item("10B").Exento = 0
                        .Item("10B").Gravado = 0

                        ' Unlike 10A, this concept adds nothing to PGR1. Only its exempt part goes
                        ' into EX10.
                        If .Item("10B").Capturado Then
                            .Item("10B").Total = .Item("10B").Cap1
                            'validaciones concepto 10B
                            If mTRABAJADOR.SueldoDiario <= UMA Then
                                .Item("10B").Exento = .Item("10B").Total
                                .Item("10B").Gravado = 0
                            Else
                                ' The exempt part is half the total, capped at one day's limit of
                                ' 5 UMA. With UMA 100 and a Total of 1200, half is 600, which
                                ' exceeds 500, so Exento is 500 and Gravado is 700.
                                If (.Item("10B").Total / 2) <= Exento Then
                                    .Item("10B").Exento = .Item("10B").Total / 2
                                    .Item("10B").Gravado = .Item("10B").Total / 2
                                Else
                                    .Item("10B").Exento = Exento
                                    .Item("10B").Gravado = .Item("10B").Total - Exento
                                End If

                            End If

                            'Para no sumar cuando no se haga el calculo
                            .Item("EX10").Total = .Item("EX10").Total + .Item("10B").Exento

                        End If

                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDoblesCapturadas : " & ex.Message)
        End Try

    End Function

    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim SumExentoAcumulado As Double

            Dim UMA, Exento As Double
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        If .Item("10C").Capturado Then

                            ' The captured quantity is valued at a seventh of the daily wage,
                            ' doubled. With a daily wage of 700 and Cap1 of 3, Total is 3 × 100 ×
                            ' 2 = 600.
                            .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                            .Item("10C").Exento = 0
                            .Item("10C").Gravado = 0

                            '------------------------------
                            UMA = gPARAMS02.UMA_Diario
                            ' This is a single 5-UMA limit, not multiplied by any day count.
                            Exento = UMA * 5
                            '------------------------------

                            If .Item("10C").Total <> 0 Then
                                If mTRABAJADOR.SueldoDiario <= UMA Then
                                    .Item("10C").Exento = .Item("10C").Total
                                    .Item("10C").Gravado = 0
                                Else
                                    ' Half of the total is exempt, up to 5 UMA. A worker at or
                                    ' below the UMA skips this branch and the accumulated check
                                    ' that follows, keeping the whole amount exempt.
                                    If (.Item("10C").Total / 2) <= Exento Then
                                        .Item("10C").Exento = .Item("10C").Total / 2
                                        .Item("10C").Gravado = .Item("10C").Total / 2
                                    Else
                                        .Item("10C").Exento = Exento
                                        .Item("10C").Gravado = .Item("10C").Total - Exento
                                    End If
                                    ' Reads the exempt values already stored on concepts 10, 17
                                    ' and 18, so this method only sees their exemptions if it runs
                                    ' after those concepts are calculated. If their sum exceeds 5
                                    ' UMA, all of 10C becomes taxable.
                                    SumExentoAcumulado = (.Item("10").Exento + .Item("17").Exento + .Item("18").Exento)
                                    If SumExentoAcumulado > Exento Then
                                        .Item("10C").Exento = 0
                                        .Item("10C").Gravado = .Item("10C").Total
                                    End If
                                End If

                                ' The exempt part is added to two collectors, EX10 and EXEN. The
                                ' taxable part is not added to PGR1 here.
                                .Item("EX10").Total = .Item("EX10").Total + .Item("10C").Exento
                                .Item("EXEN").Total = .Item("EXEN").Total + .Item("10C").Exento

                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function

    Public Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim UMA As Double
        Dim Exento As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        'UMA del salario diario
                        UMA = gPARAMS02.UMA_Diario

                        'Exento
                        Exento = UMA * 5 * 1

                        ' Only a captured 11A is handled: Total and Gravado both take Cap1. Exento
                        ' is neither set nor reset here, and nothing is added to PGR1. The UMA and
                        ' Exento values computed above are not used.
                        If .Item("11A").Capturado Then
                            .Item("11A").Total = .Item("11A").Cap1
                            .Item("11A").Gravado = .Item("11A").Cap1
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)
        End Try

    End Function

    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        'Inserta en Concepto Total
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 is a number of days valued at the daily wage. When Cap1 is zero, Total
                    ' keeps whatever value it already held before Cap2 is added.
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario 'Cantidad
                    End If
                    ' Cap2 is a peso amount added on top. For example, Cap1 2 with a daily wage of
                    ' 300 and Cap2 150 gives 600 + 150 = 750.
                    .Item("12").Total = .Item("12").Total + .Item("12").Cap2  'En Pesos
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("12").Total

                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("12A").Capturado Then
                    .Item("12A").Total = .Item("12A").Cap1
                End If

                ' This concept is left with zero exempt and zero taxable parts and is not added to
                ' PGR1, whatever its Total.
                .Item("12A").Exento = 0
                .Item("12A").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try
    End Function

    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("13").Capturado = True Then

                            '-- tiene prioridad antes que 13.2

                            If .Item("13").Cap1 <> 0 Then
                                ' Cap1 counts days at the daily wage. Cap2 is used as a peso
                                ' amount only when Cap1 is zero, and if both are zero, Total is
                                ' left as it was.
                                .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                            Else
                                If (.Item("13").Cap2) <> 0 Then
                                    .Item("13").Total = .Item("13").Cap2
                                End If
                            End If

                        Else
                            ' The fixed 500 applies only when the item is not captured, the period
                            ' category begins with "Q", IsMesFin is true and Antiguedad is at
                            ' least 5. In every other uncaptured case, Total keeps its previous
                            ' value.
                            If (Mid(mPERIODO.Categoria, 1, 1) = "Q") And mPERIODO.IsMesFin And mTRABAJADOR.Antiguedad >= 5 Then
                                'GRATIFICACION CONSTANTE 500 Pesos
                                .Item("13").Total = 500
                            End If
                        End If

                        ' Whatever Total results from the branches above, it is added to PGR1 and
                        ' is fully taxable.
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("13").Total

                        .Item("13").Exento = 0
                        .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try

    End Function

    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                Dim Exento As Double
                Dim Gravado As Double

                If .Item("14").Cap1 <> 0 Then
                    Gravado = .Item("14").Cap1
                End If

                If .Item("14").Cap2 <> 0 Then
                    Exento = .Item("14").Cap2
                End If

                ' Cap1 is taken as the taxable amount and Cap2 as the exempt amount, and Total is
                ' their sum. For example, 1000 and 200 give a Total of 1200.
                .Item("14").Total = Gravado + Exento
                ' Only the taxable part goes into PGR1. The exempt part goes to EXEN instead.
                .Item("PGR1").Total = .Item("PGR1").Total + Gravado
                .Item("EXEN").Total = .Item("EXEN").Total + Exento
                .Item("14").Exento = Exento
                .Item("14").Gravado = Gravado

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try

    End Function

    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim UMA As Double
        Dim Exento As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        'UMA del salario diario
                        UMA = gPARAMS02.UMA_Diario

                        'Exento:: UMA * 5 * No. Dias [SBC<=UMA(Ex=Total), SBC/2<=Exento(Ex=Tot/2, Gr=Tot/2), Ex=Exento, Gr=Tot-Exento]
                        Exento = UMA * 5

                        ' When the item is not captured, Total, Exento and Gravado keep their
                        ' previous values, and any nonzero Total still goes through the split
                        ' below.
                        If .Item("15").Capturado Then
                            .Item("15").Exento = 0
                            .Item("15").Gravado = 0

                            If .Item("15").Cap1 <> 0 Then
                                .Item("15").Total = .Item("15").Cap1 * mTRABAJADOR.SueldoDiario
                            ElseIf .Item("15").Cap2 <> 0 Then
                                ' Cap2 is a count of hours at an eighth of the daily wage,
                                ' doubled. A daily wage of 400 and 4 hours give 50 × 4 × 2 = 400.
                                ' Cap1, as days, takes precedence when nonzero.
                                .Item("15").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("15").Cap2 * 2
                            Else
                                .Item("15").Total = 0
                            End If

                        End If

                        '----------------------------------------------------------------
                        'DETERMINA EL EXCEMPTO Y EL GRAVADO DEL CONCEPTO 15 TDO BLES
                        '----------------------------------------------------------------
                        If .Item("15").Total <> 0 Then
                            If mTRABAJADOR.SueldoDiario <= UMA Then
                                .Item("15").Exento = .Item("15").Total
                                .Item("15").Gravado = 0
                            Else
                                ' Half the total is exempt up to 5 UMA. With UMA 100 and a Total
                                ' of 1400, half is 700, so Exento is 500 and Gravado is 900.
                                If (.Item("15").Total / 2) <= Exento Then
                                    .Item("15").Exento = .Item("15").Total / 2
                                    .Item("15").Gravado = .Item("15").Total / 2
                                Else
                                    .Item("15").Exento = Exento
                                    .Item("15").Gravado = .Item("15").Total - Exento
                                End If

                            End If

                            ' Unlike most concepts in this class, only the taxable part is added
                            ' to PGR1.
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Gravado
                            ' EX15 is overwritten rather than accumulated, so it reflects only
                            ' this concept.
                            .Item("EX15").Total = .Item("15").Exento

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    Public Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("15A").Capturado Then
                    .Item("15A").Total = .Item("15A").Cap1

                End If
                ' The total is added to PGR1 and is fully taxable whether or not the item was
                ' captured in this run.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15A").Total

                .Item("15A").Exento = 0
                .Item("15A").Gravado = .Item("15A").Total - .Item("15A").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try

    End Function

    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        '-- tiene prioridad antes que 16.2
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                        ' When both inputs are nonzero, this assignment runs second, so the final
                        ' Total is the Cap2 amount. Cap1 × the daily wage remains only when Cap2
                        ' is zero.
                        If .Item("16").Cap2 <> 0 Then
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16").Total

                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try

    End Function
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 is copied as Total with no capture check, then added to PGR1 in full as
                    ' taxable.
                    .Item("16A").Total = .Item("16A").Cap1 'EVENTOS

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16A").Total

                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try

    End Function
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Same handling as 16A: Cap1 is taken as Total unconditionally and counted
                    ' fully taxable in PGR1.
                    .Item("16B").Total = .Item("16B").Cap1 'PAGOMES

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16B").Total

                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try

    End Function

    Public Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("16C").Capturado Then
                    .Item("16C").Total = .Item("16C").Cap1

                End If

                ' A Total left over when the item is not captured is still added to PGR1.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16C").Total
                .Item("16C").Exento = 0
                .Item("16C").Gravado = .Item("16C").Total - .Item("16C").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try

    End Function

    Public Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("16D").Capturado Then
                        ' Cap1 is a count of hours at an eighth of the daily wage, at single rate.
                        ' A daily wage of 400 and 3 hours give 150.
                        .Item("16D").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("16D").Cap1

                    End If

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16D").Total

                    .Item("16D").Exento = 0
                    .Item("16D").Gravado = .Item("16D").Total - .Item("16D").Exento
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try

    End Function

    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            'campo 41 ND  l = 18-13.22-UMA - Descanso trabajado
            'campo 42 NE  m+(l/2) = 17+13.25-Tiempo extra
            'campo 43 QA  0.5*l = 17DB-Prima dominical
            Dim UMA As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        UMA = gPARAMS02.UMA_Diario
                        ' Cap1 days are paid at double the daily wage, plus Cap2 as pesos. This is
                        ' recomputed on every call with no capture check.
                        .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("17").Total
                        .Item("17").Exento = 0
                        ' Fewer than 2 days caps the exempt half at 5 UMA, and 2 or more caps it
                        ' at 10 UMA. With UMA 100, Cap1 1 and a daily wage of 600, Total is 1200,
                        ' half is 600, and Exento is 500. With Cap1 3, Total is 3600, half is
                        ' 1800, and Exento is 1000.
                        If .Item("17").Cap1 < 2 Then
                            'exento 5 umas
                            If (.Item("17").Total / 2) > UMA * 5 Then
                                .Item("17").Exento = UMA * 5
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        Else
                            If (.Item("17").Total / 2) > UMA * 10 Then
                                .Item("17").Exento = UMA * 10
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        End If

                        ' EX17 is shared with concepts 17A and 17B, each of which adds its own
                        ' exempt part. p_10C reads the Exento of concept 17.
                        .Item("EX17").Total = .Item("EX17").Total + .Item("17").Exento
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    Public Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            Dim UMA As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        UMA = gPARAMS02.UMA_Diario
                        If .Item("17A").Capturado Then
                            ' Cap1 days are paid at the single daily wage, and DFXV keeps the raw
                            ' day count. This concept adds nothing to PGR1.
                            .Item("17A").Total = .Item("17A").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DFXV").Total = .Item("17A").Cap1
                        End If
                        .Item("17A").Exento = 0
                        .Item("17A").Gravado = 0
                        ' The tiers match concept 17: fewer than 2 days caps the exempt half at 5
                        ' UMA, otherwise at 10 UMA. An uncaptured item with a leftover Total still
                        ' goes through this split.
                        If .Item("17A").Total <> 0 Then

                            If .Item("17A").Cap1 < 2 Then
                                'exento 5 umas

                                If (.Item("17A").Total / 2) > UMA * 5 Then
                                    .Item("17A").Exento = UMA * 5
                                Else
                                    .Item("17A").Exento = .Item("17A").Total / 2
                                End If
                            Else
                                If (.Item("17A").Total / 2) > UMA * 10 Then
                                    .Item("17A").Exento = UMA * 10
                                Else
                                    .Item("17A").Exento = .Item("17A").Total / 2
                                End If
                            End If

                            ' Accumulates into the same EX17 collector used by concepts 17 and
                            ' 17B.
                            .Item("EX17").Total = .Item("EX17").Total + .Item("17A").Exento
                            .Item("17A").Gravado = .Item("17A").Total - .Item("17A").Exento
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try

    End Function

    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim UMA As Double
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        UMA = gPARAMS02.UMA_Diario
                        If .Item("17B").Capturado Then
                            ' Cap1 is a peso amount here, and it is added to PGR1 only when
                            ' captured.
                            .Item("17B").Total = .Item("17B").Cap1
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("17B").Total
                        End If

                        .Item("17B").Exento = 0
                        .Item("17B").Gravado = 0
                        If .Item("17B").Total <> 0 Then
                            ' Because Cap1 is the captured amount itself, any amount of 2 or more
                            ' selects the 10-UMA cap rather than the 5-UMA cap.
                            If .Item("17B").Cap1 < 2 Then
                                'exento 5 umas

                                If (.Item("17B").Total / 2) > UMA * 5 Then
                                    .Item("17B").Exento = UMA * 5
                                Else
                                    .Item("17B").Exento = .Item("17B").Total / 2
                                End If
                            Else
                                If (.Item("17B").Total / 2) > UMA * 10 Then
                                    .Item("17B").Exento = UMA * 10
                                Else
                                    .Item("17B").Exento = .Item("17B").Total / 2
                                End If
                            End If
                            .Item("EX17").Total = .Item("EX17").Total + .Item("17B").Exento
                            .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim UMA As Double
        Try
            'campo 48 OI   v= f+(u/2) = 18-Descanso trabajado%%
            'campo 49 OJ   w = 0.5*ND$$
            'campo 50 OK   x = 0.5*v
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        UMA = gPARAMS02.UMA_Diario
                        ' Computed the same way as concept 17: Cap1 days at double the daily wage
                        ' plus Cap2 pesos, recomputed on every call and added to PGR1 in full.
                        .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("18").Total

                        'DESCANSO
                        .Item("18").Exento = 0

                        ' Same tiers as concept 17. p_10C reads the resulting Exento of concept
                        ' 18, so this must run before p_10C for that check to see it.
                        If .Item("18").Cap1 < 2 Then
                            'exento 5 umas
                            If (.Item("18").Total / 2) > UMA * 5 Then
                                .Item("18").Exento = UMA * 5
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        Else
                            If (.Item("18").Total / 2) > UMA * 10 Then
                                .Item("18").Exento = UMA * 10
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        End If

                        ' EX18 is overwritten rather than accumulated, so it holds only this
                        ' concept's exempt part.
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
