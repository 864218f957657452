' Computes one worker's settlement run as a fixed pipeline of concept formulas that read and write
' a shared collection of concepts keyed by code. ProcesarCalculoFiniquito drives it. It first
' moves the period end to the leave date, then fills the day counters, then runs the earnings
' formulas, the exemption and total steps, the deductions and tax, and finally the provisions.
' Later steps read Totals that earlier steps wrote, so the call order is part of the contract.
' Most earnings split their Total into an exempt part, mirrored in a matching EX-prefixed concept,
' and a taxed remainder. Caps are multiples of the GetSalarioMinimo_ value, and earlier amounts
' for the year come from the annual collection's AcumuladoAnual.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement variant of the CLS_BRISAVAN formulas. Each step writes into the shared concept
''' collection: PGR1 collects the ordinary taxable base, PGR2 the taxable year-end bonus, EXEN the
''' exempt sums and PERC some earnings. All of these are built by addition, so the collection must
''' come in with those totals cleared. Every method catches its own exceptions and only shows a
''' message box, so a failing step leaves its concepts partly written and the run goes on.
''' </summary>
Public Class CLS_BRISAVAN_fin
    Inherits FORMULAS.CLS_BRISAVAN


    ''OBJETO DE TIPO CLASEVES
    ''Hereda las funciones de la Clase base de FORMULASs
    Public Overrides Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SueldoPagadoD As Double

            ' When concept 01 is captured, Cap1 counts as days and also overwrites DVIG's Total,
            ' so every later formula that reads DVIG sees the captured days. Cap2 is a fixed
            ' amount, and with neither set the pay is zero. Example: Cap1 = 10 and SueldoDiario =
            ' 300 give Total 3000 and DVIG 10.
            If mCONCEPTOSx.Item("01").Capturado Then
                If mCONCEPTOSx.Item("01").Cap1 <> 0 Then
                    mCONCEPTOSx.Item("DVIG").Total = mCONCEPTOSx.Item("01").Cap1
                    mCONCEPTOSx.Item("01").Total = mTRABAJADORx.SueldoDiario * mCONCEPTOSx.Item("01").Cap1
                ElseIf mCONCEPTOSx.Item("01").Cap2 <> 0 Then
                    mCONCEPTOSx.Item("01").Total = mCONCEPTOSx.Item("01").Cap2
                Else
                    mCONCEPTOSx.Item("01").Total = 0
                End If
            Else
                ' In the uncaptured path the days come from DVIG, which c_DVIG_DIAS_TRABAJADOR_
                ' must already have filled in this run. Cap1 is filled back so the concept shows
                ' the day count it was paid for.
                mCONCEPTOSx.Item("01").Cap1 = mCONCEPTOSx.Item("DVIG").Total
                mCONCEPTOSx.Item("01").Total = mTRABAJADORx.SueldoDiario * mCONCEPTOSx.Item("DVIG").Total
            End If
            ' Salary has no exempt part, so Gravado always equals Total here and the whole amount
            ' goes to PGR1.
            mCONCEPTOSx.Item("01").Exento = 0
            mCONCEPTOSx.Item("01").Gravado = mCONCEPTOSx.Item("01").Total - mCONCEPTOSx.Item("01").Exento
            '' ----------------
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("01").Total
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORx As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPERIODOx As CLS_PERIODO = mPERIODO

            ' The three outputs are cleared first because the branches below write them only when
            ' their concept is captured. EX10 must be zero when concept 10 is not captured,
            ' because concepts 17 and 18 subtract it from the shared cap.
            mCONCEPTOSx("10").Total = 0
            mCONCEPTOSx("11").Total = 0
            mCONCEPTOSx("EX10").Total = 0
            ' div doubles the exempt cap when concept 10's Cap1 (hours) is 9 or more: Cap1 8 gives
            ' div 1 and Cap1 9 gives div 2. The same div is reused by 17 and 18, even when 10 is
            ' not captured.
            Dim div As Integer = IIf(mCONCEPTOSx.Item("10").Cap1 < 9, 1, 2)
            If mCONCEPTOSx.Item("10").Capturado Then
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADORx, mPERIODOx)
                ' The exempt cap is shared by concepts 10, 17 and 18 and equals 5 ×
                ' GetSalarioMinimo_ value × div. With a value of 200 and div 2 the cap is 2000.
                Dim TopeExento As Double = SalarioMinimo * 5 * div
                ' Cap1 is hours. The hourly rate is SueldoDiario / 8, paid double. Example:
                ' SueldoDiario 400 and Cap1 6 give 400 / 8 × 2 × 6 = 600.
                mCONCEPTOSx.Item("10").Total = mTRABAJADORx.SueldoDiario / 8 * 2 * mCONCEPTOSx.Item("10").Cap1
                ' A worker whose SueldoDiario is at or below the GetSalarioMinimo_ value gets the
                ' whole amount exempt, and nothing is added to PGR1.
                If mTRABAJADORx.SueldoDiario <= SalarioMinimo Then
                    mCONCEPTOSx("EX10").Total = mCONCEPTOSx.Item("10").Total
                    mCONCEPTOSx("10").Exento = mCONCEPTOSx("10").Total
                    mCONCEPTOSx("10").Gravado = mCONCEPTOSx("10").Total - mCONCEPTOSx("10").Exento
                Else
                    ' Otherwise half the pay is exempt, up to the cap. With Total 600 and cap
                    ' 2000, 300 is exempt and 300 goes to PGR1. With Total 5000 and cap 2000, the
                    ' half (2500) exceeds the cap, so 2000 is exempt and 3000 is taxed.
                    If mCONCEPTOSx("10").Total / 2 <= TopeExento Then
                        mCONCEPTOSx("EX10").Total = mCONCEPTOSx("10").Total / 2
                        mCONCEPTOSx("PGR1").Total += mCONCEPTOSx("10").Total / 2
                        mCONCEPTOSx("10").Exento = mCONCEPTOSx("10").Total / 2
                        mCONCEPTOSx("10").Gravado = mCONCEPTOSx("10").Total - mCONCEPTOSx("10").Exento
                    Else
                        mCONCEPTOSx("EX10").Total = TopeExento
                        mCONCEPTOSx("PGR1").Total += mCONCEPTOSx("10").Total - TopeExento
                        mCONCEPTOSx("10").Exento = TopeExento
                        mCONCEPTOSx("10").Gravado = mCONCEPTOSx("10").Total - mCONCEPTOSx("10").Exento
                    End If
                End If
            End If
            If mCONCEPTOSx.Item("11").Capturado Then
                ' Concept 11 uses the triple hourly rate and has no exempt part. Example:
                ' SueldoDiario 400 and Cap1 2 give 400 / 8 × 3 × 2 = 300, all added to PGR1.
                mCONCEPTOSx.Item("11").Total = mTRABAJADORx.SueldoDiario / 8 * 3 * mCONCEPTOSx.Item("11").Cap1
                mCONCEPTOSx("PGR1").Total += mCONCEPTOSx.Item("11").Total
                mCONCEPTOSx("11").Exento = 0
                mCONCEPTOSx("11").Gravado = mCONCEPTOSx("11").Total - mCONCEPTOSx("11").Exento
            End If

            '' ---------------- PROCESO 2
            If mCONCEPTOSx("17").Capturado Then
                ' Concept 17 pays Cap1 days at double daily pay. It may only use whatever is left
                ' of the same cap after EX10, so this block must follow concept 10's block.
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADORx, mPERIODOx)
                Dim TopeExento As Double = SalarioMinimo * 5 * div
                mCONCEPTOSx("17").Total = (mTRABAJADORx.SueldoDiario * 2) * mCONCEPTOSx("17").Cap1
                If mTRABAJADORx.SueldoDiario <= SalarioMinimo Then
                    mCONCEPTOSx("EX17").Total = mCONCEPTOSx("17").Total
                    mCONCEPTOSx("17").Exento = mCONCEPTOSx("17").Total
                    mCONCEPTOSx("17").Gravado = mCONCEPTOSx("17").Total - mCONCEPTOSx("17").Exento
                Else
                    ' Example: cap 2000, EX10 1500 and Total 1600. The half is 800, and 800 + 1500
                    ' exceeds 2000, so the else branch sets EX17 to 500 and adds 1100 to PGR1.
                    If (mCONCEPTOSx("17").Total / 2) + mCONCEPTOSx("EX10").Total <= TopeExento Then
                        mCONCEPTOSx("EX17").Total = mCONCEPTOSx("17").Total / 2
                        mCONCEPTOSx("PGR1").Total += mCONCEPTOSx("17").Total / 2
                        mCONCEPTOSx("17").Exento = mCONCEPTOSx("17").Total / 2
                        mCONCEPTOSx("17").Gravado = mCONCEPTOSx("17").Total - mCONCEPTOSx("17").Exento
                    Else
                        ' PGR1 receives Total minus the EX17 just stored, so the taxed and exempt
                        ' parts always add back up to Total. If EX10 already exceeds the cap, this
                        ' remainder is negative.
                        mCONCEPTOSx("EX17").Total = TopeExento - mCONCEPTOSx("EX10").Total
                        mCONCEPTOSx("PGR1").Total += mCONCEPTOSx("17").Total - mCONCEPTOSx("EX17").Total
                        mCONCEPTOSx("17").Exento = TopeExento - mCONCEPTOSx("EX10").Total
                        mCONCEPTOSx("17").Gravado = mCONCEPTOSx("17").Total - mCONCEPTOSx("17").Exento
                    End If
                End If
            End If

            '' ---------------- PROCESO 2
            If mCONCEPTOSx("18").Capturado Then
                ' Concept 18 follows concept 17's rule but only gets the cap left after both EX10
                ' and EX17. Reordering the three blocks would change which concept gets the
                ' exemption.
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADORx, mPERIODOx)
                Dim TopeExento As Double = SalarioMinimo * 5 * div
                mCONCEPTOSx("18").Total = (mTRABAJADORx.SueldoDiario * 2) * mCONCEPTOSx("18").Cap1
                If mTRABAJADORx.SueldoDiario <= SalarioMinimo Then
                    mCONCEPTOSx("EX18").Total = mCONCEPTOSx("18").Total
                    mCONCEPTOSx("18").Exento = mCONCEPTOSx("18").Total
                    mCONCEPTOSx("18").Gravado = mCONCEPTOSx("18").Total - mCONCEPTOSx("18").Exento
                Else
                    If (mCONCEPTOSx("18").Total / 2) + mCONCEPTOSx("EX10").Total + mCONCEPTOSx("EX17").Total <= TopeExento Then
                        mCONCEPTOSx("EX18").Total = mCONCEPTOSx("18").Total / 2
                        mCONCEPTOSx("PGR1").Total += mCONCEPTOSx("18").Total / 2
                        mCONCEPTOSx("18").Exento = mCONCEPTOSx("18").Total / 2
                        mCONCEPTOSx("18").Gravado = mCONCEPTOSx("18").Total - mCONCEPTOSx("18").Exento
                    Else
                        mCONCEPTOSx("EX18").Total = TopeExento - mCONCEPTOSx("EX10").Total - mCONCEPTOSx("EX17").Total
                        mCONCEPTOSx("PGR1").Total += mCONCEPTOSx("18").Total - mCONCEPTOSx("EX18").Total
                        mCONCEPTOSx("18").Exento = TopeExento - mCONCEPTOSx("EX10").Total - mCONCEPTOSx("EX17").Total
                        mCONCEPTOSx("18").Gravado = mCONCEPTOSx("18").Total - mCONCEPTOSx("18").Exento
                    End If
                End If
            End If

            ''TOTALES EXENTOS PGR1 Y EXENT
            mCONCEPTOSx("EXEN").Total += mCONCEPTOSx("EX10").Total
            ' EX17 and EX18 are not reset at the top. When 17 or 18 is not captured, these lines
            ' add whatever Total those concepts held on entry.
            mCONCEPTOSx("EXEN").Total += mCONCEPTOSx("EX17").Total
            mCONCEPTOSx("EXEN").Total += mCONCEPTOSx("EX18").Total


        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    'reglaneto 86 y el 
    Public Function p_20_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ''RECIBE LOS PARAMETROS TRABAJADOR,PERIODO y CONCEPTOS
            If mCONCEPTOS("20A").Capturado Then
                ' When captured, Cap1 is days at SueldoDiario and Cap2 is a fixed amount, and both
                ' have no exempt part. With neither set, Total becomes zero and Exento and Gravado
                ' keep their earlier values.
                If mCONCEPTOS("20A").Cap1 <> 0 Then
                    mCONCEPTOS("20A").Total = mCONCEPTOS("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("20A").Exento = 0
                    mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento
                ElseIf mCONCEPTOS("20A").Cap2 <> 0 Then
                    mCONCEPTOS("20A").Total = mCONCEPTOS("20A").Cap2
                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("20A").Cap2
                    mCONCEPTOS("20A").Exento = 0
                    mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento
                Else
                    mCONCEPTOS("20A").Total = 0
                End If
            Else
                ' When not captured, days run from the latest anniversary of FechaIngreso (found
                ' against today's date by fnUltimoAniversario) to the leave date. If the leave
                ' date falls before that anniversary, counting starts one year earlier.
                Dim FechaIngreso As Date = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                If mTRABAJADOR.FechaBaja < FechaIngreso Then
                    FechaIngreso = DateAdd(DateInterval.Year, -1, FechaIngreso)
                End If
                ' The count includes both ends. Example: anniversary 1 March and FechaBaja 30
                ' April give DateDiff 60, plus 1 = 61 days.
                Dim DiasTrab As Integer = DateDiff(DateInterval.Day, FechaIngreso, mTRABAJADOR.FechaBaja) + 1
                ' The year length depends on the period's start year, not on the years the counted
                ' span crosses.
                Dim DiasPeriodo As Integer = IIf(Date.IsLeapYear(mPERIODO.FechaInicial.Year), 366, 365)

                ' PrestacionVacaciones is spread evenly over the year. Example: 12 / 365 × 61 ≈
                ' 2.005 vacation days, which at SueldoDiario 300 pays about 601.64, all taxed.
                Dim VacacionesPorDia As Double = mTRABAJADOR.PrestacionVacaciones / DiasPeriodo
                Dim VacacionesProp As Double = VacacionesPorDia * DiasTrab

                Dim VacacionesPagadas As Double = (VacacionesProp * mTRABAJADOR.SueldoDiario)
                Dim PrimaVacacional As Double = (VacacionesPagadas + mCONCEPTOS("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                ' Cap1 keeps the proportional days. Total is what
                ' p_21_PRIMA_VACACIONAL_PROPORCIONAL_ multiplies when its own concept is not
                ' captured, so this method must run first.
                mCONCEPTOS("20A").Cap1 = VacacionesProp
                mCONCEPTOS("20A").Total = VacacionesPagadas
                mCONCEPTOS("PGR1").Total += VacacionesPagadas
                mCONCEPTOS("20A").Exento = 0
                mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_20_VACACIONES_prop_ : " & ex.Message)
        End Try
    End Function

    'reglaneto 86 y el 
    Public Overrides Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ''RECIBE LOS PARAMETROS TRABAJADOR,PERIODO y CONCEPTOS
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSANUALESx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' Seniority is counted from FechaIngreso, or from FechaAlta when FechaIngreso is unset
            ' (Date.MinValue).
            Dim dFechaIngreso As Date = IIf(mTRABAJADORx.FechaIngreso = Date.MinValue, mTRABAJADORx.FechaAlta, mTRABAJADORx.FechaIngreso)
            Dim PeriodoAnual As Integer = IIf(Date.IsLeapYear(mPERIODO.FechaInicial.Year), 366, 365)
            ' Full years from the start date to the day before the period start, using integer
            ' division by the year length, plus 1 so that the first year counts as year 1.
            ' Example: 800 days \ 365 = 2, so Antiguedad becomes 3.
            Dim Antiguedad As Integer = DateDiff(DateInterval.Day, dFechaIngreso, mPERIODOx.FechaInicial.AddDays(-1)) \ PeriodoAnual
            Antiguedad = Decimal.Truncate(Antiguedad)
            Antiguedad += 1

            Dim diasVacaciones As Integer = 0
            Dim prcPrima As Integer = 0
            ' Vacation days and premium percent come from dbTIPOSINTEGRACION by worker type and
            ' seniority. If no row matches, both stay 0, so an uncaptured premium comes out zero.
            Dim DrS() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADORx.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If DrS.Length > 0 Then
                diasVacaciones = DrS(0).Item("dias_vacaciones")
                prcPrima = DrS(0).Item("porcentaje_prima")
            End If


            ' The premium's exempt cap is 15 × the GetSalarioMinimo_ value. With a value of 200
            ' that is 3000.
            Dim Tope As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

            ' Captured modes: Cap1 is days × SueldoDiario × the table percent, Cap2 is a fixed
            ' amount, and Cap3 is a percent of 20A's Total. Cap3 therefore depends on
            ' p_20_VACACIONES_prop_ having run.
            If mCONCEPTOSx("21").Capturado Then
                If mCONCEPTOSx("21").Cap1 <> 0 Then
                    mCONCEPTOSx("21").Total = mCONCEPTOSx("21").Cap1 * mTRABAJADORx.SueldoDiario * prcPrima / 100
                ElseIf mCONCEPTOSx("21").Cap2 <> 0 Then
                    mCONCEPTOSx("21").Total = mCONCEPTOSx("21").Cap2
                ElseIf mCONCEPTOSx("21").Cap3 <> 0 Then
                    mCONCEPTOSx("21").Total = mCONCEPTOSx("20A").Total * (mCONCEPTOSx("21").Cap3 / 100)
                Else
                    mCONCEPTOSx("21").Total = 0
                End If
            Else
                ' Uncaptured: the table percent of 20A's Total. Example: 601.64 at 25 gives
                ' 150.41.
                mCONCEPTOSx("21").Total = mCONCEPTOSx("20A").Total * prcPrima / 100
            End If

            ' With annual data, the cap is what remains of 15 × value after the EX21 already
            ' exempted this year, except in the year's first period, where the full cap applies. A
            ' negative remainder is clamped to zero.
            If mCONCEPTOSANUALESx IsNot Nothing Then   'REGLAMENTO 86
                'BUSCO EL EXENTO ANUAL DE LAS VACAIONES ANUALES PARA COMPLETAR EL TOPE
                Dim ConEx As CLS_CONCEPTO = mCONCEPTOSANUALESx("EX21")
                Dim TopeAnualExen As Double
                If mPERIODOx.IsAnioInicio Then
                    TopeAnualExen = Tope
                Else
                    TopeAnualExen = Tope - ConEx.AcumuladoAnual
                End If
                If TopeAnualExen < 0 Then
                    TopeAnualExen = 0
                End If

                ' Example: cap 3000 with 2900 already accumulated leaves 100. A Total of 150.41
                ' gives EX21 100 and adds 50.41 to PGR1. When the remainder equals Total exactly,
                ' the else branch exempts the same amount and adds zero.
                If TopeAnualExen > mCONCEPTOSx("21").Total Then
                    mCONCEPTOSx("EX21").Total = mCONCEPTOSx("21").Total
                    mCONCEPTOSx("21").Exento = mCONCEPTOSx("21").Total
                    mCONCEPTOSx("21").Gravado = mCONCEPTOSx("21").Total - mCONCEPTOSx("21").Exento
                Else
                    mCONCEPTOSx("EX21").Total = TopeAnualExen
                    mCONCEPTOSx("PGR1").Total += mCONCEPTOSx("21").Total - TopeAnualExen
                    mCONCEPTOSx("21").Exento = TopeAnualExen
                    mCONCEPTOSx("21").Gravado = mCONCEPTOSx("21").Total - mCONCEPTOSx("21").Exento
                End If
            Else
                ' Without annual data the full cap applies with no yearly history. The extra "> 0"
                ' test keeps a zero or negative Total on the fully exempt path.
                If mCONCEPTOSx("21").Total > Tope And mCONCEPTOSx("21").Total > 0 Then
                    mCONCEPTOSx("EX21").Total = Tope
                    mCONCEPTOSx("PGR1").Total += mCONCEPTOSx("21").Total - Tope
                    mCONCEPTOSx("21").Exento = Tope
                    mCONCEPTOSx("21").Gravado = mCONCEPTOSx("21").Total - mCONCEPTOSx("21").Exento
                Else
                    mCONCEPTOSx("EX21").Total = mCONCEPTOSx("21").Total
                    mCONCEPTOSx("21").Exento = mCONCEPTOSx("21").Total
                    mCONCEPTOSx("21").Gravado = mCONCEPTOSx("21").Total - mCONCEPTOSx("21").Exento
                End If
            End If
            ' The exempt part chosen by either path is added to EXEN once per call.
            mCONCEPTOSx("EXEN").Total += mCONCEPTOSx("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''CALCULO GENERAL DE AGUINALDO
    Public Overrides Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ''RECIBE LOS PARAMETROS TRABAJADOR,PERIODO y CONCEPTOS
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim mANUALESx As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' When captured, Cap1 is days at SueldoDiario and Cap2 is a fixed amount. Both still
            ' go through the yearly exemption cap below.
            If mCONCEPTOSx("30").Capturado Then
                If mCONCEPTOSx("30").Cap1 <> 0 Then
                    mCONCEPTOSx("30").Total = mCONCEPTOSx("30").Cap1 * mTRABAJADORx.SueldoDiario
                ElseIf mCONCEPTOSx("30").Cap2 <> 0 Then
                    mCONCEPTOSx("30").Total = mCONCEPTOSx("30").Cap2
                Else
                    mCONCEPTOSx("30").Total = 0
                End If
            Else
                ' Counting starts on 1 January of the system clock's current year, or on
                ' FechaIngreso if that is later. Day and month are both 01, so the culture's field
                ' order does not change the parsed date.
                Dim FechaDEF As Date = "01/01/" & Date.Now.Year.ToString
                If mTRABAJADORx.FechaIngreso >= FechaDEF Then
                    FechaDEF = mTRABAJADORx.FechaIngreso
                End If
                Dim DiasFaltas As Integer = 0
                Dim DrS As DataRow()
                Dim dtAusentismos As DataTable
                Dim ExprSelect As String
                ' Absences of types F, P, X and S from the start date to FechaBaja count one day
                ' per row and are subtracted. If GetAusentismos returns Nothing, no days are
                ' subtracted.
                dtAusentismos = mTRABAJADORx.GetAusentismos()
                If dtAusentismos IsNot Nothing Then
                    ' DataTable filter expressions need date literals between # signs in
                    ' month/day/year order, which is why the format here differs from other date
                    ' text in this class.
                    ExprSelect = "(fecha_ausentismo>=#" & Format(FechaDEF, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    DrS = dtAusentismos.Select(ExprSelect)
                    DiasFaltas = DrS.Length
                End If

                ' Example: start 1 January, FechaBaja 31 March in a non-leap year and 2 absences:
                ' DateDiff 89, minus 2 is 87, plus the inclusive day is 88.
                Dim DiasTrab As Integer = DateDiff(DateInterval.Day, FechaDEF, mTRABAJADOR.FechaBaja)
                DiasTrab = DiasTrab - DiasFaltas   '' TOTAL DE DIAS QUE TENDRA EN EL ANIO

                ' A leave date before the start date means no days accrued in the year, so the
                ' computed year-end pay is zero.
                If mTRABAJADORx.FechaBaja >= FechaDEF Then
                    DiasTrab = DiasTrab + 1
                Else
                    DiasTrab = 0
                End If
                Dim DiasPeriodo As Integer = IIf(Date.IsLeapYear(mPERIODO.FechaInicial.Year), 366, 365)

                ' PrestacionAguinaldo days are spread over the year. Example: 15 / 365 × 88 ≈
                ' 3.616 days, which at SueldoDiario 300 pays about 1084.93.
                Dim AguinaldoPorDia As Double = mTRABAJADOR.PrestacionAguinaldo / DiasPeriodo
                Dim AguinaldoProp As Integer = DiasTrab

                Dim AguinaldoPagar As Double = (AguinaldoPorDia * AguinaldoProp * mTRABAJADOR.SueldoDiario)
                ' Cap1 keeps the proportional days, the same way p_20_VACACIONES_prop_ stores
                ' them.
                mCONCEPTOS("30").Cap1 = AguinaldoPorDia * AguinaldoProp
                mCONCEPTOS("30").Total = AguinaldoPagar
            End If

            ' The exempt cap is 30 × the GetSalarioMinimo_ value, minus the EX30 already exempted
            ' this year in mANUALES, clamped at zero. Example: a value of 200 gives 6000, and with
            ' 5500 accumulated only 500 is left. This applies to both captured and computed
            ' Totals.
            Dim Tope As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            Tope = Tope - mANUALES.Item("EX30").AcumuladoAnual
            Tope = IIf(Tope < 0, 0, Tope)

            ' The taxed part goes to PGR2, not PGR1, so d_51_ISPT_ leaves it out of the ordinary
            ' base. d_51x_REGLAMENTO_86_ recomputes the same taxed amount from 30 and EX30.
            If mCONCEPTOS("30").Total > Tope Then
                mCONCEPTOS("EX30").Total = Tope
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = Tope
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' In this branch the subtraction is zero, so PGR2 is unchanged.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_32_INDEMNIZACION_90DIAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            ''RECIBE LOS PARAMETROS TRABAJADOR,PERIODO y CONCEPTOS
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mFINIQUITOx As CLS_FINIQUITO = mFINIQUITO

            ' When captured, Cap1 is days at SueldoDiario. No exempt split is made here;
            ' c_EX32_EXENTOS_INDEMINZACION_ does that after 32, 32A and 33 all exist.
            If mCONCEPTOSx("32").Capturado Then
                If mCONCEPTOSx("32").Cap1 <> 0 Then
                    mCONCEPTOSx("32").Total = mCONCEPTOSx("32").Cap1 * mTRABAJADORx.SueldoDiario
                Else
                    mCONCEPTOSx("32").Total = 0
                End If
            Else
                ' The first non-zero settlement field wins: a fixed amount (with Cap1 worked back
                ' to days by dividing by SueldoDiario), then months at 30 days each, then days.
                ' Example: 3 months at 300 give Cap1 90 and Total 27000. If all three are zero,
                ' Total keeps its earlier value.
                If mFINIQUITOx.IndemnizacionMonto <> 0 Then
                    mCONCEPTOSx("32").Cap1 = mFINIQUITOx.IndemnizacionMonto / mTRABAJADORx.SueldoDiario
                    mCONCEPTOSx("32").Total = mFINIQUITOx.IndemnizacionMonto
                ElseIf mFINIQUITOx.IndemnizacionMeses <> 0 Then
                    mCONCEPTOSx("32").Cap1 = mFINIQUITOx.IndemnizacionMeses * 30
                    mCONCEPTOSx("32").Total = (mFINIQUITOx.IndemnizacionMeses * 30) * mTRABAJADORx.SueldoDiario
                ElseIf mFINIQUITOx.IndeminizacionDias <> 0 Then
                    mCONCEPTOSx("32").Cap1 = mFINIQUITOx.IndeminizacionDias
                    mCONCEPTOSx("32").Total = mFINIQUITOx.IndeminizacionDias * mTRABAJADORx.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_INDEMNIZACION_90DIAS_ : " & ex.Message)
        End Try
    End Function

    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            ''RECIBE LOS PARAMETROS TRABAJADOR,PERIODO y CONCEPTOS
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mFINIQUITOx As CLS_FINIQUITO = mFINIQUITO

            ' When captured, Cap1 is days at SueldoDiario, and a zero Cap1 gives zero.
            If mCONCEPTOSx("32A").Capturado Then
                If mCONCEPTOSx("32A").Cap1 <> 0 Then
                    mCONCEPTOSx("32A").Total = mCONCEPTOSx("32A").Cap1 * mTRABAJADORx.SueldoDiario
                Else
                    mCONCEPTOSx("32A").Total = 0
                End If
            Else
                ' A non-zero AntiguedadMonto is paid as given, and Cap1 is worked back to days by
                ' dividing by SueldoDiario.
                If mFINIQUITOx.AntiguedadMonto <> 0 Then
                    mCONCEPTOSx("32A").Cap1 = mFINIQUITOx.AntiguedadMonto / mTRABAJADORx.SueldoDiario
                    mCONCEPTOSx("32A").Total = mFINIQUITOx.AntiguedadMonto
                ElseIf mFINIQUITOx.IndemnizacionMeses <> 0 Then
                    mCONCEPTOSx("32A").Cap1 = mFINIQUITOx.AntiguedadMonto * 30
                    mCONCEPTOSx("32A").Total = (mFINIQUITOx.AntiguedadMonto * 30) * mTRABAJADORx.SueldoDiario
                ElseIf mFINIQUITOx.IndeminizacionDias <> 0 Then
                    mCONCEPTOSx("32A").Cap1 = mFINIQUITOx.AntiguedadDias
                    mCONCEPTOSx("32A").Total = (mFINIQUITOx.AntiguedadDias * mTRABAJADORx.SueldoDiario) * mTRABAJADORx.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    Public Function c_EX32_EXENTOS_INDEMINZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        ' The cap is computed before the Try, so a failure here is not caught by this method. It
        ' is 90 × value × seniority rounded to whole years. Math.Round rounds halves to even, so
        ' 2.5 becomes 2 and 3.5 becomes 4. p_33_PRIMA_ANTIGUEDAD_ has already rewritten Antiguedad
        ' by this point in the run.
        Dim TopeExento As Double = GetSalarioMinimo_(mTRABAJADORx, mPERIODO) * 90 * Math.Round(mTRABAJADORx.Antiguedad, 0)
        Try
            ' 32, 32A and 33 are pooled against one cap. The whole excess is written to 32's
            ' Gravado, and 32A and 33 get no Gravado from this method. Example: a value of 200 and
            ' 3 years give a cap of 54000; a pool of 60000 gives EX32 54000 and 32 Gravado 6000.
            Dim TotalGravadoFiniquito As Double = mCONCEPTOSx.Item("32").Total + _
                                                  mCONCEPTOSx.Item("32A").Total + _
                                                  mCONCEPTOSx.Item("33").Total
            If TotalGravadoFiniquito > TopeExento Then
                mCONCEPTOSx("EX32").Total = TopeExento
                mCONCEPTOSx("EX32").Exento = TopeExento
                mCONCEPTOSx("32").Gravado = TotalGravadoFiniquito - TopeExento
            Else
                mCONCEPTOSx("EX32").Total = TotalGravadoFiniquito
                mCONCEPTOSx("EX32").Exento = TotalGravadoFiniquito
                mCONCEPTOSx("32").Gravado = 0
            End If
        Catch ex As Exception
            MessageBox.Show("SUMA_PGR3_ : " & ex.Message)
        End Try
    End Function

    ''calculo de PRIMA DE ANTIGUEDAD
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            ''RECIBE LOS PARAMETROS TRABAJADOR,PERIODO y CONCEPTOS
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mFINIQUITOx As CLS_FINIQUITO = mFINIQUITO
            Dim PrimaAnti As Double
            Dim DiasTrab As Double
            ' The value is read once and used both for the per-day ceiling of twice the value and
            ' for nothing else in this method.
            Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' Whole years are taken from the stored seniority, then the fraction of the current
            ' service year is added back and written to the worker. Later steps that read
            ' Antiguedad depend on this running first. Because the stored value is truncated
            ' before adding, a second call gives the same result.
            Dim Antiguedad As Double = Decimal.Truncate(mTRABAJADORx.Antiguedad)
            '' ----- INICIO CALCULO DE ANTIGUEDAD

            Dim FechaAniv As Date = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
            ' The anniversary comes from today's date. If the leave date is before it, the
            ' previous year's anniversary is used instead.
            If mFINIQUITO.FechaBaja.Date < FechaAniv.Date Then
                FechaAniv = DateAdd(DateInterval.Year, -1, FechaAniv)
            End If

            Dim FechaIngreso As Date = mTRABAJADOR.FechaIngreso
            ' A worker hired after that anniversary counts from the hire date, so a first year of
            ' service is measured from hiring.
            If FechaIngreso.Date < FechaAniv.Date Then
                DiasTrab = DateDiff(DateInterval.Day, FechaAniv.Date, mFINIQUITO.FechaBaja.Date) + 1
            Else
                DiasTrab = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso.Date, mFINIQUITO.FechaBaja.Date) + 1
            End If
            ' The count includes both ends and is divided by the year length of the leave year.
            ' Example: anniversary 1 March and leave 30 April give 61 / 365 ≈ 0.167, so 4 whole
            ' years become 4.167.
            DiasTrab = DiasTrab / IIf(Date.IsLeapYear(mFINIQUITO.FechaBaja.Year), 366, 365)

            mTRABAJADORx.Antiguedad = Antiguedad + DiasTrab
            '' ----- FINAL DE CALCULO DE ANTIGUEDAD

            If mCONCEPTOSx("33").Capturado Then
                ' The captured Cap1 is multiplied by the daily rate only, with no seniority
                ' factor. The rate is SueldoDiario capped at twice the value: SueldoDiario 500
                ' with a value of 200 uses 400.
                If mCONCEPTOSx("33").Cap1 <> 0 Then
                    If mTRABAJADORx.SueldoDiario > SalarioMinimo * 2 Then
                        mCONCEPTOSx("33").Total = mCONCEPTOSx("33").Cap1 * (SalarioMinimo * 2)
                    Else
                        mCONCEPTOSx("33").Total = mCONCEPTOSx("33").Cap1 * mTRABAJADORx.SueldoDiario
                    End If
                Else
                    mCONCEPTOSx("33").Total = 0
                End If
            Else
                ' When the settlement gives no premium days and seniority is at least 15 years, 12
                ' days per year are used. Otherwise the settlement figure is used as given, even
                ' if it is zero.
                If mFINIQUITOx.PrimaAntiguedad = 0 And mTRABAJADORx.Antiguedad >= 15 Then 'nuevo desarrollo
                    PrimaAnti = 12
                Else
                    PrimaAnti = mFINIQUITOx.PrimaAntiguedad
                End If

                ' Total is the capped daily rate × days per year × fractional seniority. Example:
                ' 12 days at 400 with Antiguedad 4.167 gives about 20001.6.
                If mTRABAJADORx.SueldoDiario > SalarioMinimo * 2 Then
                    mCONCEPTOSx("33").Cap1 = PrimaAnti
                    mCONCEPTOSx("33").Total = (SalarioMinimo * 2) * PrimaAnti * mTRABAJADORx.Antiguedad
                Else
                    mCONCEPTOSx("33").Cap1 = PrimaAnti
                    mCONCEPTOSx("33").Total = (mTRABAJADORx.SueldoDiario * PrimaAnti * mTRABAJADORx.Antiguedad)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    Public Overrides Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ''RECIBE LOS PARAMETROS TRABAJADOR,PERIODO y CONCEPTOS
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SalarioMinimo As Double

            Dim DiasInc As Integer = 0
            Dim DiasFA As Integer = 0
            Dim DiasFNJ As Integer = 0
            Dim DiasSuspension As Integer = 0


            ' The GetSalarioMinimo_ value is used only for the SBA, SBD, SBE and SBG formulas. C
            ' types and the SA/SB group use SalarioMinimoParamCp from gPARAMS02 instead.
            SalarioMinimo = GetSalarioMinimo_(mTRABAJADORx, mPERIODOx)

            'Obtengo los valores de salario minimo de los parametros generales
            Dim SalarioMinimoParamCp As Double = gPARAMS02.SalarioMinimoDf
            ' A captured premium uses Cap1 as the amount. It has no exempt part and is added to
            ' both PGR1 and PERC.
            If mCONCEPTOSx.Item("40").Capturado Then
                mCONCEPTOSx.Item("40").Total = mCONCEPTOSx.Item("40").Cap1

                mCONCEPTOSx("PGR1").Total += mCONCEPTOSx("40").Total
                mCONCEPTOSx("PERC").Total += mCONCEPTOSx("40").Total
                mCONCEPTOSx.Item("40").Exento = 0
                mCONCEPTOSx.Item("40").Gravado = mCONCEPTOSx.Item("40").Total - mCONCEPTOSx.Item("40").Exento
            Else
                ' Rate by worker type; types not listed keep 0. SA, SAA and SAB get 0.1 against
                ' the parameter value × 30 / 2, while the SBA group gets 7.5 or 15 against the
                ' GetSalarioMinimo_ value / 2.
                Dim CpxPor As Double = 0
                Select Case mTRABAJADORx.TipoTrabajador.Trim
                    Case "SA", "SAA", "SAB"
                        CpxPor = 0.1
                    Case "SB", "SBB", "SBF"
                        CpxPor = 0
                    Case "SBA", "SBG"
                        CpxPor = 7.5
                    Case "SBD", "SBE"
                        CpxPor = 15
                End Select

                Dim DrS() As DataRow

                Select Case mTRABAJADORx.TipoTrabajador.Trim

                    ' Only the SBA, SBD, SBE and SBG types count absences inside the period's
                    ' cut-off dates. F or S rows and P rows come from gdtFALTAS, and incapacity
                    ' rows from gdtINCAPACIDADES, each row counting as one day.
                    Case "SBA", "SBD", "SBE", "SBG"

                        DrS = gdtFALTAS.Select("(cve146='" & mTRABAJADORx.Clave & "') and (fha194>='" & Format(mPERIODOx.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODOx.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')")
                        DiasFA = DrS.Length
                        DrS = gdtFALTAS.Select("(cve146='" & mTRABAJADORx.Clave & "') and (fha194>='" & Format(mPERIODOx.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODOx.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='P')")
                        DiasFNJ = DrS.Length
                        DrS = gdtINCAPACIDADES.Select("(CLAVE_TRABAJADOR = '" & mTRABAJADORx.Clave & "') and (fecha>='" & Format(mPERIODOx.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODOx.FechaCorteFinal, "dd/MM/yyyy") & "')")
                        DiasInc = DrS.Length

                        ' DiasSuspension runs from the last movement date (when it is A or R and
                        ' falls inside the period) or else from the period start, to the leave
                        ' date, counting both ends. The leave date is rebuilt as day/month/year
                        ' text, so parsing relies on a day-first culture.
                        If (mTRABAJADORx.UltimoMovimiento = "A" Or mTRABAJADORx.UltimoMovimiento = "R") And (mTRABAJADORx.FechaUltimoMov >= mPERIODOx.FechaInicial And mTRABAJADORx.FechaUltimoMov <= mPERIODOx.FechaFinal) Then
                            DiasSuspension = DateDiff(DateInterval.DayOfYear, mTRABAJADORx.FechaUltimoMov, CDate(mTRABAJADORx.FechaBaja.Day & "/" & mTRABAJADORx.FechaBaja.Month & "/" & mTRABAJADORx.FechaBaja.Year)) + 1
                        Else
                            DiasSuspension = DateDiff(DateInterval.DayOfYear, mPERIODOx.FechaInicial, CDate(mTRABAJADORx.FechaBaja.Day & "/" & mTRABAJADORx.FechaBaja.Month & "/" & mTRABAJADORx.FechaBaja.Year)) + 1
                        End If

                End Select

                Select Case mTRABAJADORx.TipoTrabajador.Trim

                    ' C types get the parameter value × PremioPuntualidadCp × 30 / 2. CD gets
                    ' zero, and CE uses the same formula as CA.
                    Case "CA", "CB", "CC"
                        mCONCEPTOSx.Item("40").Total = SalarioMinimoParamCp * gPARAMS02.PremioPuntualidadCp * 30 / 2

                    Case "CD"
                        mCONCEPTOSx.Item("40").Total = 0

                    Case "CE"
                        mCONCEPTOSx.Item("40").Total = SalarioMinimoParamCp * gPARAMS02.PremioPuntualidadCp * 30 / 2

                    Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"
                        mCONCEPTOSx.Item("40").Total = SalarioMinimoParamCp * CpxPor * 30 / 2

                    Case "SBA", "SBD", "SBE", "SBG"
                        ' Any F or S absence cancels the premium. Otherwise P absences or
                        ' incapacity prorate it over the days not lost. Example: value 200, rate
                        ' 15, Dias 15, DiasSuspension 15 and 2 lost days give 200 × 15 / 2 / 15 ×
                        ' 13 = 1300.
                        If DiasFA > 0 Then
                            mCONCEPTOSx.Item("40").Total = 0
                        ElseIf DiasFNJ > 0 Or DiasInc > 0 Then
                            If DiasSuspension = 0 Then
                                ' A zero DiasSuspension is treated as a full 15 days before the
                                ' lost days are taken off.
                                DiasSuspension = 15
                            End If
                            mCONCEPTOSx.Item("40").Total = SalarioMinimo * CpxPor / 2 / mPERIODOx.Dias * (DiasSuspension - (DiasFNJ + DiasInc))
                        Else
                            ' With a clean record and DiasSuspension 0, the flat half applies
                            ' (1500 with the numbers above). Otherwise it is prorated by
                            ' DiasSuspension over Dias.
                            If DiasSuspension = 0 Then
                                mCONCEPTOSx.Item("40").Total = SalarioMinimo * CpxPor / 2
                            Else
                                mCONCEPTOSx.Item("40").Total = SalarioMinimo * CpxPor / 2 / mPERIODOx.Dias * DiasSuspension
                            End If
                        End If

                End Select

                ' C types and the SA/SB group are then scaled by (DVIG + DIAS + DPEND) / Dias.
                ' Example: 1500 with Dias 15 and 10 days gives 1000. The SBA group is scaled only
                ' when all its counts, DiasSuspension included, are zero.
                If Mid(mTRABAJADORx.TipoTrabajador, 1, 1) = "C" Then
                    mCONCEPTOSx.Item("40").Total = (mCONCEPTOSx.Item("40").Total / mPERIODOx.Dias) * _
                                                    (mCONCEPTOSx.Item("DVIG").Total + _
                                                     mCONCEPTOSx.Item("DIAS").Total + _
                                                     mCONCEPTOSx.Item("DPEND").Total)
                Else

                    Select Case mTRABAJADORx.TipoTrabajador.Trim

                        Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"
                            mCONCEPTOSx.Item("40").Total = (mCONCEPTOSx.Item("40").Total / mPERIODOx.Dias) * _
                                                       (mCONCEPTOSx.Item("DVIG").Total + _
                                                        mCONCEPTOSx.Item("DIAS").Total + _
                                                        mCONCEPTOSx.Item("DPEND").Total)
                        Case "SBA", "SBD", "SBE", "SBG"
                            If DiasFA = 0 And DiasFNJ = 0 And DiasInc = 0 And DiasSuspension = 0 Then
                                mCONCEPTOSx.Item("40").Total = (mCONCEPTOSx.Item("40").Total / mPERIODOx.Dias) * _
                                                         (mCONCEPTOSx.Item("DVIG").Total + _
                                                          mCONCEPTOSx.Item("DIAS").Total + _
                                                          mCONCEPTOSx.Item("DPEND").Total)
                            End If
                    End Select

                End If

                ' No worked days zeroes the premium before it reaches the accumulators, whichever
                ' branch computed it.
                If mTRABAJADORx.DiasTrabajados <= 0 Then
                    mCONCEPTOSx.Item("40").Total = 0
                End If
                ' Reached only by the uncaptured path; the captured path added its amount above,
                ' so each call adds to PGR1 and PERC once.
                mCONCEPTOSx("PGR1").Total += mCONCEPTOSx("40").Total
                mCONCEPTOSx("PERC").Total += mCONCEPTOSx("40").Total
                mCONCEPTOSx.Item("40").Exento = 0
                mCONCEPTOSx.Item("40").Gravado = mCONCEPTOSx.Item("40").Total - mCONCEPTOSx.Item("40").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try

    End Function

    Public Overrides Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ''RECIBE LOS PARAMETROS TRABAJADOR,PERIODO y CONCEPTOS
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SalarioMinimo As Double
            Dim DiasInc As Integer = 0
            Dim DiasFA As Integer = 0
            Dim DiasFNJ As Integer = 0
            Dim DiasSuspension As Integer = 0
            SalarioMinimo = GetSalarioMinimo_(mTRABAJADORx, mPERIODOx)

            'Obtengo los valores de salario minimo de los parametros generales
            Dim SalarioMinimoParamCp As Double = gPARAMS02.SalarioMinimoDf
            ' A non-zero Cap1 or the captured flag takes Cap1 as the amount, so a captured concept
            ' with Cap1 zero pays zero. Cap2 and then Cap3 are tried next. All three have no
            ' exempt part and feed PGR1 and PERC.
            If mCONCEPTOSx.Item("41").Cap1 <> 0 Or mCONCEPTOSx.Item("41").Capturado Then
                mCONCEPTOSx.Item("41").Total = mCONCEPTOSx.Item("41").Cap1

                mCONCEPTOSx("PGR1").Total += mCONCEPTOSx("41").Total
                mCONCEPTOSx("PERC").Total += mCONCEPTOSx("41").Total
                mCONCEPTOSx.Item("41").Exento = 0
                mCONCEPTOSx.Item("41").Gravado = mCONCEPTOSx.Item("41").Total - mCONCEPTOSx.Item("41").Exento
            ElseIf mCONCEPTOSx.Item("41").Cap2 <> 0 Then
                mCONCEPTOSx.Item("41").Total = mCONCEPTOSx.Item("41").Cap2

                mCONCEPTOSx("PGR1").Total += mCONCEPTOSx("41").Total
                mCONCEPTOSx("PERC").Total += mCONCEPTOSx("41").Total
                mCONCEPTOSx.Item("41").Exento = 0
                mCONCEPTOSx.Item("41").Gravado = mCONCEPTOSx.Item("41").Total - mCONCEPTOSx.Item("41").Exento
            ElseIf mCONCEPTOSx.Item("41").Cap3 <> 0 Then
                mCONCEPTOSx.Item("41").Total = mCONCEPTOSx.Item("41").Cap3

                mCONCEPTOSx("PGR1").Total += mCONCEPTOSx("41").Total
                mCONCEPTOSx("PERC").Total += mCONCEPTOSx("41").Total
                mCONCEPTOSx.Item("41").Exento = 0
                mCONCEPTOSx.Item("41").Gravado = mCONCEPTOSx.Item("41").Total - mCONCEPTOSx.Item("41").Exento
            Else
                ' Same rate table as p_40_PREMIO_PUNTUALIDAD_. Types not listed keep 0.
                Dim CpxPor As Double = 0
                Select Case mTRABAJADORx.TipoTrabajador.Trim

                    Case "SA", "SAA", "SAB"
                        CpxPor = 0.1
                    Case "SB", "SBB", "SBF"
                        CpxPor = 0
                    Case "SBA", "SBG"
                        CpxPor = 7.5
                    Case "SBD", "SBE"
                        CpxPor = 15
                End Select

                Select Case mTRABAJADORx.TipoTrabajador.Trim
                    Case "SBA", "SBD", "SBE", "SBG"

                        Dim DrS() As DataRow
                        DrS = gdtFALTAS.Select("(cve146='" & mTRABAJADORx.Clave & "') and (fha194>='" & Format(mPERIODOx.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODOx.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')")
                        DiasFA = DrS.Length
                        DrS = gdtFALTAS.Select("(cve146='" & mTRABAJADORx.Clave & "') and (fha194>='" & Format(mPERIODOx.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODOx.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='P')")
                        DiasFNJ = DrS.Length

                        DrS = gdtINCAPACIDADES.Select("(CLAVE_TRABAJADOR = '" & mTRABAJADORx.Clave & "') and (fecha>='" & Format(mPERIODOx.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODOx.FechaCorteFinal, "dd/MM/yyyy") & "')")
                        DiasInc = DrS.Length

                        ' Unlike p_40_PREMIO_PUNTUALIDAD_, a movement inside the period counts to
                        ' FechaFinal instead of the leave date. ProcesarCalculoFiniquito sets
                        ' FechaFinal to the leave date beforehand, so both end on the same day in
                        ' a settlement run.
                        If (mTRABAJADORx.UltimoMovimiento = "A" Or mTRABAJADORx.UltimoMovimiento = "R") And (mTRABAJADORx.FechaUltimoMov >= mPERIODOx.FechaInicial And mTRABAJADORx.FechaUltimoMov <= mPERIODOx.FechaFinal) Then
                            DiasSuspension = DateDiff(DateInterval.DayOfYear, mTRABAJADORx.FechaUltimoMov, mPERIODOx.FechaFinal) + 1
                        Else
                            DiasSuspension = DateDiff(DateInterval.DayOfYear, mPERIODOx.FechaInicial, CDate(mTRABAJADORx.FechaBaja.Day & "/" & mTRABAJADORx.FechaBaja.Month & "/" & mTRABAJADORx.FechaBaja.Year)) + 1
                        End If

                End Select
                Select Case mTRABAJADORx.TipoTrabajador.Trim

                    Case "CA", "CB", "CC"
                        ' C types use PremioAsistenciaCp here in place of the punctuality
                        ' parameter. Otherwise the branches match p_40_PREMIO_PUNTUALIDAD_,
                        ' including the 15-day default and the proration.
                        mCONCEPTOSx.Item("41").Total = SalarioMinimoParamCp * gPARAMS02.PremioAsistenciaCp * 30 / 2

                    Case "CD"
                        mCONCEPTOSx.Item("41").Total = 0

                    Case "CE"
                        mCONCEPTOSx.Item("41").Total = SalarioMinimoParamCp * gPARAMS02.PremioAsistenciaCp * 30 / 2

                    Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"
                        mCONCEPTOSx.Item("41").Total = SalarioMinimoParamCp * CpxPor * 30 / 2
                    Case "SBA", "SBD", "SBE", "SBG"
                        If DiasFA > 0 Then
                            mCONCEPTOSx.Item("41").Total = 0
                        ElseIf DiasFNJ > 0 Or DiasInc > 0 Then
                            If DiasSuspension = 0 Then
                                DiasSuspension = 15
                            End If
                            mCONCEPTOSx.Item("41").Total = SalarioMinimo * CpxPor / 2 / mPERIODOx.Dias * (DiasSuspension - (DiasFNJ + DiasInc))
                        Else
                            If DiasSuspension = 0 Then
                                mCONCEPTOSx.Item("41").Total = SalarioMinimo * CpxPor / 2
                            Else
                                mCONCEPTOSx.Item("41").Total = SalarioMinimo * CpxPor / 2 / mPERIODOx.Dias * DiasSuspension
                            End If
                        End If

                End Select

                ' Same day scaling as the punctuality premium, using DVIG, DIAS and DPEND over
                ' Dias.
                If Mid(mTRABAJADORx.TipoTrabajador, 1, 1) = "C" Then
                    mCONCEPTOSx.Item("41").Total = (mCONCEPTOSx.Item("41").Total / mPERIODOx.Dias) * _
                                                    (mCONCEPTOSx.Item("DVIG").Total + _
                                                     mCONCEPTOSx.Item("DIAS").Total + _
                                                     mCONCEPTOSx.Item("DPEND").Total)
                Else

                    Select Case mTRABAJADORx.TipoTrabajador.Trim

                        Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"
                            mCONCEPTOSx.Item("41").Total = (mCONCEPTOSx.Item("41").Total / mPERIODOx.Dias) * _
                                                       (mCONCEPTOSx.Item("DVIG").Total + _
                                                        mCONCEPTOSx.Item("DIAS").Total + _
                                                        mCONCEPTOSx.Item("DPEND").Total)
                        Case "SBA", "SBD", "SBE", "SBG"
                            If DiasFA = 0 And DiasFNJ = 0 And DiasInc = 0 And DiasSuspension = 0 Then
                                mCONCEPTOSx.Item("41").Total = (mCONCEPTOSx.Item("41").Total / mPERIODOx.Dias) * _
                                                         (mCONCEPTOSx.Item("DVIG").Total + _
                                                          mCONCEPTOSx.Item("DIAS").Total + _
                                                          mCONCEPTOSx.Item("DPEND").Total)
                            End If

                    End Select

                End If

                ' A worker with no worked days gets nothing, even after a non-zero computed
                ' amount.
                If mTRABAJADORx.DiasTrabajados <= 0 Then
                    mCONCEPTOSx.Item("41").Total = 0
                End If

                mCONCEPTOSx("PGR1").Total += mCONCEPTOSx("41").Total
                mCONCEPTOSx("PERC").Total += mCONCEPTOSx("41").Total
                mCONCEPTOSx.Item("41").Exento = 0
                mCONCEPTOSx.Item("41").Gravado = mCONCEPTOSx.Item("41").Total - mCONCEPTOSx.Item("41").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try

    End Function

    'reglaneto 86 y el 
    Public Overrides Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ''RECIBE LOS PARAMETROS TRABAJADOR,PERIODO y CONCEPTOS
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADORx, mPERIODOx)
            ' The exempt cap is value × 30.4166 × 10 × 0.13, halved for a pay period. Example: a
            ' value of 200 gives 200 × 30.4166 × 1.3 / 2 ≈ 3954.16.
            Dim TopeExento As Double = SalarioMinimo * 30.4166 * 10 * 0.13
            TopeExento = TopeExento / 2
            Dim DiasQuincena As Integer = mPERIODOx.Dias
            ' DVIG's Total is converted to Integer, which rounds halves to even rather than
            ' truncating.
            Dim DiasTrab As Integer = mCONCEPTOSx.Item("DVIG").Total

            Dim PorTrab As Double
            ' The S-prefixed types listed here take FondoAhorroSp; every other type, including the
            ' C types, takes FondoAhorroCp.
            If mTRABAJADORx.TipoTrabajador.Trim = "SA" Or _
               mTRABAJADORx.TipoTrabajador.Trim = "SAA" Or _
               mTRABAJADORx.TipoTrabajador.Trim = "SAB" Or _
               mTRABAJADORx.TipoTrabajador.Trim = "SB" Or _
               mTRABAJADORx.TipoTrabajador.Trim = "SBA" Or _
               mTRABAJADORx.TipoTrabajador.Trim = "SBB" Or _
               mTRABAJADORx.TipoTrabajador.Trim = "SBC" Or _
               mTRABAJADORx.TipoTrabajador.Trim = "SBD" Or _
               mTRABAJADORx.TipoTrabajador.Trim = "SBE" Or _
               mTRABAJADORx.TipoTrabajador.Trim = "SBF" Or _
               mTRABAJADORx.TipoTrabajador.Trim = "SBG" Then
                PorTrab = gPARAMS02.FondoAhorroSp
            Else
                PorTrab = gPARAMS02.FondoAhorroCp
            End If

            Dim FondoAhorroTrabCal As Double
            Dim FondoAhorroDevolCal As Double
            Dim FondoAhorroPatrCal As Double

            ' The full-period pay × rate is only a test. If it is within the cap, the contribution
            ' is concept 01's actual Total × rate; otherwise it is the cap per 15 days × DVIG
            ' days. Example: rate 0.13, SueldoDiario 300, Dias 15 give 585, which is under the
            ' cap, so 3000 × 0.13 = 390.
            FondoAhorroTrabCal = mTRABAJADORx.SueldoDiario * DiasQuincena * PorTrab
            If FondoAhorroTrabCal <= TopeExento Then
                FondoAhorroTrabCal = mCONCEPTOSx("01").Total * PorTrab
            Else
                FondoAhorroTrabCal = (TopeExento / 15) * DiasTrab
            End If


            ' Concept 05, filled by p_05_DIAS_PENDIENTES_ earlier in the run, adds rate × its
            ' Total. Above the cap, it is limited to cap / Dias × the days it represents (Total /
            ' SueldoDiario). The >= 0 test lets a zero Total through, which adds zero.
            If mCONCEPTOSx("05").Total >= 0 Then
                FondoAhorroDevolCal = mCONCEPTOSx("05").Total * PorTrab
                If FondoAhorroDevolCal > TopeExento Then
                    FondoAhorroDevolCal = (TopeExento / DiasQuincena) * (mCONCEPTOSx("05").Total / mTRABAJADORx.SueldoDiario)
                End If
            End If

            ' Concept 14 adds rate × its Total with no cap.
            If mCONCEPTOSx("14").Total <> 0 Then
                FondoAhorroPatrCal = mCONCEPTOSx("14").Total * PorTrab
            End If

            FondoAhorroTrabCal = FondoAhorroTrabCal + FondoAhorroDevolCal + FondoAhorroPatrCal

            ' CE gets no fund. Every other type writes the same amount into 42, 67A, 67 and EX42,
            ' so the contribution is wholly exempt, and concept 67 is what
            ' d_71_DEVOLUCION_FONDO_AHORRO_ later doubles.
            If mTRABAJADORx.TipoTrabajador.Trim = "CE" Then
                mCONCEPTOSx.Item("42").Total = 0
                mCONCEPTOSx.Item("EX42").Total = 0
            Else
                mCONCEPTOSx.Item("42").Total = FondoAhorroTrabCal
                mCONCEPTOSx.Item("67A").Total = FondoAhorroTrabCal
                mCONCEPTOSx.Item("67").Total = FondoAhorroTrabCal
                mCONCEPTOSx.Item("EX42").Total = FondoAhorroTrabCal
                mCONCEPTOSx("EXEN").Total += mCONCEPTOSx("EX42").Total
                mCONCEPTOSx.Item("42").Exento = FondoAhorroTrabCal
                mCONCEPTOSx.Item("42").Gravado = mCONCEPTOSx.Item("42").Total - mCONCEPTOSx.Item("42").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''Calculo de VALES DE DESPENSA  reglamento 86 y el nuevo 
    Public Overrides Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Per-type multipliers of the GetSalarioMinimo_ value. For S types the result is later
        ' prorated by the days covered in the period's month.
        Dim VDSal25A As Double = 11.58
        Dim VDSal25B As Double = 12.13
        Dim VDSal25C As Double = 12.13
        Dim VDSal25D As Double = 12.13
        Dim VDSal26 As Double = 12.13
        Dim VDSal30Nuevo As Double = 13.23
        Dim VDSalB As Double = 14.33
        Dim VDSalD As Double = 14.33
        Dim VDSalE As Double = 14.33
        Dim VDSalF As Double = 14.33
        Try
            ''RECIBE LOS PARAMETROS TRABAJADOR,PERIODO y CONCEPTOSs
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' DVIG's Total becomes an Integer by rounding; it is used only by the CB formula.
            Dim DiasTrabajados As Integer = mCONCEPTOSx.Item("DVIG").Total

            Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' The first cap is value × 15.2, rounded to whole units with halves to even. Example:
            ' a value of 200 gives 3040.
            Dim TopeExento As Double = SalarioMinimo * 15.2
            TopeExento = Math.Round(TopeExento, 0)

            Dim TotalCalculoVD As Double  'aunque sea una formula simple el calculo del vale hay que prevenir lo de los cap1 y cap2 cap3 que son 3
            Dim DiasDelMesVD As Integer
            Dim ValesDespensaTotal As Double
            Dim ValesDespensaPorcentaje As Double
            Dim FactorDeProporcion As Double

            ' A captured Cap1 skips the type formulas, the cap and the proration. The rounding and
            ' exempt split below still apply.
            If mCONCEPTOSx.Item("45").Capturado Then
                If mCONCEPTOSx.Item("45").Cap1 <> 0 Then
                    TotalCalculoVD = mCONCEPTOSx.Item("45").Cap1
                Else
                    TotalCalculoVD = 0
                End If
            Else

                ' SA is valued only in a month-end period. SA in other periods and any type not
                ' listed keep 0 at this point.
                If mTRABAJADOR.TipoTrabajador.Trim = "SA" And _
                   mPERIODO.IsMesFin Then
                    TotalCalculoVD = SalarioMinimo * VDSal25B
                    'Salarios Minimos SA
                ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SAA" Then
                    TotalCalculoVD = SalarioMinimo * VDSalB
                ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    TotalCalculoVD = SalarioMinimo * VDSal25C
                    'Salarios Minimos SB
                ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    TotalCalculoVD = SalarioMinimo * VDSal25A
                ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBA" Then
                    TotalCalculoVD = SalarioMinimo * VDSal25D
                ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBB" Then
                    TotalCalculoVD = SalarioMinimo * VDSal26
                    'Salarios Minimos SC
                ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBD" Then
                    TotalCalculoVD = SalarioMinimo * VDSal30Nuevo
                ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBE" Then
                    TotalCalculoVD = SalarioMinimo * VDSalD
                ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBF" Then
                    TotalCalculoVD = SalarioMinimo * VDSalE
                ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBG" Then
                    TotalCalculoVD = SalarioMinimo * VDSalF
                End If

                If mTRABAJADOR.TipoTrabajador.Trim = "CE" Then
                    TotalCalculoVD = 0
                End If

                ' Types outside this list other than CB (CA, CC, CD and CE among them) are
                ' recomputed as concept 01's Total × ValesDespensaCp. This replaces the CE zero
                ' set just above. CB gets cap / 15 × DVIG days: 3040 / 15 × 10 ≈ 2026.67.
                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And _
                   mTRABAJADOR.TipoTrabajador.Trim <> "SAA" And _
                   mTRABAJADOR.TipoTrabajador.Trim <> "SAB" And _
                   mTRABAJADOR.TipoTrabajador.Trim <> "SB" And _
                   mTRABAJADOR.TipoTrabajador.Trim <> "SBA" And _
                   mTRABAJADOR.TipoTrabajador.Trim <> "SBB" And _
                   mTRABAJADOR.TipoTrabajador.Trim <> "SBD" And _
                   mTRABAJADOR.TipoTrabajador.Trim <> "SBE" And _
                   mTRABAJADOR.TipoTrabajador.Trim <> "SBF" And _
                   mTRABAJADOR.TipoTrabajador.Trim <> "SBG" And _
                   mTRABAJADOR.TipoTrabajador.Trim <> "CB" Then
                    ValesDespensaPorcentaje = gPARAMS02.ValesDespensaCp
                    TotalCalculoVD = mCONCEPTOSx.Item("01").Total * ValesDespensaPorcentaje
                ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Then
                    TotalCalculoVD = TopeExento / 15 * DiasTrabajados
                End If

                ' Every type's computed amount is limited to the first cap before concept 05 is
                ' added.
                If TotalCalculoVD > TopeExento Then
                    TotalCalculoVD = TopeExento
                End If

                ' ValesDespensaPorcentaje is set only in the first branch above. For S types and
                ' CB it stays 0, so concept 05 adds nothing for them.
                If mCONCEPTOSx("05").Total >= 0 Then
                    ValesDespensaTotal = mCONCEPTOSx("05").Total * ValesDespensaPorcentaje
                    If ValesDespensaTotal > TopeExento Then
                        ValesDespensaTotal = TopeExento / mPERIODOx.Dias * (mCONCEPTOSx("05").Total / mTRABAJADOR.SueldoDiario)
                    End If
                End If

                TotalCalculoVD += ValesDespensaTotal

                'Proporcion de calculo
                If Mid(mTRABAJADOR.TipoTrabajador, 1, 1) = "S" Then
                    ' S types are prorated by the days the period covers in its month. Counting
                    ' starts at the 1st of the month, or at the hire date for someone hired on or
                    ' after the period start. Example: 1000 in a 30-day month, hired on the 11th,
                    ' ending on the 30th gives 1000 / 30 × 20 ≈ 666.67.
                    Dim FechaIngreso As Date = mTRABAJADOR.FechaIngreso.Date
                    'Revisar si el trabajador ya estaba trabajando
                    If FechaIngreso < mPERIODO.FechaInicial.Date Then
                        DiasDelMesVD = DateDiff(DateInterval.DayOfYear, New Date(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month, 1), mPERIODO.FechaFinal) + 1
                    Else
                        DiasDelMesVD = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    End If
                    TotalCalculoVD = (TotalCalculoVD) / Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) * DiasDelMesVD
                End If
            End If

            ' Rounds to whole units with exact halves going down: 666.67 becomes 667 and 666.50
            ' becomes 666. This applies to captured amounts too.
            If TotalCalculoVD - Decimal.Truncate(New Decimal(TotalCalculoVD)) > 0.5 Then
                TotalCalculoVD = Decimal.Truncate(New Decimal(TotalCalculoVD)) + Decimal.One
            Else
                TotalCalculoVD = Decimal.Truncate(New Decimal(TotalCalculoVD))
            End If
            ''HASTA AQUI TERMINA EL CALCULO DE LA PERCEPCION
            mCONCEPTOSx.Item("45").Total = TotalCalculoVD
            ' 68 mirrors 45 so d_68_VALES_DESPENSA_ sees the same figure when it runs.
            mCONCEPTOSx.Item("68").Total = TotalCalculoVD

            ''ASIENTO MANUAL EXENTO DESPENSA        
            TopeExento = SalarioMinimo * 30.4 / 2
            ' The exemption uses a second cap of value × 30.4 / 2 (3040 for a value of 200),
            ' independent of the first cap.
            Dim ExentoValesDespensa As Double
            ExentoValesDespensa = IIf(mCONCEPTOSx.Item("45").Total <= TopeExento, mCONCEPTOSx.Item("45").Total, TopeExento)

            ' The exempt part goes to EX49 and EXEN, and the rest of 45's Total is added to PGR1.
            mCONCEPTOSx("EX49").Total = ExentoValesDespensa
            mCONCEPTOSx("EXEN").Total += mCONCEPTOSx("EX49").Total
            mCONCEPTOSx("PGR1").Total += (mCONCEPTOSx("45").Total - mCONCEPTOSx("EX49").Total)

            mCONCEPTOSx.Item("49").Exento = ExentoValesDespensa
            mCONCEPTOSx.Item("49").Gravado = mCONCEPTOSx.Item("49").Total - mCONCEPTOSx.Item("49").Exento


        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORx As CLS_TRABAJADORc
        Try
            ''RECIBE LOS PARAMETROS TRABAJADOR,PERIODO y CONCEPTOS
            mTRABAJADORx = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim mANUALESx As CLS_COLLECTION_CONCEPTOS = mANUALES

            ''----- INICIO DEL CALCULO ISPT

            If mCONCEPTOSx("51").Capturado Then
                ' The first non-zero Cap is the tax as given, with no table lookup. If all three
                ' are zero, 51 keeps its earlier Total.
                If mCONCEPTOSx("51").Cap1 <> 0 Then
                    mCONCEPTOSx("51").Total = mCONCEPTOSx("51").Cap1
                ElseIf mCONCEPTOSx("51").Cap2 <> 0 Then
                    mCONCEPTOSx("51").Total = mCONCEPTOSx("51").Cap2
                ElseIf mCONCEPTOSx("51").Cap3 <> 0 Then
                    mCONCEPTOSx("51").Total = mCONCEPTOSx("51").Cap3
                End If
                ' IMP1 mirrors the captured tax so later steps reading IMP1 see it; 51A is not
                ' touched on this path.
                mCONCEPTOSx("IMP1").Total = mCONCEPTOSx("51").Total
            Else
                ''('DVIG','DPEND' y 'DIAS' sirven para saber la proporcion del bruto)
                Dim DiasTot As Double = (mCONCEPTOSx("DVIG").Total + mCONCEPTOSx("DIAS").Total + mCONCEPTOSx("DPEND").Total)
                Dim DiasTotAcum As Double = (mANUALESx("DVIG").AcumuladoMensual + mANUALESx("DPEND").AcumuladoMensual + mANUALESx("DIAS").AcumuladoMensual)

                ' The base is PGR1's Total as built by the earnings steps. It is the same in
                ' start-of-month and other periods.
                Dim BaseGrav As Double
                If mPERIODOx.IsMesInicio Then
                    BaseGrav = mCONCEPTOSx("PGR1").Total
                Else
                    BaseGrav = mCONCEPTOSx("PGR1").Total
                End If

                ' A non-zero Cap1, Cap2 or Cap3 on PGR1 replaces PGR1's Total and is scaled to a
                ' month: Total / (DVIG + DIAS + DPEND) × 30.4166. Example: 6000 over 15 days gives
                ' about 12166.64.
                If mCONCEPTOSx("PGR1").Cap1 <> 0 Then
                    mCONCEPTOSx("PGR1").Total = mCONCEPTOSx("PGR1").Cap1
                    BaseGrav = (mCONCEPTOSx("PGR1").Total / DiasTot) * 30.4166
                ElseIf mCONCEPTOSx("PGR1").Cap2 <> 0 Then
                    mCONCEPTOSx("PGR1").Total = mCONCEPTOSx("PGR1").Cap2
                    BaseGrav = (mCONCEPTOSx("PGR1").Total / DiasTot) * 30.4166
                ElseIf mCONCEPTOSx("PGR1").Cap3 <> 0 Then
                    mCONCEPTOSx("PGR1").Total = mCONCEPTOSx("PGR1").Cap3
                    BaseGrav = (mCONCEPTOSx("PGR1").Total / DiasTot) * 30.4166
                End If

                ' The bracket for BaseGrav comes from GetTablaImpuestos113. Tax = (base − lower
                ' limit) × marginal percent / 100 + fixed fee. Example: base 12000, limit 10000,
                ' 20 and fee 1000 give 1400.
                Dim TablaImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGrav)

                Dim LimitInf As Double = TablaImpuestos.LimiteInferior
                Dim CuotaFija As Double = TablaImpuestos.CuotaFija
                Dim Excedente As Double = TablaImpuestos.Excedente / 100
                Dim TotalImpuestoPrev As Double = (BaseGrav - LimitInf) * (Excedente) + CuotaFija

                If mPERIODOx.IsMesInicio Then
                    mCONCEPTOSx("IMP1").Total = TotalImpuestoPrev
                Else
                    mCONCEPTOSx("IMP1").Total = TotalImpuestoPrev
                End If

                Dim NomImpTot As Double = mCONCEPTOSx("IMP1").Total
                ' A positive result goes to 51 with 51A zeroed. A zero or negative result goes to
                ' 51A with 51 zeroed.
                If NomImpTot > 0 Then
                    mCONCEPTOSx("51").Total = NomImpTot
                    mCONCEPTOSx("51A").Total = 0
                Else
                    mCONCEPTOSx("51").Total = 0
                    mCONCEPTOSx("51A").Total = NomImpTot
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADORx.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Overrides Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
        Dim DiasMes As Integer
        Dim RegPtuBase As Double

        Dim calculoReglamento86PTU As New CLS_IMPUESTOS
        Dim calculoReglamento86aguinaldo As New CLS_IMPUESTOS
        Dim calculoReglamento86PPV As New CLS_IMPUESTOS

        Dim PgrAg As Double
        Dim ImpFijoPre As Double
        Dim AguinaldoExento, AguinaldoGravado, AguinaldoGravadoImp, DiasGrav As Double
        Dim PpvG As Double
        Dim PpvExento As Double
        Dim AguinaldoGravadoPPV As Double
        Dim DiasGrav2 As Double
        Try
            mCONCEPTOSx = mCONCEPTOS
            DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The reference monthly base is 30 × SueldoDiario. Its tax, read from ISPT after
            ' CalculoReglamento113_, is the baseline that both extra amounts are measured against.
            RegPtuBase = mTRABAJADOR.SueldoDiario * 30

            calculoReglamento86PTU.CalculoReglamento113_(RegPtuBase)

            'aguinaldo***************************************************
            If mCONCEPTOSx.Item("30").Reglamento = 86 Then 'APLICA REGLAMENTO 86
                ' Applies only when concept 30 is flagged with Reglamento 86. The taxed year-end
                ' pay, spread to a monthly share (÷ 365 × 30.4), is added to the base. The extra
                ' tax divided by that share is an effective rate, which is applied to the whole
                ' taxed amount. Example: 3650 taxed gives a share of 304; an extra tax of 60.8
                ' gives rate 0.2 and tax 730.
                PgrAg = (mCONCEPTOSx.Item("30").Total - mCONCEPTOSx.Item("EX30").Total)

                DiasGrav = PgrAg / 365 * 30.4
                AguinaldoExento = RegPtuBase + DiasGrav

                calculoReglamento86aguinaldo.CalculoReglamento113_(AguinaldoExento)
                AguinaldoGravado = calculoReglamento86aguinaldo.ISPT - calculoReglamento86PTU.ISPT
                ' A zero share would make the rate undefined, so the tax is set to zero instead.
                If DiasGrav <> 0 Then
                    ImpFijoPre = AguinaldoGravado / DiasGrav
                    AguinaldoGravadoImp = PgrAg * ImpFijoPre
                Else
                    AguinaldoGravadoImp = 0
                End If
            Else
                AguinaldoGravadoImp = 0
            End If
            '******************************************************
            'inicamos prima vacacional
            If mCONCEPTOSx.Item("21").Reglamento = 86 Then 'APLICA REGLAMENTO 86
                ' The same method for the vacation premium, using 21 and EX21, when concept 21 is
                ' flagged with Reglamento 86.
                PpvG = (mCONCEPTOSx.Item("21").Total - mCONCEPTOSx.Item("EX21").Total)

                DiasGrav2 = PpvG / 365 * 30.4
                PpvExento = RegPtuBase + DiasGrav2

                calculoReglamento86PPV.CalculoReglamento113_(PpvExento)
                ' AguinaldoGravado and ImpFijoPre are reused here; the year-end result is already
                ' stored in AguinaldoGravadoImp, so overwriting them does not affect it.
                AguinaldoGravado = calculoReglamento86PPV.ISPT - calculoReglamento86PTU.ISPT
                If DiasGrav2 <> 0 Then
                    ImpFijoPre = AguinaldoGravado / DiasGrav2
                    AguinaldoGravadoPPV = PpvG * ImpFijoPre
                Else
                    AguinaldoGravadoPPV = 0
                End If
            Else
                AguinaldoGravadoPPV = 0
            End If


            ' 51B holds both extra taxes. It is zero when neither concept carries the flag.
            mCONCEPTOSx.Item("51B").Total = (AguinaldoGravadoImp + AguinaldoGravadoPPV)
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    Public Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS

        Dim RegPtuBase As Double
        Dim DiasMes As Integer
        Dim Porcentaje As Double = 0
        Dim PgrAg As Double
        Dim impuestoR79 As Double


        Dim calculoRegalmento79Vaca As New CLS_IMPUESTOS

        Try
            mCONCEPTOSx = mCONCEPTOS
            DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' The base here is SueldoDiario × the days in the period's month, unlike the fixed 30
            ' days in d_51x_REGLAMENTO_86_.
            RegPtuBase = mTRABAJADOR.SueldoDiario * DiasMes

            calculoRegalmento79Vaca.CalculoReglamento113_(RegPtuBase)

            ' The tax on that base divided by the base gives an average rate. Example: base 9000
            ' and tax 900 give 0.10.
            Porcentaje = calculoRegalmento79Vaca.ISPT / RegPtuBase

            ' The average rate is applied to PGR3's Total. With PGR3 at 20000 and rate 0.10, 51C
            ' becomes 2000.
            PgrAg = mCONCEPTOSx.Item("PGR3").Total
            impuestoR79 = PgrAg * Porcentaje


            mCONCEPTOSx.Item("51C").Total = impuestoR79
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''asiento manual solo para los vales de despensa es el concepto 68 es la carga de la prenomina

    Public Overrides Function d_68_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOSx = mCONCEPTOS
            Dim mPERIODOx As CLS_PERIODO
            Dim mTRABAJADORx As CLS_TRABAJADORc

            mTRABAJADORx = mTRABAJADOR
            mPERIODOx = mPERIODO


            ' A captured non-zero Cap1 sets both 68 and 45 to the same amount. Captured with Cap1
            ' zero leaves both unchanged.
            If mCONCEPTOSx.Item("68").Capturado Then
                If mCONCEPTOSx.Item("68").Cap1 <> 0 Then
                    mCONCEPTOSx.Item("68").Total = mCONCEPTOSx.Item("68").Cap1
                    mCONCEPTOSx.Item("45").Total = mCONCEPTOSx.Item("68").Cap1
                End If

            Else
                ' When not captured, 68 copies 45, so p_45_VALES_DESPENSA_ must have run.
                mCONCEPTOSx.Item("68").Total = mCONCEPTOSx.Item("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_68_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        'ACTUALIZADO 

        Dim mTRABAJADORx As CLS_TRABAJADOR = mTRABAJADOR
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mACUMULADOSx As CLS_COLLECTION_CONCEPTOS = mACUMULADOS

        '71  APORTACIONES FONDO DE AHORRO
        '67 DEVOLUCION FONDO DE AHORRO
        '67A FA CR.CTA - TRABANJADOR

        Try


            ' A non-zero Cap1 or the captured flag takes Cap1, then Cap2, then Cap3. Otherwise the
            ' amount is twice the year's accumulated 67, plus the accumulated 71, plus twice this
            ' run's 67. Example: 3000, 500 and 390 give 6000 + 500 + 780 = 7280.
            If mCONCEPTOSx.Item("71").Cap1 <> 0 Or mCONCEPTOSx.Item("71").Capturado Then
                mCONCEPTOSx.Item("71").Total = mCONCEPTOSx.Item("71").Cap1
            ElseIf mCONCEPTOSx.Item("71").Cap2 <> 0 Then
                mCONCEPTOSx.Item("71").Total = mCONCEPTOSx.Item("71").Cap2
            ElseIf mCONCEPTOSx.Item("71").Cap3 <> 0 Then
                mCONCEPTOSx.Item("71").Total = mCONCEPTOSx.Item("71").Cap3
            Else
                '(67 x 2) + el acumulado del 71
                mCONCEPTOSx.Item("71").Total = (mACUMULADOSx.Item("67").AcumuladoAnual * 2) + mACUMULADOSx.Item("71").AcumuladoAnual
                'Agregar el de este mes
                mCONCEPTOSx.Item("71").Total += (mCONCEPTOSx.Item("67").Total * 2)
            End If

            ' The result is stored as a negative. A value that is already zero or negative is left
            ' as it is.
            If mCONCEPTOSx.Item("71").Total > 0 Then
                mCONCEPTOSx.Item("71").Total *= -1
            End If

        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Overrides Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
        Dim DiasPA As Integer = 0
        Dim mCONCEPTOx As CLS_CONCEPTO
        Dim mPERIODOx As CLS_PERIODO
        Dim mTRABAJADORx As CLS_TRABAJADORc


        Try
            mTRABAJADORx = mTRABAJADOR
            mPERIODOx = mPERIODO

            mCONCEPTOSx = mCONCEPTOS
            mCONCEPTOx = mCONCEPTOSx.Item("DVIG")

            ' When captured, the first non-zero Cap sets the days, and all three zero gives zero
            ' days.
            If mCONCEPTOx.Capturado Then
                If mCONCEPTOx.Cap1 <> 0 Then
                    mCONCEPTOx.Total = mCONCEPTOx.Cap1
                ElseIf mCONCEPTOx.Cap2 <> 0 Then
                    mCONCEPTOx.Total = mCONCEPTOx.Cap2
                ElseIf mCONCEPTOx.Cap3 <> 0 Then
                    mCONCEPTOx.Total = mCONCEPTOx.Cap3
                Else
                    mCONCEPTOx.Total = 0
                End If
            Else
                ' With PagoConfianza on, C types in a month-end period are brought up to 15 days
                ' minus DIAS. That applies when a 13- or 14-day period was fully worked or when
                ' more than 15 days were worked. Otherwise a period that is not 15 days long gets
                ' its shortfall added: Dias 13 and 10 worked give DiasPA 2 and DVIG 12 − DIAS.
                If gPARAMS02.PagoConfianza Then
                    If (mTRABAJADORx.TipoTrabajador.Trim = "CA" Or _
                    mTRABAJADORx.TipoTrabajador.Trim = "CB" Or _
                    mTRABAJADORx.TipoTrabajador.Trim = "CC" Or _
                    mTRABAJADORx.TipoTrabajador.Trim = "CD" Or _
                    mTRABAJADORx.TipoTrabajador.Trim = "CE") And _
                    mPERIODOx.IsMesFin Then
                        If (mPERIODOx.Dias = 13 And mTRABAJADORx.DiasTrabajados = 13) Or _
                           (mPERIODOx.Dias = 14 And mTRABAJADORx.DiasTrabajados = 14) Then
                            mCONCEPTOSx.Item("DVIG").Total = 15 - mCONCEPTOSx.Item("DIAS").Total
                        ElseIf mPERIODOx.Dias >= 15 And mTRABAJADORx.DiasTrabajados > 15 Then
                            mCONCEPTOSx.Item("DVIG").Total = 15 - mCONCEPTOSx.Item("DIAS").Total
                        Else
                            ' A 15-day period, or one with no worked days, falls through to the
                            ' plain count.
                            If mPERIODOx.Dias <> 15 And _
                                mTRABAJADORx.DiasTrabajados > 0 Then
                                DiasPA = 15 - mPERIODOx.Dias
                                mCONCEPTOSx.Item("DVIG").Total = (mTRABAJADORx.DiasTrabajados + DiasPA) - mCONCEPTOSx.Item("DIAS").Total
                            Else
                                mCONCEPTOSx.Item("DVIG").Total = mTRABAJADORx.DiasTrabajados - mCONCEPTOSx.Item("DIAS").Total
                            End If
                        End If
                    Else
                        mCONCEPTOSx.Item("DVIG").Total = mTRABAJADORx.DiasTrabajados - mCONCEPTOSx.Item("DIAS").Total
                    End If
                Else
                    ' In every other case DVIG = DiasTrabajados − DIAS, so c_DIAS_DIAS_VACACIONES_
                    ' has to run before this method.
                    mCONCEPTOSx.Item("DVIG").Total = mTRABAJADORx.DiasTrabajados - mCONCEPTOSx.Item("DIAS").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim Antiguedad As Integer
        Dim SalMin As Double
        Dim TopeExento As Double
        Dim Exento90D As Double
        Dim Exento90DAtg As Double
        Dim ExentoPrimaAntig As Double
        Dim Ind90D As Double
        Dim Ind90DAtg As Double
        Dim PrimaAntig As Double
        Dim TotalGravadoFiniquito As Double

        Try
            ''CALCULO DE INDEMNIZACION O FINIQUITO RECIBE LOS PARAMETROS TRABAJADOR,PERIODO y CONCEPTOS
            Antiguedad = Math.Round(mTRABAJADORx.Antiguedad, 0)
            SalMin = GetSalarioMinimo_(mTRABAJADORx, mPERIODO)
            TopeExento = SalMin * 90 * Antiguedad
            ' 32B counts toward the total tested against the cap but gets no exempt share below.
            TotalGravadoFiniquito = mCONCEPTOSx.Item("32").Total + _
                                    mCONCEPTOSx.Item("32A").Total + _
                                     mCONCEPTOSx.Item("33").Total
            TotalGravadoFiniquito += mCONCEPTOSx.Item("32B").Total
            Ind90D = mCONCEPTOSx.Item("32").Total
            Ind90DAtg = mCONCEPTOSx.Item("32A").Total
            PrimaAntig = mCONCEPTOSx.Item("33").Total
            Exento90D = 0
            Exento90DAtg = 0
            ExentoPrimaAntig = 0

            ' Within the cap, everything is exempt. Beyond it, the cap is used up in the order 32,
            ' then 32A, then 33. Example: cap 54000 with 27000, 20000 and 20000 exempts 27000,
            ' 20000 and 7000, leaving 13000 of concept 33 taxed.
            If TotalGravadoFiniquito <= TopeExento Then
                Exento90D = Ind90D
                Exento90DAtg = Ind90DAtg
                ExentoPrimaAntig = PrimaAntig

            Else
                ' If 32 alone uses up the cap, 32A and 33 keep their zero exemptions.
                If Ind90D >= TopeExento Then
                    Exento90D = TopeExento
                Else
                    Exento90D = Ind90D
                    TopeExento = TopeExento - Ind90D
                    If Ind90DAtg >= TopeExento Then
                        Exento90DAtg = TopeExento
                    Else
                        Exento90DAtg = Ind90DAtg
                        TopeExento = TopeExento - Ind90DAtg
                        If PrimaAntig >= TopeExento Then
                            ExentoPrimaAntig = TopeExento
                        Else
                            ExentoPrimaAntig = PrimaAntig
                        End If
                    End If
                End If
            End If
            ' EX32 receives the sum of the three shares, and each concept's Gravado is its Total
            ' minus its own share.
            mCONCEPTOSx.Item("EX32").Total = Exento90D
            mCONCEPTOSx("EX32").Total += Exento90DAtg
            mCONCEPTOSx("EX32").Total += ExentoPrimaAntig
            mCONCEPTOSx.Item("32").Exento = Exento90D
            mCONCEPTOSx.Item("32A").Exento = Exento90DAtg
            mCONCEPTOSx.Item("33").Exento = ExentoPrimaAntig
            mCONCEPTOSx.Item("32").Gravado = mCONCEPTOSx.Item("32").Total - mCONCEPTOSx.Item("32").Exento
            mCONCEPTOSx.Item("32A").Gravado = mCONCEPTOSx.Item("32A").Total - mCONCEPTOSx.Item("32A").Exento
            mCONCEPTOSx.Item("33").Gravado = mCONCEPTOSx.Item("33").Total - mCONCEPTOSx.Item("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        ' Returns this year's anniversary of FechaIngreso if today is strictly after it, otherwise
        ' last year's. Example: hired 10 May and today 1 June gives this year's 10 May; today 10
        ' May gives last year's. The result depends on the system clock, not on the period or the
        ' leave date.
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day
        Dim strFechAni As String
        ' A 29 February hire date becomes 28 February in a non-leap year, because the text would
        ' not parse as a date otherwise.
        If mes = 2 And dia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year) Then
            strFechAni = (dia - 1).ToString & "/" & mes.ToString & "/" & Date.Now.Year.ToString
        Else
            strFechAni = dia.ToString & "/" & mes.ToString & "/" & Date.Now.Year.ToString
        End If
        ' The text is day/month/year, so Convert.ToDateTime relies on the current culture reading
        ' the day first.
        Dim fa As Date = Convert.ToDateTime(strFechAni)
        ' Both ends are midnight against today's time of day. On the anniversary itself the
        ' whole-day difference is 0, so last year's date is returned.
        Dim PrimaVac As Integer = DateDiff(DateInterval.Day, fa, Date.Now)
        If PrimaVac > 0 Then
            Return fa
        Else
            ' The same 29 February adjustment is repeated for the previous year.
            If mes = 2 And dia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year - 1) Then
                strFechAni = (dia - 1).ToString & "/" & mes.ToString & "/" & (Date.Now.Year - 1).ToString
            Else
                strFechAni = dia.ToString & "/" & mes.ToString & "/" & (Date.Now.Year - 1).ToString
            End If
            Return Convert.ToDateTime(strFechAni)
        End If

    End Function

    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO, _
                                            ByVal LiqPrestamos As Boolean)
        Try
            With Me
                'Agregado para corregir los dias de pago incorrectos, no tomaba en cuenta
                'los dias de la fecha baja
                mPERIODO.FechaFinal = mFINIQUITO.FechaBaja
                ' FechaFinal was moved to the leave date just above, so every step sees the period
                ' ending there. DIAS is filled before DVIG because DVIG subtracts it, and DVIG
                ' comes before the salary and premium formulas that read it.
                .c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' ================================================================
                .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_04_BONO_COEJ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Concept 05 is computed before p_42_FONDO_AHORRO_ and p_45_VALES_DESPENSA_, both
                ' of which read its Total.
                .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_INCENTIVOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_COMPENSACION_POR_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The proportional vacation step runs before p_21_PRIMA_VACACIONAL_PROPORCIONAL_,
                ' whose uncaptured and Cap3 paths multiply 20A's Total.
                .p_20_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_RECONOCIMIENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_GARANTIA_COMPENSAT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The year-end pay takes the annual collection so its cap can subtract EX30
                ' already exempted this year.
                .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Indemnity and premium totals must all exist, and p_33_PRIMA_ANTIGUEDAD_ must
                ' rewrite Antiguedad, before c_EX32_EXENTOS_INDEMINZACION_ reads them.
                .p_32_INDEMNIZACION_90DIAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Tiene que ir ANTES del c_PERC_PERCEPCIONES_
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Exemptions and the taxable-base steps run after every earnings formula, so they
                ' see the final PGR1 and EX values.
                .c_EX32_EXENTOS_INDEMINZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' =============Aplicacion de deducciones======================================================	
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' =============================================================================================
                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' The two extra-tax steps run after the ordinary tax and write their own concepts
                ' (51B, 51C) rather than changing 51.
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_53_CUOTA_SINDICAL_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_55_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60_PRESTAMO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_61_SEG_VIDA_CONFI_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_62_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_64_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65_CREDITO_INFONAVIT_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65A_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_65B_AJUSTE_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_69_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_70_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' The annual collection serves as the accumulated set for the savings fund refund.
                .d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_72_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_73_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_74_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_75_AJUSTE_CRED_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_76_SEGURO_VIDA_ZURICH_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_77_GASTOS_FUNERARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_80_FINIQUITOS_PAGADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perceptions are summed again after the deductions so the net and cash totals use
                ' the final figures.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Dias is reset only here, to the days from period start to the leave date
                ' counting both ends (start on the 1st and leave on the 10th give 10). The
                ' premium, savings and voucher formulas above still used the original Dias, and
                ' only the provision steps see this value.
                mPERIODO.Dias = DateDiff(DateInterval.Day, mPERIODO.FechaInicial, mFINIQUITO.FechaBaja) + 1
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
