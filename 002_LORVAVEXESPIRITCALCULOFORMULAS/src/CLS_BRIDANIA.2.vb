' Computes one worker's pay supplements for a payroll period: overtime, fixed overtime, double
' shifts, bonus, holidays and rest days worked, Sunday premium and vacation. Each result is
' written into the shared concept collection, keyed by concept code. The overtime routine first
' merges the time records week by week, then splits each week's hours into double and triple
' hours. It passes those amounts through helper functions that return arrays holding total,
' exempt, taxed and the running weekly exempt amount, and each helper's running amount is fed to
' the next so that doubles, holidays and rest days share one weekly cap in that order. The public
' routines return Nothing, so all their output is the changed concepts; several add onto totals
' such as EXEN, EX10, PGR1 and Cap1 that they never reset, so the caller's call order and starting
' values matter. Every routine catches its own exceptions and shows them in a message box instead
' of raising them.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES

Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO

#Region "COMPLEMENTOS DE PAGO"
    ''' <summary>
    ''' Builds per-week sums from the raw time records and turns them into amounts for concepts 10
    ''' (double hours), 11 (triple hours), 17 (holidays) and 18 (rest days), with their exempt
    ''' shares in EX10, EX17 and EX18. When no record collection is given, no concept is touched.
    ''' The function itself returns Nothing; the caller reads the results from mCONCEPTOS.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' DESCANSOS EN COLECCION Vs TABLA DE HRS EXTRS VARIAS TABLAS
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            Dim mPERIODOc As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            ' Week of the previous record, compared with each record's week to tell when a new
            ' week entry must be started.
            Dim xSem As Integer ' SEMANA
            ' Only these totals are reset. Cap1 of 10, 11, 17 and 18, and Total of 17
            ' and 18, are added onto whatever they already hold.
            mCONCEPTOSX("10").Total = 0
            mCONCEPTOSX("EX10").Total = 0
            mCONCEPTOSX("EX17").Total = 0
            mCONCEPTOSX("EX18").Total = 0
            mCONCEPTOSX("11").Total = 0

            ' Set back to 0 whenever the week changes. It carries the exempt amount already
            ' granted in the current week from one helper call to the next.
            Dim Descanso_Anterior As Double = 0 ' ACUMULADOR DE EXENTOS POR SEMANA

            ' One merged entry per week, keyed by the week number as text.
            Dim nPersonaHrs As CLS_TIEMPoEXTRA_COLLECTION = New CLS_TIEMPoEXTRA_COLLECTION
            Dim nPersonaHrsTmp As CLS_TIEMPoEXTRA
            Dim nPersonaHrs002 As CLS_TIEMPoEXTRA

            Dim nTimeExtraEnt As Double
            Dim nTimeExtraEntQ10 As Integer
            Dim nSUELDO_MINIMO As Double
            Dim nMULTIPLICADOR_DE_SALARIO_MINIMO As Integer
            Dim SalarioMerito As Double
            Dim SM01 As Integer
            Dim SM05 As Double
            Dim SM05Maximo As Double

            Dim SMHE As Double 'Salario Minimo x Horas Extras
            Dim nExentos As Double
            Dim mNumero As Double
            ' Counts the raw records, not the weeks; the count is later passed to every helper as
            ' its nExentos argument.
            Dim ACTUALES_ENTEROS As Integer = 0

            Dim HORAS_EXTRAS_DOBLES_P As Double()
            Dim HORAS_EXTRAS_TRIPLES_P As Double()
            Dim FESTIVO_P As Double()
            Dim DESCANSO_P As Double()
            Dim HORAS_EXTRAS_FIJAS_P As Double()

            ' First pass: only consecutive records that share a week are summed into the same
            ' entry.
            For Each nTimeExtra As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                ACTUALES_ENTEROS += 1

                '=== primer recorrido
                If nTimeExtra.Semana <> xSem Then ' PRIMERA ITERACION
                    nPersonaHrsTmp = New CLS_TIEMPoEXTRA
                    nPersonaHrsTmp.ClaveConcepto = nTimeExtra.Semana.ToString
                Else
                    ' Same week as the previous record, so the entry already stored under that
                    ' week key keeps accumulating.
                    nPersonaHrsTmp = nPersonaHrs(nTimeExtra.Semana.ToString)
                End If

                With nPersonaHrsTmp
                    .DescansoActuales += nTimeExtra.DescansoActuales
                    .DescansoAnteriores += nTimeExtra.DescansoAnteriores
                    .DescansoTotal += nTimeExtra.DescansoTotal
                    .FestivoActual += nTimeExtra.FestivoActual
                    .FestivoAnteriores += nTimeExtra.FestivoAnteriores
                    .FestivoTotal += nTimeExtra.FestivoTotal
                    .HorasExtraActuales += nTimeExtra.HorasExtraActuales
                    .HorasExtraAnteriores += nTimeExtra.HorasExtraAnteriores
                    .HorasExtraTotales += nTimeExtra.HorasExtraTotales
                    .HorasExtra_fijas += nTimeExtra.HorasExtra_fijas

                End With
                nPersonaHrsTmp.ClavePeriodo = nTimeExtra.ClavePeriodo
                nPersonaHrsTmp.Semana = nTimeExtra.Semana

                ' Add runs for every record, including when the entry was fetched from the
                ' collection rather than newly created.
                nPersonaHrs.Add(nPersonaHrsTmp)
                xSem = nTimeExtra.Semana
            Next
            '=== esta recorrida ya la hacemos pensando en los valores acumulados por semana
            xSem = 0
            ' The minimum wage is read once and used for the whole second pass.
            nSUELDO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' Second pass, over the merged weeks, so each week's sums are split and priced once.
            For Each nTimeExtra As CLS_TIEMPoEXTRA In nPersonaHrs
                ' The merit ceiling restarts each week at 10 minimum wages for a category starting
                ' with Q and at 5 otherwise. With a minimum wage of 100 that gives 1000 or 500;
                ' the exempt amounts below then lower it, never below 0.
                nMULTIPLICADOR_DE_SALARIO_MINIMO = IIf(Mid(mPERIODOc.Categoria, 1, 1) = "Q", 10, 5)
                SalarioMerito = nSUELDO_MINIMO * nMULTIPLICADOR_DE_SALARIO_MINIMO

                ' A new week clears the accumulator, so the weekly exempt cap starts over.
                If nTimeExtra.Semana <> xSem Then Descanso_Anterior = 0
                nTimeExtraEnt = ACTUALES_ENTEROS
                nTimeExtraEntQ10 = IIf(Mid(mPERIODOc.Categoria, 1, 1) = "Q", 18, 9)

                'CALCULO DE NUMERO DE HORAS DOBLES Y TRIPLES
                SM01 = 9
                ' The first 9 actual hours of the week are paid double and the rest triple: 12
                ' hours give 9 double and 3 triple, while 7 hours give 7 double and 0 triple.
                nTimeExtra.HorasExtraDobles += IIf(nTimeExtra.HorasExtraActuales >= SM01, SM01, nTimeExtra.HorasExtraActuales)
                nTimeExtra.HorasExtraTriples += IIf(nTimeExtra.HorasExtraActuales >= SM01, nTimeExtra.HorasExtraActuales - SM01, 0)

                ' The flag is read from nPersonaHrsTmp, the last entry built in the first pass,
                ' not from the week being processed, so the same value decides for every week.
                If nPersonaHrsTmp.IsSemanaTrunca = False Then
                    ' NUMERO DE HORAS DOBLES
                    HORAS_EXTRAS_DOBLES_P = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, nTimeExtra.HorasExtraDobles, 0, nTimeExtraEnt, Descanso_Anterior)

                    ' Hours are added to Cap1 and money to Total; slot 0 is the full double pay
                    ' and slot 1 its exempt part.
                    mCONCEPTOSX("10").Cap1 += nTimeExtra.HorasExtraDobles
                    mCONCEPTOSX("10").Total += HORAS_EXTRAS_DOBLES_P(0)
                    ' Index 3 of every helper result is the week's exempt amount so far, or
                    ' the cap once it is reached. It becomes the accumulator, unless smaller,
                    ' before the next helper runs, so the helper order (doubles, holidays, rest
                    ' days) decides which one uses up the weekly cap first.
                    Descanso_Anterior = Max(Descanso_Anterior, HORAS_EXTRAS_DOBLES_P(3))
                    mCONCEPTOSX("EX10").Total += HORAS_EXTRAS_DOBLES_P(1)

                    ' The week's merit ceiling drops by the exempt amount: 1000 minus 300 exempt
                    ' leaves 700. An exempt amount at or above the ceiling sets it to 0.
                    nExentos = HORAS_EXTRAS_DOBLES_P(1)
                    If nExentos >= SalarioMerito Then
                        SalarioMerito = 0
                    Else
                        SalarioMerito -= HORAS_EXTRAS_DOBLES_P(1)
                        SalarioMerito = IIf(SalarioMerito <= 0, 0, SalarioMerito)
                    End If

                    '*** calculo de horas extras triples
                    HORAS_EXTRAS_TRIPLES_P = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, nTimeExtra.HorasExtraTriples)
                    ' Triple hours only add taxed pay. Their helper leaves the exempt and running
                    ' slots at 0, so they neither enter EX10 nor move the weekly accumulator.
                    mCONCEPTOSX("11").Cap1 += nTimeExtra.HorasExtraTriples
                    mCONCEPTOSX("11").Total += HORAS_EXTRAS_TRIPLES_P(0)

                    '*** calculo de festivos

                    FESTIVO_P = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, nTimeExtra.FestivoActual, 0, nTimeExtraEnt, Descanso_Anterior)
                    ' Holiday days go to concept 17. The helper receives the accumulator already
                    ' raised by the double hours, so holidays get only the exempt room the doubles
                    ' left.
                    mCONCEPTOSX("17").Cap1 += nTimeExtra.FestivoActual
                    mCONCEPTOSX("17").Total += FESTIVO_P(0)
                    Descanso_Anterior = Max(Descanso_Anterior, FESTIVO_P(3))
                    mCONCEPTOSX("EX17").Total += FESTIVO_P(1)

                    ' Unlike the other two blocks, a zero holiday exempt still sets the ceiling to
                    ' 0 whenever concept 17 holds any total, including totals from earlier weeks
                    ' or from before this routine, since 17 is not reset here.
                    nExentos = FESTIVO_P(1)
                    If nExentos >= SalarioMerito Then
                        If SalarioMerito > 0 Then
                            SalarioMerito = 0
                        ElseIf mCONCEPTOSX("17").Total <> 0 Then
                            SalarioMerito = 0
                        End If
                    ElseIf nExentos <> 0 Then
                        SalarioMerito -= nExentos
                        SalarioMerito = IIf(SalarioMerito <= 0, 0, SalarioMerito)
                    ElseIf mCONCEPTOSX("17").Total <> 0 Then
                        SalarioMerito = 0
                    End If

                    '*** descanso trabajado 18

                    DESCANSO_P = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, nTimeExtra.DescansoActuales, 0, nTimeExtraEnt, Descanso_Anterior)
                    ' Rest days worked go to concept 18 last, so they get only the exempt room
                    ' left after doubles and holidays.
                    mCONCEPTOSX("18").Cap1 += nTimeExtra.DescansoActuales
                    mCONCEPTOSX("18").Total += DESCANSO_P(0)
                    Descanso_Anterior = Max(Descanso_Anterior, DESCANSO_P(3))
                    mCONCEPTOSX("EX18").Total += DESCANSO_P(1)

                    nExentos = DESCANSO_P(1)
                    If nExentos >= SalarioMerito Then
                        SalarioMerito = 0
                    Else
                        SalarioMerito -= DESCANSO_P(1)
                        SalarioMerito = IIf(SalarioMerito <= 0, 0, SalarioMerito)
                    End If

                    ' xSem only advances inside this block, so the week-change test at the top
                    ' compares against the last week processed here.
                    xSem = nTimeExtra.Semana
                End If
            Next

            ' EX10, EX17 and EX18 are summed into EXEN after all weeks are done. All three were
            ' reset at the start.
            mCONCEPTOSX("EXEN").Total += mCONCEPTOSX("EX10").Total
            mCONCEPTOSX("EXEN").Total += mCONCEPTOSX("EX17").Total
            mCONCEPTOSX("EXEN").Total += mCONCEPTOSX("EX18").Total

        Catch ex As Exception
            ' Any failure, including indexing a helper result that came back as Nothing, ends the
            ' whole computation with the totals reached so far.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits double overtime pay into exempt and taxed parts and returns slots 0 total, 1 exempt,
    ''' 2 taxed and 3 running weekly exempt; with zero or negative hours every slot stays 0. Hourly
    ''' pay is the daily wage over 8, doubled. Example with a daily wage of 400, a minimum wage of
    ''' 100 and a category not starting with Q (cap 500): 6 hours give 600, whose half (300) fits
    ''' the cap, so 300 is exempt and 300 taxed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim nSueldoMinimo As Double
        Dim nMULTIPLICADOR_DE_SALARIO_MINIMO As Double
        Dim nValorBasicoHorasExtraDobles As Double

        Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODOc As CLS_PERIODO = mPERIODO

        ' Slots 0 to 4; the caller reads slots 0, 1 and 3.
        Dim HEX_01(4) As Double
        'Exento sueldo minimo * 10'XXXXX = SueldoMerito / Diasaplicado * 2 * Horas
        'Gravado 1 = Diasaplicados * sueldodiario * 2 * Horas

        Try
            If Horas > 0 Then
                ' The exempt cap is 10 minimum wages for a category starting with Q and 5
                ' otherwise, the same factor the caller uses for its merit ceiling.
                nSueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                nMULTIPLICADOR_DE_SALARIO_MINIMO = IIf(Mid(mPERIODOc.Categoria, 1, 1) = "Q", 10, 5)
                nValorBasicoHorasExtraDobles = nSueldoMinimo * nMULTIPLICADOR_DE_SALARIO_MINIMO

                HEX_01(0) = (mTRABAJADORc.SueldoDiario / 8) * 2 * Horas 'TOTAL DOBLE
                ' At or below the minimum wage the whole amount is exempt and slot 2 stays 0.
                ' Above it, half is exempt up to the cap and the rest is taxed.
                If mTRABAJADORc.SueldoDiario <= nSueldoMinimo Then
                    HEX_01(1) = HEX_01(0) 'EXENTOS
                    HEX_01(3) = HEX_01(0) 'TOTAL
                Else
                    If (HEX_01(0) / 2) <= nValorBasicoHorasExtraDobles Then
                        HEX_01(1) = HEX_01(0) / 2
                        HEX_01(2) = HEX_01(0) / 2
                        HEX_01(3) = HEX_01(0) / 2
                    Else
                        HEX_01(1) = nValorBasicoHorasExtraDobles
                        HEX_01(2) = HEX_01(0) - nValorBasicoHorasExtraDobles
                        HEX_01(3) = nValorBasicoHorasExtraDobles
                    End If
                End If
                '=== checar el exento para corregirlo en el 05 MAXIMO
                If AcumEx + HEX_01(3) > nValorBasicoHorasExtraDobles Then
                    HEX_01(1) = nValorBasicoHorasExtraDobles - AcumEx
                    If HEX_01(1) < 0 Then
                        HEX_01(1) = 0
                    End If

                    HEX_01(3) = nValorBasicoHorasExtraDobles
                Else
                    HEX_01(3) = AcumEx + HEX_01(3)
                End If
            End If
            ' On an exception the function skips this return, shows the message and returns
            ' Nothing.
            Return HEX_01
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple overtime pay is the daily wage over 8, times 3, per hour, stored in slots 0 and 2 as
    ''' fully taxed; slots 1 and 3 stay 0. Example: a daily wage of 400 and 3 hours give 450. Zero
    ''' or negative hours return four zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
        Dim HEX_01(3) As Double

        Try
            If Horas > 0 Then
                HEX_01(0) = (mTRABAJADORc.SueldoDiario / 8) * 3 * Horas
                HEX_01(2) = HEX_01(0)
                HEX_01(2) = HEX_01(0)
            End If
            Return HEX_01
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday worked pay is the daily wage doubled per day. Half of it is exempt, up to 5 minimum
    ''' wages for each started day, and that exempt part is then limited by the weekly accumulator
    ''' just as in the double-hours helper. Returns the same slots: 0 total, 1 exempt, 2 taxed, 3
    ''' running weekly exempt.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim nSueldoMinimo As Double
        Dim nValorBasicoFestivoTrabajado As Double

        Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODOc As CLS_PERIODO = mPERIODO

        Dim HEX_01(4) As Double
        Try
            If Dias > 0 Then
                nSueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                ' Rounds the days up, so 2.5 gives 3 and 2 stays 2; the nExentos argument is
                ' overwritten with this count.
                nExentos = ( _
                            IIf(Dias - CDbl(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, _
                                Decimal.Truncate(Dias) _
                               ) _
                           )

                nValorBasicoFestivoTrabajado = nSueldoMinimo * 5 * nExentos
                'Exento sueldo minimo * 10'XXXXX = SueldoMerito / Diasaplicado * 2 * Horas
                'Gravado 1 = Diasaplicados * sueldodiario * 2 * Horas

                HEX_01(0) = mTRABAJADORc.SueldoDiario * 2 * Dias
                ' Example with a daily wage of 300, a minimum wage of 100 and 1 day: the total is
                ' 600 and the cap 500, and half (300) fits, so 300 is exempt and 300 taxed. With a
                ' daily wage of 100, the full 200 is exempt.
                If mTRABAJADORc.SueldoDiario <= nSueldoMinimo Then
                    HEX_01(1) = HEX_01(0)
                    HEX_01(3) = HEX_01(0)
                Else
                    If (HEX_01(0) / 2) <= nValorBasicoFestivoTrabajado Then
                        HEX_01(1) = HEX_01(0) / 2
                        HEX_01(2) = HEX_01(0) / 2
                        HEX_01(3) = HEX_01(0) / 2
                    Else
                        HEX_01(1) = nValorBasicoFestivoTrabajado
                        HEX_01(2) = HEX_01(0) - nValorBasicoFestivoTrabajado
                        HEX_01(3) = nValorBasicoFestivoTrabajado
                    End If
                End If
                '=== checar el exento para corregirlo en el 05 MAXIMO
                If AcumEx + HEX_01(3) > nValorBasicoFestivoTrabajado Then
                    HEX_01(1) = nValorBasicoFestivoTrabajado - AcumEx
                    If HEX_01(1) < 0 Then
                        HEX_01(1) = 0
                    End If

                    HEX_01(3) = nValorBasicoFestivoTrabajado
                Else
                    HEX_01(3) = AcumEx + HEX_01(3)
                End If
            End If
            Return HEX_01
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest day worked pay, built with the same formula, day rounding and weekly limit as the
    ''' holiday helper.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim nSueldoMinimo As Double
        Dim nValorBasicoDescansoTrabajado As Double

        Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODOc As CLS_PERIODO = mPERIODO

        Dim HEX_01(4) As Double
        Try
            If Dias > 0 Then
                nSueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                ' As in the holiday helper, the nExentos argument is replaced by the days
                ' rounded up, so the cap is 5 minimum wages per started day. Example: a
                ' minimum wage of 100 and 3 days give a cap of 1500.
                nExentos = Ceiling(Dias)
                nValorBasicoDescansoTrabajado = nSueldoMinimo * 5 * nExentos

                'Exento sueldo minimo * 10'XXXXX = SueldoMerito / Diasaplicado * 2 * Horas
                'Gravado 1 = Diasaplicados * sueldodiario * 2 * Horas

                HEX_01(0) = mTRABAJADORc.SueldoDiario * 2 * Dias
                ' Example with a daily wage of 600, a minimum wage of 100 and 2 days: the total is
                ' 2400 and the cap 1000, and half (1200) exceeds it, so 1000 is exempt and 1400
                ' taxed.
                If mTRABAJADORc.SueldoDiario <= nSueldoMinimo Then
                    HEX_01(1) = HEX_01(0)
                    HEX_01(3) = HEX_01(0)
                Else
                    If (HEX_01(0) / 2) <= nValorBasicoDescansoTrabajado Then
                        HEX_01(1) = HEX_01(0) / 2
                        HEX_01(2) = HEX_01(0) / 2
                        HEX_01(3) = HEX_01(0) / 2
                    Else
                        HEX_01(1) = nValorBasicoDescansoTrabajado
                        HEX_01(2) = HEX_01(0) - nValorBasicoDescansoTrabajado
                        HEX_01(3) = nValorBasicoDescansoTrabajado
                    End If
                End If
                '=== checar el exento para corregirlo en el 05 MAXIMO
                If AcumEx + HEX_01(3) > nValorBasicoDescansoTrabajado Then
                    HEX_01(1) = nValorBasicoDescansoTrabajado - AcumEx
                    If HEX_01(1) < 0 Then
                        HEX_01(1) = 0
                    End If

                    HEX_01(3) = nValorBasicoDescansoTrabajado
                Else
                    HEX_01(3) = AcumEx + HEX_01(3)
                End If
            End If
            Return HEX_01
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime split: hourly pay is the daily wage over 7, doubled, and the exempt cap is a
    ''' flat 5 minimum wages whatever the category. Example with a daily wage of 350 and a minimum
    ''' wage of 100: 4 hours give 400, and half (200) fits under 500, so 200 is exempt and 200
    ''' taxed. The weekly limit against AcumEx then works as in the other helpers.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim nSueldoMinimo As Double
        Dim nValorBasicoHorasExtrasFijas As Double

        Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODOc As CLS_PERIODO = mPERIODO

        Dim HEX_01(4) As Double
        Try
            If Horas > 0 Then
                nSueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                nValorBasicoHorasExtrasFijas = nSueldoMinimo * 5
                'HORAS EXTRAS FIJAS TODOS LOS PUESTOS 2 DIF POL
                '5 PM Exento+GravadoSE((($L40/7)*2)*C40;(((SET18*AR18)/7)*2)); por hora


                HEX_01(0) = (mTRABAJADORc.SueldoDiario / 7) * 2 * Horas

                If mTRABAJADORc.SueldoDiario <= nSueldoMinimo Then
                    HEX_01(1) = HEX_01(0)
                    HEX_01(3) = HEX_01(0)
                Else
                    If (HEX_01(0) / 2) <= nValorBasicoHorasExtrasFijas Then
                        HEX_01(1) = HEX_01(0) / 2
                        HEX_01(2) = HEX_01(0) / 2
                        HEX_01(3) = HEX_01(0) / 2
                    Else
                        HEX_01(1) = nValorBasicoHorasExtrasFijas
                        HEX_01(2) = HEX_01(0) - nValorBasicoHorasExtrasFijas
                        HEX_01(3) = nValorBasicoHorasExtrasFijas
                    End If
                End If

                '=== checar el exento para corregirlo en el 05 MAXIMO
                If AcumEx + HEX_01(3) > nValorBasicoHorasExtrasFijas Then
                    HEX_01(1) = nValorBasicoHorasExtrasFijas - AcumEx
                    If HEX_01(1) < 0 Then
                        HEX_01(1) = 0
                    End If

                    HEX_01(3) = nValorBasicoHorasExtrasFijas
                Else
                    HEX_01(3) = AcumEx + HEX_01(3)
                End If

            End If
            Return HEX_01
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime for concept 10C, priced from the captured hours in Cap1 at the daily wage
    ''' over 7, doubled, per hour. Its exempt share is added to EX10 and EXEN. Because
    ''' p_10_HORAS_EXTRAS_ sets EX10 to 0, that addition survives only if this routine runs after
    ''' it. When 10C is not captured, nothing changes.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTOSX As CLS_COLLECTION_CONCEPTOS
        Try
            Dim nSUELDO_MINIMO As Double
            Dim mPERIODOc As CLS_PERIODO = mPERIODO
            mCONCEPTOSX = mCONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTOSX("10C").Capturado Then
                ' Example: 7 hours with a daily wage of 700 give 7 × 100 × 2 = 1400.
                mCONCEPTOSX("10C").Total = mCONCEPTOSX("10C").Cap1 * (mTRABAJADORc.SueldoDiario / 7) * 2
                mCONCEPTOSX("10C").Exento = 0
                mCONCEPTOSX("10C").Gravado = 0

                nSUELDO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                Dim nValorMaximoHorasExtrasFijas As Double = nSUELDO_MINIMO * 5

                If mCONCEPTOSX("10C").Total <> 0 Then
                    ' At or below the minimum wage everything is exempt, and the check against
                    ' other concepts below is skipped.
                    If mTRABAJADORc.SueldoDiario <= nSUELDO_MINIMO Then
                        mCONCEPTOSX("10C").Exento = mCONCEPTOSX("10C").Total
                        mCONCEPTOSX("10C").Gravado = 0
                    Else
                        ' Example with a minimum wage of 100 (cap 500): a total of 1400 has a half
                        ' of 700, above the cap, so 500 is exempt and 900 taxed.
                        If (mCONCEPTOSX("10C").Total / 2) <= nValorMaximoHorasExtrasFijas Then
                            mCONCEPTOSX("10C").Exento = mCONCEPTOSX("10C").Total / 2
                            mCONCEPTOSX("10C").Gravado = mCONCEPTOSX("10C").Total / 2
                        Else
                            mCONCEPTOSX("10C").Exento = nValorMaximoHorasExtrasFijas
                            mCONCEPTOSX("10C").Gravado = mCONCEPTOSX("10C").Total - nValorMaximoHorasExtrasFijas
                        End If
                        ' The exempt amounts already on concepts 10, 17 and 18 share this cap.
                        ' Once they pass it, the Max gives 0 and all of 10C becomes taxed: 600
                        ' already exempt against a cap of 500 leaves 10C with 0 exempt and 1400
                        ' taxed. At or below the cap, the split above stands.
                        Dim YaExento As Double = mCONCEPTOSX("10").Exento + mCONCEPTOSX("17").Exento + mCONCEPTOSX("18").Exento

                        If YaExento > nValorMaximoHorasExtrasFijas Then
                            mCONCEPTOSX("10C").Exento = Max(0, nValorMaximoHorasExtrasFijas - YaExento)
                            mCONCEPTOSX("10C").Gravado = mCONCEPTOSX("10C").Total - mCONCEPTOSX("10C").Exento
                        End If

                    End If

                    ' Reached only for a nonzero total, so an empty 10C adds nothing to EX10 or
                    ' EXEN.
                    mCONCEPTOSX("EX10").Total += mCONCEPTOSX("10C").Exento
                    mCONCEPTOSX("EXEN").Total += mCONCEPTOSX("10C").Exento

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double shifts for concept 15: Cap1 shifts paid at twice the daily wage, plus any amount in
    ''' Cap2, all of it taxed. Both branches give Cap1 × 2 × daily wage, since a zero Cap1 gives 0
    ''' either way. Example: 2 shifts at a daily wage of 300 plus a Cap2 of 50 give 1250. The total
    ''' is also added to PGR1, which is not reset here.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSX("15").Capturado Then
                If mCONCEPTOSX("15").Cap1 <> 0 Then
                    mCONCEPTOSX("15").Total = mCONCEPTOSX("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    mCONCEPTOSX("15").Total = 0
                End If
            Else
                mCONCEPTOSX("15").Total = mCONCEPTOSX("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            mCONCEPTOSX("15").Total += mCONCEPTOSX("15").Cap2
            mCONCEPTOSX("PGR1").Total += mCONCEPTOSX("15").Total

            mCONCEPTOSX("15").Exento = 0
            mCONCEPTOSX("15").Gravado = mCONCEPTOSX("15").Total - mCONCEPTOSX("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bonus for concept 16: a captured bonus takes the amount in Cap2, otherwise the existing
    ''' total is kept. Either way, the whole total is taxed.
    ''' </summary>
    Public Function p_16_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If mCONCEPTOSX("16").Capturado Then
                mCONCEPTOSX("16").Total = mCONCEPTOSX("16").Cap2
            End If

            mCONCEPTOSX("16").Exento = 0
            mCONCEPTOSX("16").Gravado = mCONCEPTOSX("16").Total - mCONCEPTOSX("16").Exento

        Catch ex As Exception
            MessageBox.Show("p_16_BONO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday worked for concept 17 from captured data: Cap1 days at twice the daily wage plus the
    ''' amount in Cap2, so 1 day at 300 with no Cap2 gives 600. This assignment replaces any total
    ''' p_10_HORAS_EXTRAS_ added to 17, so the order of the two calls decides which result remains.
    ''' Exento is set to 0 and Gravado keeps its previous value.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim nSueldoMinimo As Double
        Dim mCONCEPTOSX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR ' cache
        Dim mPERIODOc As CLS_PERIODO = mPERIODO ' cache

        Try
            nSueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            mCONCEPTOSX("17").Total = mCONCEPTOSX("17").Cap1 * mTRABAJADORc.SueldoDiario * 2 + mCONCEPTOSX("17").Cap2
            mCONCEPTOSX("17").Exento = 0

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest day worked for concept 18, with the same total as concept 17; the total replaces
    ''' anything already there. Half of it is exempt, up to 5 minimum wages for fewer than 2 days
    ''' and up to 10 from 2 days on. Example with a minimum wage of 100 and a daily wage of 800: 1
    ''' day gives 1600, whose half (800) is cut to 500; 3 days give 4800, whose half (2400) is cut
    ''' to 1000. Gravado is not set here.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim nSueldoMinimo As Double
        Dim mCONCEPTOSX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR ' cache
        Dim mPERIODOc As CLS_PERIODO = mPERIODO ' cache

        Try
            nSueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            mCONCEPTOSX("18").Total = mCONCEPTOSX("18").Cap1 * mTRABAJADORc.SueldoDiario * 2 + mCONCEPTOSX("18").Cap2

            mCONCEPTOSX("18").Exento = 0
            If mCONCEPTOSX("18").Cap1 < 2 Then
                If (mCONCEPTOSX("18").Total / 2) > (nSueldoMinimo * 5) Then
                    mCONCEPTOSX("18").Exento = nSueldoMinimo * 5
                Else
                    mCONCEPTOSX("18").Exento = mCONCEPTOSX("18").Total / 2
                End If
            Else
                If (mCONCEPTOSX("18").Total / 2) > (nSueldoMinimo * 10) Then
                    mCONCEPTOSX("18").Exento = nSueldoMinimo * 10
                Else
                    mCONCEPTOSX("18").Exento = mCONCEPTOSX("18").Total / 2
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium for concept 19, computed only when DVIG minus DAUS is nonzero and concept 19
    ''' has any captured value. Cap3, then Cap2, then Cap1 choose the formula, and the first nonzero
    ''' one wins. When no branch assigns, Total keeps its previous value; Exento and Gravado are
    ''' never touched.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR ' cache
            Dim mPERIODOc As CLS_PERIODO = mPERIODO ' cache
            Dim mCONCEPTOSX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim RDomingos As Double = mCONCEPTOSX("DVIG").Total - mCONCEPTOSX("DAUS").Total

            Dim nSueldoMinimo As Double
            If RDomingos <> 0 Then
                If mCONCEPTOSX("19").Cap1 <> 0 Or mCONCEPTOSX("19").Cap2 <> 0 Or mCONCEPTOSX("19").Cap3 <> 0 Or mCONCEPTOSX("19").Capturado = True Then
                    If mCONCEPTOSX("19").Cap3 <> 0 Then
                        ' Cap3 serves as the rate itself: Cap2 × daily wage × Cap3.
                        mCONCEPTOSX("19").Total = mCONCEPTOSX("19").Cap2 * mTRABAJADORc.SueldoDiario * mCONCEPTOSX("19").Cap3
                        nSueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ElseIf mCONCEPTOSX("19").Cap2 <> 0 Then
                        ' With only Cap2 set, the rate comes from gPARAMS02.PrimaDominical; for
                        ' example, 2 × 300 × 0.25 gives 150.
                        mCONCEPTOSX("19").Total = mCONCEPTOSX("19").Cap2 * mTRABAJADORc.SueldoDiario * gPARAMS02.PrimaDominical
                        nSueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ElseIf mCONCEPTOSX("19").Cap1 <> 0 Then
                        ' Each exclusion list is searched for the value wrapped in commas, so a
                        ' list like ,A,B, matches B but not AB, and a value at either end matches
                        ' only when the list starts and ends with a comma. A worker whose first or
                        ' second rest day is DOMINGO is excluded as well. An excluded worker keeps
                        ' the previous total.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADORc.TipoTrabajador.Trim & ",") Then

                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADORc.ClaveDepartamento.Trim & ",") Then

                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADORc.ClavePuesto.Trim & ",") Then

                        ElseIf mTRABAJADORc.Descanso1.Trim = "DOMINGO" Or mTRABAJADORc.Descanso2.Trim = "DOMINGO" Then

                        Else
                            mCONCEPTOSX("19").Total = mCONCEPTOSX("19").Cap1 * mTRABAJADORc.SueldoDiario * gPARAMS02.PrimaDominical
                            nSueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        End If
                    End If

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay for concept 20. When captured with days in Cap1, it pays days × daily wage and
    ''' stores the days in DVAC.Cap1; when captured without days, it takes the amount in Cap2. When
    ''' not captured, it pays the days in DVAC.Total at the daily wage and stores them in 20.Cap1,
    ''' and with no positive DVAC the total stays as it was. Example: 5 days at 400 give 2000, all
    ''' of it taxed.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ACTUALES_ENTEROS As Integer
        Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR ' cache
        Dim mCONCEPTOSX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            If mCONCEPTOSX("20").Capturado Then
                If mCONCEPTOSX("20").Cap1 <> 0 Then
                    mCONCEPTOSX("20").Total = (mCONCEPTOSX("20").Cap1 * mTRABAJADORc.SueldoDiario)
                    mCONCEPTOSX("DVAC").Cap1 = mCONCEPTOSX("20").Cap1
                Else
                    mCONCEPTOSX("20").Total = mCONCEPTOSX("20").Cap2
                End If
            Else
                If mCONCEPTOSX("DVAC").Total > 0 Then
                    mCONCEPTOSX("20").Total = mTRABAJADORc.SueldoDiario * mCONCEPTOSX("DVAC").Total
                    mCONCEPTOSX("20").Cap1 = mCONCEPTOSX("DVAC").Total
                End If
            End If

            mCONCEPTOSX("20").Exento = 0
            mCONCEPTOSX("20").Gravado = mCONCEPTOSX("20").Total - mCONCEPTOSX("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region
End Class
