' Computes the concept amounts for a worker who leaves, up to the leaving date FechaBaja:
' overtime, proportional vacation and year-end bonus, indemnity, seniority premium, savings fund
' and food vouchers, then projected tax, day counts and a rounded cash total. Every method reads
' and writes items of one shared concept collection keyed by short codes. Most fill Total and
' split it into Exento and Gravado, and several add into running aggregate items such as PGR1,
' PGR2, PGR3, EXEN, EX32 and EX44. ProcesarCalculoFiniquito fixes the call order, which matters
' because later steps read totals written by earlier ones, for example EX10 before EX17, 20A
' before 21, 42 before 44 and 45 before 53. Each method here traps its own exceptions in a message
' box and leaves in place whatever it had already written.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports LORVAVEX.ESPIRIT.DATOS.ACCESO
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS


''' <summary>
''' Most steps that ProcesarCalculoFiniquito calls through Me come from CLS_VALMEVEL. The methods
''' declared here are the leaving-payment variants, several of them suffixed _FIN.
''' </summary>
Public Class CLS_VALMEVEL_fin
    Inherits CLS_VALMEVEL

    Dim OPERACION As String

    ''' <summary>
    ''' Prices double overtime (10), triple overtime (11) and the paid overtime items 17 and 18 from
    ''' the hours in Cap1. Items 10, 17 and 18 share, in that order, one exemption cap of five times
    ''' the GetSalarioMinimo_ value, doubled when concept 10 has 9 or more hours. Exempt parts go to
    ''' EX10, EX17 and EX18 and are summed into EXEN, while taxable parts are added to PGR1.
    ''' mCONCEPTOSHrs is accepted but not read.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        '$10-->10 - Horas extras dobles...Factor=2 Veces(Sumatoria Total*2)
        '$11-->11 - Horas extras triples...Factor=3 Veces(sumatoria Total*3)
        '$10EX-->Numero de semanas inferiores extras 10 dobles
        '$11EX-->Numero de semanas inferiores triples 11 dobles
        '$17-->Horas Extras Dobles
        '$18-->Horas Extras Triples
        'PGR1-->Percepcion Gravada 1
        'PGR1-->Percepcion Gravada Acumula si.FACTOR PGR1-->+Total$10+Total$11
        Try

            Dim FACTOR As Integer
            With mCONCEPTOS
            Dim mUMA As Double
            Dim mIMPORTE As Double

                mTRABAJADOR = mTRABAJADOR
                mPERIODO = mPERIODO

                ' Clearing 10, 11 and EX10 first means an uncaptured concept adds nothing, and
                ' EX10 is zero when 17 and 18 read it below.
                .Item("10").Total = 0
                .Item("11").Total = 0

                .Item("EX10").Total = 0
                ' Cap factor comes from concept 10's hours: below 9 hours gives 1, otherwise 2.
                ' The same factor also scales the caps for 17 and 18. IIf evaluates both branches
                ' and returns Object, which is converted to Integer here.
                FACTOR = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Cap = GetSalarioMinimo_ value × 5 × FACTOR. For example, a value of 100 with
                    ' 6 hours (FACTOR 1) gives 500.
                    mUMA = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    mIMPORTE = mUMA * 5 * FACTOR

                    ' The hourly rate is the daily wage over 8 hours, doubled, times the hours. A
                    ' daily wage of 400 with 6 hours gives 400 / 8 × 2 × 6 = 600.
                    .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1

                    ' A worker whose daily wage does not exceed the GetSalarioMinimo_ value gets
                    ' the whole amount exempt, and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= mUMA Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is the candidate exemption. With 600 the half
                        ' is 300, which fits a cap of 500, so 300 is exempt, 300 is taxable and
                        ' PGR1 grows by 300.
                        If (.Item("10").Total / 2) <= mIMPORTE Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' When the half exceeds the cap, exactly the cap is exempt and the
                            ' rest goes to PGR1. For example, a total of 1200 against a cap of 500
                            ' gives 500 exempt and 700 taxable.
                            .Item("EX10").Total = mIMPORTE
                            .Item("PGR1").Total += (.Item("10").Total - mIMPORTE)
                            .Item("10").Exento = mIMPORTE
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                ''HORAS EXTRAS TRIPLES
                If .Item("11").Capturado Then
                    ' Triple hours use the same hourly base times 3, so a daily wage of 400 with 2
                    ' hours gives 300. None of it is exempt, so all of it is added to PGR1.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1

                    .Item("PGR1").Total += .Item("11").Total

                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ''HORAS EXTRAS DOBLES PAGADAS
                If .Item("17").Capturado Then
                    ' Item 17 recomputes the same cap, but its exemption only gets the part of the
                    ' cap that EX10 has not used.
                    mUMA = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    mIMPORTE = mUMA * 5 * FACTOR

                    ' Unlike 10, this multiplies the whole daily wage rather than the hourly rate:
                    ' a daily wage of 400 with Cap1 1 gives 800.
                    .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1

                    If mTRABAJADOR.SueldoDiario <= mUMA Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Half of 17 plus the exemption already taken by 10 must fit within the
                        ' cap. With EX10 300, a half of 400 and a cap of 500 the test fails and
                        ' the else branch runs.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= mIMPORTE Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' Only the cap left after EX10 is exempt: 500 − 300 = 200, so PGR1
                            ' grows by 800 − 200 = 600. EX17 is not cleared at the start of the
                            ' method, so when 17 is not captured, 18 and EXEN read whatever total
                            ' EX17 already held.
                            .Item("EX17").Total = mIMPORTE - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = mIMPORTE - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                End If

                ''HORAS EXTRAS TRIPLES PAGADAS
                If .Item("18").Capturado Then
                    ' Item 18 follows the same pattern as 17, with the remaining cap reduced by
                    ' both EX10 and EX17.
                    mUMA = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    mIMPORTE = mUMA * 5 * FACTOR

                    .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1

                    If mTRABAJADOR.SueldoDiario <= mUMA Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Example: a cap of 500 with EX10 300 and EX17 150 leaves 50. If half of
                        ' 18 is 100 the test fails, and only 50 of 18 is exempt.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= mIMPORTE Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mIMPORTE - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = mIMPORTE - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If

                End If

                ' EXEN is increased, not replaced, so it keeps contributions from earlier steps,
                ' and all three exempt overtime amounts are added to it.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            ' On error the message names HORAS_EXTRAS_, and the method returns with the concepts
            ' partly updated.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices vacation pay into 20A, fully taxable and added to PGR1, and seeds concept 21's day
    ''' count from it.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '''20A-->Pago de vacaciones proporcinal=(Dias Vac anual/365)*Dias Trabajados
        '''Si se da de baja antes de 11 meses entonces se le pagan las vacaciones proporcionales
        '''20A Pago de Vacaciones Proporcional=(Dias Vacaciones anuales/365)*Dias Trabajados

        Try
            Dim mTOTAL As Double
            Dim mVacAnuales As Double
            Dim mDiasAcumulados As Integer
            Dim mDiasProporcionales As Double
            Dim mDias As Double
            Dim mPrimaVac As Double


            '-------------------------------------------------------------------------------------------------------------------
            Dim Ultimo As DateTime
            mTRABAJADOR = mTRABAJADOR
            mCONCEPTOS = mCONCEPTOS

            With mCONCEPTOS
                ' Captured input: Cap1 is a number of days paid at the daily wage. When Cap1 is 0,
                ' Cap2 is taken as the amount itself, and with both at 0 the total is 0.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("20A").Cap2 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0
                        End If
                    End If
                    ''Dias que se pagaran
                    '' Vacaciones Pagadas
                    .Item("PGR1").Total += .Item("20A").Total
                    ' Vacation pay is never exempt in this method: Exento is 0, and the full total
                    ' was added to PGR1 on the line above.
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    ' Uncaptured: pending vacation days from the worker's balance, plus the days
                    ' earned since the last anniversary.
                    mVacAnuales = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR.Clave.Trim())

                    Ultimo = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                    ' If the leaving date falls before the anniversary returned, the counting
                    ' period starts one year earlier so that the day count stays positive.
                    If mTRABAJADOR.FechaBaja < Ultimo Then Ultimo = Microsoft.VisualBasic.DateAdd(Microsoft.VisualBasic.DateInterval.Year, -1, Ultimo)
                    ' Days are counted inclusively, so a leaving date equal to the anniversary
                    ' gives 1.
                    mDiasAcumulados = Microsoft.VisualBasic.DateDiff(Microsoft.VisualBasic.DateInterval.Day, Ultimo, mTRABAJADOR.FechaBaja) + 1
                    ' Example: PrestacionVacaciones 12 gives 12/365 of a day per day. 73
                    ' accumulated days add 2.4 days to a balance of 3, and 5.4 days × a daily wage
                    ' of 400 = 2160.
                    mDiasProporcionales = mTRABAJADOR.PrestacionVacaciones / 365
                    mDias = mVacAnuales
                    mDias += (mDiasProporcionales * mDiasAcumulados)
                    mTOTAL = mDias * mTRABAJADOR.SueldoDiario
                    mPrimaVac = (mTOTAL + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                    ' Cap1 keeps the day count so that concept 21 can reuse it below.
                    .Item("20A").Cap1 = mDias
                    .Item("20A").Total = mTOTAL
                    .Item("PGR1").Total += mTOTAL
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End If

                ' When concept 21 has neither days nor a capture flag, it takes 20A's day count
                ' and is marked captured, which sends p_21_PRIMA_VACACIONAL_FIN_ down its captured
                ' path; 20A must therefore run before 21. A 21 whose Cap1 is already set but that
                ' is not captured is left alone and takes the proportional path.
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True

                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Chooses the premium calculation for concept 21 by its capture flag. When 21 is captured,
    ''' Cap2 is first set from the worker's f_pvaca before delegating.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim miTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim miPeriodo As CLS_PERIODO = mPERIODO
                Dim miConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado Then
                    .Item("21").Cap2 = miTrabajador.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(miTrabajador, miPeriodo, mCONCEPTOS, miConceptosAnuales)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(miTrabajador, miPeriodo, mCONCEPTOS, miConceptosAnuales)

                End If
            End With

        Catch ex As Exception

            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Prices the year-end bonus into concept 30, either from captured amounts or in proportion to
    ''' the days from the start of the leaving year (or the hire date, if later) to FechaBaja, less
    ''' certain absences. It then splits the amount against a 30-day exemption cap reduced by what
    ''' EX30 has already accumulated this year, and adds the taxable part to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        '=================================================================================================================

        Try
            'variables 
            Dim DIAS_PERIODO As Integer
            Dim mTOTAL As Double
            Dim DatosA As DataTable
            Dim AUSENC As Integer
            Dim mAguinaldoDiario As Double
            Dim mAguinaldoAnual As Double
            Dim mAguinaldo As Double

            mTRABAJADOR = mTRABAJADOR
            mCONCEPTOS = mCONCEPTOS
            mPERIODO = mPERIODO

            With mCONCEPTOS
                ' Captured: unlike 20A, Cap1 here is an amount, not days. Cap2 is the fallback
                ' amount, and with both at 0 the total is 0.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    Else
                        If .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    End If
                Else

                    Dim FechaCalculoIngreso As Date
                    ' The year is the one of FechaBaja.
                    FechaCalculoIngreso = New Date(mTRABAJADOR.FechaBaja.Year, 1, 1)

                    ' A worker hired during the leaving year counts from the hire date instead of
                    ' 1 January.
                    If mTRABAJADOR.FechaIngreso >= FechaCalculoIngreso Then FechaCalculoIngreso = mTRABAJADOR.FechaIngreso
                    DatosA = mTRABAJADOR.GetAusentismos

                    ' With no absence table, AUSENC keeps its default of 0.
                    If Not DatosA Is Nothing Then

                        ' Filter for DataTable.Select: absence dates inside the counting window,
                        ' written as #MM/dd/yyyy# literals, for types F, P, X and S. Each matching
                        ' row counts as one day.
                        Dim SQL As String = "(fecha_ausentismo>=#" + Format(FechaCalculoIngreso, "MM/dd/yyyy") + "#) " + _
                                "AND (fecha_ausentismo<=#" + Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") + "#) " + _
                                "AND (tipo_ausentismo IN ('F','P','X','S'))"


                        ' NOTA: 
                        ' SE cuenta una falta por la inasistencia a la semana inglesa
                        ' SE cuenta una falta por el descanso ya que no se paga (insertado manualmente)
                        ' SE cuenta un dia extra de vacaciones
                        ' SE cuentan los dias de permiso sin sueldo
                        Dim FL0 As DataRow() = DatosA.Select(SQL)

                        AUSENC = FL0.Length

                    End If

                    ' Example: a window from 1 January to 31 March of a non-leap year gives a
                    ' DateDiff of 89. Two absences leave 87, and the inclusive +1 below gives 88.
                    DIAS_PERIODO = CInt(Microsoft.VisualBasic.DateDiff(Microsoft.VisualBasic.DateInterval.Day, FechaCalculoIngreso, mTRABAJADOR.FechaBaja))
                    DIAS_PERIODO = CInt(DIAS_PERIODO) - Int(AUSENC)

                    ' daños colaterales por la eliminacion de las suspensiones
                    If mTRABAJADOR.FechaBaja >= FechaCalculoIngreso Then
                        ' Counting includes both ends. A leaving date before the window start
                        ' yields 0 days instead.
                        DIAS_PERIODO = DIAS_PERIODO + 1
                    Else
                        DIAS_PERIODO = 0
                    End If


                    ' With PrestacionAguinaldo 15 and 88 days: 15/365 × 88 ≈ 3.616 days, and × a
                    ' daily wage of 400 ≈ 1446.58. The days are stored in Cap1 and the amount in
                    ' Total.
                    mAguinaldoDiario = mTRABAJADOR.PrestacionAguinaldo / 365
                    mAguinaldoAnual = mAguinaldoDiario * DIAS_PERIODO
                    mAguinaldo = mAguinaldoAnual * mTRABAJADOR.SueldoDiario

                    .Item("30").Cap1 = mAguinaldoDiario * DIAS_PERIODO
                    .Item("30").Total = mAguinaldo
                End If

                ' Exemption cap: 30 × the GetSalarioMinimo_ value, less the EX30 already
                ' accumulated for the year, never below 0. A value of 100 with 1000 already used
                ' leaves 2000.
                mTOTAL = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mTOTAL = mTOTAL - mANUALES.Item("EX30").AcumuladoAnual
                mTOTAL = IIf(mTOTAL < 0, 0, mTOTAL)

                ' Above the cap only the cap is exempt and the excess goes to PGR2. Within the cap
                ' the whole amount is exempt and PGR2 grows by 0, so 1446.58 against 2000 is fully
                ' exempt. Both the captured and the computed paths pass through this split.
                If .Item("30").Total > mTOTAL Then
                    .Item("EX30").Total = mTOTAL
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mTOTAL
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Prices concept 32 from captured values or from the leaving record mFINIQUITO. It writes only
    ''' Cap1 and Total and leaves the exempt split to c_EXENTOS_INDEMNIZACION_. Clave F05 changes
    ''' which daily rate is used.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS.Item("32")
                ' Captured and not F05: Cap1 is days at the daily wage, otherwise Cap2 and then
                ' Cap3 serve as the amount. Under F05 the captured values are never used directly,
                ' and the else branch runs instead.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    ' Si la indemnizacion fue capturada en pesos
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' Priority for the leaving record: an amount first (with Cap1
                        ' back-computed as days), then months × 30 days, then indemnity days, then
                        ' seniority days. If all four are 0, Cap1 and Total keep their previous
                        ' values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        Else
                            If mFINIQUITO.IndemnizacionMeses <> 0 Then
                                ' Example: 3 months give Cap1 90 and, at a daily wage of 400, a
                                ' total of 36000.
                                .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                                .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                            Else
                                If mFINIQUITO.IndeminizacionDias <> 0 Then
                                    .Cap1 = mFINIQUITO.IndeminizacionDias
                                    .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                                Else
                                    If mFINIQUITO.AntiguedadDias <> 0 Then
                                        .Cap1 = mFINIQUITO.AntiguedadDias
                                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' Si la indemnizacion se realiza para trabjadores administrativos por un tiempo 
                        ' diferente a los 90 dias de indemnizacion contractual
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Under F05 the same priority applies, but Cap3 supplies the daily
                            ' rate in place of SueldoDiario. For example, 2 months at a Cap3 of
                            ' 500 give Cap1 60 and a total of 30000.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        Else
                            If mFINIQUITO.IndemnizacionMeses <> 0 Then
                                .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                                .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                            Else
                                If mFINIQUITO.IndeminizacionDias <> 0 Then
                                    .Cap1 = mFINIQUITO.IndeminizacionDias
                                    .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                                Else
                                    If mFINIQUITO.AntiguedadDias <> 0 Then
                                        .Cap1 = mFINIQUITO.AntiguedadDias
                                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Prices concept 32A as days per year of seniority at the daily wage, or from captured
    ''' amounts. It adds the whole total to PGR3 and marks it fully taxable;
    ''' c_EXENTOS_INDEMNIZACION_ later rewrites its Exento and Gravado.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        '/ Se calcula la Indemnizacion Constitucional
        '32-->32 Indemnizacion 2 meses||3 meses
        '32A-->32A Indemnizacion 20 Dias por año
        'PGR3-->Percepcion Gravada 1
        'PGR3-->Percepcion Gravada Acumula si.FACTOR PGR3-->+Total$32
        'NOTA:ES LA MISMA FORMULA O/NO $32(INDEMNIZACION 3 MESES)
        '=================================================================================================================

        Try
            Dim SAL_MIN As Double
            ' Se calcula la Indemnizacion Constitucional
            
            With mCONCEPTOS
                SAL_MIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If mCONCEPTOS.Item("32A").Capturado Then
                    ' Captured: Cap1 is an amount, then Cap2, and with both at 0 the total is 0.
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    Else
                        If mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                            mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                        Else
                            mCONCEPTOS.Item("32A").Total = 0
                        End If
                    End If

                Else

                    ' The 365 factors cancel, so this equals AntiguedadDias × Antiguedad. 20 days
                    ' and 5 years give 100 days and, at a daily wage of 400, a total of 40000.
                    mCONCEPTOS.Item("32A").Cap1 = ((mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365))

                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)

                End If

                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0

                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
                '-------------------------
            End With
      
        Catch ex As Exception

            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is taken only from captured amounts: Cap1, else Cap2, else 0. When 32B is not
    ''' captured its Total is left as it was, yet that total is still added to PGR2 and counted as
    ''' fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '/ PRIMA DE SEPARACION
        '32B-->32B Prima de separacion 12 dias * año
        '6 dias * 1 semestre = 12 dias * año
        'PGR2-->Percepcion Gravada Acumula si.FACTOR PGR2-->+Total$32B
        '=================================================================================================================

        Try

            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    Else
                        If mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                            mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                        Else
                            mCONCEPTOS.Item("32B").Total = 0
                        End If
                    End If

                End If


                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0

                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
                '-------------------------
            
            End With
        Catch ex As Exception

            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Prices the premium in concept 33 on a daily base limited to twice the GetSalarioMinimo_
    ''' value. It sets only Cap1 and Total, so Exento and Gravado come from
    ''' c_EXENTOS_INDEMNIZACION_, which must run after it.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim mUMA As Double

            mUMA = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Captured days in Cap1 are paid at the lower of the daily wage and twice the
                    ' GetSalarioMinimo_ value. Cap2 is the amount fallback.
                    If mTRABAJADOR.SueldoDiario > (mUMA * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mUMA * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If
                End If
            Else
                ' Uncaptured: PrimaAntiguedad days per year × Antiguedad years × the capped base.
                ' With a value of 100, a daily wage of 400 exceeds 200, so 12 × 5 × 200 = 12000.
                ' Cap1 holds the per-year days, not the total days.
                If mTRABAJADOR.SueldoDiario > (mUMA * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (mUMA * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception

            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)

        End Try
    End Function


   
    ''' <summary>
    ''' Settles concept 44 as fully exempt. The amount comes either from captured values or from the
    ''' balance of 54 plus this run's concept 42, which p_42_FondoAhorro must produce first. EX44 is
    ''' set to this exempt amount so that p_44A can add to it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                ' Captured: Cap1, then Cap2, then Cap3 serve as the amount, and the total is 0 if
                ' all three are 0.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    .Exento = .Total
                    ' EX44 is assigned here and added to by p_44A, so p_44 must run before p_44A.
                    mCONCEPTOS.Item("EX44").Total = .Exento

                Else
                    ' Without a 54 balance, Total and Exento keep their previous values before
                    ' concept 42 is added to them.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    ' Example: a balance of 5000 and a contribution of 200 give 5200, all of it
                    ' exempt.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Works like p_44 but for concept 44A, using the balance of 54A, and adds its exempt amount to
    ''' EX44 instead of replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    ' A captured total is fully exempt.
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    ' Adds to the EX44 left by p_44, as the captured path above does.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Computes concept 45 from the daily wage, the DVIG plus DVAC days and a rate from gPARAMS02
    ''' chosen by worker type. It caps the amount at 30 × the GetSalarioMinimo_ value, rounds it to
    ''' whole units, and records the exempt part in EX49 and EXEN.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ''(Se calcula sobre los dias de nomina y vacaciones pagadas)

         Try
            With mCONCEPTOS

                Dim mIMPORTE As Double
                Dim mUMA As Double
                Dim mDias As Integer

                Dim mVALESDIARIO As Double
                Dim mFACTOR_50 As Double
                Dim mVALES As Double
                Dim mPERIODO1 As CLS_PERIODO

                mPERIODO1 = mPERIODO
                ' Days worked plus vacation days, so DVIG and DVAC must already be computed.
                ' Assigning the Double sum to an Integer rounds it.
                mDias = .Item("DVIG").Total + .Item("DVAC").Total

                mUMA = GetSalarioMinimo_(mTRABAJADOR, mPERIODO1)
                ' Cap = 30 × the GetSalarioMinimo_ value, rounded to a whole number, so a value of
                ' 100 gives 3000.
                mIMPORTE = mUMA * 30
                mIMPORTE = System.Math.Round(mIMPORTE, 0)
                mFACTOR_50 = 0

                .Item("45").Total = 0
                If .Item("45").Capturado Then
                    ' A captured Cap1 is the amount itself, still subject to the cap and the
                    ' rounding below.
                    mFACTOR_50 = .Item("45").Cap1
                Else
                    ' Worker types whose first letter is S use ValesDespensaSp, and all others use
                    ' ValesDespensaCp. For example, a daily wage of 400 × 14 days × a rate of 0.1
                    ' = 560.
                    If Microsoft.VisualBasic.Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                        mVALESDIARIO = gPARAMS02.ValesDespensaSp
                        mFACTOR_50 = (mTRABAJADOR.SueldoDiario * mDias * mVALESDIARIO)
                    Else
                        mVALESDIARIO = gPARAMS02.ValesDespensaCp
                        mFACTOR_50 = (mTRABAJADOR.SueldoDiario * mDias * mVALESDIARIO)

                    End If
                End If

                If mFACTOR_50 > mIMPORTE Then
                    mFACTOR_50 = mIMPORTE
                End If

                '-----------------------------

                If mFACTOR_50 - Decimal.Truncate(mFACTOR_50) > 0.5 Then
                    ' Rounds half-down: a fraction above .5 goes up, while .5 or less is dropped,
                    ' so 560.5 becomes 560 and 560.51 becomes 561. Decimal.Truncate receives the
                    ' Double converted to Decimal.
                    mFACTOR_50 = Decimal.Truncate(mFACTOR_50) + 1
                Else
                    mFACTOR_50 = Decimal.Truncate(mFACTOR_50)
                End If

                .Item("45").Total = mFACTOR_50

                ' Because the cap is a whole number, rounding up cannot pass it, so the whole
                ' amount becomes exempt here and the PGR1 addition below is 0.
                mVALES = (IIf(.Item("45").Total <= mIMPORTE, .Item("45").Total, mIMPORTE))
                .Item("EX49").Total = mVALES

                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                .Item("45").Exento = mVALES
                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

            End With
        Catch ex As Exception

            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concept 49Y comes from captured amounts or, when not captured, from the balance of 64. With
    ''' no 64 balance its Total is left unchanged.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Formula De Liquidacion De Caja De Ahorro

        Try

            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z is set only from captured amounts: Cap1, then Cap2, then Cap3, else 0. When 49Z
    ''' is not captured it keeps its existing Total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Formula De Liquidacion De Intereses De Caja De Ahorro
        Try

            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If

            End With
        Catch ex As Exception

            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Projects this period's taxable base PGR1 to a whole month and applies the tax table and a
    ''' credit amount. It then subtracts what was already recorded in the month and spreads the net
    ''' over the periods left. ProcesarCalculoFiniquito calls it when ISPTProyectaPeriodo is 3, and
    ''' being Overridable, a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim PercIMSS As Double
            Dim ISRTemp As Double
            Dim TablaMensual As CLS_TABLAS_IMPUESTOS
            Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS
            Dim TablaImp As CLS_TABLAS_IMPUESTOS
            Dim PeriodosTrabajar As Integer
            Dim PTemporal As Double

            mTRABAJADOR = mTRABAJADOR
            mCONCEPTOS = mCONCEPTOS
            mPERIODO = mPERIODO

            ' Periods left in the month, including the current one: 2 sequences with the current
            ' one at 1 gives 2. The value is at least 1, so the divisions below never divide by 0.
            PeriodosTrabajar = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

            If PeriodosTrabajar <= 0 Then PeriodosTrabajar = 1
            ' Tabla Mensual
            If mCONCEPTOS.Item("PGR1").Capturado Then
                ' A captured PGR1 overrides the total and is used as the monthly base as it
                ' stands, without projection or monthly accumulation.
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                PercIMSS = mCONCEPTOS.Item("PGR1").Total
            Else
                ' Example: a PGR1 of 5000 over 2 periods, plus 3000 already earned in the month,
                ' gives a base of 13000.
                PercIMSS = (mCONCEPTOS.Item("PGR1").Total * PeriodosTrabajar) + mANUALES.Item("PGR1").AcumuladoMensual
            End If

            ' All three tables are looked up by the same base, but only TablaMensual and TablaImp
            ' are read below.
            TablaMensual = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PercIMSS)
            TablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PercIMSS)
            TablaImp = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PercIMSS)


            If mCONCEPTOS.Item("IMP1").Capturado Then
                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
            Else
                Dim ISRCuotaFija As Double, ISRLimiteInferior As Double, ISRExcedente As Double
                ISRLimiteInferior = TablaMensual.LimiteInferior
                ISRCuotaFija = TablaMensual.CuotaFija
                ISRExcedente = (TablaMensual.Excedente / 100)
                ' Tax = (base − lower limit) × rate% + fixed fee. With a limit of 10000, a rate of
                ' 20 and a fee of 1000, a base of 13000 gives 1600.
                ISRTemp = ((PercIMSS - ISRLimiteInferior) * ISRExcedente) + ISRCuotaFija

                ' The tax is taken net of what was already recorded this month: 1600 − 600 = 1000.
                mCONCEPTOS.Item("IMP1").Total = ISRTemp - mANUALES.Item("IMP1").AcumuladoMensual
            End If

            If mCONCEPTOS.Item("CRED").Capturado Then
                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
            Else

                Dim SUBSIDIOCuotaFija As Double

                SUBSIDIOCuotaFija = TablaImp.CuotaFija
                ' The credit for the month is the looked-up fixed amount, less the credit already
                ' given in the month.
                mCONCEPTOS.Item("CRED").Total = SUBSIDIOCuotaFija - mANUALES.Item("CRED").AcumuladoMensual
            End If

            '  * Resta de el ISRTemporal menos el Subisidio
            PTemporal = (mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total) / PeriodosTrabajar
            ' Net per remaining period: with tax 1000, credit 0 and 2 periods, PTemporal is 500.
            ' Tax and credit, whether captured or not, are also split per period.
            mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Total / PeriodosTrabajar
            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Total / PeriodosTrabajar

            ' A positive net goes to 51, while a zero or negative net goes to 51A.
            If PTemporal > 0 Then
                mCONCEPTOS.Item("51").Total = PTemporal
                mCONCEPTOS.Item("51A").Total = 0
            Else
                mCONCEPTOS.Item("51").Total = 0
                mCONCEPTOS.Item("51A").Total = PTemporal
            End If

            ' A nonzero 51A clears both items, so without captures only a positive net remains.
            If Not mCONCEPTOS.Item("51A").Total = 0 Then
                mCONCEPTOS.Item("51").Total = 0
                mCONCEPTOS.Item("51A").Total = 0
            End If
            ' Captured values win. A captured 51 forces 51A to 0, and a captured 51A, checked
            ' last, forces 51 to 0 even when 51 was captured too.
            If mCONCEPTOS.Item("51").Capturado Then
                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                mCONCEPTOS.Item("51A").Total = 0
            End If
            If mCONCEPTOS.Item("51A").Capturado Then
                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                mCONCEPTOS.Item("51").Total = 0
            End If

        Catch ex As Exception

            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 is the captured Cap1 or, by default, the amount in 45, so
    ''' p_45_ValesDespensa_FIN must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 53-->Descuento de los vales de despensa
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Computes 54B from captured amounts or from balances: balance 54 + twice this run's 42 − the
    ''' 54B already recorded this year, plus the 54A balance when present. Example: 5000 + 2 × 200 −
    ''' 0 + 5000 = 10400. Without a 54 balance the uncaptured total is left unchanged, even when 54A
    ''' exists.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' $Dev fondo de ahorro


        Try
            With mCONCEPTOS
                Dim mAcumuladoAnual As Double
                mAcumuladoAnual = mANUALES.Item("54B").AcumuladoAnual

                With .Item("54B")

                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        If Not mSALDOS.Item("54") Is Nothing Then
                            .Total = mSALDOS.Item("54").Saldo + (mCONCEPTOS.Item("42").Total * 2) - mAcumuladoAnual
                            If Not mSALDOS.Item("54A") Is Nothing Then .Total += mSALDOS.Item("54A").Saldo
                        End If
                    End If
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Sets DVIG from a captured Cap1 or from the worker's DiasTrabajados less the vacation days in
    ''' DVAC, never below 0. DVAC must already be set.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Dias_trabajados = DIAS_PERIODO menos los dias de vacaciones menos ausentismos
        Try
            '' * Calcular los dias trabajados para el finiquito
            '' * de los trabajadores por meses consistia en multiplicar
            '' * periodo*meses menos las vacaciones mas sueldo mas aguinaldo
            '' * y menos ausentismos.

            ' * Debido a que se presento una perdida de dinero
            ' * al calcularse el finiquito de meses anteriores, de trabajadores
            ' * que se les dieron de baja hasta dos meses despues de su periodo
            ' * se reestructuro de la siguente forma el dias trabajados:

            ' * DIAS_TRABAJADOS[_FINIQUITOS] = Dia baja - fecha última catorcena
            ' * o fecha ultimo mes, menos Dias de vacaciones generadas entre dia
            ' * de baja y ultima fecha, menos aguinaldos generados, menos
            ' Ausentismos 

            Dim DIAS_TRABJADO As Integer = 0

            mTRABAJADOR = mTRABAJADOR
            mPERIODO = mPERIODO


            With mCONCEPTOS

                ' Los dias trabajados seran menores que 15 en quincenales o que 30 en mensuales

                If mCONCEPTOS.Item("DVIG").Cap1 <> 0 Or mCONCEPTOS.Item("DVIG").Capturado Then
                    ' A nonzero Cap1 is used even when the item is not flagged as captured.
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    ' Under PagoConfianza, for a worker type other than SA in a month-end period
                    ' of 15 or more days, worked days above 15 are capped at 15. DiasTrabajados 20
                    ' with DVAC 3 gives 15 − 3 = 12, while 12 worked days give 12 − 3 = 9.
                    If gPARAMS02.PagoConfianza Then
                        If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                            'SI los dias del periodo son 15 o mas y los
                            'dias trabajados son mas de 15 a 15 se queda
                            'De lo contrario se queda con los dias trabajados
                            If (mPERIODO.Dias >= 15) And (mTRABAJADOR.DiasTrabajados > 15) Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - (.Item("DVAC").Total)
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - ((.Item("DVAC").Total))
                        End If
                    Else
                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - ((.Item("DVAC").Total))
                    End If
                End If
                ' Vacation days larger than worked days would make the result negative, so it is
                ' floored at 0.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE dated within the period's cut-off range
    ''' into DAUS. It subtracts them from DVIG with a floor of 0, so DVIG must be computed first.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim valor As Integer
            mTRABAJADOR = mTRABAJADOR
            mCONCEPTOS = mCONCEPTOS
            mPERIODO = mPERIODO

            Dim MES_DESDE As Integer = CInt(mPERIODO.FechaCorteFinal.Month.ToString()) - 1
            Dim ANIO As Integer = mPERIODO.FechaCorteFinal.Year.ToString()
            If MES_DESDE <= 0 Then
                MES_DESDE = 12
                ANIO -= 1
            End If

            Dim FECHA_DESDE As Date = "23/" & MES_DESDE & "/" & ANIO
            Dim FECHA_HASTA As Date = "22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString

            'Ausentismos
            Dim DatosA As DataTable
            DatosA = mTRABAJADOR.GetAusentismos

            If Not DatosA Is Nothing Then

                Dim SQL As String = "(fecha_ausentismo>=#" + Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") + "#) " + _
                        "AND (fecha_ausentismo<=#" + Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") + "#) " + _
                        "AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"


                ' NOTA:
                ' SE cuenta una falta por la inasistencia a la semana inglesa
                ' SE cuenta una falta por el descanso ya que no se paga (insertado manualmente)
                ' SE cuentan los dias de permiso sin sueldo
                ' se cuentan los dias de incapacidad

                Dim FL0 As DataRow() = DatosA.Select(SQL)

                ' Each row is one absence day, and valor stays 0 when there is no table.
                valor = FL0.Length

            End If


            mCONCEPTOS.Item("DAUS").Total = 0

            mCONCEPTOS.Item("DAUS").Total = valor
            ' Example: DVIG 12 with 3 absences leaves 9. With 15 absences the result would be −3,
            ' which is reset to 0 below.
            mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total


            ' Los dias trabajados seran menores que 15 en quincenales o que 30 en mensuales
            If mCONCEPTOS.Item("DVIG").Total < 0 Then
                mCONCEPTOS.Item("DVIG").Total = 0
            End If

        Catch ex As Exception

            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)

        End Try
    End Function 'c_DAUS_DiasAusentismos_FIN

    ''' <summary>
    ''' Turns net pay (PERC − DEDU) into a whole amount. The rounding difference is stored in REDO
    ''' and added to DEDU, so PERC − DEDU again equals the rounded TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Nomina A Efectivo
        'TOTA-->Total efectivo para el pago de nomina
        Try
            With mCONCEPTOS

                Dim REDONDEO As Double
                Dim ENTERO As Double

                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round to 0 decimals rounds an exact midpoint to the even whole number, so
                ' 0.5 cents of difference may go either way.
                ENTERO = System.Math.Round(.Item("TOTA").Total, 0)
                REDONDEO = .Item("TOTA").Total - ENTERO
                REDONDEO = System.Math.Round(REDONDEO, 2)
                .Item("REDO").Total = REDONDEO
                .Item("TOTA").Total = ENTERO
                ' Example: PERC 2000 and DEDU 765.44 give 1234.56, which rounds to a TOTA of 1235
                ' with REDO −0.44. DEDU then becomes 765.00, so 2000 − 765 = 1235.
                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception

            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Splits one exemption cap of 90 × the GetSalarioMinimo_ value × seniority years across 32,
    ''' 32A and 33, in that order. It writes each item's Exento and Gravado and the combined
    ''' exemption to EX32, so it must run after all three concepts are priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '32->32 Indemnizacion
        '32A->32A Indemnizacion [20 dias por año]
        Try
            Dim mIndemnizacion As Double
            Dim mIndemConst As Double
            Dim mIndemconta As Double
            Dim mPrima As Double
            Dim mEXENTO3 As Double
            Dim mEXENTO1 As Double
            Dim mEXENTO2 As Double
            ' Seniority is rounded to whole years with Math.Round, so 4.5 becomes 4 and 5.5
            ' becomes 6.
            Dim mAntig As Integer = System.Math.Round(mTRABAJADOR.Antiguedad, 0)
            Dim mVveces As Double
            Dim SalMin As Double
            SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' Example: a value of 100 and 5 years give a cap of 45000.
            mVveces = SalMin * 90 * mAntig
            mIndemnizacion = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total

            mIndemConst = mCONCEPTOS.Item("32").Total
            mIndemconta = mCONCEPTOS.Item("32A").Total
            mPrima = mCONCEPTOS.Item("33").Total

            mEXENTO3 = 0
            mEXENTO2 = 0
            mEXENTO1 = 0

            If mIndemnizacion > 0 Then
                ' When the three amounts together fit within the cap, each one is fully exempt.
                If mIndemnizacion <= mVveces Then
                    mEXENTO3 = mIndemConst
                    mEXENTO2 = mIndemconta
                    mEXENTO1 = mPrima
                Else
                    ' Otherwise the cap is filled in order: 32 first, then 32A with what is left,
                    ' then 33. With 36000, 40000 and 12000 against 45000, 32 gets 36000, 32A gets
                    ' 9000 and 33 gets 0, so EX32 totals 45000.
                    If mIndemConst >= mVveces Then
                        mEXENTO3 = mVveces
                    Else
                        mEXENTO3 = mIndemConst
                        If mIndemconta >= (mVveces - mEXENTO3) Then
                            mEXENTO2 = mVveces - mEXENTO3
                        Else
                            mEXENTO2 = mIndemconta
                            If mPrima >= (mVveces - mEXENTO3 - mEXENTO2) Then
                                mEXENTO1 = mVveces - mEXENTO3 - mEXENTO2
                            Else
                                mEXENTO1 = mPrima
                            End If
                        End If
                    End If
                End If
            Else
                mEXENTO3 = 0
                mEXENTO2 = 0
                mEXENTO1 = 0
            End If

            mCONCEPTOS.Item("EX32").Total = mEXENTO3
            mCONCEPTOS.Item("EX32").Total += mEXENTO2
            mCONCEPTOS.Item("EX32").Total += mEXENTO1

            ' These overwrite the Exento and Gravado that p_32A set, and no PGR item is changed
            ' here.
            mCONCEPTOS.Item("32").Exento = mEXENTO3
            mCONCEPTOS.Item("32A").Exento = mEXENTO2
            mCONCEPTOS.Item("33").Exento = mEXENTO1

            mCONCEPTOS.Item("32").Gravado = (mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento)
            mCONCEPTOS.Item("32A").Gravado = (mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento)
            mCONCEPTOS.Item("33").Gravado = (mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento)
        Catch ex As Exception

            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Runs the whole leaving-payment calculation for one worker in a fixed order: day counts,
    ''' ordinary perceptions, overtime and other taxable items, indemnity with its exemption split,
    ''' savings fund and vouchers, then totals. After that come balances and deductions, tax by the
    ''' method in gPARAMS02.ISPTProyectaPeriodo, further deductions, provisions and final totals.
    ''' Each step reads totals that earlier steps wrote in mCONCEPTOS, so reordering the calls
    ''' changes the results. LiqPrestamos is passed on to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            ' The calls go through Me, so a derived class that overrides an overridable step such
            ' as d_51_ISPT_ProyectaSUBSMen_FIN changes this sequence's result.
            With Me

                ''=====================================================================================================================================================
                ''AUSENTISMOS PARCIALES
                .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'VACACIONES
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' DVIG is computed after DVAC because it subtracts vacation days. This is the
                ' inherited step, not c_DVIG_DiasTrabajados_FIN.
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''=====================================================================================================================================================
                ''PERCEPCIONES NO GRAVDAS CON SALARIO MINIMO NI CON TOPE DEL SALARIO MINIMO GENERAL EN EL DF
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                ''=====================================================================================================================================================
                ''PERCEPCIONES GRAVADAS CON SALARIO MINIMO Y SUS TOPES (1 SAL MIN GRAL)
                ''ULTIMA CATORCENA
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '20-->Vacaciones(Total en Pesos)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 20A must precede 21, because it can fill 21's day count and mark it captured.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ''=====================================================================================================================================================
                ''PERCEPCIONES DE INDEMNIZACION EXENTOS DE IMPUESTO
                ' 32 Indemnizacion Contractual
                ' 32A Indemnizacion 20 dias por año
                ' 33 Prima antiguedad INDEMNIZACION
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' 32, 32A and 33 are all priced before this call splits their shared exemption
                ' cap.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ''Recibo Fondo de Ahorro
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                ''Ultima Catorcena u Finiquito:
                ''   $44A aportacion patronal
                ''   $44 Fondo Acumulado Trabajador
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' Fund settlement follows p_42_FondoAhorro because both 44 and 44A add concept 42.
                ' 44 runs first since it sets EX44 and 44A adds to it.
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' The vouchers use the DVIG and DVAC totals from the day counts above.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''=====================================================================================================================================================
                ''LIQUIDACION DE CAJA DE AHORRO
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                ''=====================================================================================================================================================
                ''CONCEPTOS DE PERCEPCIONES Y EXENCIONES
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perception and exemption totals are built here, before tax. c_PERC_PERCEPCIONES_
                ' is called again near the end, after deductions and provisions.
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''=====================================================================================================================================================
                ''DEDUCCIONES DE IMPUESTOS
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' Only the values 1, 2 and 3 select a tax step; any other value skips this tax
                ' entirely. Value 3 uses this class's d_51_ISPT_ProyectaSUBSMen_FIN.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        ' Calculo del ISR
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2

                        ' Calculo del ISR Proyectado
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3

                        ' Calculo del ISR Proyectado
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select

                'PARA TODOS
                ' Todos pagan el 86 y 79
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' d_53 copies 45, which p_45_ValesDespensa_FIN computed earlier.
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Seguro de Vivienda
                .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' provisiones
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''=====================================================================================================================================================
                ''HASTA AQUI ES DONDE SE TOMAN TOTALES DE PERCEPCIONES
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Final totals: perceptions are recomputed on the line above, then deductions,
                ' then the remaining totals.
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With

        Catch ex As Exception

            ' An exception reaching here stops every later step, and the concepts keep whatever
            ' the earlier steps wrote.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)

        End Try
    End Sub

End Class
