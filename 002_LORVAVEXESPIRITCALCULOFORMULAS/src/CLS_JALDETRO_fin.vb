' Computes a worker's settlement payroll by filling a shared concepts collection keyed by code,
' such as DPEND, 05, 10, PGR1 and EX21. The p_ routines set perceptions, the d_ routines set
' deductions, and the c_ routines set day counts and totals. Each writes Total and, where
' relevant, Exento and Gravado on the concepts it owns. Taxable excess is summed into PGR1, PGR2
' or PGR3 and exempt parts into EX-prefixed concepts and EXEN, so later steps read what earlier
' ones left. ProcesarCalculoFiniquito fixes that order, a Capturado concept takes Cap1, Cap2 or
' Cap3 in a precedence each routine sets, and the routines here trap their own exceptions and show
' a message box, so the run continues.
#Region "Imports"
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.BASE
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.TASAS_IMPUESTOS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.PERCEPCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.DEDUCCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.DIAS_NO_TRABAJADOS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.PROVISIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.LIQUIDACION
#End Region

Partial Public Class CLS_JALDETRO_fin
    Inherits CLS_JALDETRO

    Dim OPERACION As String

    '100.00 SALARIOS FINIQUITO
    Public Function p_05_DiasPendientesFIN( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Pays pending days. When DPEND is captured with a non-zero Cap1, that day count goes into
        ' 05.Cap1 and 05.Total becomes days times SueldoDiario, all of it taxable and added to
        ' PGR1. Example: Cap1 3 and SueldoDiario 400 give 05.Total 1200, Gravado 1200, and PGR1
        ' grows by 1200. When DPEND is captured with Cap1 zero, 05 keeps the Total it came in
        ' with, and that value is still added to PGR1 below.
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO


            mCON = mCONCEPTOS
            mPER = mPERIODO

            ' DPEND is zeroed on every run, so an uncaptured DPEND yields no pending days and a
            ' repeated calculation cannot carry an earlier figure forward.
            mCON("DPEND").Total = 0
            If mCON("DPEND").Capturado Then
                If mCON("DPEND").Cap1 <> 0 Then
                    mCON("DPEND").Total = mCON("DPEND").Cap1
                    If Mid(mPER.Categoria, 1, 1) = "S" Then
                        mCON("DPEND").Total = mCON("DPEND").Total
                    End If
                    mCON("05").Cap1 = mCON("DPEND").Total
                    mCON("05").Total = (mCON("DPEND").Total * mTRABAJADOR.SueldoDiario)
                End If
            Else
                ' Not captured: DPEND.Total is zero at this point, so 05 is set to zero days and a
                ' zero amount.
                mCON("05").Cap1 = mCON("DPEND").Total
                mCON("05").Total = (mCON("DPEND").Total * mTRABAJADOR.SueldoDiario)
            End If

            ' PGR1 is a running sum shared with the other perception routines. 05 is added whole
            ' because its exempt part is fixed at zero on the next line.
            mCON("PGR1").Total += mCON("05").Total
            mCON("05").Exento = 0
            mCON("05").Gravado = mCON("05").Total - mCON("05").Exento

        Catch Ex As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " + Ex.Message)
        End Try
    End Function

    '101 HORAS_EXTRAS_
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes overtime concepts: 10 is hours at double rate, 11 is hours at triple rate, and
        ' 17 and 18 are days at double rate. 10, 17 and 18 are split into exempt and taxable parts
        ' against one shared ceiling. For a wage above minimum, the ceiling is consumed in the
        ' order 10, 17, 18 through EX10 and EX17, so 17 and 18 get only what the earlier concepts
        ' left. Taxable parts go into PGR1, and EX10, EX17 and EX18 are added to EXEN at the end.
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim factor, exenPagHrs As Integer

            Dim salMin, salExe As Double
            Dim mTRAB As CLS_TRABAJADOR
            Dim mPER As CLS_PERIODO

            mCON = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPER = mPERIODO

            mCON("10").Total = 0
            mCON("11").Total = 0
            mCON("EX10").Total = 0

            ' The ceiling doubles once 10 has 9 or more hours captured. Cap1 of 8 gives factor 1,
            ' and Cap1 of 9 gives factor 2. The same factor is reused for 17 and 18.
            factor = IIf(mCON("10").Cap1 < 9, 1, 2)

            If mCON("10").Capturado Then
                salMin = GetSalarioMinimo_(mTRAB, mPER)
                ' The exempt ceiling is five minimum daily wages times factor. With a minimum wage
                ' of 200 and factor 1 it is 1000.
                salExe = salMin * 5 * factor


                ' The hourly rate is SueldoDiario over 8, paid double. Example: SueldoDiario 400
                ' and Cap1 of 6 hours give 50 per hour, 100 doubled, and 600 in total.
                mCON("10").Total = (mTRAB.SueldoDiario / 8) * 2 * mCON("10").Cap1

                'caso en donde el salario diario es menor al salario minimo
                If mTRAB.SueldoDiario <= salMin Then
                    ' At or below the minimum wage the whole amount is exempt and nothing is added
                    ' to PGR1.
                    mCON("EX10").Total = mCON("10").Total
                    mCON("10").Exento = mCON("10").Total
                    mCON("10").Gravado = mCON("10").Total - mCON("10").Exento

                Else

                    ' Above the minimum wage, half of the amount is exempt up to the ceiling.
                    ' Example: 10.Total 600 with ceiling 1000 gives 300 exempt and 300 to PGR1. A
                    ' 10.Total of 2400 gives a half of 1200, which is over 1000, so 1000 is exempt
                    ' and 1400 goes to PGR1.
                    If mCON("10").Total / 2 <= salExe Then
                        mCON("EX10").Total = mCON("10").Total / 2
                        mCON("PGR1").Total += (mCON("10").Total / 2)
                        mCON("10").Exento = (mCON("10").Total / 2)
                        mCON("10").Gravado = mCON("10").Total - mCON("10").Exento
                    Else
                        mCON("EX10").Total = salExe
                        mCON("PGR1").Total += (mCON("10").Total - salExe)
                        mCON("10").Exento = salExe
                        mCON("10").Gravado = mCON("10").Total - mCON("10").Exento
                    End If

                End If

            End If

            If mCON("11").Capturado Then
                ' Triple-rate hours are SueldoDiario over 8, times 3, per hour, and are fully
                ' taxable. With SueldoDiario 400 and 2 hours, 11.Total is 300.
                mCON("11").Total = (mTRAB.SueldoDiario / 8) * 3 * mCON("11").Cap1
                mCON("PGR1").Total += (mCON("11").Total)
                mCON("11").Exento = 0
                mCON("11").Gravado = mCON("11").Total - mCON("11").Exento
            End If

            ' Concept 17 pays Cap1 days at twice SueldoDiario and recomputes the same ceiling as
            ' for 10.
            If mCON("17").Capturado Then
                salMin = GetSalarioMinimo_(mTRAB, mPER)
                salExe = salMin * 5 * factor


                mCON("17").Total = (mTRAB.SueldoDiario * 2 * mCON("17").Cap1)

                If mTRAB.SueldoDiario <= salMin Then
                    mCON("EX17").Total = mCON("17").Total
                    mCON("17").Exento = mCON("17").Total
                    mCON("17").Gravado = mCON("17").Total - mCON("17").Exento
                Else

                    ' Half of 17 is exempt only while it fits in what EX10 has not used. Example:
                    ' ceiling 1000, EX10 300 and 17.Total 800 give 400 plus 300, which is within
                    ' 1000, so 400 is exempt. With 17.Total 1600, 800 plus 300 exceeds 1000, so
                    ' EX17 is 700 and 900 goes to PGR1.
                    If mCON("17").Total / 2 + mCON("EX10").Total <= salExe Then
                        mCON("EX17").Total = mCON("17").Total / 2
                        mCON("PGR1").Total += (mCON("17").Total / 2)
                        mCON("17").Exento = (mCON("17").Total / 2)
                        mCON("17").Gravado = mCON("17").Total - mCON("17").Exento
                    Else
                        mCON("EX17").Total = salExe - mCON("EX10").Total
                        mCON("PGR1").Total += (mCON("17").Total - mCON("EX17").Total)
                        mCON("17").Exento = salExe - mCON("EX10").Total
                        mCON("17").Gravado = mCON("17").Total - mCON("17").Exento
                    End If

                End If
            End If

            If mCON("18").Capturado Then
                salMin = GetSalarioMinimo_(mTRAB, mPER)
                salExe = salMin * 5 * factor


                mCON("18").Total = (mTRAB.SueldoDiario * 2 * mCON("18").Cap1)

                If mTRAB.SueldoDiario <= salMin Then
                    mCON("EX18").Total = mCON("18").Total
                    mCON("18").Exento = mCON("18").Total
                    mCON("18").Gravado = mCON("18").Total - mCON("18").Exento
                Else

                    ' Concept 18 draws on the ceiling left after EX10 and EX17. Example: ceiling
                    ' 1000, EX10 300, EX17 400 and 18.Total 800 give 400 plus 700, which exceeds
                    ' 1000, so EX18 is 300 and 500 goes to PGR1.
                    If mCON("18").Total / 2 + mCON("EX10").Total + mCON("EX17").Total <= salExe Then
                        mCON("EX18").Total = mCON("18").Total / 2
                        mCON("PGR1").Total += (mCON("18").Total / 2)
                        mCON("18").Exento = (mCON("18").Total / 2)
                        mCON("18").Gravado = mCON("18").Total - mCON("18").Exento
                    Else
                        mCON("EX18").Total = salExe - mCON("EX10").Total - mCON("EX17").Total
                        mCON("PGR1").Total += (mCON("18").Total - mCON("EX18").Total)
                        mCON("18").Exento = salExe - mCON("EX10").Total - mCON("EX17").Total
                        mCON("18").Gravado = mCON("18").Total - mCON("18").Exento
                    End If

                End If
            End If

            ' EXEN is added to, not reset, so it also holds what earlier routines put there.
            mCON("EXEN").Total += mCON("EX10").Total
            mCON("EXEN").Total += mCON("EX17").Total
            mCON("EXEN").Total += mCON("EX18").Total

        Catch Ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " + Ex.Message)
        End Try
    End Function

    '000-00.00 VACACIONES PROPORCION
    Public Function p_20A_VacacionesProporcion( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes proportional vacation 20A and its vacation premium 21, then the premium's
        ' exempt part. Days since the last anniversary, less counted absences, are scaled by the
        ' yearly vacation entitlement over 365 and priced at SueldoDiario. DVAC receives these
        ' proportional days. Captured 20A values replace the computation, and settlements keyed
        ' EXTRA skip the proportional part. The exempt part of 21 is capped at 15 minimum daily
        ' wages, less what the year has already exempted under EX21.
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mAnu As CLS_COLLECTION_CONCEPTOS
            Dim dias As Double
            Dim dvac As Integer
            Dim importVacPropor As Double
            Dim prestPV As Double
            Dim pv As CLS_CONCEPTO
            Dim SalarioMinimo As Double
            Dim mPER As CLS_PERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim ex As Double

            Dim dsAusentismos As DataTable
            Dim dias_na, dias_inasistencias As Integer
            Dim fecha_ini_antig As Date

            mCON = mCONCEPTOS
            mPER = mPERIODO
            mAnu = mANUALES
            ' Year start is 1 January of the leave year.
            fecha_ini_antig = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

            'Validar si la antiguedad inicia este año
            If mFINIQUITO.FechaIngreso >= fecha_ini_antig Then
                fecha_ini_antig = mFINIQUITO.FechaIngreso
            End If
            ' Each GetAusentismos row dated between the computed start and FechaBaja, inclusive,
            ' counts as one day. When the call returns Nothing, both counts stay 0 and nothing is
            ' subtracted.
            dsAusentismos = mTRAB.GetAusentismos()
            'Buscar los dias que no laboro
            If Not dsAusentismos Is Nothing Then
                'Buscar dias NA
                Dim consulta1 As String = "(fecha_ausentismo>=#" & Format(fecha_ini_antig, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                Dim seleccion1() As DataRow
                seleccion1 = dsAusentismos.Select(consulta1)
                dias_na = seleccion1.Length
                'Buscar_dias Inasistencia
                Dim consulta2 As String = "(fecha_ausentismo>=#" & Format(fecha_ini_antig, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                Dim seleccion2() As DataRow
                seleccion2 = dsAusentismos.Select(consulta2)
                dias_inasistencias = seleccion2.Length
            End If

            If mCON("20A").Capturado Then
                ' Captured 20A: Cap2 alone is a fixed amount. Cap1 alone is a day count priced at
                ' SueldoDiario, which is also added to DVAC and copied to 21.Cap1. Both zero
                ' clears 20A, DVAC and 21.Cap1. When Cap1 and Cap2 are both non-zero, no branch
                ' applies and 20A.Total keeps its incoming value.
                If mCON("20A").Cap2 <> 0 And mCON("20A").Cap1 = 0 Then
                    mCON("20A").Total = mCON("20A").Cap2
                ElseIf mCON("20A").Cap1 <> 0 And mCON("20A").Cap2 = 0 Then
                    mCON("20A").Total = (mCON("20A").Cap1 * mTRAB.SueldoDiario)
                    mCON("DVAC").Total += mCON("20A").Cap1
                    mCON("21").Cap1 = mCON("20A").Cap1
                ElseIf mCON("20A").Cap1 = 0 And mCON("20A").Cap2 = 0 Then
                    mCON("20A").Total = 0
                    mCON("DVAC").Total = 0
                    mCON("21").Cap1 = 0

                End If

                ' Captured vacation is fully taxable and goes to PGR1.
                mCON("PGR1").Total += mCON("20A").Total
                mCON("20A").Exento = 0
                mCON("20A").Gravado = mCON("20A").Total - mCON("20A").Exento
                ' The premium follows from the 20A amount and the worker's f_pvaca percent. A
                ' 20A.Total of 2000 with f_pvaca 25 gives 21.Total 500, and 21.Cap2 records the
                ' 25.
                If mCON("20A").Total <> 0 Then
                    mCON("21").Cap2 = mTRAB.f_pvaca
                    mCON("21").Total = mCON("20A").Total * (mTRAB.f_pvaca / 100)
                End If
            Else

                ' EXTRA settlements get no proportional vacation, and 20A and 21 are left as they
                ' came in.
                If Not mFINIQUITO.ClaveFiniquito.Trim = "EXTRA" Then

                    dvac = 0
                    importVacPropor = 0

                    Dim UltimoAniv As Date
                    ' When FechaBaja falls before the date fnUltimoAniversario returns, that date
                    ' is moved back one year, so the count never starts after the leave date.
                    UltimoAniv = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < UltimoAniv Then
                        UltimoAniv = DateAdd(DateInterval.Year, -1, UltimoAniv)
                    End If

                    ' The day count is inclusive: a leave date 100 days after UltimoAniv gives
                    ' dvac 101.
                    dvac = DateDiff(DateInterval.Day, UltimoAniv, mFINIQUITO.FechaBaja) + 1

                    'anexando caso capturado
                    If mTRAB.Dias_AntiguedadVig > 0 Then
                        ' A positive Dias_AntiguedadVig replaces the counted days, and absences
                        ' are still subtracted after it.
                        dvac = mTRAB.Dias_AntiguedadVig
                    End If

                    ' Worker types other than CE, SA, SE and CH lose both absence counts, but only
                    ' on TipoNomina 3, 5 or 6; for other TipoNomina values they lose none. The
                    ' four listed types lose only dias_na, whatever the TipoNomina.
                    If mTRAB.TipoFactor <> "CE" And mTRAB.TipoFactor <> "SA" And mTRAB.TipoFactor <> "SE" And mTRAB.TipoFactor <> "CH" Then
                        If mPER.TipoNomina = "3" Or mPER.TipoNomina = "5" Or mPER.TipoNomina = "6" Then
                            dvac = dvac - (dias_na + dias_inasistencias)
                        End If
                    Else
                        dvac = dvac - dias_na
                    End If

                    ' Proportional days are the entitlement over 365, times dvac. Example:
                    ' PrestacionVacaciones 12 and dvac 146 give 12/365 times 146, or 4.8 days. At
                    ' SueldoDiario 400 the amount is 1920.
                    dias = mTRAB.PrestacionVacaciones / 365
                    dvac = dvac
                    importVacPropor = dias * dvac

                    'Proporcion del salario diario relativo a los dias de vacaciones
                    Dim SalarioVacPropor As Double = importVacPropor * mTRAB.SueldoDiario
                    Dim pvPropor As Double = (SalarioVacPropor + mCON("20A").Total) * (mTRAB.PrestacionPrimaVacacional / 100)


                    ' DVAC takes the fractional days so that later routines reading DVAC count
                    ' them. 20A.Cap1 records them, and the amount is fully taxable.
                    mCON("DVAC").Total = importVacPropor
                    mCON("20A").Cap1 = importVacPropor
                    mCON("20A").Total = SalarioVacPropor
                    mCON("PGR1").Total += SalarioVacPropor
                    mCON("20A").Exento = 0
                    mCON("20A").Gravado = mCON("20A").Total - mCON("20A").Exento


                    'prima_vacacional
                    If mCON("21").Capturado Then
                        If mCON("21").Cap1 <> 0 Then
                            mCON("21").Total = mCON("21").Cap1 * mTRAB.SueldoDiario * (mTRAB.f_pvaca / 100)
                            mCON("21").Cap2 = mTRAB.f_pvaca
                        ElseIf mCON("21").Cap2 <> 0 Then
                            mCON("21").Total = mCON("21").Cap1 * mTRAB.SueldoDiario * (mCON("21").Cap2 / 100)
                        ElseIf mCON("21").Cap3 <> 0 Then
                            mCON("21").Total = mCON("21").Cap3
                        End If
                    Else
                        ' Not captured: the premium uses the proportional days just computed.
                        ' Example: 4.8 days, SueldoDiario 400 and f_pvaca 25 give 480.
                        mCON("21").Cap1 = importVacPropor
                        mCON("21").Cap2 = mTRAB.f_pvaca
                        mCON("21").Total = importVacPropor * mTRAB.SueldoDiario * (mTRAB.f_pvaca / 100)
                    End If
                End If

            End If

            'EX-21 contiene el exento
            'salarioMinimoxquince.
            If mCON("21").Total > 0 Then
                SalarioMinimo = GetSalarioMinimo_(mTRAB, mPER) * 15
                ' With annual accumulations available, the cap is reduced by the EX21 already
                ' exempted this year, except in a period that starts the year, where the full cap
                ' applies. Example: cap 3000, 1000 accumulated and 21.Total 2500 give ex 2000,
                ' EX21 2000, and 500 to PGR1. A negative remainder is floored at 0, which makes
                ' all of 21 taxable.
                If mAnu IsNot Nothing Then
                    Dim AnuEx21 As CLS_CONCEPTO = mAnu("EX21")

                    If mPER.IsAnioInicio Then
                        ex = SalarioMinimo
                    Else
                        ex = SalarioMinimo - AnuEx21.AcumuladoAnual
                    End If

                    If ex < 0 Then ex = 0
                    If ex > mCON("21").Total Then
                        mCON("EX21").Total = mCON("21").Total
                        mCON("21").Exento = mCON("21").Total
                        mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                    Else
                        mCON("EX21").Total = ex
                        mCON("PGR1").Total += (mCON("21").Total - ex)
                        mCON("21").Exento = ex
                        mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                    End If
                Else
                    ' Without annual accumulations the full cap applies. With cap 3000 and
                    ' 21.Total 3500, 3000 is exempt and 500 goes to PGR1.
                    If mCON("21").Total > SalarioMinimo Then
                        mCON("EX21").Total = SalarioMinimo
                        mCON("PGR1").Total += (mCON("21").Total - SalarioMinimo)
                        mCON("21").Exento = SalarioMinimo
                        mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                    Else
                        mCON("EX21").Total = mCON("21").Total
                        mCON("21").Exento = mCON("21").Total
                        mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                    End If
                End If
            End If
        Catch Ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + Ex.Message)
        End Try
    End Function

    '021-00.00 PRIMA_VACACIONAL_FIN_
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Recomputes vacation premium 21 for the settlement. A captured 21 is split at 15 minimum
        ' daily wages with no reduction for amounts exempted earlier in the year, and the excess
        ' goes to PGR1. An uncaptured 21 is handed to the proportional routine, unless the
        ' settlement is keyed EXTRA.
        Try
            Dim mCON, mANU As CLS_COLLECTION_CONCEPTOS
            Dim primaVac As CLS_CONCEPTO
            Dim primaVacExenta As Double


            Dim SalarioMinimo15 As Double
            Dim mPER As CLS_PERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            mCON = mCONCEPTOS
            mPER = mPERIODO
            mANU = mCONCEPTOSANUALES

            If mCON("21").Capturado Then
                ' Precedence here is Cap3, then Cap1, then Cap2, with all three zero clearing the
                ' amount. This differs from the Cap1-first order used for 21 in
                ' p_20A_VacacionesProporcion.
                If mCON("21").Cap1 = 0 And mCON("21").Cap2 = 0 And mCON("21").Cap3 = 0 Then
                    mCON("21").Total = 0
                    mCON("21").Cap2 = 0
                ElseIf mCON("21").Cap3 <> 0 Then
                    mCON("21").Total = mCON("21").Cap3

                ElseIf mCON("21").Cap1 <> 0 Then
                    mCON("21").Total = mCON("21").Cap1 * mTRAB.SueldoDiario * (mTRAB.f_pvaca / 100)


                    mCON("21").Cap2 = mTRAB.f_pvaca
                ElseIf mCON("21").Cap2 <> 0 Then
                    ' Cap2 is a percent applied over DVAC, so this step relies on DVAC being
                    ' filled earlier. DVAC 4.8, SueldoDiario 400 and Cap2 25 give 480.
                    mCON("21").Total = mCON("DVAC").Total * mTRAB.SueldoDiario * (mCON("21").Cap2 / 100)

                End If

                SalarioMinimo15 = GetSalarioMinimo_(mTRAB, mPER) * 15

                ' Example: a minimum wage of 200 gives a cap of 3000. A 21.Total of 3500 exempts
                ' 3000 and adds 500 to PGR1, while a total of 2500 is wholly exempt.
                If mCON("21").Total > SalarioMinimo15 Then
                    mCON("EX21").Total = SalarioMinimo15
                    mCON("PGR1").Total += (mCON("21").Total - SalarioMinimo15)
                    mCON("21").Exento = SalarioMinimo15
                    mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                Else
                    mCON("EX21").Total = mCON("21").Total
                    mCON("21").Exento = mCON("21").Total
                    mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                End If
            Else
                ' EXTRA settlements leave 21 as the earlier routines set it and return without the
                ' proportional calculation.
                If mFINIQUITO.ClaveFiniquito.Trim = "EXTRA" Then
                    Exit Function
                End If
                If mCON("21").Capturado Then
                    mCON("21").Cap2 = mTRAB.f_pvaca
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRAB, mPER, mCON, mANU)
                Else
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, mPER, mCON, mANU)
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + Ex.Message)
        End Try
    End Function

    '30D-00.00 AGUINALDO_PROPORCION
    Public Function p_30_AguinaldoProporcion( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Computes year-end bonus 30 and splits it at 30 minimum daily wages less the EX30
        ' exempted earlier in the year, with the excess going to PGR2. A captured 30 uses Cap1 as
        ' days at SueldoDiario, else Cap2 as an amount, else zero. Uncaptured and not EXTRA, the
        ' days run from the first of the leave year, or the hire date if later, to FechaBaja.
        ' Absence days of types F, P, X and S are subtracted, and the result is scaled by the
        ' yearly entitlement over 365.
        Try
            Dim mCON, mANU As CLS_COLLECTION_CONCEPTOS
            Dim dias As Double
            Dim dagui As Integer
            Dim import As Double
            Dim SalarioMinimo30 As Double
            Dim mPER As CLS_PERIODO
            Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR

            Dim dsAusentismos As DataTable
            Dim dias_na As Integer
            Dim fecha_ini_antig As Date

            mCON = mCONCEPTOS
            mANU = mANUALES
            mPER = mPERIODO


            If mCON("30").Capturado Then
                If mCON("30").Cap1 <> 0 Then
                    mCON("30").Total = mCON("30").Cap1 * mTRAB.SueldoDiario
                ElseIf mCON("30").Cap2 <> 0 Then
                    mCON("30").Total = mCON("30").Cap2
                Else
                    mCON("30").Total = 0
                End If
            Else
                If Not mFINIQUITO.ClaveFiniquito.Trim = "EXTRA" Then

                    fecha_ini_antig = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    'Validar si la antiguedad inicia este año
                    If mFINIQUITO.FechaIngreso >= fecha_ini_antig Then
                        fecha_ini_antig = mFINIQUITO.FechaIngreso
                    End If
                    dsAusentismos = mTRAB.GetAusentismos()
                    'Buscar los dias que no laboro
                    If Not dsAusentismos Is Nothing Then
                        'Buscar dias NA
                        Dim consulta As String = "(fecha_ausentismo>=#" & Format(fecha_ini_antig, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        Dim seleccion() As DataRow
                        seleccion = dsAusentismos.Select(consulta)
                        dias_na = seleccion.Length
                    End If

                    ' The day count is inclusive: the first through the 200th day of the year
                    ' gives dagui 200. A positive Dias_AntiguedadVig replaces this count, and
                    ' absence rows are subtracted afterwards.
                    dagui = DateDiff(DateInterval.Day, fecha_ini_antig, mFINIQUITO.FechaBaja) + 1

                    'anexando caso capturado
                    If mTRAB.Dias_AntiguedadVig > 0 Then
                        dagui = mTRAB.Dias_AntiguedadVig
                    End If

                    dagui = dagui - dias_na
                    ' Example: PrestacionAguinaldo 15 and dagui 200 give 15/365 times 200, about
                    ' 8.22 days. At SueldoDiario 400 the bonus is about 3287.67, and Cap1 records
                    ' the 8.22 days.
                    dias = mTRAB.PrestacionAguinaldo / 365
                    dagui = dagui
                    import = dias * dagui * mTRAB.SueldoDiario

                    mCON("30").Cap1 = dias * dagui
                    mCON("30").Total = import
                End If
            End If

            ' The cap is 30 minimum daily wages minus the annual EX30, floored at 0. A minimum
            ' wage of 200 with 1000 already exempt gives 5000. mANUALES is read without a Nothing
            ' check, so when it is missing the Catch shows a message after 30.Total has already
            ' been set.
            SalarioMinimo30 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            SalarioMinimo30 -= mANUALES("EX30").AcumuladoAnual
            SalarioMinimo30 = IIf(SalarioMinimo30 < 0, 0, SalarioMinimo30)

            ' Above the cap, the excess becomes taxable in PGR2: a 30.Total of 6000 against 5000
            ' exempts 5000 and adds 1000. In the other branch the amount added to PGR2 is zero.
            If mCON("30").Total > SalarioMinimo30 Then
                mCON("EX30").Total = SalarioMinimo30
                mCON("PGR2").Total += (mCON("30").Total - mCON("EX30").Total)
                mCON("30").Exento = SalarioMinimo30
                mCON("30").Gravado = mCON("30").Total - mCON("30").Exento
            Else
                mCON("EX30").Total = mCON("30").Total
                mCON("PGR2").Total += (mCON("30").Total - mCON("EX30").Total)
                mCON("30").Exento = mCON("30").Total
                mCON("30").Gravado = mCON("30").Total - mCON("30").Exento
            End If

        Catch Ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + Ex.Message)
        End Try
    End Function

    '32-00.00 INDEMNIZACION
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Computes indemnity 32. Outside F05, a captured 32 uses Cap1 days at SueldoDiario, else
        ' Cap2, else Cap3, as an amount. Uncaptured, it takes the first non-zero of
        ' AntiguedadMonto, IndemnizacionMeses at 30 days each, IndeminizacionDias or
        ' AntiguedadDias, priced at SueldoDiario, with Cap1 holding the day count. F05 settlements
        ' use those fields whether captured or not, priced at 32.Cap3. c_EXENTOS_INDEMNIZACION_
        ' splits exempt and taxable parts later.
        Try
            Dim CONC As CLS_CONCEPTO
            CONC = mCONCEPTOS("32")

            If CONC.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If CONC.Cap1 <> 0 Then
                    CONC.Total = CONC.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf CONC.Cap2 <> 0 Then
                    CONC.Total = CONC.Cap2
                ElseIf CONC.Cap3 <> 0 Then
                    CONC.Total = CONC.Cap3
                Else
                    CONC.Total = 0
                End If
            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ' Cap1 backs the days out of the amount: 36000 at SueldoDiario 400 is 90 days.
                    ' A zero SueldoDiario makes the Double division yield an infinite or NaN Cap1
                    ' rather than an exception.
                    CONC.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    CONC.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' Example: 3 months give Cap1 of 90 days and, at SueldoDiario 400, a total of
                    ' 36000. If every field is zero, 32 keeps its incoming values.
                    CONC.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    CONC.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    CONC.Cap1 = mFINIQUITO.IndeminizacionDias
                    CONC.Total = (mFINIQUITO.IndeminizacionDias) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    CONC.Cap1 = mFINIQUITO.AntiguedadDias
                    CONC.Total = (mFINIQUITO.AntiguedadDias) * mTRABAJADOR.SueldoDiario
                End If
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ' In the F05 path, Cap3 acts as the daily rate: IndeminizacionDias 20 with
                    ' Cap3 500 gives 10000.
                    CONC.Cap1 = mFINIQUITO.AntiguedadMonto / CONC.Cap3
                    CONC.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    CONC.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    CONC.Total = (mFINIQUITO.IndemnizacionMeses * 30) * CONC.Cap3
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    CONC.Cap1 = mFINIQUITO.IndeminizacionDias
                    CONC.Total = (mFINIQUITO.IndeminizacionDias) * CONC.Cap3
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    CONC.Cap1 = mFINIQUITO.AntiguedadDias
                    CONC.Total = (mFINIQUITO.AntiguedadDias) * CONC.Cap3
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + Ex.Message)
        End Try
    End Function

    '32A- INDEMNIZACION 20 DIAS AÑO
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Computes 32A, which is added whole to PGR3 and marked fully taxable;
        ' c_EXENTOS_INDEMNIZACION_ later overwrites its exempt and taxable parts. When captured,
        ' Cap1 and then Cap2 are taken as amounts, not days.
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim SalarioMinimo As Double


            mCON = mCONCEPTOS
            SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


            If mCONCEPTOS("32A").Capturado Then
                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else

                ' The day figure is AntiguedadDias over 365, times years of service in days, which
                ' reduces to AntiguedadDias times Antiguedad. Values of 20 and 5 give 100 days,
                ' and at SueldoDiario 400 a total of 40000.
                mCONCEPTOS("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                mCONCEPTOS("32A").Total = (mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365)) * (mTRABAJADOR.Antiguedad * 365)


            End If

            mCON("PGR3").Total += mCON("32A").Total
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento


        Catch Ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " + Ex.Message)
        End Try
    End Function

    '32B- GRATIF_RETIRO_FIN_
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Gratification 32B is set only when captured, with Cap1 then Cap2 as the amount.
        ' Uncaptured, it keeps its incoming Total. In both cases the Total is added to PGR2 and
        ' marked fully taxable.
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS


            mCON = mCONCEPTOS

            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If

            End If
            mCON("PGR2").Total += mCON("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

        Catch Ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + Ex.Message)
        End Try
    End Function

    '33-00.00 PRIMA_ANTIGUEDAD_
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Computes seniority premium 33 with the daily base capped at twice the minimum daily
        ' wage. When captured, Cap1 is days at that base and Cap2 is an amount. Uncaptured, it is
        ' paid only when Antiguedad is 15 or more, as base times PrimaAntiguedad times Antiguedad,
        ' with Cap1 holding PrimaAntiguedad; below 15 the concept stays as it came in.
        ' c_EXENTOS_INDEMNIZACION_ makes the exempt split later.
        Try
            Dim salMin As Double
            salMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS("33").Capturado Then

                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Example: a minimum wage of 200 caps the base at 400. SueldoDiario 500 uses
                    ' 400, while SueldoDiario 350 uses 350.
                    If mTRABAJADOR.SueldoDiario > salMin * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (salMin * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else

                If mTRABAJADOR.Antiguedad >= 15 Then
                    If mTRABAJADOR.SueldoDiario > salMin * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: base 400, PrimaAntiguedad 12 and Antiguedad 16 give 400 times
                        ' 12 times 16, or 76800.
                        mCONCEPTOS("33").Total = (salMin * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                    End If
                End If

            End If


        Catch Ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes punctuality prize 40, which is fully taxable. Captured amounts take Cap1, then
    ''' Cap2, then Cap3. Otherwise, worked days are DVIG, DPEND, DIASC and SEPD minus the incapacity
    ''' and absence day concepts. The prize is SalarioMinimoDf times those days times a parameter
    ''' rate, chosen by whether CategoriaFactor is C. Example: minimum wage 200, 15 days and a rate
    ''' of 0.1 give 300.
    ''' </summary>
    Public Function p_40_PremioPuntualidad_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim MontoMax, ValorDiaTope, SalarioMinimo, SalarioQuincenal, DiasTrabajados, MontoQuincenal As Double
            Dim CONC As CLS_CONCEPTO
            MontoMax = 1.16
            SalarioMinimo = gPARAMS02.SalarioMinimoDf
            CONC = mCONCEPTOS("40")

            'Falta definir el monto del salario minimo...
            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                ValorDiaTope = gPARAMS02.PremioPuntualidadCp
            Else
                ValorDiaTope = gPARAMS02.PremioPuntualidadSp
            End If

            If CONC.Capturado Then
                If CONC.Cap1 <> 0 Then
                    CONC.Total = CONC.Cap1
                ElseIf CONC.Cap2 <> 0 Then
                    CONC.Total = CONC.Cap2
                ElseIf CONC.Cap3 <> 0 Then
                    CONC.Total = CONC.Cap3
                Else
                    CONC.Total = 0
                End If
            Else

                ' Every day concept read here is expected to be set already, which the day-count
                ' steps at the start of ProcesarCalculoFiniquito provide.
                DiasTrabajados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("SEPD").Total
                DiasTrabajados -= mCONCEPTOS("DINCAP").Total
                DiasTrabajados -= mCONCEPTOS("DIASF").Total
                DiasTrabajados -= mCONCEPTOS("DIASJ").Total
                DiasTrabajados -= mCONCEPTOS("DIASM").Total
                DiasTrabajados -= mCONCEPTOS("DIAST").Total
                DiasTrabajados -= mCONCEPTOS("DIASP").Total
                DiasTrabajados -= mCONCEPTOS("DIASR").Total
                DiasTrabajados -= mCONCEPTOS("DIASS").Total
                DiasTrabajados -= mCONCEPTOS("DIASX").Total

                MontoQuincenal = SalarioMinimo * DiasTrabajados

                CONC.Total = (MontoQuincenal * ValorDiaTope)
                ' Any positive sum of DIASF and DIASS cancels the computed prize.
                If mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASS").Total > 0 Then CONC.Total = 0

            End If

            CONC.Exento = 0
            CONC.Gravado = CONC.Total - CONC.Exento

        Catch Ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad_fin : " + Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the worker savings-fund payout 44 as fully exempt and records the exempt amount in
    ''' EX44. When captured, Cap1, then Cap2, then Cap3 is the amount. Otherwise, the saldo 54
    ''' balance, when that entry exists, plus this run's concept 42 forms both Total and Exento.
    ''' Without saldo 54, concept 42 is added onto the incoming Total and Exento.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim conc44 As CLS_CONCEPTO
            conc44 = mCONCEPTOS("44")
            If conc44.Capturado Then
                If conc44.Cap1 <> 0 Then
                    conc44.Total = conc44.Cap1
                ElseIf conc44.Cap2 <> 0 Then
                    conc44.Total = conc44.Cap2
                ElseIf conc44.Cap3 <> 0 Then
                    conc44.Total = conc44.Cap3
                Else
                    conc44.Total = 0
                End If
                conc44.Exento = conc44.Total
                mCONCEPTOS("EX44").Total = conc44.Exento
            Else
                ' Example: saldo 54 of 5000 and a 42 of 300 give 44.Total and Exento of 5300, and
                ' EX44 of 5300. EX44 is assigned here, not added to, so this runs before the
                ' company part.
                If Not mSALDOS("54") Is Nothing Then
                    conc44.Total = mSALDOS("54").Saldo
                    conc44.Exento = mSALDOS("54").Saldo
                End If
                conc44.Total += mCONCEPTOS("42").Total
                conc44.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total = conc44.Exento
            End If


        Catch Ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company savings-fund payout 44A follows the same pattern with saldo 54A and also adds
    ''' concept 42. Its uncaptured branch adds to EX44, so after
    ''' p_44_LiquidacionFondoAhorroTrabajador EX44 holds both parts, for example 5300 plus 5300, or
    ''' 10600. The captured branch instead replaces EX44 with the 44A amount alone.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim conc44A As CLS_CONCEPTO
            conc44A = mCONCEPTOS("44A")
            If conc44A.Capturado Then
                If conc44A.Cap1 <> 0 Then
                    conc44A.Total = conc44A.Cap1
                ElseIf conc44A.Cap2 <> 0 Then
                    conc44A.Total = conc44A.Cap2
                ElseIf conc44A.Cap3 <> 0 Then
                    conc44A.Total = conc44A.Cap3
                Else
                    conc44A.Total = 0
                End If

                conc44A.Exento = conc44A.Total
                mCONCEPTOS("EX44").Total = conc44A.Exento
            Else

                If Not mSALDOS("54A") Is Nothing Then
                    conc44A.Total = mSALDOS("54A").Saldo
                    conc44A.Exento = mSALDOS("54A").Saldo
                End If

                conc44A.Total += mCONCEPTOS("42").Total
                conc44A.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total += conc44A.Exento
            End If

        Catch Ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + Ex.Message)
        End Try
    End Function

    '45 VALES_DESPENSA
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes grocery vouchers 45 as a fully taxable perception, capped at a monthly amount
        ' based on SalarioMinimoZona and prorated to worked days. Worked days are DVIG, DFXV,
        ' DPEND and DIASC minus the absence and incapacity day concepts. A captured 45 takes Cap1
        ' without the cap. In both branches EX49 and 49.Exento are set to zero, EXEN gains zero,
        ' and all of 45 goes to PGR1. mTRAB is declared before Try so the Catch message can use
        ' the worker's Clave.
        Dim mTRAB As CLS_TRABAJADORc
        Try
            Dim DiasTrabajados, ValorDiaTope, DiasQuincena, exento, MontoQuincenal, SalarioMinimoQuincenal As Double
            Dim InicioQuincena As Date
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO

            Dim MontoMax As Double
            mPER = mPERIODO
            mTRAB = mTRABAJADOR
            mCON = mCONCEPTOS
            MontoMax = 1.16

            DiasTrabajados = mCON("DVIG").Total + mCON("DFXV").Total + mCON("DPEND").Total + mCON("DIASC").Total
            DiasTrabajados -= mCON("DINCAP").Total
            DiasTrabajados -= mCON("DIASF").Total
            DiasTrabajados -= mCON("DIASJ").Total
            DiasTrabajados -= mCON("DIASM").Total
            DiasTrabajados -= mCON("DIAST").Total
            DiasTrabajados -= mCON("DIASP").Total
            DiasTrabajados -= mCON("DIASR").Total
            DiasTrabajados -= mCON("DIASS").Total
            DiasTrabajados -= mCON("DIASX").Total
            'Fin del periodo
            DiasQuincena = System.DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            'Buscar el salario minimo zona
            SalarioMinimoQuincenal = gPARAMS02.SalarioMinimoZona * 30.4
            ' The rounding used throughout is this: a fraction above 0.5 rounds up, and 0.5 or
            ' less is truncated. SalarioMinimoZona 200 times 30.4 gives exactly 6080; 6080.5 would
            ' stay 6080, and 6080.6 would become 6081. Decimal.Truncate converts the Double to
            ' Decimal for this.
            If SalarioMinimoQuincenal - Decimal.Truncate(SalarioMinimoQuincenal) > 0.5 Then
                SalarioMinimoQuincenal = Decimal.Truncate(SalarioMinimoQuincenal) + 1
            Else
                SalarioMinimoQuincenal = Decimal.Truncate(SalarioMinimoQuincenal)
            End If
            ' The monthly cap is prorated by the days in the month of FechaInicial. 6080 over 30
            ' days, times 15 worked days, is 3040, which is then rounded the same way.
            SalarioMinimoQuincenal = SalarioMinimoQuincenal / DiasQuincena * DiasTrabajados
            'redondeo


            If SalarioMinimoQuincenal - Decimal.Truncate(SalarioMinimoQuincenal) > 0.5 Then
                SalarioMinimoQuincenal = Decimal.Truncate(SalarioMinimoQuincenal) + 1
            Else
                SalarioMinimoQuincenal = Decimal.Truncate(SalarioMinimoQuincenal)
            End If

            If mCON("45").Capturado Then
                mCON("45").Total = mCON("45").Cap1
                exento = 0
                mCON("45").Exento = exento
                mCON("45").Gravado = mCON("45").Total - exento
                mCON("EX49").Total = exento
                mCON("EXEN").Total += mCON("EX49").Total
                mCON("PGR1").Total += (mCON("45").Total - mCON("EX49").Total)
                mCON("49").Exento = exento
                mCON("49").Gravado = mCON("49").Total - mCON("49").Exento
            Else
                MontoQuincenal = 0
                mCON("45").Total = 0
                ValorDiaTope = 0
                ' The rate parameter is chosen by the first letter of TipoTrabajador, with S
                ' selecting ValesDespensaSp.
                If Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ValorDiaTope = gPARAMS02.ValesDespensaSp
                Else
                    ValorDiaTope = gPARAMS02.ValesDespensaCp
                End If
                ' Example: SueldoDiario 400, 15 days and a rate of 0.1 give 600, under the 3040
                ' cap. At SueldoDiario 4000, the 6000 result is cut to 3040.
                MontoQuincenal = mTRAB.SueldoDiario * DiasTrabajados * ValorDiaTope

                If MontoQuincenal - Decimal.Truncate(MontoQuincenal) > 0.5 Then
                    MontoQuincenal = Decimal.Truncate(MontoQuincenal) + 1
                Else
                    MontoQuincenal = Decimal.Truncate(MontoQuincenal)
                End If

                If MontoQuincenal > SalarioMinimoQuincenal Then
                    MontoQuincenal = SalarioMinimoQuincenal
                End If

                mCON("45").Total = MontoQuincenal
                exento = 0
                mCON("45").Exento = exento
                mCON("45").Gravado = mCON("45").Total - exento
                mCON("EX49").Total = exento
                mCON("EXEN").Total += mCON("EX49").Total
                mCON("PGR1").Total += (mCON("45").Total - mCON("EX49").Total)
                mCON("49").Exento = exento
                mCON("49").Gravado = mCON("49").Total - mCON("49").Exento
            End If
        Catch Ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRAB.Clave.Trim & "): " + Ex.Message)
        End Try
    End Function

    '49Y LiquidaciónCajaAhorro
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Cash-box payout 49Y, when captured, takes Cap1, then Cap2, then Cap3, with all zero
        ' giving 0. No exempt or taxable split is made and no accumulator is touched here.
        Try
            Dim conc49Y As CLS_CONCEPTO
            Dim mCON As CLS_COLLECTION_CONCEPTOS

            conc49Y = mCONCEPTOS("49Y")
            mCON = mCONCEPTOS

            If conc49Y.Capturado Then
                If conc49Y.Cap1 <> 0 Then
                    conc49Y.Total = conc49Y.Cap1
                ElseIf conc49Y.Cap2 <> 0 Then
                    conc49Y.Total = conc49Y.Cap2
                ElseIf conc49Y.Cap3 <> 0 Then
                    conc49Y.Total = conc49Y.Cap3
                Else
                    conc49Y.Total = 0
                End If
            Else

                ' Not captured: the amount comes from saldo 64, taken only when a saldo 64
                ' entry exists.
                If Not mSALDOS("64") Is Nothing Then
                    conc49Y.Total = mSALDOS("64").Saldo
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + Ex.Message)
        End Try
    End Function

    'CAJA DE AHORRO = INTERESES GANADOS.
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Cash-box interest 49Z is set only when captured, with the same Cap1, Cap2, Cap3
        ' precedence. Uncaptured, it keeps its incoming Total.
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim conc49Z As CLS_CONCEPTO
            conc49Z = mCONCEPTOS("49Z")
            mCON = mCONCEPTOS

            If conc49Z.Capturado Then
                If conc49Z.Cap1 <> 0 Then
                    conc49Z.Total = conc49Z.Cap1
                ElseIf conc49Z.Cap2 <> 0 Then
                    conc49Z.Total = conc49Z.Cap2
                ElseIf conc49Z.Cap3 <> 0 Then
                    conc49Z.Total = conc49Z.Cap3
                Else
                    conc49Z.Total = 0
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + Ex.Message)
        End Try
    End Function

    '51-00.00 ISPT_FIN_
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes settlement income tax by projecting the run's taxable income to a full month,
        ' using DVIG, DVAC and DPEND as the run's days. The tax from table 113 is the amount over
        ' LimiteInferior at the Excedente percent, plus CuotaFija. That tax and table 115's
        ' CuotaFija are scaled back by days over DiasProyecta into IMP1 and CRED. Their difference
        ' lands in 51 when positive, or in 51A otherwise.
        Try

            Dim limInf, limSup, cliInf, cliSup, cuotaFija, excedente, baseGrav, cuotaFijaSub, cuotaFijaCred As Double

            Dim dia As Double
            Dim diasProyecta As Double
            Dim AcumAnualPgr1, PgrFin, PgrMensual, ImpAcumMensual, DiasAcumMensual, DiasAcumAnual As Double
            Dim mPER As CLS_PERIODO
            Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR
            Dim mCON, mANU As CLS_COLLECTION_CONCEPTOS
            Dim tabImp, tabSub, tabCred As CLS_TABLAS_IMPUESTOS
            Dim tasa, PerGravada, porcSub As Double

            mPER = mPERIODO
            mCON = mCONCEPTOS
            mANU = mANUALES
            diasProyecta = gPARAMS02.DiasProyecta

            'Se tomara como la base el total de dias pendientes de pago
            'Se agregan los dias compensados

            DiasAcumMensual = mCON("DVIG").Total + mCON("DVAC").Total + mCON("DPEND").Total
            DiasAcumAnual = mANU("DVIG").AcumuladoMensual + mANU("DVAC").AcumuladoMensual + mANU("DPEND").AcumuladoMensual

            dia = DiasAcumMensual + DiasAcumAnual

            ' At month-end the base is the month's accumulated PGR1 plus this run's PGR1.
            ' Otherwise it is this run's PGR1 per day times DiasProyecta.
            If mPER.IsMesFin Then
                PgrMensual = mANU("PGR1").AcumuladoMensual + mCON("PGR1").Total
            Else
                If DiasAcumMensual > 0 Then
                    ' Example: a PGR1 of 3000 over 10 days with DiasProyecta 30 projects to 9000.
                    ' With no days, the base and the tax are zero.
                    PgrMensual = (mCON("PGR1").Total / DiasAcumMensual) * diasProyecta
                Else
                    PgrMensual = 0
                End If
            End If


            ' A non-zero PGR1 Cap1, Cap2 or Cap3 replaces PGR1 and re-projects by days, even at
            ' month-end. The Capturado flag is not consulted.
            If mCON("PGR1").Cap1 <> 0 Then
                mCON("PGR1").Total = mCON("PGR1").Cap1
                PgrMensual = IIf(DiasAcumMensual > 0, (mCON("PGR1").Total / DiasAcumMensual) * diasProyecta, 0)
            ElseIf mCON("PGR1").Cap2 <> 0 Then
                mCON("PGR1").Total = mCON("PGR1").Cap2
                PgrMensual = IIf(DiasAcumMensual > 0, (mCON("PGR1").Total / DiasAcumMensual) * diasProyecta, 0)
            ElseIf mCON("PGR1").Cap3 <> 0 Then
                mCON("PGR1").Total = mCON("PGR1").Cap3
                PgrMensual = IIf(DiasAcumMensual > 0, (mCON("PGR1").Total / DiasAcumMensual) * diasProyecta, 0)

            End If

            tabImp = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PgrMensual)
            tabSub = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PgrMensual)
            tabCred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PgrMensual)


            cliSup = tabImp.LimiteInferior
            cuotaFija = tabImp.CuotaFija
            tasa = tabImp.Excedente / 100

            ' Example: a base of 9000 in a row with LimiteInferior 8000, Excedente 20 and
            ' CuotaFija 500 gives 200 plus 500, or 700 for the month. IMP1 is then 700 over 30,
            ' times 10, about 233.33.
            excedente = (PgrMensual - cliSup) * tasa
            ImpAcumMensual = (excedente + cuotaFija)


            mCON("IMP1").Total = ImpAcumMensual / diasProyecta * DiasAcumMensual
            If mCON("IMP1").Capturado Then
                If mCON("IMP1").Cap1 <> 0 Then
                    mCON("IMP1").Total = mCON("IMP1").Cap1
                ElseIf mCON("IMP1").Cap2 <> 0 Then
                    mCON("IMP1").Total = mCON("IMP1").Cap2
                ElseIf mCON("IMP1").Cap3 <> 0 Then
                    mCON("IMP1").Total = mCON("IMP1").Cap3
                End If
            End If

            'poner ceros
            mCON("SUBS").Total = 0
            cuotaFijaCred = tabCred.CuotaFija
            ' SUBS is zeroed, and the credit is prorated like the tax. A non-zero CRED Cap
            ' overrides it even when CRED is not flagged Capturado.
            mCON("CRED").Total = cuotaFijaCred / diasProyecta * DiasAcumMensual
            If mCON("CRED").Cap1 <> 0 Then
                mCON("CRED").Total = mCON("CRED").Cap1
            ElseIf mCON("CRED").Cap2 <> 0 Then
                mCON("CRED").Total = mCON("CRED").Cap2
            ElseIf mCON("CRED").Cap3 <> 0 Then
                mCON("CRED").Total = mCON("CRED").Cap3
            End If

            baseGrav = mCON("IMP1").Total - (mCON("SUBS").Total + mCON("CRED").Total)

            ' A positive balance is tax due in 51; otherwise the negative balance goes to 51A and
            ' 51 is 0. Example: IMP1 233.33 and CRED 100 give a 51 of 133.33.
            If baseGrav > 0 Then
                mCON("51").Total = baseGrav
                mCON("51A").Total = 0
            Else
                mCON("51").Total = 0
                mCON("51A").Total = baseGrav
            End If

            If mCON("51").Capturado Then
                If mCON("51").Cap1 <> 0 Then
                    mCON("51").Total = mCON("51").Cap1
                ElseIf mCON("51").Cap2 <> 0 Then
                    mCON("51").Total = mCON("51").Cap2
                ElseIf mCON("51").Cap3 <> 0 Then
                    mCON("51").Total = mCON("51").Cap3
                End If
            End If

            ' 51A takes a non-zero Cap regardless of its Capturado flag, while 51 above needs the
            ' flag.
            If mCON("51A").Cap1 <> 0 Then
                mCON("51A").Total = mCON("51A").Cap1
            ElseIf mCON("51A").Cap2 <> 0 Then
                mCON("51A").Total = mCON("51A").Cap2
            ElseIf mCON("51A").Cap3 <> 0 Then
                mCON("51A").Total = mCON("51A").Cap3
            End If

        Catch Ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " + Ex.Message)
        End Try
    End Function

    '51-00.00 ISPT_ProyectaSUBSMen_FIN_
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN( _
      ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes settlement income tax on the month as a whole rather than by projection. The
        ' base is this run's PGR1 plus the month's accumulated PGR1, or PGR1.Cap1 when captured.
        ' The monthly tax from table 113 and the credit from table 115 each have the month's
        ' accumulated amounts subtracted, so IMP1 and CRED hold only this run's remainder. A
        ' negative balance is not paid out, and captured 51, 51A, IMP1 and CRED override at the
        ' end.
        Try


            Dim limInf, cliInf, cliSup, cuotaFija, excedente, baseGrav, cuotaFijaSub, cuotaFijaCred As Double
            Dim dia As Integer
            Dim PgrAux, PgrFiniquito, PgrMensual, ImpAcumMensual, CredMensual, SubsMensual As Double
            Dim mPER As CLS_PERIODO
            Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR
            Dim mCON, mANU As CLS_COLLECTION_CONCEPTOS

            mPER = mPERIODO
            mCON = mCONCEPTOS
            mANU = mANUALES

            Dim tabImp, tabSub, tabCred As CLS_TABLAS_IMPUESTOS
            Dim tasa, PerGravada, porcSub As Double

            'Se tomara como la base el total de dias pendientes de pago


            'Proyección de meses
            dia = mPER.SecuenciasMes - mPER.SecuenciaActual + 1
            If dia <= 0 Then
                dia = 1
            End If


            If mCON("PGR1").Capturado Then
                mCON("PGR1").Total = mCON("PGR1").Cap1
                PgrFiniquito = mCON("PGR1").Total
            Else
                ' Example: a PGR1 of 5000 in this run and 4000 already accumulated give a base of
                ' 9000.
                PgrFiniquito = mCON("PGR1").Total + mANU("PGR1").AcumuladoMensual
            End If

            tabImp = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PgrFiniquito)
            tabSub = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PgrFiniquito)
            tabCred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PgrFiniquito)


            If mCON("IMP1").Capturado Then
                'Apuntar lo capturado
                mCON("IMP1").Total = mCON("IMP1").Cap1
            Else
                cliSup = tabImp.LimiteInferior
                cuotaFija = tabImp.CuotaFija
                tasa = tabImp.Excedente / 100
                excedente = (PgrFiniquito - cliSup) * tasa
                ImpAcumMensual = (excedente + cuotaFija)
                ' Example: a monthly tax of 700 with 300 already accumulated in IMP1 leaves an
                ' IMP1 of 400.
                mCON("IMP1").Total = ImpAcumMensual - mANU("IMP1").AcumuladoMensual

            End If

            If mCON("CRED").Capturado Then
                'Apuntar lo capturado
                mCON("CRED").Total = mCON("CRED").Cap1
            Else

                cuotaFijaCred = tabCred.CuotaFija
                ' Example: a credit row CuotaFija of 250 with 100 accumulated leaves CRED at 150,
                ' so 51 becomes 250 when IMP1 is 400.
                mCON("CRED").Total = cuotaFijaCred - mANU("CRED").AcumuladoMensual

            End If


            baseGrav = mCON("IMP1").Total - mCON("CRED").Total
            If baseGrav > 0 Then
                mCON("51").Total = baseGrav
                mCON("51A").Total = 0
            Else
                mCON("51").Total = 0
                mCON("51A").Total = baseGrav
            End If

            ' When the credit exceeds the tax, for example IMP1 400 and CRED 500 giving 51A of
            ' -100, the difference is dropped. 51 and 51A become 0, and CRED is lowered to 400 so
            ' the two cancel.
            If mCON("51A").Total <> 0 Then
                mCON("51").Total = 0
                mCON("51A").Total = 0
                mCON("CRED").Total = mCON("IMP1").Total

            End If

            ' Captured values are applied last. If both 51 and 51A are captured, the 51A block
            ' runs second, so 51 ends at 0 and 51A at its Cap1.
            If mCON("51").Capturado Then
                'Apuntar lo capturado
                mCON("51").Total = mCON("51").Cap1
                mCON("51A").Total = 0
            End If

            If mCON("51A").Capturado Then
                'Apuntar lo capturado
                mCON("51A").Total = mCON("51A").Cap1
                mCON("51").Total = 0
            End If


            ' IMP1 and CRED captures are applied again here because the zeroing step above may
            ' have overwritten CRED.
            If mCON("IMP1").Capturado Then
                mCON("IMP1").Total = mCON("IMP1").Cap1

            End If


            If mCON("CRED").Capturado Then
                'Apuntar lo capturado
                mCON("CRED").Total = mCON("CRED").Cap1

            End If

        Catch Ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " + Ex.Message)
        End Try
    End Function

    '52 IMSS FIN
    Public Function d_52_Imss_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes the worker's social security quota 52. A captured 52 takes Cap1. Uncaptured, a
        ' SueldoDiario at or below SalarioMinimoDf gives 0. Otherwise percentages come from the
        ' latest dbPORCIMSS row dated on or before the period start. Five components are summed,
        ' each a daily base times its percent times a day count: one on SueldoIntegrado above
        ' three minimum wages, two on SueldoIntegrado directly, and two on SueldoIntegrado capped
        ' at a multiple of the minimum wage taken from that row.
        Try
            Dim salarioMinimo, salarioMinimoFecha, diasImss, diasAus, diasAusentismos As Double
            Dim diasMesComp, diasPpq_Laborados, nominaNormal, diasMesAus, diasMesTot, importeTAtemp, pension As Double
            Dim mANU, mCON As CLS_COLLECTION_CONCEPTOS
            Dim conc52 As CLS_CONCEPTO
            Dim mPER As CLS_PERIODO
            Dim mTRAB As CLS_TRABAJADORc
            Dim diasExc As Double
            Dim DiasMes As Double
            mCON = mCONCEPTOS
            mPER = mPERIODO
            mTRAB = mTRABAJADOR
            mANU = mANUALES

            salarioMinimo = gPARAMS02.SalarioMinimoDf
            salarioMinimoFecha = GetSalarioMinimo_(mTRAB, mPER)

            DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            diasExc = mANUALES("DAUS").AcumuladoMensual - mANUALES("DIASP").AcumuladoMensual
            diasExc -= mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual

            If diasAus >= 7 Then
                diasExc = diasExc - 7
            Else
                diasExc = 0
            End If

            diasAusentismos = mCONCEPTOS("DAUS").Total
            diasImss = diasExc + diasAusentismos
            diasImss = IIf(diasImss < 0, 0, diasImss)

            'TOTAL DE DIAS LABORADOS POR el trabajador
            diasPpq_Laborados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total + mCONCEPTOS("DPXP").Total

            pension = 0

            If DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                pension = 1
            End If

            conc52 = mCONCEPTOS("52")

            'se le quitan los factores de incapacidades al desglose
            diasMesComp = diasPpq_Laborados - (mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total)
            ' The first three components use worked days minus the incapacity concepts DINCAP,
            ' DIASM and DIAST, and the last two also subtract DAUS. Example: 15 worked days, 2
            ' DINCAP and 1 DAUS give 13 and 12.
            diasMesAus = diasPpq_Laborados - (mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total)
            importeTAtemp = diasPpq_Laborados - (mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total)
            diasMesTot = diasPpq_Laborados - diasAusentismos - (mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total)
            nominaNormal = diasPpq_Laborados - diasAusentismos - (mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total)

            If conc52.Capturado Then
                conc52.Total = conc52.Cap1
            Else
                If mTRAB.SueldoDiario <= salarioMinimo Then
                    mCON("52").Total = 0
                Else
                    Dim aguinExento, salarioparatablas, pxv As Double
                    Dim por1a, por1ap, por2a, por2ap, por3a As Double
                    Dim por3ap, por4a As Integer
                    Dim diasPpq, diasIncap, diasFalta As Double
                    Dim ts, dst, cds, imssenfMaTo5, ivst As Double

                    aguinExento = (mCON("DVAC").Total * mCON("21").Total + mCON("30").Total) / 365
                    pxv = (mCON("10").Total + mCON("19").Total + mCON("18").Total + mCON("17").Total + mCON("45").Total) / (diasPpq_Laborados)

                    salarioparatablas = mTRAB.SueldoIntegrado

                    Dim dr_tablas As DataRow()
                    'Tomar los datos del periodo ya que estos pueden cambiar anualmente
                    dr_tablas = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPER.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    ' Rows are sorted by FECHA in descending order, so the first match is the most
                    ' recent rate set in force at the period start. With no matching row every
                    ' percent stays 0, and 52 comes out 0.
                    If dr_tablas.Length > 0 Then
                        Dim Row As DataRow

                        Row = dr_tablas(0)

                        por1a = IIf(Not IsDBNull(Row("cpt")), Row("cpt"), 0)
                        por1ap = IIf(Not IsDBNull(Row("pdt")), Row("pdt"), 0)
                        por2a = IIf(Not IsDBNull(Row("crpt")), Row("crpt"), 0)
                        por2ap = IIf(Not IsDBNull(Row("ivt")), Row("ivt"), 0)
                        por3a = IIf(Not IsDBNull(Row("cvt")), Row("cvt"), 0)
                        por3ap = IIf(Not IsDBNull(Row("cvst")), Row("cvst"), 0)
                        por4a = IIf(Not IsDBNull(Row("ivst")), Row("ivst"), 0)

                    End If

                    diasPpq = mCON("DVIG").Total + mCON("DPEND").Total + mCON("DIASC").Total + mCON("SEPD").Total + pension + mCON("DFXV").Total
                    diasIncap = mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total
                    If mPER.Categoria = "QUINCENAL" And diasIncap >= 15 Then diasPpq -= pension
                    diasFalta = mCON("DAUS").Total - diasIncap
                    diasPpq = IIf(diasPpq <= 0, 0, diasPpq)
                    diasIncap = IIf(diasIncap <= 0, 0, diasIncap)
                    diasFalta = IIf(diasFalta <= 0, 0, diasFalta)
                    If diasPpq < diasIncap + diasFalta Then diasIncap = 0

                    ' Example: SueldoIntegrado 800, minimum wage 200, a percent of 1.1 and 13 days
                    ' give 200 times 0.011 times 13, or 28.6. A SueldoIntegrado under three
                    ' minimum wages makes this negative, so it is floored at 0.
                    ts = (salarioparatablas - salarioMinimo * 3) * (por1a / 100) * diasMesComp
                    If ts < 0 Then
                        ts = 0
                    End If

                    dst = salarioparatablas * (por1ap / 100) * diasMesAus
                    cds = salarioparatablas * (por2a / 100) * importeTAtemp

                    ' The base is capped at por4a minimum wages. With por4a 25 and a minimum wage
                    ' of 200, any SueldoIntegrado of 5000 or more is charged as 5000.
                    If mTRAB.SueldoIntegrado >= por4a * salarioMinimo Then
                        imssenfMaTo5 = salarioMinimo * por4a * (por2ap / 100) * diasMesTot
                    Else
                        imssenfMaTo5 = mTRAB.SueldoIntegrado * (por2ap / 100) * diasMesTot
                    End If

                    If mTRAB.SueldoIntegrado >= por3ap * salarioMinimo Then
                        ivst = salarioMinimo * por3ap * (por3a / 100) * nominaNormal
                    Else
                        ivst = mTRAB.SueldoIntegrado * (por3a / 100) * nominaNormal
                    End If

                    If ts < 0 Then
                        ts = 0
                    End If

                    mCON("52").Total = ts + dst + cds + imssenfMaTo5 + ivst
                    ' 52A is cleared whenever 52 is computed.
                    mCON("52A").Total = 0

                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("d_52_Imss_fin : " + Ex.Message)
        End Try
    End Function

    '53 VALES_DESPENSA
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Deduction 53 takes Cap1 when captured; otherwise it mirrors the 45.Total left by
        ' p_45_ValesDespensa_FIN, so it depends on that step having run first.
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS

            mCON = mCONCEPTOS
            If mCON("53").Capturado Then
                mCON("53").Total = mCON("53").Cap1
            Else
                mCON("53").Total = mCON("45").Total
            End If

        Catch Ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + Ex.Message)
        End Try
    End Function

    '54B DEVOLUCION FONDO DE AHORRO TRABAJADOR
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Savings-fund refund 54B, when captured, takes Cap1, then Cap2, then Cap3. Otherwise,
        ' when saldo 54 exists, the refund is saldo 54 plus saldo 54A plus twice concept 42, less
        ' what 54B has already refunded this year. Example: 5000 plus 5000 plus 600, less 2000, is
        ' 8600. Saldo 54A is read without a Nothing check, so a worker with a 54 entry but no 54A
        ' entry ends in the Catch with 54B unchanged.
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim acumulado54B As Double
            Dim conc54B As CLS_CONCEPTO

            acumulado54B = mANUALES("54B").AcumuladoAnual
            conc54B = mCONCEPTOS("54B")
            mCON = mCONCEPTOS

            If conc54B.Capturado Then
                If conc54B.Cap1 <> 0 Then
                    conc54B.Total = conc54B.Cap1
                ElseIf conc54B.Cap2 <> 0 Then
                    conc54B.Total = conc54B.Cap2
                ElseIf conc54B.Cap3 <> 0 Then
                    conc54B.Total = conc54B.Cap3
                Else
                    conc54B.Total = 0
                End If
            Else
                If Not mSALDOS("54") Is Nothing Then
                    conc54B.Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + mCON("42").Total * 2 - acumulado54B
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + Ex.Message)
        End Try
    End Function

    '56-00.00 CreditoInfonavit
    Public Overloads Function d_56_CreditoInfonavit_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes Infonavit credit deduction 56. When captured, it takes Cap1, then Cap2, then
        ' Cap3. Uncaptured, a Tipo_mov_infonavit of 1 gives 0, and only TipoCredito 1 to 4 is
        ' computed; other types leave 56 as it came in. The days charged depend on
        ' InfonavitProporcional. The amount depends on the credit type: a percent of
        ' SueldoIntegrado, a fixed monthly value spread over DiasTopeInfonavit, or a multiple of
        ' SalarioMinimoDf spread over the period's Dias_Bim.
        Try
            Dim diasTrab, dias_mes, SalarioMinimo As Double
            Dim CONC As CLS_CONCEPTO
            Dim descuentoPorcen As Double = 0
            Dim dtDesVUms() As DataRow
            Dim PAMD As Double
            Dim mPER As CLS_PERIODO
            Dim mANU As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc

            mPER = mPERIODO
            mANU = mANUALES
            mTRAB = mTRABAJADOR

            dias_mes = System.DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month)

            CONC = mCONCEPTOS("56")

            If CONC.Capturado Then
                If CONC.Cap1 <> 0 Then
                    CONC.Total = CONC.Cap1
                ElseIf CONC.Cap2 <> 0 Then
                    CONC.Total = CONC.Cap2
                ElseIf CONC.Cap3 <> 0 Then
                    CONC.Total = CONC.Cap3
                Else
                    CONC.Total = 0
                End If
            Else

                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        'Dias proporcionales cuando no se pagan topados
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional days are DiasCalculoInfonavit plus DFXV and SEPD, less
                            ' each faltas row of types F, O, P, R, S and each incapacity row of
                            ' types I, M, T dated from FechaIniciaCredito to the period end,
                            ' floored at 0. Example: 30 days less 4 faltas and 2 incapacities
                            ' gives 24.
                            diasTrab = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS("DFXV").Total + mCONCEPTOS("SEPD").Total

                            ' Single quotes in the Clave are doubled so the key stays inside the
                            ' filter's string literal.
                            Dim claveFiltro As String = mTRAB.Clave.Trim.Replace("'", "''")
                            Dim mSeleccionP() As DataRow = MOD_TABLAS.gdtFALTAS.Select("(cve146='" & claveFiltro & "') and (fha194>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))")
                            Dim NumFaltas As Integer = mSeleccionP.Length
                            Dim mSeleccionI() As DataRow = MOD_TABLAS.gdtINCAPACIDADES.Select("(CLAVE_TRABAJADOR='" & claveFiltro & "') and (FECHA>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))")
                            Dim NumIncap As Integer = mSeleccionI.Length
                            NumFaltas = NumFaltas + NumIncap
                            diasTrab = diasTrab - NumFaltas
                            If diasTrab <= 0 Then
                                diasTrab = 0
                            End If
                        Else
                            ' Non-proportional days are DVIG, DIASC, DPEND, SEPD and DFXV less
                            ' DAUS and DINCAP. This value is not floored.
                            diasTrab = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total
                            diasTrab = diasTrab - (mCONCEPTOS("DAUS").Total + mCONCEPTOS("DINCAP").Total)
                        End If


                        'Descuento de infonavit
                        dias_mes = mTRABAJADOR.DiasTopeInfonavit
                        'condición que distingue el cálculo del SM según la fecha de otorgamiento
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then 'si es porcentaje

                            ' Credits granted on or before the cutoff date in this comparison take
                            ' their percent from the discount-table row whose range holds
                            ' SueldoIntegrado in minimum wages. A ValorCredito of 20, 25 or 30
                            ' picks the column, and any other ValorCredito is used as the percent
                            ' itself. With no matching row the percent stays 0, and so does the
                            ' deduction. Later credits use ValorCredito directly.
                            If mTRAB.FechaOtorgamiento <= New Date(1998, 1, 30) Then

                                Dim SM_Gdf_Fecha, Integrado As Double

                                SM_Gdf_Fecha = GetSalarioMinimo_(mTRAB, mPER)
                                ' Example: SueldoIntegrado 600 and a minimum wage of 200 give 3,
                                ' which matches a row whose lower bound is under 3 and whose upper
                                ' bound is 3 or more.
                                Integrado = mTRAB.SueldoIntegrado / SM_Gdf_Fecha
                                dtDesVUms = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " + CStr(Integrado) + " AND Rango_superior >= " + CStr(Integrado))

                                If dtDesVUms.Length > 0 Then

                                    If mTRAB.ValorCredito = 20 Then
                                        descuentoPorcen = CDbl(dtDesVUms(0)("20%"))
                                    ElseIf mTRAB.ValorCredito = 25 Then
                                        descuentoPorcen = CDbl(dtDesVUms(0)("25%"))
                                    ElseIf mTRAB.ValorCredito = 30 Then
                                        descuentoPorcen = CDbl(dtDesVUms(0)("30%"))
                                    Else
                                        descuentoPorcen = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                descuentoPorcen = mTRABAJADOR.ValorCredito
                            End If

                            ' Example: a percent of 20, SueldoIntegrado 500 and 15 days give 1500.
                            CONC.Total = descuentoPorcen * (mTRABAJADOR.SueldoIntegrado * diasTrab) / 100
                            PAMD = mTRABAJADOR.SueldoIntegrado * dias_mes * (descuentoPorcen / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then 'si es cuota fija mensual

                            ' The fixed monthly value is spread over DiasTopeInfonavit: 3000 over
                            ' 30, for 15 days, is 1500. A zero or negative day limit gives 0
                            ' instead of dividing.
                            If dias_mes > 0 Then
                                CONC.Total = (mTRABAJADOR.ValorCredito / dias_mes * diasTrab)
                                PAMD = mTRABAJADOR.ValorCredito
                                PAMD = (PAMD / 30) * dias_mes
                            Else
                                CONC.Total = 0
                                PAMD = 0
                            End If

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then 'en veces smdf
                            SalarioMinimo = gPARAMS02.SalarioMinimoDf
                            ' The minimum-wage multiple is SalarioMinimoDf times ValorCredito
                            ' times 2, over Dias_Bim, per day. Example: 200, 15, 61 days and 15
                            ' charged days give about 1475.41.
                            CONC.Total = SalarioMinimo * mTRABAJADOR.ValorCredito * 2 / mPER.Dias_Bim * diasTrab
                            PAMD = SalarioMinimo * mTRABAJADOR.ValorCredito
                            PAMD = (PAMD / 30) * dias_mes
                        End If

                    End If
                Else
                    CONC.Total = 0
                End If 'tipo_mov_infonavit
            End If
        Catch Ex As Exception
            MessageBox.Show("d_56_CreditoInfonavit_fin : " + Ex.Message)
        End Try
    End Function

    '58C - CUOTA_POR_PORCENTAJE_FIN_
    Public Overloads Function d_58C_CUOTA_POR_PORCENTAJE_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Union quota 58C is reset to 0, then set from Cap1 when captured. Uncaptured, only
        ' workers whose CategoriaFactor is S pay 2 percent of SueldoDiario over DVIG plus SEPD
        ' plus DPEND less DAUS. Example: SueldoDiario 400 and 15 net days give 120, while other
        ' categories keep 0.
        Try
            Dim dias, acum, ddps58 As Double
            Dim mPER As CLS_PERIODO
            Dim mCON, mANU As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            mCON = mCONCEPTOS
            mPER = mPERIODO
            mTRAB = mTRABAJADOR
            mANU = mANUALES

            mCON("58C").Total = 0
            If mCON("58C").Capturado Then
                mCON("58C").Total = mCON("58C").Cap1
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    dias = mCON("DVIG").Total + mCON("SEPD").Total + mCON("DPEND").Total - mCON("DAUS").Total
                    acum = mANU("DVIG").AcumuladoMensual + mANU("SEPD").AcumuladoMensual + mANU("DPEND").AcumuladoMensual - mANU("DAUS").AcumuladoMensual
                    mCON("58C").Total = mTRAB.SueldoDiario * dias * 0.02
                End If

            End If

        Catch Ex As Exception
            MessageBox.Show("d_58C_CUOTA_POR_PORCENTAJE_FIN_ : " + Ex.Message)
        End Try
    End Function

    '21-00.00 PRIMA_SÉPTIMO_DÍA_FIN
    Public Function c_SEPD_SeptimoDia_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' SEPD is reset and takes only a captured Cap1, so uncaptured settlements have 0 SEPD
        ' days. It runs before the perception routines that add SEPD into worked days.
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim SalarioMinimo As Double, SalarioQuincenal As Double
            Dim DiasTrabajados As Integer = 0

            mCON = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            mCON("SEPD").Total = 0

            If mCON("SEPD").Capturado Then
                mCON("SEPD").Total = mCON("SEPD").Cap1
            End If

        Catch Ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia_fin (" & mTRABAJADOR.Clave.Trim & "): " + Ex.Message)
        End Try
    End Function

    '02B-00.00 DiasIncapacidadEGFIN

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim diasIncapEG As Integer 'incapacidad_eg
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim fechaIniIncapEG, fechaFinIncapEG As Date

            Dim dias_capturados As Integer
            Dim mPER As CLS_PERIODO
            Dim mTRAB As CLS_TRABAJADORc

            mTRAB = mTRABAJADOR
            mCON = mCONCEPTOS
            mPER = mPERIODO
            diasIncapEG = 0
            dias_capturados = 0

            If mCON("DINCAP").Capturado Then
                mCON("DINCAP").Total = mCON("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fechaIniIncapEG = mPER.FechaCorteInicial
                        fechaFinIncapEG = mPER.FechaCorteFinal
                    Else
                        fechaIniIncapEG = mPER.FechaInicial
                        fechaFinIncapEG = mPER.FechaFinal
                    End If

                    'Validar si la fecha de inicio del salario es mayor al inicio del periodo.
                    If mTRAB.FechaUltimoMov >= fechaIniIncapEG And mTRAB.FechaUltimoMov <= fechaFinIncapEG Then
                        fechaIniIncapEG = mTRAB.FechaUltimoMov
                    End If

                    ' Each matching row counts as one day, and single quotes in the Clave are
                    ' doubled for the filter literal.
                    Dim mSeleccionFA() As DataRow = gdtFALTAS.Select("(cve146='" & mTRAB.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fechaIniIncapEG, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFinIncapEG, "dd/MM/yyyy") & "') and (tipo ='I')")
                    dias_capturados = mSeleccionFA.Length

                    'Identificar si se topan las incapacidades a 7 dias
                    If Mid(mPER.Categoria.Trim, 1, 1) = "S" And dias_capturados >= 6 Then
                        ' For categories starting with S, a count of 6 or more becomes exactly 7.
                        ' A count of 5 stays 5, and 8 becomes 7.
                        dias_capturados = 7
                    End If

                    mCON("DINCAP").Cap1 = dias_capturados
                    mCON("DINCAP").Total = dias_capturados
                End If
            End If


        Catch Ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + Ex.Message)
        End Try
    End Function

    '01-00.00 DiasTrabajados

    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets worked days DVIG net of DVAC, floored at 0, so DVAC must be set beforehand. A
        ' non-zero Cap1 or the Capturado flag makes Cap1 the value. With PagoConfianza set, a
        ' worker whose TipoTrabajador is not SA, in a month-end period of at least 15 days with
        ' more than 15 DiasTrabajados, is held to 15 less DVAC. Example: DiasTrabajados 16 and
        ' DVAC 3 give 12 in that case and 13 otherwise.
        Try

            'identificar si se va a topar, si es de vacaciones no paga vigencia
            Dim diasLabVacTopada As Integer = 0
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR


            mPER = mPERIODO
            mCON = mCONCEPTOS

            If mCON("DVIG").Cap1 <> 0 Or mCON("DVIG").Capturado Then
                mCON("DVIG").Total = mCON("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    'Para los trabajadores de confianza no se toman en cuenta los dias pagados
                    If mTRAB.TipoTrabajador.Trim <> "SA" And mPER.IsMesFin Then
                        If mPER.Dias >= 15 And mTRAB.DiasTrabajados > 15 Then
                            mCON("DVIG").Total = 15 - mCON("DVAC").Total
                        Else
                            mCON("DVIG").Total = mTRAB.DiasTrabajados - mCON("DVAC").Total
                        End If
                    Else
                        mCON("DVIG").Total = mTRAB.DiasTrabajados - mCON("DVAC").Total
                    End If
                Else
                    mCON("DVIG").Total = mTRAB.DiasTrabajados - mCON("DVAC").Total
                End If
            End If
            If mCON("DVIG").Total < 0 Then
                mCON("DVIG").Total = 0
            End If

        Catch Ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " + Ex.Message)
        End Try
    End Function

    '07-00.00 DiasAusentismos
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Counts absence days DAUS from the worker's GetAusentismos rows of types F, I, O, P, R, S
        ' and PE dated within the period's cut dates, and subtracts them from DVIG, floored at 0.
        ' With no table the count is 0. The subtraction works on DVIG's current value, so DVIG has
        ' to be set before this runs.
        Try
            Dim dsAusentismos As DataTable
            Dim mSalida As CLS_COLLECTION_CONCEPTOS

            Dim dias_na As Integer
            Dim fecha_ini, fecha_fin As Date
            Dim m, a As Integer
            Dim mPER As CLS_PERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR


            mSalida = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPER = mPERIODO

            m = CInt(mPER.FechaCorteFinal.Month.ToString) - 1
            a = mPER.FechaCorteFinal.Year.ToString

            If m <= 0 Then
                m = 12
                a = a - 1
            End If

            fecha_ini = "23/" & m & "/" & a
            fecha_fin = "22/" & mPER.FechaCorteFinal.Month.ToString & "/" & mPER.FechaCorteFinal.Year.ToString


            dsAusentismos = mTRAB.GetAusentismos()
            'Buscar los dias que no laboro
            If Not dsAusentismos Is Nothing Then
                'Buscar dias NA
                Dim consulta As String = "(fecha_ausentismo>=#" & Format(mPER.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPER.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('" & "F" & "','" & "I" & "','" & "O" & "','" & "P" & "','" & "R" & "','" & "S" & "','" & "PE" & "'))"
                Dim seleccion() As DataRow
                seleccion = dsAusentismos.Select(consulta)

                dias_na = seleccion.Length

            End If
            mSalida("DAUS").Total = 0
            mSalida("DAUS").Total = dias_na
            mSalida("DVIG").Total -= mSalida("DAUS").Total
            If mSalida("DVIG").Total < 0 Then
                mSalida("DVIG").Total = 0
            End If

        Catch Ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + Ex.Message)
        End Try
    End Function

    '05 TOTAL_NOMINA
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Rounds the net pay to whole units and books the leftover as REDO in deductions, so PERC
        ' minus DEDU still equals TOTA. Math.Round uses banker's rounding by default, so a net of
        ' 8000.5 rounds to 8000. Example: PERC 10000.40 and DEDU 2000 give 8000.40, TOTA 8000,
        ' REDO 0.40 and DEDU 2000.40. A net of 8000.60 gives 8001, REDO -0.40 and DEDU 1999.60.
        Try
            Dim REDONDEADO, Resto As Double
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS
            mCON("TOTA").Total = mCON("PERC").Total - mCON("DEDU").Total

            REDONDEADO = Math.Round(mCON("TOTA").Total, 0)
            Resto = mCON("TOTA").Total - REDONDEADO
            Resto = Math.Round(Resto, 2)
            mCON("REDO").Total = Resto
            mCON("TOTA").Total = REDONDEADO
            mCON("DEDU").Total += mCON("REDO").Total
        Catch Ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits indemnity concepts 32, 32A and 33 into exempt and taxable parts against one ceiling
    ''' of SalarioMinimoDf times 90 times whole years of service. The ceiling is used up in the
    ''' order 32, 32A, 33. The results go to EX32, EX32A and EX33 and to each concept's Exento and
    ''' Gravado, replacing what earlier routines set. It reads the totals of p_32_Indemnizacion,
    ''' p_32A_INDEMNIZACION_20_DIAS_AÑO_ and p_33_PRIMA_ANTIGUEDAD_, so it runs after them.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim salarioMinimo As Double
            Dim ind_conc32 As Double
            Dim ind_conc32A As Double
            Dim ind_conc33 As Double
            Dim totalIndemnizacion As Double
            Dim EX32 As Double
            Dim EX32A As Double
            Dim EX33 As Double
            Dim antigEntero As Integer

            ' Years are rounded with banker's rounding: 4.6 becomes 5, and 2.5 becomes 2. Zero
            ' years give a zero ceiling, which makes every indemnity fully taxable.
            antigEntero = CInt(Math.Round(mTRABAJADOR.Antiguedad, 0))

            salarioMinimo = gPARAMS02.SalarioMinimoDf

            totalIndemnizacion = (salarioMinimo * 90 * (antigEntero))

            ind_conc32 = mCONCEPTOS("32").Total
            ind_conc32A = mCONCEPTOS("32A").Total
            ind_conc33 = mCONCEPTOS("33").Total

            EX32 = 0
            EX32A = 0
            EX33 = 0

            'aqui va el calculo de los exentos
            If (ind_conc32 + ind_conc32A + ind_conc33) > 0 Then
                ' Example: a minimum wage of 200 and 5 years give a ceiling of 90000. With 32 at
                ' 60000, 32A at 20000 and 33 at 30000, the sum of 110000 exceeds it. EX32 is then
                ' 60000, EX32A 20000 and EX33 the remaining 10000, leaving 20000 of 33 taxable. If
                ' 32 alone is 90000 or more, EX32 takes the whole ceiling and the others stay at
                ' 0.
                If ((ind_conc32 + ind_conc32A + ind_conc33) <= totalIndemnizacion) Then
                    EX32 = ind_conc32
                    EX32A = ind_conc32A
                    EX33 = ind_conc33
                Else
                    If ind_conc32 >= totalIndemnizacion Then
                        EX32 = totalIndemnizacion
                    Else
                        EX32 = ind_conc32
                        If ind_conc32A >= (totalIndemnizacion - EX32) Then
                            EX32A = totalIndemnizacion - EX32
                        Else
                            EX32A = ind_conc32A
                            If ind_conc33 >= (totalIndemnizacion - EX32 - EX32A) Then
                                EX33 = totalIndemnizacion - EX32 - EX32A
                            Else
                                EX33 = ind_conc33
                            End If
                        End If
                    End If
                End If
            Else ' no hay indemnizacion
                EX32 = 0
                EX32A = 0
                EX33 = 0
            End If

            mCONCEPTOS("EX32").Total = EX32
            mCONCEPTOS("EX32A").Total = EX32A
            mCONCEPTOS("EX33").Total = EX33
            mCONCEPTOS("32").Exento = EX32
            mCONCEPTOS("32A").Exento = EX32A
            mCONCEPTOS("33").Exento = EX33

            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento

        Catch Ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + Ex.Message)
        End Try
    End Function




    ''' <summary>
    ''' Runs the whole settlement calculation for one worker on the shared collections, in an order
    ''' where each step finds what it reads already computed. The order is: day counts, perceptions,
    ''' the indemnity exemption split, perception and taxable totals, balances and deductions,
    ''' income tax, social security, remaining deductions, provisions and final totals. LiqPrestamos
    ''' is passed on to fnAplicaSaldoSyDeducciones. Routines that trap their own errors let the
    ''' sequence continue, while an exception reaching the Catch here stops the remaining steps.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try
            With Me

                ' Day counts come first because absences, permits and incapacities feed DAUS, DVAC
                ' and DVIG, which the perception and deduction routines read.
                .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' SEPD is settled before the perceptions that add it into worked days.
                .c_SEPD_SeptimoDia_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS)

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
                .p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Pending days are paid after perceptions 01 to 04A, and 05 is added into PGR1.
                .p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Overtime adds its taxable parts to PGR1 and its exempt parts to EXEN before the
                ' aggregate totals are formed further down.
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                .P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Proportional vacation precedes p_21_PRIMA_VACACIONAL_FIN_, which reads DVAC and
                ' the 21 values this step may have written.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)
                .p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_VACACIONES_NO_DISPONIBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' The year-end bonus adds its taxable excess to PGR2 rather than PGR1.
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Indemnity 32, 32A and seniority premium 33 are computed before
                ' c_EXENTOS_INDEMNIZACION_, which splits their exempt parts.
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_40_PremioPuntualidad_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' The worker part runs before the company part because 44 assigns EX44 and 44A
                ' adds to it.
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' 49Z and 49Y set only their own totals here.
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' fnAplicaPercepciones is called with the flag F after all the coded perceptions
                ' and ahead of the perception and exempt totals.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PGR1_PERCEPCION_GRAVADA_ runs before income tax, which reads PGR1.
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' Income tax uses the month-as-a-whole method of d_51_ISPT_ProyectaSUBSMen_FIN.
                .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ' d_52_Imss_fin reads the day concepts, SueldoIntegrado and the IMSS rate table,
                ' not PGR1.
                .d_52_Imss_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Infonavit reads DAUS, DINCAP, SEPD and DFXV from the day-count phase.
                .d_56_CreditoInfonavit_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 58C reads DVIG, SEPD, DPEND and DAUS from the day-count phase.
                .d_58C_CUOTA_POR_PORCENTAJE_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' Provisions are computed after all perceptions and deductions have run.
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Se agregan percepciones y deducciones de la liquidacion directa
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' DEDU is totaled once, after every deduction routine has run.
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch Ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " + Ex.Message)
        End Try
    End Sub

End Class
