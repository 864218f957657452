' Computes payroll earnings one concept at a time from captured days, hours or amounts and the
' worker's daily salary, and splits each result into an exempt part (Exento) and a taxed part
' (Gravado). Each public method reads the Capturado flag and the Cap1/Cap2 inputs of its concept.
' It writes Total, Exento and Gravado back to the same entry, then posts amounts into shared
' accumulator concepts such as PGR1, EXEN, EX10 and EX17. Most postings use +=, so running a
' method twice in one calculation counts its amount twice. p_10C reads the exempt amounts already
' stored on 10, 17 and 18, so those concepts must be computed first. Exemption caps are multiples
' of gPARAMS02.UMA_Diario, and exceptions are shown in a message box rather than rethrown.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.CONTPAQ
Imports System.Windows.Forms
Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO

#Region " Manejo Conceptos Base "
    ''' <summary>
    ''' Splits a holiday payment and returns a five-element array: (0) the total at double daily
    ''' salary for Dias, (1) the exempt part, (2) the taxed part, and (3) the running exempt amount
    ''' after this payment. Slot (4) stays 0. The cap nMax is 5 UMA per started day, and AcumEx is
    ''' the exemption already used, so AcumEx plus the new exempt part never goes past nMax. The
    ''' incoming nExentos value is replaced before use.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Try
            ' The upper bound of 4 gives five slots, all starting at 0, so when Dias is zero or
            ' negative the array comes back all zeros.
            Dim _RETURN(4) As Double
            With mPERIODO
                With mTRABAJADOR
                    If Dias > 0 Then
                        Dim UMA As Double = gPARAMS02.UMA_Diario
                        ' Rounds a fractional day count up, so a partial day counts fully toward
                        ' the cap: Dias 2.5 gives 3, and Dias 2 stays 2.
                        nExentos = IIf(Dias - CDbl(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        ' Example: UMA 100 and nExentos 3 give nMax 1500.
                        Dim nMax As Double = UMA * 5 * nExentos
                        ' Example: SueldoDiario 300 and Dias 2.5 give a total of 300 × 2 × 2.5 =
                        ' 1500.
                        _RETURN(0) = .SueldoDiario * 2 * Dias
                        ' When the daily salary is at most one UMA, the whole amount is exempt and
                        ' the taxed slot stays 0 in this branch.
                        If .SueldoDiario <= UMA Then
                            _RETURN(1) = _RETURN(0)
                            _RETURN(3) = _RETURN(0)
                        Else
                            ' Otherwise half is exempt, up to nMax. With a total of 1500 and nMax
                            ' 1500, half is 750, which is within the cap, so 750 is exempt and 750
                            ' is taxed.
                            If _RETURN(0) / 2 <= nMax Then
                                _RETURN(1) = _RETURN(0) / 2
                                _RETURN(2) = _RETURN(0) / 2
                                _RETURN(3) = _RETURN(0) / 2
                            Else
                                _RETURN(1) = nMax
                                _RETURN(2) = _RETURN(0) - nMax
                                _RETURN(3) = (nMax)
                            End If
                        End If
                        ' Checks again against what was already exempted. With AcumEx 1000 and a
                        ' new exempt part of 750, the sum 1750 exceeds 1500, so the exempt part
                        ' becomes 500, the taxed part 1000, and the running amount stops at 1500.
                        ' If AcumEx alone exceeds nMax, the exempt part is clamped to 0 and
                        ' everything is taxed.
                        If AcumEx + _RETURN(3) > nMax Then
                            _RETURN(1) = nMax - AcumEx
                            If _RETURN(1) < 0 Then _RETURN(1) = 0
                            _RETURN(2) = _RETURN(0) - _RETURN(1)
                            _RETURN(3) = (nMax)
                        Else
                            ' Under the cap, the running amount is AcumEx plus this payment's
                            ' exempt part, and slots (1) and (2) keep their values from the branch
                            ' above.
                            _RETURN(3) = ((AcumEx + _RETURN(3)))
                        End If
                    End If
                    Return _RETURN
                End With
            End With
        Catch ex As Exception
            ' Errors are only shown to the user; control leaves the Try without reaching the
            ' Return, so the caller receives Nothing.
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Uses the captured amount of 10A as its total and posts all of it as taxed into PGR1, with
    ''' nothing exempt. When 10A is not captured, Total keeps the value it already holds, and that
    ''' value is still posted.
    ''' </summary>
    Public Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Exento 100%
                .Item("10A").Exento = 0
                ' Gravado 0%
                .Item("10A").Gravado = 0

                '' ///////////////////////////////////////////////
                '' Calculo de Horas Dobles 
                '' ///////////////////////////////////////////////
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                ' A zero total skips every posting, so no accumulator is touched.
                If Not .Item("10A").Total = 0 Then
                    ' Percepciones Gravadas
                    .Item("PGR1").Total += .Item("10A").Total
                    ' Exento 100%
                    .Item("10A").Exento = 0
                    ' Gravado 0%
                    .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
                    ' Percepciones Exentas
                    .Item("EX10").Total += .Item("10A").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies a one-day cap of 5 UMA. A worker at or below one UMA daily keeps the whole captured
    ''' amount exempt; otherwise half is exempt, up to the cap. Example: total 1200, salary 300 and
    ''' UMA 100 give a half of 600, above 500, so 500 is exempt and 700 taxed. Only the exempt part
    ''' is posted, to EX10. When 10B is not captured, Exento and Gravado stay 0 and Total is left as
    ''' it was.
    ''' </summary>
    Public Function p_10B_HorasDoblesCapturadas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)   'APROVADO
        Try
            With mCONCEPTOS
                Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim gPERIODO As CLS_PERIODO = mPERIODO

                Dim UMA As Double = gPARAMS02.UMA_Diario
                ' The trailing factor 1 fixes the cap at a single day's worth.
                Dim nMax As Double = UMA * 5 * 1

                ' Exento 50%
                .Item("10B").Exento = 0
                ' Gravado 50%
                .Item("10B").Gravado = 0

                '' ///////////////////////////////////////////////
                '' Calculo de Horas Dobles Capturado
                '' ///////////////////////////////////////////////
                If .Item("10B").Capturado Then
                    .Item("10B").Total = .Item("10B").Cap1

                    If gTRABAJADOR.SueldoDiario <= UMA Then
                        .Item("10B").Exento = .Item("10B").Total
                        .Item("10B").Gravado = 0
                    Else
                        If .Item("10B").Total / 2 <= nMax Then
                            .Item("10B").Exento = .Item("10B").Total / 2
                            .Item("10B").Gravado = .Item("10B").Total / 2
                        Else
                            .Item("10B").Exento = nMax
                            .Item("10B").Gravado = .Item("10B").Total - nMax
                        End If
                    End If
                    .Item("EX10").Total += .Item("10B").Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDoblesCapturadas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices captured hours at twice an hourly rate taken as daily salary divided by 7, so Cap1 3
    ''' with salary 350 gives 3 × 50 × 2 = 300. The exempt part follows the same half-up-to-5-UMA
    ''' rule as 10B and is then cancelled if 10, 17 and 18 together already exceed the cap. The
    ''' exempt result is posted to both EX10 and EXEN. The method is Overridable, so a derived class
    ''' can replace this rule.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim ACUMULADO As Double
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("10C").Capturado Then
                    ' Total percepciones gravadas
                    .Item("10C").Total = (.Item("10C").Cap1) * (gTRABAJADOR.SueldoDiario / 7) * 2
                    ' Exento 100%
                    .Item("10C").Exento = 0
                    ' Gravado 0%
                    .Item("10C").Gravado = 0

                    Dim nUMA As Double = gPARAMS02.UMA_Diario
                    Dim Nmax As Double = nUMA * 5
                    ' A zero total leaves Exento and Gravado at 0 and posts nothing.
                    If Not .Item("10C").Total = 0 Then

                        ' At or below one UMA daily, the full amount is exempt and the
                        ' combined-cap check below is skipped.
                        If gTRABAJADOR.SueldoDiario <= nUMA Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else

                            If .Item("10C").Total / 2 <= Nmax Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else

                                .Item("10C").Exento = Nmax
                                .Item("10C").Gravado = .Item("10C").Total - Nmax
                            End If

                            ' Reads the Exento values already stored on 10, 17 and 18, so their
                            ' methods must run earlier in the same calculation; otherwise older
                            ' values drive the decision. Example: with Nmax 500, exempt amounts of
                            ' 200, 150 and 200 sum to 550, so all of 10C becomes taxed. The test
                            ' is all-or-nothing, and a sum of exactly 500 leaves the exemption of
                            ' 10C intact.
                            ACUMULADO = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If ACUMULADO > Nmax Then
                                ' 10, 17 and 18 already take the whole cap, so none of 10C is exempt.
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If
                        ' Percepciones Exentas
                        .Item("EX10").Total += .Item("10C").Exento
                        ' Para Saldos
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Posts the captured amount entirely as Total and Gravado. Exento is not set here, and when
    ''' 11A is not captured nothing changes.
    ''' </summary>
    Public Function p_11A_HorasTriplesCapturadas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim gPERIODO As CLS_PERIODO = mPERIODO

                Dim UMA As Double = gPARAMS02.UMA_Diario
                Dim nMax As Double = UMA * 5 * 1
                If .Item("11A").Capturado Then

                    .Item("11A").Total = .Item("11A").Cap1
                    .Item("11A").Gravado = .Item("11A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1 days at daily salary plus a Cap2 amount, all taxed and posted to PGR1.
    ''' Example: Cap1 2, salary 300 and Cap2 100 give 700.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                ' Total Percepciones Gravadas
                If Not .Item("12").Cap1 = 0 Then .Item("12").Total = .Item("12").Cap1 * gTRABAJADOR.SueldoDiario

                ' When Cap1 is zero the line above is skipped, so Cap2 is added to whatever Total
                ' already held.
                .Item("12").Total += .Item("12").Cap2

                ' Nuevo, Percepciones Gravadas
                .Item("PGR1").Total += .Item("12").Total
                ' Exento 100%
                .Item("12").Exento = 0
                ' Gravado 0%
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ' APROVADO '
    Public Function P_12A_BONOS_EJECT_2006(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Copies the captured amount to Total only when 12A is captured, then posts Total as fully
        ' taxed into PGR1 either way, so an uncaptured concept posts its existing Total.
        Try
            With mCONCEPTOS

                If .Item("12A").Capturado Then
                    ' Total Percepciones Gravadas
                    .Item("12A").Total = .Item("12A").Cap1
                End If

                ' Nuevo, Percepciones Gravadas
                .Item("PGR1").Total += .Item("12A").Total
                ' Exento 100%
                .Item("12A").Exento = 0
                ' Gravado 0%
                .Item("12A").Gravado = .Item("12A").Total - .Item("12A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, a Cap1 day count at daily salary takes priority over a Cap2 amount, and if
    ''' both are zero Total is left as it was. When not captured, a fixed 500 is granted if the
    ''' period category starts with "Q", the period is flagged as month end and seniority reaches
    ''' five years. All of Total is taxed and added to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim gPERIODO As CLS_PERIODO = mPERIODO
                If .Item("13").Capturado Then
                    If Not .Item("13").Cap1 = 0 Then
                        .Item("13").Total = .Item("13").Cap1 * gTRABAJADOR.SueldoDiario
                    Else
                        If Not .Item("13").Cap2 = 0 Then
                            .Item("13").Total = .Item("13").Cap2
                        End If
                    End If

                Else
                    Dim Y As Double
                    ' Seniority counts both the hire date and the period end date, at 365 days a
                    ' year: 1826 elapsed days plus 1 gives 1827 / 365 ≈ 5.005, which qualifies.
                    Y = (DateDiff(DateInterval.Day, gTRABAJADOR.FechaIngreso, gPERIODO.FechaFinal) + 1) / 365

                    ' VB's And evaluates all three conditions; Mid takes only the first character
                    ' of Categoria.
                    If Mid(gPERIODO.Categoria, 1, 1) = "Q" And gPERIODO.IsMesFin And (Y >= 5) Then
                        ' When the condition fails, Total keeps its prior value, and that value is
                        ' what gets posted below.
                        .Item("13").Total = 500
                    End If

                End If
                ' Nuevo, Percepciones Gravadas
                .Item("PGR1").Total += .Item("13").Total
                ' Exento 100%
                .Item("13").Exento = 0
                ' Gravado 0%
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is treated as a taxed charge and Cap2 as an exempt credit, and Total is their sum. Each
    ''' part goes to its own accumulator, PGR1 or EXEN. Example: Cap1 400 and Cap2 100 give Total
    ''' 500, Gravado 400 and Exento 100. Zero inputs leave both parts at 0, because the locals start
    ''' at 0.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim nEXENTO, nGRAVADO As Double
            With mCONCEPTOS
                ' Cargo
                If Not .Item("14").Cap1 = 0 Then
                    nGRAVADO = .Item("14").Cap1
                End If
                ' Abono
                If Not .Item("14").Cap2 = 0 Then
                    nEXENTO = .Item("14").Cap2
                End If
                ' Total
                .Item("14").Total = nGRAVADO + nEXENTO
                ' Gravado
                .Item("PGR1").Total += nGRAVADO
                ' Exento
                .Item("EXEN").Total += nEXENTO
                .Item("14").Exento = nEXENTO
                .Item("14").Gravado = nGRAVADO
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 units at twice the daily salary plus a Cap2 amount, all taxed into PGR1. Both
    ''' branches yield Cap1 × 2 × salary, which is 0 when Cap1 is 0. Example: Cap1 1, salary 300 and
    ''' Cap2 50 give 650.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '' ///////////////////////////////////////////////
                '' Total
                If .Item("15").Capturado Then
                    If Not .Item("15").Cap1 = 0 Then
                        .Item("15").Total = (.Item("15").Cap1) * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = (.Item("15").Cap1) * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                '' Gravado
                .Item("PGR1").Total += .Item("15").Total
                ' Exento 100%
                .Item("15").Exento = 0
                ' Gravado 0%
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    Public Function P_15A_TRANSPORTE(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'APROVADO
        Try
            With mCONCEPTOS

                ' Cap1 becomes Total only when captured; Total is posted to PGR1 in either case
                ' and stays fully taxed.
                If .Item("15A").Capturado Then
                    ' Total Percepciones Gravadas
                    .Item("15A").Total = .Item("15A").Cap1
                End If
                .Item("PGR1").Total += .Item("15A").Total

                ' Exento 100%
                .Item("15A").Exento = 0
                ' Gravado 0%
                .Item("15A").Gravado = .Item("15A").Total - .Item("15A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap2 is checked after Cap1, so when both are nonzero the Cap2 amount replaces the day-based
    ''' total: Cap1 2, salary 300 and Cap2 150 give 150, not 600. When not captured, Total keeps its
    ''' prior value. Everything is taxed into PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                ' Total Percepciones Gravadas
                If .Item("16").Capturado Then
                    If Not .Item("16").Cap1 = 0 Then
                        .Item("16").Total = .Item("16").Cap1 * gTRABAJADOR.SueldoDiario
                    End If
                    If Not .Item("16").Cap2 = 0 Then
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                ' Nuevo, Percepciones Gravadas
                .Item("PGR1").Total += .Item("16").Total
                ' Exento 100%
                .Item("16").Exento = 0
                ' Gravado 0%
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 to Total without checking Capturado, so a zero Cap1 resets Total to 0. The whole
    ''' amount is taxed into PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                ' Total Percepciones Gravadas
                .Item("16A").Total = .Item("16A").Cap1
                ' Nuevo, Percepciones Gravadas
                .Item("PGR1").Total += .Item("16A").Total
                ' Exento 100%
                .Item("16A").Exento = 0
                ' Gravado 0%
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 16A: Cap1 becomes Total unconditionally and is posted entirely as taxed to
    ''' PGR1.
    ''' </summary>
    Public Function p_16B_PMOMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                ' Total Percepciones Gravadas
                .Item("16B").Total = .Item("16B").Cap1
                ' Nuevo, Percepciones Gravadas
                .Item("PGR1").Total += .Item("16B").Total
                ' Exento 100%
                .Item("16B").Exento = 0
                ' Gravado 0%
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    Public Function P_16C_CAMAS_EXTRAS(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Cap1 becomes Total only when captured; the existing or new Total then goes fully
                ' taxed into PGR1.
                If .Item("16C").Capturado Then
                    ' Total Percepciones Gravadas
                    .Item("16C").Total = .Item("16C").Cap1
                End If
                ' Nuevo, Percepciones Gravadas
                .Item("PGR1").Total += .Item("16C").Total
                ' Exento 100%
                .Item("16C").Exento = 0
                ' Gravado 0%
                .Item("16C").Gravado = .Item("16C").Total - .Item("16C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try
    End Function

    Public Function P_16D_TURNO_SENCILLO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Same as 16C: an uncaptured concept still posts its existing Total to PGR1 as
                ' taxed.
                If .Item("16D").Capturado Then
                    ' Total Percepciones Gravadas
                    .Item("16D").Total = .Item("16D").Cap1
                End If

                ' Nuevo, Percepciones Gravadas
                .Item("PGR1").Total += .Item("16D").Total
                ' Exento 100%
                .Item("16D").Exento = 0
                ' Gravado 0%
                .Item("16D").Gravado = .Item("16D").Total - .Item("16D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at double salary plus a Cap2 amount, all added to PGR1, then exempts half,
    ''' capped by day count: 5 UMA when Cap1 is under 2, 10 UMA otherwise. Example: Cap1 3, salary
    ''' 400 and UMA 100 give Total 2400; half is 1200, above 1000, so 1000 is exempt and 1400 taxed.
    ''' The exempt part accumulates into EX17.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim gPERIODO As CLS_PERIODO = mPERIODO

                Dim UMA As Double = gPARAMS02.UMA_Diario

                ' Total Percepciones Gravadas
                .Item("17").Total = (.Item("17").Cap1 * gTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                ' Nuevo, Percepciones Gravadas
                .Item("PGR1").Total += .Item("17").Total
                ' Exento 100%
                .Item("17").Exento = 0
                ' A Cap1 of 1.5 still uses the 5-UMA cap; only 2 or more raises it to 10 UMA.
                If (.Item("17").Cap1 < 2) Then
                    If (.Item("17").Total / 2) > UMA * 5 Then
                        .Item("17").Exento = UMA * 5
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If

                Else
                    If (.Item("17").Total / 2) > UMA * 10 Then
                        .Item("17").Exento = UMA * 10
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                End If
                ' Para Captura
                .Item("EX17").Total += .Item("17").Exento
                ' Gravado 0%
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at single daily salary and records the day count itself in DFXV. It then
    ''' applies the same two-tier exemption as 17 and adds the exempt part to EX17. Nothing is
    ''' posted to PGR1 here. When not captured, any existing nonzero Total is still split.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim gPERIODO As CLS_PERIODO = mPERIODO

                Dim UMA As Double = gPARAMS02.UMA_Diario

                ''' Total Percepciones Gravadas 
                If .Item("17A").Capturado Then
                    ' Total Percepciones Gravadas
                    .Item("17A").Total = (.Item("17A").Cap1 * gTRABAJADOR.SueldoDiario)
                    ' Faltas AL Saldo
                    .Item("DFXV").Total = (.Item("17A").Cap1)
                End If
                ' Exento 100%
                .Item("17A").Exento = 0
                ' Gravado 0%
                .Item("17A").Gravado = 0
                ' Si tiene Total
                If Not .Item("17A").Total = 0 Then
                    ' Descanso Festivo. Gravado 50% y Exento 50% 
                    If (.Item("17A").Cap1 < 2) Then
                        ' Example: Total 900 with UMA 100 gives a half of 450, under 500, so 450
                        ' is exempt and 450 taxed.
                        If (.Item("17A").Total / 2) > UMA * 5 Then
                            .Item("17A").Exento = UMA * 5
                        Else
                            .Item("17A").Exento = (.Item("17A").Total / 2)
                        End If

                    Else
                        If (.Item("17A").Total / 2) > UMA * 10 Then
                            .Item("17A").Exento = UMA * 10
                        Else
                            .Item("17A").Exento = (.Item("17A").Total / 2)
                        End If
                    End If
                    .Item("EX17").Total += .Item("17A").Exento
                    ' -- Para Captura
                    .Item("17A").Gravado = (.Item("17A").Total) - (.Item("17A").Exento)

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes Cap1 as an amount and adds Total to PGR1 only when captured. The exempt split runs for
    ''' any nonzero Total and adds to EX17, so 17, 17A and 17B share that accumulator.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim gPERIODO As CLS_PERIODO = mPERIODO

                Dim UMA As Double = gPARAMS02.UMA_Diario

                ''' Total Percepciones Gravadas 
                If .Item("17B").Capturado Then

                    ' Total Percepciones Gravadas
                    .Item("17B").Total = .Item("17B").Cap1
                    .Item("PGR1").Total += .Item("17B").Total
                End If
                ' Exento 100%
                .Item("17B").Exento = 0
                ' Gravado 0%
                .Item("17B").Gravado = 0
                ' Si tiene Total
                If Not .Item("17B").Total = 0 Then
                    ' Descanso Festivo. Gravado 50% y Exento 50% 
                    If (.Item("17B").Cap1 < 2) Then
                        If (.Item("17B").Total / 2) > UMA * 5 Then
                            .Item("17B").Exento = UMA * 5
                        Else
                            .Item("17B").Exento = (.Item("17B").Total / 2)
                        End If

                    Else
                        If (.Item("17B").Total / 2) > UMA * 10 Then
                            .Item("17B").Exento = UMA * 10
                        Else
                            .Item("17B").Exento = (.Item("17B").Total / 2)
                        End If

                    End If
                    .Item("EX17").Total += .Item("17B").Exento
                    ' -- Para Captura
                    .Item("17B").Gravado = (.Item("17B").Total) - (.Item("17B").Exento)

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same formula and tiers as 17: Cap1 days at double salary plus Cap2, half exempt,
    ''' capped at 5 or 10 UMA. Unlike 17, EX18 is assigned rather than added to, so it holds only
    ''' this concept's exemption and repeated runs do not grow it. The Exento stored here is one of
    ''' the three values p_10C sums against its cap, so this method must run before p_10C.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim gPERIODO As CLS_PERIODO = mPERIODO

                Dim UMA As Double = gPARAMS02.UMA_Diario
                ' Total Percepciones Gravadas
                .Item("18").Total = (.Item("18").Cap1 * gTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2

                ' Nuevo, Percepciones Gravadas
                .Item("PGR1").Total += .Item("18").Total

                ' Exento 100%
                .Item("18").Exento = 0
                ' Example: Cap1 1, salary 600, Cap2 0 and UMA 100 give Total 1200; half is 600,
                ' above 500, so 500 is exempt and 700 taxed.
                If (.Item("18").Cap1 < 2) Then
                    If (.Item("18").Total / 2) > UMA * 5 Then
                        .Item("18").Exento = UMA * 5
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If

                Else
                    If (.Item("18").Total / 2) > UMA * 10 Then
                        .Item("18").Exento = UMA * 10
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If

                End If

                'Exento 100 % para captura
                .Item("EX18").Total = .Item("18").Exento
                ' Gravado 0%
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

End Class
