' Computes the concept amounts of one worker's final settlement, and every step reads and updates
' the same concept collection. ProcesarCalculoFiniquito drives the run in a fixed order: day
' counts, then earnings, then the exempt and taxable split of the separation payments, then
' totals, tax, deductions and finally the net figures. Later steps read rows that earlier ones
' wrote, so the call order is part of the logic. Examples are 01 and 05, read by p_40 and p_41;
' 42, read by both p_44 methods; EX10 and EX17, which share the overtime cap; and 51, which the
' Reglamento 86 step adds onto. Each p_, d_ and c_ method here catches its own exceptions and
' shows a message box, keeping whatever it wrote before the failure, and the run goes on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports Minetra.LOGICA.FORM.LOG_FORM01
Imports Minetra.NET
Imports Procnasa.LOG_FORM01

''' <summary>
''' Settlement variant of CLS_WELREVO. Every method works by side effect on mCONCEPTOS, keyed by
''' concept code, and returns nothing. Exempt amounts go to Exento and the matching EX row. Taxable
''' amounts are added to PGR1, or to PGR2 for concept 30. Wherever both are set, Gravado is Total
''' minus Exento.
''' </summary>
Public Class CLS_WELREVO_fin
    Inherits CLS_WELREVO



    ''' <summary>
    ''' Prices concept 10 at a double rate and 11 at a triple rate from SueldoDiario / 8, and prices
    ''' 17 and 18 at twice SueldoDiario per unit of Cap1. For 10, 17 and 18, half of the amount can
    ''' be exempt, but their exempt parts share one cap, checked in that order. So 17 only gets what
    ''' 10 left and 18 only what 10 and 17 left. Exempt parts go to the EX rows and then into EXEN,
    ''' and taxable parts go to PGR1.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mSUELDO_DIARIO_IMSS As Double
                Dim mAMOUNT_MAXIMO As Double
                Dim mHORAS_MAXIMO As Integer
                Dim mDIVISOR As Integer
                Dim mSUELDO_DIARIO As Double

                'Inicializar el total de las horas extras 
                .Item("10").Total = 0
                ' Only 10, 11 and EX10 are reset. EX17 and EX18 keep any value they already had
                ' when their concept is not captured, and that value still reaches EXEN at the
                ' end.
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                'El divisor cambia si las horas son dobles o triples
                mDIVISOR = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    'Calcular el tope maximo de las horas dobles
                    mSUELDO_DIARIO_IMSS = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The cap is five times GetSalarioMinimo_, doubled when concept 10's Cap1 is 9
                    ' or more, because mDIVISOR is then 2. Example: a value of 200 with Cap1 = 6
                    ' gives 1000, and with Cap1 = 10 it gives 2000. The same mDIVISOR, taken from
                    ' 10's Cap1, also sizes the cap for 17 and 18.
                    mAMOUNT_MAXIMO = mSUELDO_DIARIO_IMSS * 5 * mDIVISOR

                    ' Example: SueldoDiario 400 and Cap1 = 6 give 400 / 8 * 2 * 6 = 600.
                    .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1     ' Multiplicar cantidad de hrs. por el sueldo diario entre 8 hrs. que es una jornada de trabajo y por 2 (hrs. dobles)


                    ' When SueldoDiario does not exceed GetSalarioMinimo_, the whole amount is
                    ' exempt, the cap is not applied and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= mSUELDO_DIARIO_IMSS Then


                        'Determinar el exceso de las horas no gravadas por encima de 5 Smp

                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total

                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    Else

                        ' Otherwise half is exempt, up to the cap. Continuing the example with a
                        ' cap of 1000: half of 600 is 300, so EX10 = 300 and Exento = 300, and the
                        ' other 300 goes to PGR1 as Gravado.
                        If .Item("10").Total / 2 <= mAMOUNT_MAXIMO Then
                            .Item("EX10").Total = .Item("10").Total / 2

                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("10").Total / 2

                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Above the cap only the cap is exempt and the rest is taxable. For
                            ' instance, a cap of 500 and a Total of 1600 give EX10 = 500 and add
                            ' 1100 to PGR1.
                            .Item("EX10").Total = mAMOUNT_MAXIMO

                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - mAMOUNT_MAXIMO)

                            .Item("10").Exento = mAMOUNT_MAXIMO
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If


                End If

                'Calcular el tope maximo de las horas triples
                If .Item("11").Capturado Then
                    ' Concept 11 is fully taxable here. For Cap1 = 2 at SueldoDiario 400, the
                    ' whole 400 / 8 * 3 * 2 = 300 goes to PGR1.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1     ' Multiplicar cantidad de hrs. por el sueldo diario entre 8 hrs. que es una jornada de trabajo y por 3 (hrs. triples)
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                If .Item("17").Capturado Then
                    ' 17 recomputes the same cap as 10, so the cap is available even when 10 was
                    ' not captured.
                    mSUELDO_DIARIO_IMSS = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    mAMOUNT_MAXIMO = mSUELDO_DIARIO_IMSS * 5 * mDIVISOR

                    ' Unlike 10, there is no division by 8, so each unit of Cap1 is priced at
                    ' twice the whole SueldoDiario: 400 * 2 * 3 = 2400 for Cap1 = 3.
                    .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1     ' Multiplicar cantidad de hrs. por el sueldo diario  por 2 (hrs. dobles)

                    If mTRABAJADOR.SueldoDiario <= mSUELDO_DIARIO_IMSS Then


                        'Determinar el exceso de las horas no gravadas por encima de 5 Smp

                        .Item("EX17").Total = .Item("17").Total

                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The test counts what 10 already took from the shared cap. With a cap of
                        ' 1000 and EX10 = 300, half of 2400 is 1200, and 1200 + 300 > 1000. So the
                        ' else branch gives EX17 = 700 and adds 2400 - 700 = 1700 to PGR1.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= mAMOUNT_MAXIMO Then
                            .Item("EX17").Total = .Item("17").Total / 2

                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("17").Total / 2

                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = mAMOUNT_MAXIMO - .Item("EX10").Total

                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)

                            .Item("17").Exento = mAMOUNT_MAXIMO - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                End If
                If .Item("18").Capturado Then
                    mSUELDO_DIARIO_IMSS = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    mAMOUNT_MAXIMO = mSUELDO_DIARIO_IMSS * 5 * mDIVISOR

                    .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1     ' Multiplicar cantidad de hrs. por el sueldo diario  por 2 (hrs. dobles)

                    If mTRABAJADOR.SueldoDiario <= mSUELDO_DIARIO_IMSS Then


                        'Determinar el exceso de las horas no gravadas por encima de 5 Smp

                        .Item("EX18").Total = .Item("18").Total

                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' 18 sees only the cap left by both 10 and 17. If EX10 + EX17 already
                        ' equals the cap, EX18 becomes 0 and the whole of 18 is added to PGR1.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mAMOUNT_MAXIMO Then
                            .Item("EX18").Total = .Item("18").Total / 2

                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("18").Total / 2

                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mAMOUNT_MAXIMO - .Item("EX10").Total - .Item("EX17").Total

                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)

                            .Item("18").Exento = mAMOUNT_MAXIMO - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                    End If

                End If

                ' EXEN is increased, not set, so these three rows are added to whatever earlier
                ' steps already placed in it.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional concept 20. A captured row is read as days in Cap1, priced at SueldoDiario, or
    ''' as a ready amount in Cap2 and then Cap3, and only Total is set. Otherwise the days since the
    ''' last anniversary become a share of PrestacionVacaciones, which is priced, stored, and added
    ''' to PGR1 as fully taxable.
    ''' </summary>
    Public Overloads Function p_20_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDIAS_A_PAGAR As Integer
            Dim mDIAS_FACTOR As Double
            Dim mIMPORTE_TOTAL As Double
            Dim mAMOUNT As Double
            Dim mPRIMA_VACACACIONAL As Double
            Dim mFECHA_ULTIMO_ANIVERSARIO As Date

            With mCONCEPTOS
                'Buscar si existen las vacaciones capturadas
                If .Item("20").Capturado Then

                    'Se guardo en la 1a captura los dias a pagar
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario ' Multiplicar dias de vacaciones por el sueldo diario

                        'Se Guardo en la 2a captura el importe a pagar
                    ElseIf .Item("20").Cap2 <> 0 Then
                        ' Cap2 and Cap3 are taken as amounts, not as days.
                        .Item("20").Total = .Item("20").Cap2

                        'Se Guardo en la 3a captura el importe a pagar
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3
                    Else
                        .Item("20").Total = 0
                    End If

                Else
                    'Determinar la fecha del ultimo aniversario
                    mFECHA_ULTIMO_ANIVERSARIO = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)

                    ' fnUltimoAniversario works from the current date, not FechaBaja. When the
                    ' leaving date falls before that anniversary, the count must start one year
                    ' earlier.
                    If mTRABAJADOR.FechaBaja < mFECHA_ULTIMO_ANIVERSARIO Then
                        mFECHA_ULTIMO_ANIVERSARIO = DateAdd(DateInterval.Year, -1, mFECHA_ULTIMO_ANIVERSARIO)
                    End If

                    'Determinar la cantidad de dias a base de fecha de baja 
                    mDIAS_A_PAGAR = DateDiff(DateInterval.Day, mFECHA_ULTIMO_ANIVERSARIO, mTRABAJADOR.FechaBaja) + 1

                    ' The +1 above counts both ends, so an anniversary 29 days before FechaBaja
                    ' gives 30 days. With PrestacionVacaciones 12 the factor is 12 / 365, so 30
                    ' days earn about 0.986 days, and at SueldoDiario 400 the amount is about
                    ' 394.52.
                    mDIAS_FACTOR = mTRABAJADOR.PrestacionVacaciones / 365
                    mAMOUNT = mDIAS_FACTOR * mDIAS_A_PAGAR
                    mIMPORTE_TOTAL = mAMOUNT * mTRABAJADOR.SueldoDiario

                    'Calculo de la prima vacacional
                    mPRIMA_VACACACIONAL = (mIMPORTE_TOTAL + .Item("20").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                    'Guardar datos en la tabla de conceptos
                    .Item("20").Cap1 = mAMOUNT 'Dias proporcionales
                    ' Cap1 now holds the proportional days instead of a captured value, and Total
                    ' replaces any earlier amount for 20. The whole amount is taxable, so all of
                    ' it goes to PGR1 and Exento is 0.
                    .Item("20").Total = mIMPORTE_TOTAL
                    .Item("PGR1").Total += mIMPORTE_TOTAL

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_WELREVO_fin.p_20_VACACIONES_prop_ : " & ex.Message)
        End Try
    End Function

    'En este no se considera el sueldo_diario_ultima_nomi, las faltas que haiga
    Public Overrides Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Concept 30. A captured value in Cap1, Cap2 or Cap3 is used as the amount as it stands.
        ' Otherwise a proportional amount is built from the days between the start date and
        ' FechaBaja, less counted absences. Either way, the amount is then split against an exempt
        ' limit of 30 times GetSalarioMinimo_, less what EX30 has already accumulated this year.
        ' Only the excess goes to PGR2, not PGR1.
        Try
            With mCONCEPTOS
                Dim mFALTAS As Integer
                Dim mDIAS_FACTOR As Double
                Dim mDIAS As Integer
                Dim mAMOUNT As Double
                Dim mFECHA_JUNIO As System.DateTime
                Dim ardFaltas() As DataRow
                Dim mSTRSQL As String
                Dim mDat_FALTAS As DataTable

                'Buscar si el aguinaldo fue reclulado
                If .Item("30").Capturado Then

                    'Se guardo en la 1a captura el dias a pagar
                    If .Item("30").Cap1 <> 0 Then
                        ' Unlike concepts 20 and 32, Cap1 here is the amount itself, not a day
                        ' count.
                        .Item("30").Total = .Item("30").Cap1

                        'Se guardo en la 2a captura el dias a pagar
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                        'Se guardo en la 3a captura el dias a pagar
                    ElseIf .Item("30").Cap3 <> 0 Then
                        .Item("30").Total = .Item("30").Cap3
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    '*** Se calculan en base a la fecha de ingreso

                    'Determinar a partir de cuando se pagaran los dias
                    mFECHA_JUNIO = New Date(mTRABAJADOR.FechaBaja.Year, 1, 1)
                    ' The count starts on January 1 of the leaving year or on the hire date,
                    ' whichever is later. The year comes from FechaBaja, not from DateTime.Now.
                    If mTRABAJADOR.FechaIngreso >= mFECHA_JUNIO Then
                        mFECHA_JUNIO = mTRABAJADOR.FechaIngreso
                    End If

                    'Determinar las faltas sin goce de sueldo

                    mDat_FALTAS = mTRABAJADOR.GetAusentismos
                    ' With no absence table, mFALTAS stays at its default of 0, so every day in
                    ' the range is paid.
                    If Not mDat_FALTAS Is Nothing Then

                        ' DataTable.Select expects dates between # in month/day/year order, which
                        ' this pattern supplies. Both ends of the range are inclusive, and only
                        ' rows whose tipo_ausentismo is one of the five listed letters are
                        ' counted.
                        mSTRSQL = "(fecha_ausentismo>=#" & Format(mFECHA_JUNIO, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                                                    Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S','I'))"
                        ardFaltas = mDat_FALTAS.Select(mSTRSQL)
                        ' Each matching row counts as one day off, so two rows for the same date
                        ' count twice.
                        mFALTAS = ardFaltas.Length
                    End If

                    'Determinar los dias para pagar la parte proporcional del aguinaldo
                    mDIAS = Microsoft.VisualBasic.DateDiff(Microsoft.VisualBasic.DateInterval.Day, mFECHA_JUNIO, mTRABAJADOR.FechaBaja)

                    'Restar las faltas para quedar en un numero de dias a pagar
                    mDIAS -= mFALTAS

                    'Determinar si los das son positivos
                    If mTRABAJADOR.FechaBaja >= mFECHA_JUNIO Then
                        ' Adding 1 counts both ends, and a FechaBaja before the start date gives
                        ' no days at all. Example: a FechaBaja 59 days after the start, with 2
                        ' absences, gives 59 - 2 + 1 = 58 days.
                        mDIAS += 1
                    Else
                        mDIAS = 0
                    End If

                    ' With PrestacionAguinaldo 15, 58 days earn 15 / 365 * 58 ≈ 2.384 days. At
                    ' SueldoDiario 400 the amount is about 953.42, and Cap1 keeps the 2.384.
                    mDIAS_FACTOR = mTRABAJADOR.PrestacionAguinaldo / 365

                    'Multiplicar los dias factor por los dias sin faltas y sin descansos por el sueldo diario
                    mAMOUNT = mDIAS_FACTOR * mDIAS * mTRABAJADOR.SueldoDiario

                    'Guardar datos en la tabla de conceptos
                    .Item("30").Cap1 = mDIAS_FACTOR * mDIAS
                    .Item("30").Total = mAMOUNT

                End If

                Dim mEXENTO As Double     ' Acumulado Anual para calcular el exceso del aguinaldo

                ' Example: a GetSalarioMinimo_ of 200 gives 6000, and with 1000 already
                ' accumulated in EX30 this year, 5000 remain. A negative remainder is raised to 0,
                ' so a used-up limit makes the whole amount taxable.
                mEXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mEXENTO -= mANUALES.Item("EX30").AcumuladoAnual

                mEXENTO = IIf(mEXENTO < 0, 0, mEXENTO)
                ' A Total of 953.42 is under 5000, so it is all exempt and PGR2 grows by 0. A
                ' Total of 7000 would leave EX30 = 5000 and add 2000 to PGR2.
                If .Item("30").Total > mEXENTO Then
                    mCONCEPTOS.Item("EX30").Total = mEXENTO

                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mEXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                Else
                    mCONCEPTOS.Item("EX30").Total = .Item("30").Total

                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_WELREVO_fin.p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 32. A captured row is read as days in Cap1, priced at SueldoDiario, or as an amount
    ''' in Cap2 or Cap3. Otherwise mFINIQUITO supplies it, in this order: a fixed amount, then
    ''' months at 30 days each, then days; in this path Cap1 ends as the day count. When all three
    ''' mFINIQUITO values are 0, the row is left untouched. The exempt and taxable parts are set
    ''' later by c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            ' Revisar si fue capturado

            With mCONCEPTOS

                If .Item("32").Capturado Then

                    'Se guardo en la 1a captura los dias a pagar
                    If .Item("32").Cap1 <> 0 Then
                        .Item("32").Total = .Item("32").Cap1 * mTRABAJADOR.SueldoDiario ' Multiplicar dias del periodo por el sueldo diario

                        'Se Guardo en la 2a captura el importe a pagar
                    ElseIf .Item("32").Cap2 <> 0 Then
                        .Item("32").Total = .Item("32").Cap2

                        'Se Guardo en la 3a captura el importe a pagar
                    ElseIf .Item("32").Cap3 <> 0 Then
                        .Item("32").Total = .Item("32").Cap3
                    Else
                        .Item("32").Total = 0
                    End If


                Else

                    If mFINIQUITO.IndemnizacionMonto <> 0 Then

                        ' The day count is derived back from the amount, so IndemnizacionMonto
                        ' 36000 at SueldoDiario 400 gives Cap1 = 90. The division is done in
                        ' Double, so a SueldoDiario of 0 gives an infinite Cap1 rather than
                        ' raising an error.
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Item("32").Total = mFINIQUITO.IndemnizacionMonto

                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then

                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30  '** Revisar ** 
                        ' Example: three months give Cap1 = 90 and, at SueldoDiario 400, Total =
                        ' 36000.
                        .Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario

                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                        .Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario

                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_WELREVO_fin.p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 32A follows the same capture-then-mFINIQUITO order as p_32_GRATIFICACION_RETIRO_,
    ''' but draws on the Antiguedad fields of mFINIQUITO. Its exempt and taxable split is likewise
    ''' left to c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            ' Revisar si fue capturado

            With mCONCEPTOS

                If .Item("32A").Capturado Then

                    'Se guardo en la 1a captura los dias a pagar
                    If .Item("32A").Cap1 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap1 * mTRABAJADOR.SueldoDiario ' Multiplicar dias del periodo por el sueldo diario

                        'Se Guardo en la 2a captura el importe a pagar
                    ElseIf .Item("32A").Cap2 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap2

                        'Se Guardo en la 3a captura el importe a pagar
                    ElseIf .Item("32A").Cap3 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap3
                    Else
                        .Item("32A").Total = 0
                    End If


                Else

                    If mFINIQUITO.AntiguedadMonto <> 0 Then

                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Item("32A").Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then

                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30  '** Revisar ** 
                        ' Example: AntiguedadMeses 2 gives Cap1 = 60 and, at SueldoDiario 400,
                        ' Total = 24000.
                        .Item("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                        .Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_WELREVO_fin.p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 33 prices days at SueldoDiario, capped at twice GetSalarioMinimo_. Captured Cap2 and
    ''' Cap3 amounts are taken as they are, without that cap.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim mSalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            With mCONCEPTOS

                If .Item("33").Capturado Then

                    ' Revisar si fue capturado
                    'Se guardo en la 1a captura los dias a pagar
                    If .Item("33").Cap1 <> 0 Then
                        ' Example with a GetSalarioMinimo_ of 200: the price per day is at most
                        ' 400. So Cap1 = 10 gives 4000 for SueldoDiario 500 and 3500 for
                        ' SueldoDiario 350.
                        If mTRABAJADOR.SueldoDiario > mSalMin * 2 Then
                            .Item("33").Total = .Item("33").Cap1 * (mSalMin * 2) ' Multiplicar dias del periodo por el sueldo diario
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario ' Multiplicar dias del periodo por el sueldo diario
                        End If

                        'Se Guardo en la 2a captura el importe a pagar
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2

                        'Se Guardo en la 3a captura el importe a pagar
                    ElseIf .Item("33").Cap3 <> 0 Then
                        .Item("33").Total = .Item("33").Cap3
                    Else
                        .Item("33").Total = 0
                    End If


                Else

                    ' multiplicamos el % * 20 dias * los años x el sueldo minimo
                    If mTRABAJADOR.SueldoDiario > mSalMin * 2 Then
                        ' In the computed path, Cap1 holds PrimaAntiguedad and Total is the capped
                        ' daily price times PrimaAntiguedad times Antiguedad. With a cap of 400,
                        ' PrimaAntiguedad 12 and Antiguedad 5, Total = 400 * 12 * 5 = 24000.
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = mSalMin * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad  ' Determinar el importe en base a los anos de antiguedad
                    Else
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad  ' Determinar el importe en base a los anos de antiguedad
                    End If


                End If
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_WELREVO_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 40. Workers in the three listed department codes, and the one listed worker code,
    ''' are skipped entirely, leaving 40, PGR1 and PERC as they were. Otherwise the amount is Cap1
    ''' when captured, or it is worked out from TipoTrabajador and the absence count. In both cases
    ''' it is fully taxable and is added to PGR1 and PERC. The method relies on 01, 05 and DVIG
    ''' having been computed earlier in the run.
    ''' </summary>
    Public Overrides Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Trim is applied on each side of the tests, so padded codes still match. A null
                ' ClaveDepartamento or Clave throws, and the method ends in the Catch.
                If mTRABAJADOR.ClaveDepartamento.Trim <> "0801" And _
                    mTRABAJADOR.ClaveDepartamento.Trim <> "0901" And _
                    mTRABAJADOR.ClaveDepartamento.Trim <> "1301" And _
                    mTRABAJADOR.Clave.Trim <> "1375" Then

                    ' Buscar si el concepto fue capturado y sumarlo
                    If .Item("40").Capturado Then
                        ' A captured 40 uses Cap1 only; Cap2 and Cap3 are not read here.
                        .Item("40").Total = .Item("40").Cap1
                        .Item("PGR1").Total += .Item("40").Total
                        .Item("PERC").Total += .Item("40").Total
                        .Item("40").Exento = 0
                        .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                    Else

                        Dim mSUELDO_DIARIO_IMSS As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' First group: always (01 + 05) * PremioPuntualidadCp, for instance (4000
                        ' + 0) * 0.1 = 400. Second group: the same amount, but only with fewer
                        ' than 2 absences from fnGetFaltasPremioPuntualidadAsistencia over the
                        ' period's cut-off dates.
                        If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" Or mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim = "CG" Or mTRABAJADOR.TipoTrabajador.Trim = "CH" Or mTRABAJADOR.TipoTrabajador.Trim = "CI" Then

                            .Item("40").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioPuntualidadCp

                        ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
                            If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                                .Item("40").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioPuntualidadCp
                            End If

                        End If

                        'Aplicar a los sindicales
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then

                            ' * Checar si trajo alguna falta  (1 falta o mas, 0 faltas, no true lo cumple) 
                            If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                                ' SA and SB earn only with zero absences, priced per DVIG day:
                                ' 6.66 for the two listed ClavePuesto codes and 4 otherwise, so
                                ' DVIG 15 gives 99.9 or 60.
                                If mTRABAJADOR.ClavePuesto.Trim = "0605" Or mTRABAJADOR.ClavePuesto.Trim = "0626" Then
                                    .Item("40").Total = CDbl(6.66) * .Item("DVIG").Total 'SuperDivisor
                                Else
                                    .Item("40").Total = CDbl(4) * .Item("DVIG").Total 'SuperDivisor
                                End If
                            End If

                        End If

                        'Incrementar las percepciones gravadas y las Percepciones
                        .Item("PGR1").Total += .Item("40").Total
                        ' Both PGR1 above and PERC here receive 40's Total as it stands. For a
                        ' TipoTrabajador in none of the groups, or one that fails its absence
                        ' test, that is whatever the row held before this method, since it is not
                        ' reset.
                        .Item("PERC").Total += .Item("40").Total

                        .Item("40").Exento = 0
                        .Item("40").Gravado = .Item("40").Total - .Item("40").Exento

                    End If

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41 follows p_40_PREMIO_PUNTUALIDAD_ with the same exclusions and groups, using
    ''' PremioAsistenciaCp. For SA and SB it uses PremioAsistenciaSp on 01 + 05 instead of a per-day
    ''' rate. Capture is read differently: a non-zero Cap1 or the Capturado flag selects Cap1, so a
    ''' flagged row with Cap1 = 0 pays 0 even if Cap2 or Cap3 is set. Cap2 and Cap3 are used only
    ''' when the row is not flagged.
    ''' </summary>
    Public Overrides Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If mTRABAJADOR.ClaveDepartamento.Trim <> "0801" And _
                    mTRABAJADOR.ClaveDepartamento.Trim <> "0901" And _
                    mTRABAJADOR.ClaveDepartamento.Trim <> "1301" And _
                    mTRABAJADOR.Clave.Trim <> "1375" Then

                    ' Buscar si el concepto fue capturado y sumarlo
                    If .Item("41").Cap1 <> 0 Or .Item("41").Capturado Then
                        .Item("41").Total = .Item("41").Cap1
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    ElseIf .Item("41").Cap2 <> 0 Then
                        'Optima
                        .Item("41").Total = .Item("41").Cap2
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    ElseIf .Item("41").Cap3 <> 0 Then
                        'Sencilla
                        .Item("41").Total = .Item("41").Cap3
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    Else

                        Dim mSUELDO_DIARIO_IMSS As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" Or mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim = "CG" Or mTRABAJADOR.TipoTrabajador.Trim = "CH" Or mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                            .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaCp
                        ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
                            If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                                .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaCp
                            End If
                        End If

                        'Aplicar premio asistencia a sindicales
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                                ' Example: (4000 + 0) * 0.05 = 200 with no absences, while a
                                ' single absence leaves the row as it was.
                                .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaSp
                            End If
                        End If

                        'Incrementar las percepciones gravadas y las Percepciones
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total

                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento

                    End If

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 44 is entirely exempt, and nothing is added to PGR1. When captured, the first
    ''' non-zero Cap becomes Total and is added to Exento. Otherwise Total starts from saldo 54 in
    ''' mSALDOS, and concept 42's Total is added. EX44 is set here rather than added to, which is
    ''' why p_44A_LiquidacionFondoAhorroEmpresa has to follow.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            'concepto 44

            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    ' Exento is increased rather than set, so any value already in Exento is kept,
                    ' and EX44 mirrors the sum.
                    .Exento += .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else

                    ' Without a saldo 54, Total and Exento keep their earlier values and 42 is
                    ' added on top. Example: a saldo of 5000 and 42 = 250 give Total = Exento =
                    ' EX44 = 5250.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    ' This needs p_42_FONDO_AHORRO_ to have run, as it does just before in
                    ' ProcesarCalculoFiniquito.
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
    ''' Concept 44A mirrors p_44 with saldo 54A, also adds concept 42's Total, and accumulates into
    ''' EX44. Continuing the example, a saldo 54A of 5000 gives 44A = 5250 and EX44 = 10500.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            'concepto 44A

            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    Else
                        .Total = 0
                    End If

                    .Exento += .Total
                    ' The captured path also adds into EX44, so EX44 ends as the combined exempt
                    ' figure in both paths.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    ' Adds to the EX44 left by p_44, so p_44 must run first.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 70 uses Cap1 when captured; otherwise its existing Total is kept. Either way the
    ''' whole Total is added to PGR1 as taxable, and a Total of 0 adds nothing.
    ''' </summary>
    Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
                .Item("PGR1").Total += .Item("70").Total
                .Item("70").Exento = 0
                .Item("70").Gravado = .Item("70").Total - .Item("70").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works out concept 51 from the month's taxable income and a tax table. A captured 51 or 51A
    ''' with a non-zero Cap1 takes precedence. Otherwise PGR1 is looked up in GetTablaImpuestos113,
    ''' plus the month's accumulated PGR1 unless the period starts the month. The month's tax
    ''' already withheld is then subtracted, and a positive result becomes 51. A captured IMP1
    ''' afterwards replaces IMP1 without touching 51.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mLIMITE_INFERIOR, mCUOTA_FIJA, mPORCIENTO_DIFERENCIA, mTAX_DIFERENCIA, mTAX As Double
        Dim mIMPUESTOS As CLS_IMPUESTOS
        Dim mIMPORTE_AMOUNT, mTAX_TOTAL, mDIAS_TRABAJADOS, mDIAS_ACUMULADOS, mDIAS_DIFERENCIA As Double
        Dim mTABLA As CLS_TABLAS_IMPUESTOS
        Try
            With mCONCEPTOS
                'Si el ISR fue capturado en forma permanente para la nomina entonces
                If .Item("51").Capturado Then
                    ' A captured 51 with Cap1 = 0 leaves 51's Total unchanged and skips the table
                    ' calculation.
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    End If
                ElseIf .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    End If

                Else

                    'Obtener los dias de pago para calcular los dias trabajados en el mes
                    mDIAS_TRABAJADOS = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total

                    'Obtener los dias de pago acumulados para calcular los dias trabajados en el mes
                    mDIAS_ACUMULADOS = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DIAS").AcumuladoMensual

                    ' Obtener el salario gravado del mes en curso
                    If mPERIODO.IsMesInicio Then
                        ' At the start of a month, only this run's PGR1 counts. Later periods add
                        ' what the month has already accumulated, so the tax is computed on the
                        ' month to date.
                        mIMPORTE_AMOUNT = .Item("PGR1").Total
                    Else
                        mIMPORTE_AMOUNT = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    'Si se capturo el saldo gravado del mes, ignorar todo el calculo
                    If .Item("PGR1").Cap1 <> 0 Then
                        ' A captured PGR1 replaces the base and is scaled from the days paid to an
                        ' average month: a Cap1 of 6000 over 15 days gives 6000 / 15 * 30.4166 ≈
                        ' 12166.64.
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mIMPORTE_AMOUNT = .Item("PGR1").Total / mDIAS_TRABAJADOS * 30.4166
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        mIMPORTE_AMOUNT = .Item("PGR1").Total / mDIAS_TRABAJADOS * 30.4166
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        mIMPORTE_AMOUNT = .Item("PGR1").Total / mDIAS_TRABAJADOS * 30.4166
                    End If

                    'Obtener la tabla de impuestos que corresponde al saldo gravado acumulado del mes

                    mTABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mIMPORTE_AMOUNT)
                    mLIMITE_INFERIOR = mTABLA.LimiteInferior
                    mCUOTA_FIJA = mTABLA.CuotaFija
                    ' Excedente is a percentage. For example, a row with LimiteInferior 10000,
                    ' CuotaFija 1000 and Excedente 20 taxes 12000 as (12000 - 10000) * 0.2 + 1000
                    ' = 1400.
                    mPORCIENTO_DIFERENCIA = mTABLA.Excedente / 100

                    '' Calcular el impuesto mensual
                    mTAX_TOTAL = (mIMPORTE_AMOUNT - mLIMITE_INFERIOR) * mPORCIENTO_DIFERENCIA + mCUOTA_FIJA

                    'Restarle la cantidad que ya se ha pagado por impuestos de nomina de quincenas
                    If mPERIODO.IsMesInicio Then
                        .Item("IMP1").Total = mTAX_TOTAL
                    Else
                        ' The tax already withheld this month is subtracted, so in that example a
                        ' month that has already paid 1000 leaves IMP1 at 400.
                        .Item("IMP1").Total = mTAX_TOTAL - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    mTAX = .Item("IMP1").Total

                    ' A zero or negative IMP1 sets 51 to 0, and 51A is cleared in both cases.
                    If mTAX > 0 Then
                        .Item("51").Total = mTAX
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If
            End With

            ' revisi si se mando capturar ISR
            With mCONCEPTOS
                ' This runs after 51 is set, so a captured IMP1 changes only IMP1. A captured IMP1
                ' whose three Caps are all 0 keeps the computed IMP1.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds to 51 the tax on the taxable parts of 30 and 21 when their Reglamento is 86, using the
    ''' marginal rate each one brings on top of a month's salary. That salary is SueldoDiario times
    ''' the number of days in FechaInicial's month. The method must run after d_51_ISPT_, because it
    ''' adds to 51 rather than setting it.
    ''' </summary>
    Public Overrides Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mIMPORTE_AMOUNT, mEXCEDENTE, mIMPORTE_AMOUNT2, mEXCEDENTE2 As Double
        Dim mIMPUESTOS As New CLS_IMPUESTOS
        Dim mIMPUESTOS2 As New CLS_IMPUESTOS
        Dim mIMPUESTOS3 As New CLS_IMPUESTOS
        Dim mIMPORTE_TOTAL As Double
        Dim mIMPORTE_GRAVADO, mDIAS_MES As Integer
        Dim mTASA_GRAVADA As Double
        Dim mTAX As Double
        Dim mImporte_grav, mImporte_grav2 As Double
        Try
            With mCONCEPTOS
                mDIAS_MES = System.DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))

                'Determinar el sueldo mensual del trabajador
                mIMPORTE_AMOUNT = mTRABAJADOR.SueldoDiario * mDIAS_MES
                ' Calcular el ISR con el sueldo mensual
                mIMPUESTOS3.CalculoReglamento113_(mIMPORTE_AMOUNT)

                If .Item("30").Reglamento = 86 Then
                    'Determinar el importe concepto 30 Aguinaldo exedente
                    mIMPORTE_AMOUNT2 = .Item("30").Total - .Item("EX30").Total
                    ' The taxable part of 30 is spread into a monthly share over 365 days.
                    ' Example: 3650 taxable gives 304 a month. If the tax on salary plus 304
                    ' exceeds the salary's own tax by 30.4, the rate is 0.1, and 3650 * 0.1 = 365
                    ' is added to 51.
                    mEXCEDENTE = mIMPORTE_AMOUNT2 / 365 * 30.4
                    mIMPORTE_TOTAL = mIMPORTE_AMOUNT + mEXCEDENTE
                    'Calculo del nuevo ISR en sobre el nuevo importe
                    mIMPUESTOS.CalculoReglamento113_(mIMPORTE_TOTAL)
                    mTAX = mIMPUESTOS.ISPT - mIMPUESTOS3.ISPT
                    ' A zero share, as when 30 is fully exempt, adds nothing and avoids dividing
                    ' by zero.
                    If Not mEXCEDENTE = 0 Then
                        mTASA_GRAVADA = mTAX / mEXCEDENTE
                        mImporte_grav = mIMPORTE_AMOUNT2 * mTASA_GRAVADA
                    Else
                        mImporte_grav = 0
                    End If
                Else
                    mImporte_grav = 0
                End If
                'Calculo Para la utilidad
                If .Item("21").Reglamento = 86 Then
                    'Determinar el importe concepto 21 exedente
                    mIMPORTE_AMOUNT2 = .Item("21").Total - .Item("EX21").Total
                    ' Concept 21 goes through the same steps with its own EX21 and shares only the
                    ' base tax in mIMPUESTOS3.
                    mEXCEDENTE2 = mIMPORTE_AMOUNT2 / 365 * 30.4
                    mIMPORTE_TOTAL = mIMPORTE_AMOUNT + mEXCEDENTE2
                    'Calculo del nuevo ISR en sobre el nuevo importe
                    mIMPUESTOS2.CalculoReglamento113_(mIMPORTE_TOTAL)
                    mTAX = mIMPUESTOS2.ISPT - mIMPUESTOS3.ISPT
                    If Not mEXCEDENTE2 = 0 Then
                        mTASA_GRAVADA = mTAX / mEXCEDENTE2
                        mImporte_grav2 = mIMPORTE_AMOUNT2 * mTASA_GRAVADA
                    Else
                        mImporte_grav2 = 0
                    End If

                Else
                    mImporte_grav2 = 0
                End If

                ' Both parts are added onto 51, so when neither concept uses Reglamento 86 this
                ' adds 0.
                .Item("51").Total += mImporte_grav + mImporte_grav2

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    'Calculo del ISR REGLAMENTO 79
    'el día 31 de diciembre de 1994.
    Public Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Puts into 51C the tax on PGR3 at the average rate of a month's salary. The rate is the
        ' tax from CalculoReglamento113_ on SueldoDiario times the days in FechaInicial's month,
        ' divided by that salary. Example: a salary of 12000 taxed 1200 gives a rate of 0.1, so a
        ' PGR3 of 5000 gives 51C = 500. 51C is overwritten, not added to.
        Dim mIMPORTE_AMOUNT, mIMPORTE_GRAVADO As Double
        Dim mDIAS_MES As Integer
        Dim mTASA_GRAVADA As Double = 0
        Dim mTAX As Double
        Dim mIMPUESTOS As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                mDIAS_MES = System.DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))

                'Determinar el sueldo mensual del trabajador
                mIMPORTE_AMOUNT = mTRABAJADOR.SueldoDiario * mDIAS_MES
                ' Calcular el ISR con el sueldo mensual
                mIMPUESTOS.CalculoReglamento113_(mIMPORTE_AMOUNT)

                ' With a SueldoDiario of 0 the salary is 0, and the rate comes out as NaN in
                ' Double arithmetic rather than raising an error.
                mTASA_GRAVADA = mIMPUESTOS.ISPT / mIMPORTE_AMOUNT

                mIMPORTE_GRAVADO = .Item("PGR3").Total
                mTAX = mIMPORTE_GRAVADO * mTASA_GRAVADA
                .Item("51C").Total = mTAX

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 71. Capture is read as in p_41: a non-zero Cap1 or the Capturado flag selects Cap1,
    ''' then Cap2, then Cap3. Otherwise the amount is twice the year's accumulated 54, plus the
    ''' year's accumulated 71, plus twice this run's 54. That last term is why this method runs
    ''' after d_54_FONDO_AHORRO_.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71").Cap1 <> 0 Or .Item("71").Capturado Then
                    .Item("71").Total = .Item("71").Cap1
                ElseIf .Item("71").Cap2 <> 0 Then
                    .Item("71").Total = .Item("71").Cap2
                ElseIf .Item("71").Cap3 <> 0 Then
                    .Item("71").Total = .Item("71").Cap3
                Else
                    ' Example: an accumulated 54 of 3000, an accumulated 71 of 0 and a current 54
                    ' of 200 give 6000 + 0 + 400 = 6400, which is stored as -6400.
                    .Item("71").Total = mACUMULADOS.Item("54").AcumuladoAnual * 2 + mACUMULADOS.Item("71").AcumuladoAnual
                    .Item("71").Total += .Item("54").Total * 2
                End If
                If .Item("71").Total > 0 Then

                    ' Only positive totals are flipped; zero or already negative values, whether
                    ' captured or computed, stay as they are.
                    .Item("71").Total = .Item("71").Total * -1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shares one exempt limit among 32, 32A and 33, in that order, then writes each EX row, Exento
    ''' and Gravado. The limit is 90 times gPARAMS02.SalarioMinimoDf per year of service, not
    ''' GetSalarioMinimo_. It only reads the three Totals, so it must follow p_32, p_32A and p_33.
    ''' It adds nothing to PGR1 or PGR2.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Calcular el monto total de los beneficios exentos del calculo del impuesto
            Dim mANO_SERVICIO As Integer
            Dim mBASE As Double
            Dim mMONTO_TOTAL As Double
            Dim mIMPDIST As Double
            Dim mTBAUNI As Double
            Dim mIMPPRIMA As Double

            Dim mTOTAL_EXEN, mTOTAL_IMP_EN_BASE_A_TOPE As Double
            Dim mEXEN_32, mEXEN_32A, mEXEN_33 As Double
            Dim mIMPO_32, mIMPO_32A, mIMPO_33 As Double

            'Determinar la cantidad de años liquidados
            mANO_SERVICIO = CInt(Math.Round(mTRABAJADOR.Antiguedad, 0))

            'Determinar el tope de indemnizaciones
            mBASE = gPARAMS02.SalarioMinimoDf
            ' Math.Round uses banker's rounding here, so 4.5 years counts as 4 and 5.5 counts as
            ' 6. Example: SalarioMinimoDf 200 and 5 years give a limit of 90000.
            mTOTAL_EXEN = mBASE * 90 * mANO_SERVICIO

            'Aplicar el tope de indemnizaciones
            mMONTO_TOTAL = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total

            ' Example with a limit of 90000: 32 = 50000 and 32A = 30000 are exempt in full, which
            ' leaves 10000. So 33 = 24000 gets 10000 exempt and 14000 taxable. When the years
            ' round to 0 the limit is 0, and everything is taxable.
            mIMPO_32 = mCONCEPTOS.Item("32").Total
            mIMPO_32A = mCONCEPTOS.Item("32A").Total
            mIMPO_33 = mCONCEPTOS.Item("33").Total

            'EXento de cada concepto
            mEXEN_32 = 0
            mEXEN_32A = 0
            mEXEN_33 = 0


            'Validar que no exista la deduccion
            If mMONTO_TOTAL > 0 Then

                'Checar si el monto total es menor al tope de la indemnizacion
                If mMONTO_TOTAL <= mTOTAL_EXEN Then
                    'Hacen todos los importe exentos
                    mEXEN_32 = mIMPO_32
                    mEXEN_32A = mIMPO_32A
                    mEXEN_33 = mIMPO_33

                Else
                    'Validar si la gratificacion sola rebasa al tope
                    If mIMPO_32 >= mTOTAL_EXEN Then

                        'Toda la gratificacion de retiro es gravada
                        mEXEN_32 = mTOTAL_EXEN

                    Else

                        'Obtener el monto exento de la gratificacion de retiro
                        mEXEN_32 = mIMPO_32

                        'Ver si la indemnizacion con el monto exento de la gratificacion rebasa al tope
                        If mIMPO_32A >= mTOTAL_EXEN - mEXEN_32 Then
                            'Toda la indemnizacion es gravada
                            mEXEN_32A = mTOTAL_EXEN - mEXEN_32
                        Else
                            'Obtener el monto exento de la indemnizacion
                            mEXEN_32A = mIMPO_32A

                            'Checar con la parte exenta de la prima de antiguedad para ver si rebasa al tope
                            If mIMPO_33 >= mTOTAL_EXEN - mEXEN_32 - mEXEN_32A Then
                                'Toda la indemnizacion es gravada
                                mEXEN_33 = mTOTAL_EXEN - mEXEN_32 - mEXEN_32A
                            Else
                                'Obtener el monto exento de la indemnizacion
                                mEXEN_33 = mIMPO_33
                            End If
                        End If

                    End If

                End If
            Else
                ' A total of zero or less leaves all three exempt parts at 0, so each Gravado
                ' equals its Total.
                mEXEN_32 = 0
                mEXEN_32A = 0
                mEXEN_33 = 0
            End If

            'Nivelar los exentos en las percepciones
            mCONCEPTOS.Item("EX32").Total = mEXEN_32
            mCONCEPTOS.Item("EX32A").Total = mEXEN_32A
            mCONCEPTOS.Item("EX33").Total = mEXEN_33

            mCONCEPTOS.Item("32").Exento = mEXEN_32
            mCONCEPTOS.Item("32A").Exento = mEXEN_32A
            mCONCEPTOS.Item("33").Exento = mEXEN_33

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento


        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets FINI to PERC minus DEDU only for the EFECTIVO payment type, compared after Trim and
    ''' UCase; any other type leaves FINI unchanged. PERC and DEDU must already be totalled.
    ''' </summary>
    Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'revisar si el tipo de pago es tipo efectivo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    'Tipos de pago con cheque y transferencia electronicas
    Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Gives the same net as c_TOTA_FINI_NOMINA_EN_EFECTIVO_, but for TARJETA or CHEQUE. The
        ' two methods' type tests do not overlap, so at most one of them sets FINI for a worker.
        Try
            'revisar si el tipo de pago es tarjeta o cheque
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ' --------------------------------- Funciones para Finiquitos --------------------
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        ' Returns the most recent anniversary of FechaIngreso strictly before today: this year's
        ' month and day if they have already passed, otherwise last year's. For a hire day of 29
        ' in month 2, day 28 is used in a year that is not a leap year. The year always comes from
        ' DateTime.Now, not from the leaving date, so a caller must step back when FechaBaja is
        ' earlier.
        Dim mFechaUltimoAniversario As String
        Dim mFechaActualEfectivoPago As Date
        Dim mDiasTrabajados As Integer
        Dim mMes As Integer
        Dim mDia As Integer
        Dim mAnadirAno As Integer

        mMes = FechaIngreso.Month
        mDia = FechaIngreso.Day

        ' The leap-year test uses the current year, the same year the string is built with.
        If mMes = 2 And mDia = 29 And Not DateTime.IsLeapYear(System.DateTime.Now.Year) Then
            mAnadirAno = 1
        Else
            mAnadirAno = 0
        End If

        ' mAnadirAno is an Integer used as a condition, so any non-zero value counts as True.
        If mAnadirAno Then
            ' The string is built day first and is parsed with that same day-first pattern,
            ' whatever the machine's culture.
            mFechaUltimoAniversario = CStr(mDia - 1) & "/" & CStr(mMes) & "/" & System.DateTime.Now.Year.ToString
        Else
            mFechaUltimoAniversario = CStr(mDia) & "/" & CStr(mMes) & "/" & System.DateTime.Now.Year.ToString
        End If

        mFechaActualEfectivoPago = DateTime.ParseExact(mFechaUltimoAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' An anniversary that falls today gives 0 here, so the previous year's date is returned
        ' instead.
        mDiasTrabajados = DateDiff(DateInterval.Day, mFechaActualEfectivoPago, System.DateTime.Now)

        If mDiasTrabajados > 0 Then
            Return mFechaActualEfectivoPago
        Else

            ' The previous-year branch repeats the leap-year check for that year.
            If mMes = 2 And mDia = 29 And Not DateTime.IsLeapYear(System.DateTime.Now.Year - 1) Then
                mAnadirAno = 1
            Else
                mAnadirAno = 0
            End If

            If mAnadirAno Then
                mFechaUltimoAniversario = CStr(mDia - 1) & "/" & CStr(mMes) & "/" & CStr(System.DateTime.Now.Year - 1)
            Else
                mFechaUltimoAniversario = CStr(mDia) & "/" & CStr(mMes) & "/" & CStr(System.DateTime.Now.Year - 1)
            End If

            Return DateTime.ParseExact(mFechaUltimoAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If

    End Function


    ''' <summary>
    ''' Runs the whole settlement for one worker by calling the concept methods in a fixed order on
    ''' the same mCONCEPTOS. Moving a call changes results, because later steps read rows that
    ''' earlier ones filled. mANUALES is passed both as the annual accumulations and, for d_71, as
    ''' mACUMULADOS. LiqPrestamos is only passed on to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            With Me

                ' Day-count rows come first, because DVIG, for example, is read later by p_40 and
                ' by d_51_ISPT_.
                .c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 01 and 05 must be in place before p_40 and p_41, which price their amounts from
                ' them.
                p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_03_BONIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_06_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Overtime adds its taxable parts to PGR1 and its exempt rows to EXEN before the
                ' totals further down.
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' When 20 is not captured, this proportional call sets 20's Total anew, so its
                ' amount is the one left on the row.
                p_20_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 30 must be computed here because d_51x_REGLAMENTO_86_ later reads 30 and EX30.
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Runs right after 32, 32A and 33 are priced, since it splits their Totals into
                ' exempt and taxable parts.
                c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 42 runs before 44 and 44A because both add 42's Total. 44 runs before 44A
                ' because 44 sets EX44 and 44A adds to it.
                p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F") 'Nuevo 3.1.23.1.
                ' c_PERC_PERCEPCIONES_ is called here and again after the deductions near the end.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F") 'Nuevo 3.1.23.1.


                ' Tax order matters: d_51_ISPT_ sets 51, d_51x_REGLAMENTO_86_ adds onto it, and
                ' d_51xx_REGLAMENTO_79_ writes 51C from PGR3.
                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)   'Nuevo 2.7.20.8
                d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_64A_CAJA_DE_AHORRO_DIC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65D_CLASES_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65E_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65G_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65H_POBLADO_APOYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65I_CxC_HERRAMIENTAS_TRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65J_CxC_TURIBONOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_66A_CURSO_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_66B_CURSO_FRANCES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_66C_DESC_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs after d_54_FONDO_AHORRO_ because it reads this run's 54 Total, and it
                ' receives mANUALES as its accumulations.
                d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The final totals and net figures come last, so they see every perception and
                ' deduction set above.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_AJUS_AJUSTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With
        Catch ex As Exception
            ' The p_, d_ and c_ methods of this file report their own errors and return, so the
            ' sequence goes on past them. An exception that reaches this handler from another call
            ' stops the rest of the sequence, and rows already written keep their values.
            MessageBox.Show("CLS_WELREVO_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub


End Class
