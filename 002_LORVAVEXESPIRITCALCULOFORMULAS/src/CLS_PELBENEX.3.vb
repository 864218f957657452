' Computes the overtime, holiday and rest-day pay lines of a payroll concept collection and splits
' each one into exempt and taxed parts. p_10_HORAS_EXTRAS_ folds the captured time entries into
' per-week accumulators and cuts each week's hours into doubles and triples. It prices each
' concept with the private SUB_ helpers and shares one weekly exemption budget of five base wages
' across concepts 10, 17, 18 and 10C, in that order. The helpers return arrays with the amount at
' index 0, the exempt share at 1 and the taxed share at 2. p_10A, p_10B, p_10C and p_11A handle
' values entered directly. p_10C reads the exempt parts of 10, 17 and 18, so it relies on the
' weekly routine having run first.
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GENERIC
Imports LORVAVEX.ESPIRIT.MOD_BASE
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Returns no value; its whole result is written into items of mCONCEPTOS. Only 10, EX10 and 11
    ''' are zeroed on entry. 17, 18, 10C, EX17, EX18, PGR1 and EXEN are added onto whatever they
    ''' already hold, so a second call for the same worker adds to those again.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time collection nothing is reset or written, so earlier values in 10, EX10 and
        ' 11 remain.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        'Si no hay horas extras capturadas
        Try
            With mPERIODO 'Traer el periodo actual
                With mCONCEPTOS 'Traer los conceptos
                    With mTRABAJADOR
                        'Generar el campo Horas Extras dobles = 10
                        mCONCEPTOS.ITEM("10").Total = 0 'Agregando
                        mCONCEPTOS.ITEM("EX10").Total = 0 'Agregando
                        mCONCEPTOS.ITEM("11").Total = 0 'Agregando
                        Dim dblExentosAnteriores As Double = 0
                        ' HEAcumuladas receives one accumulator per run of consecutive entries
                        ' that share a week number.
                        Dim HEAcumuladas As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim HE As CLS_TIEMPoEXTRA = Nothing
                        Dim SIMAXHE As Double
                        ' cro ends as the count of raw time entries, not of weeks. It is later
                        ' passed to the rest-day helper, where it multiplies the exemption cap.
                        Dim cro As Integer = 0
                        Dim dblCro As Double
                        Dim SemPase As Integer = 0
                        Dim HorasDoblesMax As Integer
                        Dim isEx As Double

                        'Cargar las horas extras al arreglo
                        For Each HEAX As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            'Sumar los elementos del arreglo por semana
                            cro = cro + 1
                            ' Only an entry whose week equals the previous entry's week is merged.
                            ' A week that reappears after a different one starts a new
                            ' accumulator: weeks 1, 1, 2, 1 give accumulators for 1, for 2, and a
                            ' new one for the last 1.
                            If HEAX.Semana = SemPase Then 'Buscar si ya existe ese concepto en el arreglo de horas extras
                                HE = HEAcumuladas(HEAX.Semana.ToString)
                            Else
                                ' The week number as text is the key a later merge uses to look
                                ' this accumulator up.
                                HE = New CLS_TIEMPoEXTRA
                                HE.ClaveConcepto = HEAX.Semana.ToString
                            End If
                            With HE
                                'Sumandolo el acumulado del array HE
                                .DescansoActuales += HEAX.DescansoActuales
                                .DescansoAnteriores += HEAX.DescansoAnteriores
                                .DescansoTotal += HEAX.DescansoTotal

                                .FestivoActual += HEAX.FestivoActual
                                .FestivoAnteriores += HEAX.FestivoAnteriores
                                .FestivoTotal += HEAX.FestivoTotal

                                .HorasExtraActuales += HEAX.HorasExtraActuales
                                .HorasExtraAnteriores += HEAX.HorasExtraAnteriores
                                .HorasExtraTotales += HEAX.HorasExtraTotales

                                .HorasExtra_fijas += HEAX.HorasExtra_fijas

                                ' ClavePeriodo and Semana end up holding the values of the last
                                ' entry merged into the week.
                                .ClavePeriodo = HEAX.ClavePeriodo
                                .Semana = HEAX.Semana
                                HEAcumuladas.Add(HE)
                            End With
                            SemPase = HEAX.Semana
                        Next

                        ' SemPase is reused by the pricing loop to detect a change of week. The
                        ' base wage for every weekly budget follows concept 10's Exento_UMA flag,
                        ' even for the holiday, rest and fixed concepts, whose helpers receive
                        ' their own flags.
                        SemPase = 0
                        '-------------------------------------'SALARIO MAXIMO
                        SIMAXHE = IIf(mCONCEPTOS.ITEM("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        '-------------------------------------'HORAS EXTRAS DOBLES
                        For Each HEAX As CLS_TIEMPoEXTRA In HEAcumuladas
                            'Generar el campo de TOTAL
                            Dim dblMontoEx10 As Double = SIMAXHE * 5
                            ' dblMontoEx10, set just above, is a fresh budget of five base wages
                            ' for each accumulated week, e.g. 5 × 100 = 500. dblExentosAnteriores
                            ' sums the exempt shares given within one week and starts over when
                            ' the week changes.
                            If HEAX.Semana <> SemPase Then dblExentosAnteriores = 0
                            dblCro = cro
                            ' Up to 9 hours a week pay as doubles and the rest as triples: 12
                            ' actual hours give 9 doubles and 3 triples, 6 give 6 and 0. Both
                            ' results are added to whatever the accumulator's double and triple
                            ' fields already hold.
                            HorasDoblesMax = 9
                            'Acumular las semanas
                            HEAX.HorasExtraDobles += IIf(HEAX.HorasExtraActuales >= HorasDoblesMax, HorasDoblesMax, HEAX.HorasExtraActuales)
                            HEAX.HorasExtraTriples += IIf(HEAX.HorasExtraActuales >= HorasDoblesMax, HEAX.HorasExtraActuales - HorasDoblesMax, 0)

                            With HEAX 'Traer el item que se sumara al acumulado
                                ' When the truncated flag is True nothing is priced on this pass
                                ' and SemPase is not updated.
                                If HE.IsSemanaTrunca = False Then
                                    Dim ARR() As Double
                                    ' ARR(0) is the doubles amount and ARR(1) its exempt share,
                                    ' both worked out by the helper from the wage and hours.
                                    ARR = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, .HorasExtraDobles, 0, dblCro, dblExentosAnteriores, mCONCEPTOS.ITEM("10").Exento_UMA)
                                    With mCONCEPTOS.ITEM("10") 'Traer el item que se sumara al acumulado (Horas Extras)
                                        ' Cap1 accumulates hours while Total accumulates money.
                                        .Cap1 += HEAX.HorasExtraDobles 'Llena el campo captura Dobles
                                        .Total += ARR(0)
                                        '------------
                                        dblExentosAnteriores += ARR(1)
                                        '------------
                                        isEx = ARR(1)
                                        ' The doubles draw on the weekly budget first. If their
                                        ' exempt share reaches the whole budget, exactly the
                                        ' budget is booked as exempt and it drops to 0, leaving
                                        ' nothing for the later concepts. Example: budget 500 and
                                        ' ARR(1) 600 give 500 exempt, and the rest of Total is
                                        ' taxed.
                                        If isEx >= dblMontoEx10 Then
                                            mCONCEPTOS.ITEM("EX10").Total += dblMontoEx10
                                            mCONCEPTOS.ITEM("10").Exento += dblMontoEx10
                                            mCONCEPTOS.ITEM("10").Gravado = mCONCEPTOS.ITEM("10").Total - mCONCEPTOS.ITEM("10").Exento
                                            dblMontoEx10 = 0
                                        Else
                                            ' Otherwise the helper's exempt share is booked in
                                            ' full and taken off the budget, so 450 out of 500
                                            ' leaves 50 for holidays, rest days and fixed hours.
                                            ' The clamp keeps the budget from going negative.
                                            If mCONCEPTOS.ITEM("10").Total > 0 Then
                                                mCONCEPTOS.ITEM("EX10").Total += ARR(1)
                                                mCONCEPTOS.ITEM("10").Exento += ARR(1)
                                                mCONCEPTOS.ITEM("10").Gravado = mCONCEPTOS.ITEM("10").Total - mCONCEPTOS.ITEM("10").Exento
                                                dblMontoEx10 -= ARR(1)
                                                dblMontoEx10 = IIf(dblMontoEx10 <= 0, 0, dblMontoEx10)
                                            End If
                                        End If
                                    End With
                                    '------------ GRABAR HORAS TRIPLES
                                    Dim ARRT() As Double
                                    ' Triple hours carry no exemption. The whole amount becomes
                                    ' taxed on 11 and is also added to PGR1 through ARRT(2).
                                    ARRT = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HEAX.HorasExtraTriples)
                                    With mCONCEPTOS.ITEM("11") 'Traer el item que se sumara al acumulado (Horas Extras)
                                        .Cap1 += HEAX.HorasExtraTriples
                                        .Total += ARRT(0)
                                        mCONCEPTOS.ITEM("PGR1").Total += ARRT(2)
                                        .Exento = 0
                                        .Gravado = .Total - .Exento
                                    End With
                                    'Aqui va la apropiacion de los dos conceptos de Horas extra
                                    '-------------------------------------'FESTIVO
                                    Dim ARRF() As Double
                                    ' The holiday helper sets its own cap from the number of days.
                                    ' Here, only the week's remaining budget limits what is booked
                                    ' as exempt.
                                    ARRF = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HEAX.FestivoActual, 0, dblCro, dblExentosAnteriores, mCONCEPTOS.ITEM("17").Exento_UMA)
                                    With mCONCEPTOS.ITEM("17") 'Traer el item que se sumara al acumulado
                                        .Cap1 += HEAX.FestivoActual
                                        '---------------- FESTIVO
                                        .Total += ARRF(0)
                                        '------------
                                        dblExentosAnteriores += ARRF(1)
                                        '------------
                                        isEx = ARRF(1)
                                        ' The budget > 0 test stops a spent budget from booking
                                        ' anything. With a positive budget the exempt part is
                                        ' limited to what remains of it.
                                        If isEx >= dblMontoEx10 And dblMontoEx10 > 0 Then
                                            mCONCEPTOS.ITEM("EX17").Total += dblMontoEx10
                                            mCONCEPTOS.ITEM("17").Exento += dblMontoEx10
                                            mCONCEPTOS.ITEM("17").Gravado = mCONCEPTOS.ITEM("17").Total - mCONCEPTOS.ITEM("17").Exento
                                            dblMontoEx10 = 0
                                        Else
                                            If isEx > 0 And dblMontoEx10 > 0 And isEx < dblMontoEx10 Then
                                                mCONCEPTOS.ITEM("EX17").Total += ARRF(1)
                                                mCONCEPTOS.ITEM("17").Exento += ARRF(1)
                                                mCONCEPTOS.ITEM("17").Gravado = mCONCEPTOS.ITEM("17").Total - mCONCEPTOS.ITEM("17").Exento
                                                dblMontoEx10 -= ARRF(1)
                                                dblMontoEx10 = IIf(dblMontoEx10 <= 0, 0, dblMontoEx10)
                                            Else
                                                ' Reached only with a positive exempt share and a
                                                ' budget already at 0. Nothing is added to the
                                                ' exempt part, so Gravado now includes the new
                                                ' holiday amount in full.
                                                If mCONCEPTOS.ITEM("17").Total <> 0 And isEx > 0 Then
                                                    mCONCEPTOS.ITEM("EX17").Total += 0
                                                    mCONCEPTOS.ITEM("17").Exento += 0
                                                    mCONCEPTOS.ITEM("17").Gravado = mCONCEPTOS.ITEM("17").Total - mCONCEPTOS.ITEM("17").Exento
                                                End If
                                            End If
                                        End If
                                    End With
                                    ' Rest days pass dblCro, the raw entry count, as the
                                    ' multiplier of the helper's cap. Holidays instead use their
                                    ' rounded-up day count.
                                    Dim ARRD() As Double

                                    '-------------------------------------'DESCANSO
                                    ARRD = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HEAX.DescansoActuales, 0, dblCro, dblExentosAnteriores, mCONCEPTOS.ITEM("18").Exento_UMA)
                                    With mCONCEPTOS.ITEM("18") 'Traer el item que se sumara al acumulado
                                        .Cap1 += HEAX.DescansoActuales
                                        '---------------- DESCANSO
                                        .Total += ARRD(0)
                                        '------------
                                        dblExentosAnteriores += ARRD(1)
                                        '------------
                                        isEx = ARRD(1)
                                        ' Same budget sharing as holidays, drawing on what the
                                        ' doubles and holidays left for the week.
                                        If isEx >= dblMontoEx10 And dblMontoEx10 > 0 Then
                                            mCONCEPTOS.ITEM("EX18").Total += dblMontoEx10
                                            mCONCEPTOS.ITEM("18").Exento += dblMontoEx10
                                            mCONCEPTOS.ITEM("18").Gravado = mCONCEPTOS.ITEM("18").Total - mCONCEPTOS.ITEM("18").Exento
                                            dblMontoEx10 = 0
                                        Else
                                            If isEx > 0 And dblMontoEx10 > 0 And isEx < dblMontoEx10 Then
                                                mCONCEPTOS.ITEM("EX18").Total += ARRD(1)
                                                mCONCEPTOS.ITEM("18").Exento += ARRD(1)
                                                mCONCEPTOS.ITEM("18").Gravado = mCONCEPTOS.ITEM("18").Total - mCONCEPTOS.ITEM("18").Exento
                                                dblMontoEx10 -= ARRD(1)
                                                dblMontoEx10 = IIf(dblMontoEx10 <= 0, 0, dblMontoEx10)
                                            Else
                                                ' Like the holiday branch, this one only acts on a
                                                ' positive exempt part. The budget is already used
                                                ' up when it is reached, so fixed overtime below
                                                ' gets no exemption for this week.
                                                If mCONCEPTOS.ITEM("18").Total <> 0 And isEx > 0 Then
                                                    mCONCEPTOS.ITEM("EX18").Total += 0
                                                    mCONCEPTOS.ITEM("18").Exento += 0
                                                    mCONCEPTOS.ITEM("18").Gravado = mCONCEPTOS.ITEM("18").Total - mCONCEPTOS.ITEM("18").Exento
                                                    dblMontoEx10 = 0
                                                End If
                                            End If
                                        End If
                                    End With

                                    'Calcular las horas extras fijas
                                    Dim ARRHXF() As Double
                                    ' Fixed hours come last and use whatever remains of the week's
                                    ' budget. Their exempt part is posted to EX10, the same total
                                    ' the doubles feed.
                                    ARRHXF = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, HEAX.HorasExtra_fijas, 0, dblCro, dblExentosAnteriores, mCONCEPTOS.ITEM("10C").Exento_UMA)
                                    mCONCEPTOS.ITEM("10C").Cap1 += HEAX.HorasExtra_fijas 'Llena el campo captura fijas
                                    mCONCEPTOS.ITEM("10C").Total += ARRHXF(0)
                                    '------------
                                    dblExentosAnteriores += ARRHXF(1)
                                    '------------
                                    isEx = ARRHXF(1)
                                    If isEx >= dblMontoEx10 And dblMontoEx10 > 0 Then
                                        mCONCEPTOS.ITEM("EX10").Total += dblMontoEx10
                                        mCONCEPTOS.ITEM("10C").Exento += dblMontoEx10
                                        mCONCEPTOS.ITEM("10C").Gravado = mCONCEPTOS.ITEM("10C").Total - mCONCEPTOS.ITEM("10C").Exento
                                        dblMontoEx10 = 0
                                    Else
                                        If isEx > 0 And dblMontoEx10 > 0 And isEx < dblMontoEx10 Then
                                            mCONCEPTOS.ITEM("EX10").Total += ARRHXF(1)
                                            mCONCEPTOS.ITEM("10C").Exento += ARRHXF(1)
                                            mCONCEPTOS.ITEM("10C").Gravado = mCONCEPTOS.ITEM("10C").Total - mCONCEPTOS.ITEM("10C").Exento
                                            dblMontoEx10 -= ARRHXF(1)
                                            dblMontoEx10 = IIf(dblMontoEx10 <= 0, 0, dblMontoEx10)
                                        Else
                                            ' Reached when the exempt share is 0 or the budget is
                                            ' spent. Nothing is added to the exempt part, so the
                                            ' new 10C amount is taxed in full.
                                            If mCONCEPTOS.ITEM("10C").Total <> 0 And isEx >= 0 Then
                                                mCONCEPTOS.ITEM("EX10").Total += 0
                                                mCONCEPTOS.ITEM("10C").Exento += 0
                                                mCONCEPTOS.ITEM("10C").Gravado = mCONCEPTOS.ITEM("10C").Total - mCONCEPTOS.ITEM("10C").Exento
                                                dblMontoEx10 = 0
                                            End If
                                        End If
                                    End If

                                    ' Set only for priced weeks, so the next week-change test
                                    ' compares against the last priced week.
                                    SemPase = HEAX.Semana
                                End If
                            End With
                        Next
                        ' EX10 at this point also includes the fixed-hours exempt part, so it
                        ' reaches EXEN through the same line.
                        With mCONCEPTOS
                            .Item("EXEN").Total += mCONCEPTOS.ITEM("EX10").Total
                            .Item("EXEN").Total += mCONCEPTOS.ITEM("EX17").Total
                            .Item("EXEN").Total += mCONCEPTOS.ITEM("EX18").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' Any exception is shown in a message box and swallowed. Items updated before the
            ' failure keep their partial values.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices triple hours at three times the hourly rate, which is the daily wage over 8. Example:
    ''' wage 400 and 3 hours give 50 × 3 × 3 = 450, stored in both Mo(0) and Mo(2). Mo(1), the
    ''' exempt share, stays 0. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Mo As Double() = New Double(0 To 3) {}
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Mo(0) = (.SueldoDiario / 8) * 3 * Horas
                    Mo(2) = Mo(0)
                    Mo(2) = Mo(0)
                End If
            End With
            Return Mo
        Catch ex As Exception
            ' After an exception the function returns Nothing, so the caller's index into the
            ' result fails into the caller's own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours at twice the daily wage over 8 and makes half the amount exempt, capped
    ''' at five base wages. Example: wage 400 and 9 hours give 900, half 450, and with a cap of 5 ×
    ''' 100 = 500 that means 450 exempt and 450 taxed. Wage 800 gives 1800, with 500 exempt and 1300
    ''' taxed. Mo(3) repeats the exempt share. Zero hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal Horas As Double, ByVal MontoAnterior As Double,
    ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Mo As Double() = New Double(0 To 4) {}
        Dim MaxEx As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        MaxEx = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        MaxEx = MaxEx * 5
                        Mo(0) = ((mTRABAJADOR.SueldoDiario / 8) * 2) * Horas
                        'Hacer el calculo tal cual no importa si es semana trunca

                        If Mo(0) / 2 <= MaxEx Then
                            Mo(1) = Mo(0) / 2
                            Mo(2) = Mo(0) / 2
                            Mo(3) = Mo(0) / 2
                        Else 'Es Excento
                            Mo(1) = MaxEx
                            Mo(2) = Mo(0) - MaxEx
                            Mo(3) = MaxEx
                        End If
                    End If
                End With
            End With
            Return Mo
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_P_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the amount the same way as the doubles helper, but the hourly rate is the daily wage
    ''' over 7. Example: wage 700 and 3 hours give 100 × 2 × 3 = 600, so 300 is exempt when the cap
    ''' is at least 300.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal Horas As Double, ByVal MontoAnterior As Double,
    ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Mo As Double() = New Double(0 To 4) {}
        Dim MaxEx As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        MaxEx = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        MaxEx = MaxEx * 5
                        Mo(0) = ((mTRABAJADOR.SueldoDiario / 7) * 2) * Horas
                        'Hacer el calculo tal cual no importa si es semana trunca

                        If Mo(0) / 2 <= MaxEx Then
                            Mo(1) = Mo(0) / 2
                            Mo(2) = Mo(0) / 2
                            Mo(3) = Mo(0) / 2
                        Else 'Es Excento
                            Mo(1) = MaxEx
                            Mo(2) = Mo(0) - MaxEx
                            Mo(3) = MaxEx
                        End If
                    End If
                End With
            End With
            Return Mo
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices rest days at twice the daily wage per day, with half exempt. The cap is five base
    ''' wages times nExentos, which the weekly routine fills with the raw entry count. Example: wage
    ''' 400 and 1 day give 800, half 400. With base 100 and 3 entries the cap is 1500, so 400 is
    ''' exempt. An nExentos of 0 makes the cap 0 and the whole amount taxed.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal Dias As Double, ByVal MontoAnterior As Double,
    ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Mo As Double() = New Double(0 To 4) {}
        Try
            With mTRABAJADOR
                With mPERIODO
                    'Evaluar que horas calcular
                    If Dias > 0 Then
                        Dim MaxEx As Double
                        MaxEx = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        MaxEx = MaxEx * 5 * nExentos
                        Mo(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias
                        'Hacer el calculo tal cual no importa si es semana trunca

                        If Mo(0) / 2 <= MaxEx Then
                            Mo(1) = Mo(0) / 2
                            Mo(2) = Mo(0) / 2
                            Mo(3) = Mo(0) / 2
                        Else 'Es Excento
                            Mo(1) = MaxEx
                            Mo(2) = Mo(0) - MaxEx
                            Mo(3) = MaxEx
                        End If
                    End If
                End With
            End With
            Return Mo
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices holidays the same way as rest days, but replaces the nExentos it receives with the
    ''' number of days rounded up. The cap is therefore five base wages per started day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal Dias As Double, ByVal MontoAnterior As Double,
    ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Mo As Double() = New Double(0 To 4) {}
        Try
            With mTRABAJADOR
                With mPERIODO
                    'Evaluar que horas calcular
                    If Dias > 0 Then
                        Dim MaxEx As Double
                        MaxEx = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Example: 1.5 days truncates to 1, has a fraction, so it becomes 2; 2
                        ' days stays 2. With wage 400 and base 100, 1.5 days give 1200, half 600,
                        ' cap 1000, so 600 is exempt.
                        nExentos = IIf(Dias - Math.Truncate(CDec(Dias)) > 0, Math.Truncate(CDec(Dias)) + 1, Math.Truncate(CDec(Dias)))
                        MaxEx = MaxEx * 5 * nExentos
                        Mo(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias
                        'Hacer el calculo tal cual no importa si es semana trunca

                        If Mo(0) / 2 <= MaxEx Then
                            Mo(1) = Mo(0) / 2
                            Mo(2) = Mo(0) / 2
                            Mo(3) = Mo(0) / 2
                        Else 'Es Excento
                            Mo(1) = MaxEx
                            Mo(2) = Mo(0) - MaxEx
                            Mo(3) = MaxEx
                        End If
                    End If
                End With
            End With
            Return Mo
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Books 10A as fully taxed. When it is captured, Cap1 is taken as the amount itself, Exento
    ''' stays 0 and EX10 gains nothing. When it is not captured, an existing nonzero Total is kept
    ''' and likewise made fully taxed.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'AQUI SE APROPIA LA PERCEPCION DE HORAS DOBLES
                Dim SIMAXHE As Double = IIf(.Item("10A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                '-------------------------------------'SALARIO
                .Item("10A").Exento = 0
                .Item("10A").Gravado = 0
                If .Item("10A").Capturado Then .ITEM("10A").Total = .ITEM("10A").Cap1
                If .Item("10A").Total <> 0 Then
                    .Item("10A").Exento = 0
                    .Item("10A").Gravado = .Item("10A").Total
                    .Item("EX10").Total += .Item("10A").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For a captured Cap1 amount, the whole amount is exempt when the daily wage is at most the
    ''' base, chosen by AplicaUma = "SI". Otherwise half is exempt, up to five base wages. Example:
    ''' Total 1200, base 100 and wage 300 give a half of 600, which exceeds 500, so 500 is exempt
    ''' and 700 taxed. The exempt part goes to EX10 but not to EXEN. Without capture Exento and
    ''' Gravado are left at 0 while Total stays.
    ''' </summary>
    Public Function p_10B_HorasDoblesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'AQUI SE APROPIA LA PERCEPCION DE HORAS DOBLES
                Dim SIMAXHE As Double = IIf(.Item("10B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                '-------------------------------------'SALARIO MAXIMO
                Dim ISRMaxEX10B As Double = SIMAXHE * 5 * 1
                '-------------------------------------'SALARIO
                .Item("10B").Exento = 0
                .Item("10B").Gravado = 0
                If .Item("10B").Capturado Then
                    .ITEM("10B").Total = .ITEM("10B").Cap1
                    If mTRABAJADOR.SueldoDiario <= SIMAXHE Then
                        .Item("10B").Exento = .Item("10B").Total
                        .Item("10B").Gravado = 0
                    Else
                        If .Item("10B").Total / 2 <= ISRMaxEX10B Then
                            .Item("10B").Exento = .Item("10B").Total / 2
                            .Item("10B").Gravado = .Item("10B").Total / 2
                        Else
                            .Item("10B").Exento = ISRMaxEX10B
                            .Item("10B").Gravado = .Item("10B").Total - ISRMaxEX10B
                        End If
                    End If
                    .Item("EX10").Total += .Item("10B").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDoblesCapturadas : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 10C is captured, Cap1 is treated as hours and Total, Exento and Gravado are replaced at
    ''' twice the daily wage over 7. Any 10C values from the weekly routine are overwritten, but its
    ''' earlier additions to EX10 and EXEN remain. Example: 3 hours at wage 700 give 600; with base
    ''' 100 the cap is 500 and 300 is exempt.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("10C").Capturado Then
                            mCONCEPTOS.Item("10C").Total = (mCONCEPTOS.Item("10C").Cap1 * (.SueldoDiario / 7) * 2)
                            mCONCEPTOS.Item("10C").Exento = 0
                            mCONCEPTOS.Item("10C").Gravado = 0
                            Dim SIMAXHE As Double = IIf(mCONCEPTOS.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim ISRMaxEX10C As Double = SIMAXHE * 5
                            If mCONCEPTOS.Item("10C").Total <> 0 Then
                                If mTRABAJADOR.SueldoDiario <= SIMAXHE Then
                                    mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Total
                                    mCONCEPTOS.Item("10C").Gravado = 0
                                Else
                                    If mCONCEPTOS.Item("10C").Total / 2 <= ISRMaxEX10C Then
                                        mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Total / 2
                                        mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total / 2
                                    Else
                                        mCONCEPTOS.Item("10C").Exento = ISRMaxEX10C
                                        mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - ISRMaxEX10C
                                    End If
                                    ' Uses the exempt parts of 10, 17 and 18 as already set by the
                                    ' weekly routine. If together they exceed five base wages, 10C
                                    ' loses its whole exemption: 450 + 70 = 520 > 500 makes 10C
                                    ' fully taxed. This test is skipped when the wage is at most
                                    ' the base.
                                    Dim Exentos As Double = mCONCEPTOS.Item("10").Exento + mCONCEPTOS.Item("17").Exento + mCONCEPTOS.Item("18").Exento
                                    If Exentos > ISRMaxEX10C Then
                                        mCONCEPTOS.Item("10C").Exento = 0
                                        mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total
                                    End If
                                End If
                                ' The exempt part is added to both EX10 and EXEN, unlike p_10B,
                                ' which feeds only EX10.
                                mCONCEPTOS.Item("EX10").Total += mCONCEPTOS.Item("10C").Exento
                                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("10C").Exento
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes both Total and Gravado. Exento is not touched, so any value it held
    ''' before stays, and nothing is posted to EX10 or EXEN.
    ''' </summary>
    Public Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'AQUI SE APROPIA LA PERCEPCION DE HORAS TRIPLES
                Dim SIMAXHE As Double = IIf(.Item("11A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                '-------------------------------------'SALARIO MAXIMO
                Dim ISRMaxEX11A As Double = SIMAXHE * 5 * 1
                '-------------------------------------'SALARIO

                If .Item("11A").Capturado Then
                    .Item("11A").Total = .Item("11A").Cap1
                    .Item("11A").Gravado = .Item("11A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " + ex.Message)
        End Try
    End Function
End Class
