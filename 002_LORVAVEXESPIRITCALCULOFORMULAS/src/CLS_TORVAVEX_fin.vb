' Computes the concept amounts of an employee's final settlement by reading and writing entries of
' one concept collection indexed by code, together with the worker, the period, yearly and monthly
' accumulations, stored balances and the settlement record. Most methods first honour a capture,
' where the first non-zero of Cap1, Cap2 or Cap3 replaces the computed value, and only otherwise
' derive the amount from days, wages and settlement data. Several perception methods record an
' Exento/Gravado split and feed the taxable part into running bases that the deduction methods
' read later. The methods share state only through the collection, so they depend on the call
' order that ProcesarCalculoFiniquito fixes. Each method traps its own exceptions and shows them
' in a message box, which leaves the concept as far as it got and lets the run continue.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Microsoft.VisualBasic.Strings
Imports System.Windows.Forms

''' <summary>
''' Final-settlement variant of CLS_TORVAVEX. p_ methods fill perception concepts by code in the
''' shared collection, split each into Exento and Gravado, and add the taxable part to PGR1,
''' PGR2 or PGR3. d_ methods compute deductions and c_ methods compute day counts and totals.
''' ProcesarCalculoFiniquito runs them all in order.
''' </summary>
Public Class CLS_TORVAVEX_fin
    Inherits CLS_TORVAVEX

    Dim OPERACION As String

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Pays pending days. When DPEND is captured with a non-zero Cap1, that day count becomes
    ''' DPEND, is copied to Cap1 of 05 and is priced at the daily wage. Concept 05 has no exempt
    ''' part, so its whole Total goes to PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientesFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO

            ' DPEND is cleared on every call, so a DPEND that is not captured, or is captured with
            ' Cap1 at zero, ends at 0.
            col("DPEND").Total = 0

            If col("DPEND").Capturado = True Then
                If col("DPEND").Cap1 <> 0 Then
                    col("DPEND").Total = col("DPEND").Cap1

                    ' For categories whose first letter is S the days are multiplied by 1.1666.
                    ' With Cap1 3, DPEND becomes 3.4998, and at a daily wage of 200 concept 05
                    ' totals 699.96.
                    If Mid(periodo.Categoria, 1, 1) = "S" Then
                        col("DPEND").Total = col("DPEND").Total * 1.1666
                    End If
                    col("05").Cap1 = col("DPEND").Total
                    col("05").Total = col("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
            End If

            ' This method does not reset the Total of 05. When DPEND yields nothing, the value 05
            ' already holds is what gets added to PGR1 and split below.
            col("PGR1").Total += col("05").Total

            col("05").Exento = 0
            col("05").Gravado = col("05").Total - col("05").Exento

        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices concepts 10 and 11 per hour, at one eighth of the daily wage, and prices 17 and 18
    ''' per day. The exempt parts of 10, 17 and 18 are split against one shared cap, recorded in
    ''' EX10, EX17 and EX18, and summed into EXEN. Only the taxable share of each goes to PGR1. When
    ''' the daily wage is at or below the zone minimum, the whole amount is exempt and PGR1 is not
    ''' touched.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' --------------------------------------------------------------------------
        ' Calculado a la base de PGR1
        ' --------------------------------------------------------------------------
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADOR = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim SalarioMinimoZona As Double
            Dim factor As Integer
            Dim IMSSadicional As Double

            ' Only 10, 11 and EX10 are cleared here. EX17 and EX18 keep their previous values
            ' until their own concepts are captured, and those values still reach EXEN at the end.
            col("10").Total = 0
            col("11").Total = 0
            col("EX10").Total = 0

            ' factor doubles the exemption cap when concept 10 has 9 or more in Cap1: Cap1 8 gives
            ' 1 and Cap1 9 gives 2.
            factor = CInt(IIf(col("10").Cap1 < 9, 1, 2))

            If col("10").Capturado = True Then
                SalarioMinimoZona = GetSalarioMinimo_(mTrab, periodo)
                ' The exemption cap is five zone minimum wages times factor, so a minimum of 100
                ' with factor 1 gives 500. The same cap is recomputed for 17 and 18, which may use
                ' only what 10 (and then 17) left of it.
                IMSSadicional = SalarioMinimoZona * 5 * factor

                ' Concept 10 pays twice the hourly rate: a daily wage of 400 and Cap1 6 give 400 /
                ' 8 * 2 * 6 = 600.
                col("10").Total = (mTrab.SueldoDiario / 8 * 2 * col("10").Cap1)

                ' At or below the zone minimum, the full amount is exempt and nothing is added to
                ' PGR1.
                If mTrab.SueldoDiario <= SalarioMinimoZona Then
                    col("EX10").Total = col("10").Total

                    col("10").Exento = col("10").Total
                    col("10").Gravado = col("10").Total - col("10").Exento
                Else

                    ' Half of the amount is exempt while that half fits in the cap. A Total of 600
                    ' against a cap of 500 gives 300 exempt and 300 taxable, added to PGR1.
                    If col("10").Total / 2 <= IMSSadicional Then
                        col("EX10").Total = col("10").Total / 2

                        col("PGR1").Total += col("10").Total / 2

                        col("10").Exento = col("10").Total / 2
                        col("10").Gravado = col("10").Total - col("10").Exento
                    Else
                        ' When half exceeds the cap, the exempt part stops at the cap. A Total of
                        ' 1200 with a cap of 500 gives 500 exempt, and 700 is added to PGR1.
                        col("EX10").Total = IMSSadicional


                        col("PGR1").Total += col("10").Total - IMSSadicional

                        col("10").Exento = IMSSadicional
                        col("10").Gravado = col("10").Total - col("10").Exento
                    End If

                End If

            End If
            If col("11").Capturado = True Then
                ' Concept 11 pays three times the hourly rate and is fully taxable. A daily wage
                ' of 400 and Cap1 2 give 300, all of it added to PGR1.
                col("11").Total = (mTrab.SueldoDiario / 8 * 3 * col("11").Cap1)

                col("PGR1").Total += col("11").Total

                col("11").Exento = 0
                col("11").Gravado = col("11").Total - col("11").Exento
            End If
            If col("17").Capturado = True Then
                SalarioMinimoZona = GetSalarioMinimo_(mTrab, periodo)
                IMSSadicional = SalarioMinimoZona * 5 * factor

                ' Concepts 17 and 18 price Cap1 days at twice the daily wage, so a wage of 300 and
                ' Cap1 1 give 600.
                col("17").Total = mTrab.SueldoDiario * 2 * col("17").Cap1

                If mTrab.SueldoDiario <= SalarioMinimoZona Then
                    col("EX17").Total = col("17").Total

                    col("17").Exento = col("17").Total
                    col("17").Gravado = col("17").Total - col("17").Exento
                Else
                    ' The cap is shared: the exempt half of 17 fits only if it, plus what 10
                    ' already used, stays within the cap. With a cap of 500, EX10 at 300 and a
                    ' Total of 600 for 17, the sum 300 + 300 exceeds 500. Concept 17 therefore
                    ' takes the remaining 200 as exempt, and 400 goes to PGR1.
                    If (col("17").Total / 2) + col("EX10").Total <= IMSSadicional Then
                        col("EX17").Total = col("17").Total / 2

                        col("PGR1").Total += col("17").Total / 2

                        col("17").Exento = col("17").Total / 2
                        col("17").Gravado = col("17").Total - col("17").Exento
                    Else
                        col("EX17").Total = IMSSadicional - col("EX10").Total

                        col("PGR1").Total += col("17").Total - col("EX17").Total

                        col("17").Exento = IMSSadicional - col("EX10").Total
                        col("17").Gravado = col("17").Total - col("17").Exento


                    End If
                End If
            End If
            If col("18").Capturado = True Then
                SalarioMinimoZona = GetSalarioMinimo_(mTrab, periodo)
                IMSSadicional = SalarioMinimoZona * 5 * factor

                col("18").Total = mTrab.SueldoDiario * 2 * col("18").Cap1

                If mTrab.SueldoDiario <= SalarioMinimoZona Then
                    col("EX18").Total = col("18").Total

                    col("18").Exento = col("18").Total
                    col("18").Gravado = col("18").Total - col("18").Exento
                Else

                    ' Concept 18 gets whatever 10 and 17 left of the same cap, tested and split
                    ' the same way.
                    If col("18").Total / 2 + col("EX10").Total + col("EX17").Total <= IMSSadicional Then
                        col("EX18").Total = col("18").Total / 2

                        col("PGR1").Total += col("18").Total / 2

                        col("18").Exento = col("18").Total / 2
                        col("18").Gravado = col("18").Total - col("18").Exento
                    Else
                        col("EX18").Total = IMSSadicional - col("EX10").Total - col("EX17").Total

                        col("PGR1").Total += col("18").Total - col("EX18").Total

                        col("18").Exento = IMSSadicional - col("EX10").Total - col("EX17").Total
                        col("18").Gravado = col("18").Total - col("18").Exento

                    End If
                End If

            End If

            ' EXEN receives the exempt amounts of all three concepts. It is added to rather than
            ' reset, so it accumulates with what other methods put there.
            col("EXEN").Total += col("EX10").Total
            col("EXEN").Total += col("EX17").Total
            col("EXEN").Total += col("EX18").Total
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Settles 20A and its premium 21. A captured 20A takes either days or an amount. Otherwise,
    ''' for settlements whose key is not EXTRA, the days since the last anniversary, less some
    ''' absences, become proportional days. Afterwards any positive 21 is split against an exempt
    ''' cap of fifteen zone minimum wages, reduced by the year's accumulated exemption when the
    ''' yearly collection is supplied.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            '20A. VACACIONES
            '--------------------------------------------------------------------------
            ' Calculado a la base de 20A
            ' 20A = DVAC * Salario_Dia
            '--------------------------------------------------------------------------

            Dim dblVacaProp As Double
            Dim FechaAntig As Date
            Dim CalcularDias As Integer
            Dim dias As Double
            Dim dblPrimaVac As Double
            Dim Vacas As Double
            Dim Fecha As Date
            Dim ausentismos As DataTable
            Dim cuenta3 As Integer
            Dim cuenta4 As Integer
            Dim rows As DataRow()
            Dim criterio As String
            Dim TopePrimaVacacional As Double

            ' The absence window starts on 1 January of the year of the exit date, or on the
            ' hire date if that is later.
            Fecha = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

            If mFINIQUITO.FechaIngreso >= Fecha Then
                Fecha = mFINIQUITO.FechaIngreso
            End If

            ' Two counts over the window come from the worker's absence table: cuenta3 for types
            ' F, P, X and S, and cuenta4 for type I. Dates are written as #MM/dd/yyyy# literals,
            ' the form DataTable.Select reads. With no table, both counts stay 0.
            ausentismos = mTrab.GetAusentismos
            If Not ausentismos Is Nothing Then
                'se agregó ausentismo "S"
                criterio = "(fecha_ausentismo>=#" & Format(Fecha, "MM/dd/yyyy") & "#) AND " & _
                           "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                           "(tipo_ausentismo IN ('F','P','X','S'))"
                rows = ausentismos.Select(criterio)
                cuenta3 = rows.Length

                criterio = "(fecha_ausentismo>=#" & Format(Fecha, "MM/dd/yyyy") & "#) AND " & _
                           "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                           "(tipo_ausentismo IN ('I'))"
                rows = ausentismos.Select(criterio)
                cuenta4 = rows.Length

            End If

            ' A captured 20A is read either as an amount in Cap2 or as a day count in Cap1 priced
            ' at the daily wage; the day count also goes to DVAC and to Cap1 of 21. When Cap1 and
            ' Cap2 are both non-zero, none of the three branches matches and 20A keeps the Total
            ' it had.
            If col("20A").Capturado = True Then
                If col("20A").Cap2 <> 0 And col("20A").Cap1 = 0 Then
                    col("20A").Total = col("20A").Cap2
                ElseIf col("20A").Cap1 <> 0 And col("20A").Cap2 = 0 Then

                    col("20A").Total = col("20A").Cap1 * mTrab.SueldoDiario

                    col("DVAC").Total += col("20A").Cap1

                    col("21").Cap1 = col("20A").Cap1
                ElseIf col("20A").Cap1 = 0 And col("20A").Cap2 = 0 Then
                    col("20A").Total = 0


                    col("DVAC").Total = 0

                    col("21").Cap1 = 0
                End If
                ' All of 20A is taxable and is added to PGR1.
                col("PGR1").Total += col("20A").Total


                col("20A").Exento = 0
                col("20A").Gravado = col("20A").Total - col("20A").Exento

                ' When 20A has an amount, 21 records the worker's percentage in Cap2 and totals
                ' that share of 20A: 3000 at 25 gives 750.
                If col("20A").Total <> 0 Then
                    col("21").Cap2 = mTrab.f_pvaca

                    col("21").Total = col("20A").Total * (mTrab.f_pvaca / 100)
                End If

            Else

                ' With 20A not captured and a key other than EXTRA, the proportional days are
                ' derived. For EXTRA, nothing here changes 20A or 21.
                If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                    dblVacaProp = 0

                    ' Counting starts on the most recent anniversary of the hire date. If the exit
                    ' date falls before that anniversary, the one a year earlier is used instead.
                    FechaAntig = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    If mFINIQUITO.FechaBaja < FechaAntig Then
                        FechaAntig = FechaAntig.AddYears(-1)
                    End If


                    ' The count includes both ends, so an anniversary on 1 March and an exit on 10
                    ' March give 10 days. A positive Dias_AntiguedadVig on the worker replaces
                    ' that count.
                    CalcularDias = DateDiff(DateInterval.Day, FechaAntig, mFINIQUITO.FechaBaja) + 1

                    If mTrab.Dias_AntiguedadVig > 0 Then
                        CalcularDias = mTrab.Dias_AntiguedadVig
                    End If

                    ' For a TipoFactor other than CE, SA, SE and CH, both absence counts are
                    ' subtracted, but only in payroll types 3, 5 and 6. For those four factor
                    ' types, only cuenta3 is subtracted, whatever the payroll type.
                    If mTrab.TipoFactor <> "CE" And _
                    mTrab.TipoFactor <> "SA" And _
                    mTrab.TipoFactor <> "SE" And _
                    mTrab.TipoFactor <> "CH" Then

                        If periodo.TipoNomina = "3" Or _
                            periodo.TipoNomina = "5" Or _
                            periodo.TipoNomina = "6" Then

                            CalcularDias = CalcularDias - (cuenta3 + cuenta4)
                        End If
                    Else
                        CalcularDias = CalcularDias - cuenta3

                    End If

                    ' Proportional days spread the yearly entitlement over 365 days. An
                    ' entitlement of 12 and 146 counted days give 12 / 365 * 146 = 4.8 days, which
                    ' at a daily wage of 300 prices 20A at 1440, all of it taxable.
                    dias = mTrab.PrestacionVacaciones / 365

                    dblVacaProp = dblVacaProp + (dias * CalcularDias)


                    Vacas = dblVacaProp * mTrab.SueldoDiario

                    dblPrimaVac = ((Vacas + col("20A").Total) * (mTrab.PrestacionPrimaVacacional / 100))

                    ' The proportional days are written to DVAC and to Cap1 of 20A so that later
                    ' day-based methods see them.
                    col("DVAC").Total = dblVacaProp

                    col("20A").Cap1 = dblVacaProp

                    col("20A").Total = Vacas

                    col("PGR1").Total += Vacas

                    col("20A").Exento = 0
                    col("20A").Gravado = col("20A").Total - col("20A").Exento
                    ' A captured 21 is read with Cap1 as days, then Cap2 as a percentage of 20A,
                    ' then Cap3 as an amount. Otherwise 21 uses the proportional days: 4.8 days at
                    ' 300 with a percentage of 25 give 360.
                    If col("21").Capturado = True Then
                        If col("21").Cap1 <> 0 Then
                            col("21").Total = col("21").Cap1 * mTrab.SueldoDiario * (mTrab.f_pvaca / 100)
                            col("21").Cap2 = mTrab.f_pvaca
                        ElseIf col("21").Cap2 <> 0 Then
                            col("21").Total = col("20A").Total * (col("21").Cap2 / 100)
                        ElseIf col("21").Cap3 <> 0 Then
                            col("21").Total = col("21").Cap3
                        End If
                    Else
                        col("21").Cap1 = dblVacaProp

                        col("21").Cap2 = mTrab.f_pvaca

                        col("21").Total = dblVacaProp * mTrab.SueldoDiario * (mTrab.f_pvaca / 100)

                    End If

                End If

            End If


            ' The exempt cap for 21 is fifteen zone minimum wages, so a minimum of 100 gives 1500.
            If col("21").Total > 0 Then

                TopePrimaVacacional = GetSalarioMinimo_(mTrab, periodo) * 15

                If Not anuales Is Nothing Then
                    With anuales("EX21")
                        Dim TotProvision As Double
                        ' At the start of a year the whole cap is available. Otherwise the EX21
                        ' already accumulated this year is taken off and the remainder is floored
                        ' at 0. With 1200 accumulated, 300 remains, so a 21 of 360 is split into
                        ' 300 exempt and 60 added to PGR1.
                        If periodo.IsAnioInicio Then
                            TotProvision = TopePrimaVacacional
                        Else
                            TotProvision = (TopePrimaVacacional - .AcumuladoAnual)
                        End If

                        If TotProvision < 0 Then
                            TotProvision = 0
                        End If

                        If TotProvision > mCONCEPTOS("21").Total Then
                            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total

                            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        Else
                            mCONCEPTOS("EX21").Total = TotProvision

                            mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - TotProvision


                            mCONCEPTOS("21").Exento = TotProvision
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        End If
                    End With

                Else
                    ' Without a yearly collection, the full cap applies to this payment alone.
                    If mCONCEPTOS("21").Total > TopePrimaVacacional Then
                        mCONCEPTOS("EX21").Total = TopePrimaVacacional

                        mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - TopePrimaVacacional

                        mCONCEPTOS("21").Exento = TopePrimaVacacional
                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                    Else
                        mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total

                        mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Recomputes 21 when it is captured. Cap3 is taken as an amount first, then Cap1 as days at
    ''' the worker's percentage, then Cap2 as a percentage of 20A. The result is split against
    ''' fifteen zone minimum wages, with no yearly reduction. This method runs after
    ''' p_20A_VacacionesProporcion, so a Cap2 here works on the 20A that method left.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        '21. PRIMA VACACIONAL
        '--------------------------------------------------------------------------
        ' Calculado a la base de 20
        '--------------------------------------------------------------------------
        ' 21 Prima Vacacional
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim colAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If col("21").Capturado = True Then

                ' When all three captures are zero, 21 and its percentage are set to 0, and that
                ' zero then falls in the fully exempt branch below.
                If col("21").Cap1 = 0 And col("21").Cap2 = 0 And col("21").Cap3 = 0 Then
                    col("21").Total = 0
                    col("21").Cap2 = 0
                Else
                    If col("21").Cap3 <> 0 Then
                        col("21").Total = col("21").Cap3
                    ElseIf col("21").Cap1 <> 0 Then
                        col("21").Total = col("21").Cap1 * mTrab.SueldoDiario * (mTrab.f_pvaca / 100)
                        col("21").Cap2 = mTrab.f_pvaca
                    ElseIf col("21").Cap2 <> 0 Then
                        col("21").Total = col("20A").Total * (col("21").Cap2 / 100)
                    End If

                End If

                Dim mCont As Double = GetSalarioMinimo_(mTrab, periodo) * 15

                ' A minimum of 100 gives a cap of 1500, so a 21 of 1800 is split into 1500 exempt
                ' and 300 added to PGR1.
                If col("21").Total > mCont Then
                    col("EX21").Total = mCont

                    col("PGR1").Total += col("21").Total - mCont

                    col("21").Exento = mCont
                    col("21").Gravado = col("21").Total - col("21").Exento
                Else
                    col("EX21").Total = col("21").Total

                    col("21").Exento = col("21").Total
                    col("21").Gravado = col("21").Total - col("21").Exento
                End If
            Else
                ' When 21 is not captured and the key is not EXTRA, the work passes to inherited
                ' routines that also receive the yearly collection.
                If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                    If col("21").Capturado = True Then
                        col("21").Cap2 = mTrab.f_pvaca
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTrab, periodo, col, colAnuales)
                    Else
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTrab, periodo, col, colAnuales)
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Settles concept 30 from a capture (Cap1 as days at the daily wage, or Cap2 as an amount).
    ''' Otherwise, for keys other than EXTRA, it is a share of the yearly entitlement for the days
    ''' counted in the exit year. The exempt part is capped at thirty zone minimum wages, less what
    ''' EX30 already accumulated in the year, and only the taxable rest goes to PGR2 rather than
    ''' PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            '30. AGUINALDO
            '--------------------------------------------------------------------------
            ' Calculado a la base de 30
            ' 30 Aguinaldo
            '--------------------------------------------------------------------------
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADOR = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO

            Dim dblAguinal As Double
            Dim CalcularDias As Integer
            Dim dblVacaProp As Double
            Dim dias As Double
            Dim ausentismos As DataTable
            Dim Fecha As DateTime
            Dim EX30 As Double
            Dim cuenta3 As Integer
            Dim rows As DataRow()
            Dim criterio As String
            ' Cap1 takes precedence over Cap2; with both at zero, 30 becomes 0.
            If col("30").Capturado = True Then
                If col("30").Cap1 <> 0 Then
                    col("30").Total = col("30").Cap1 * mTrab.SueldoDiario
                ElseIf col("30").Cap2 <> 0 Then
                    col("30").Total = col("30").Cap2
                Else
                    col("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                    ' The window runs from 1 January of the exit year, or from the hire date when
                    ' that is later, up to the exit date.
                    Fecha = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                    If mFINIQUITO.FechaIngreso >= Fecha Then
                        Fecha = mFINIQUITO.FechaIngreso
                    End If

                    ausentismos = mTrab.GetAusentismos

                    ' Only absences of types F, P, X and S are counted. With no absence table,
                    ' nothing is taken off.
                    If Not ausentismos Is Nothing Then
                        criterio = "(fecha_ausentismo>=#" & Format(Fecha, "MM/dd/yyyy") & "#) AND " & _
                                   "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                   "(tipo_ausentismo IN ('F','P','X','S'))"
                        rows = ausentismos.Select(criterio)
                        cuenta3 = rows.Length
                    End If

                    ' Days are counted inclusively and are replaced by a positive
                    ' Dias_AntiguedadVig before absences are removed.
                    CalcularDias = DateDiff(DateInterval.Day, Fecha, mFINIQUITO.FechaBaja) + 1

                    If mTrab.Dias_AntiguedadVig > 0 Then
                        CalcularDias = mTrab.Dias_AntiguedadVig
                    End If

                    'Quitamos las faltas
                    CalcularDias = CalcularDias - cuenta3

                    ' An entitlement of 15 days and 73 counted days give 15 / 365 * 73 = 3 days,
                    ' stored in Cap1, which is 600 at a daily wage of 200.
                    dias = mTrab.PrestacionAguinaldo / 365
                    dblVacaProp = dias * CalcularDias
                    dblAguinal = dblVacaProp * mTrab.SueldoDiario

                    col("30").Cap1 = dblVacaProp
                    col("30").Total = dblAguinal


                End If

            End If

            ' mANUALES is read here without a check, so the yearly collection must be supplied, or
            ' the method ends in the message box. A minimum of 100 gives 3000; with 1000 already
            ' exempt this year, 2000 remains, and a negative result becomes 0.
            EX30 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            EX30 -= mANUALES("EX30").AcumuladoAnual

            EX30 = IIf(EX30 < 0, 0, EX30)

            ' A 30 of 2600 against 2000 remaining gives 2000 exempt and 600 added to PGR2. In the
            ' other branch, the amount added to PGR2 is 0.
            If col("30").Total > EX30 Then
                col("EX30").Total = EX30

                col("PGR2").Total += col("30").Total - col("EX30").Total

                col("30").Exento = EX30
                col("30").Gravado = col("30").Total - col("30").Exento


            Else
                col("EX30").Total = col("30").Total

                col("PGR2").Total += col("30").Total - col("EX30").Total

                col("30").Exento = col("30").Total

                col("30").Gravado = col("30").Total - col("30").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    '32. INDEMNIZACION
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            ' Sets 32 from a capture or from the settlement record, without splitting it or adding
            ' it to any base; c_EXENTOS_INDEMNIZACION_ later splits 32, 32A and 33 together. For
            ' key F05, a capture is ignored and the settlement fields are priced with Cap3 in
            ' place of the daily wage.
            With mCONCEPTOS("32")
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Cap1 is read as days at the daily wage, while Cap2 and Cap3 are amounts.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' The settlement fields are tried in this order: a fixed amount (Cap1 gets
                        ' its equivalent in days), months counted as 30 days, days, then
                        ' AntiguedadDias. Three months give Cap1 90 and, at 300 a day, 27000. When
                        ' all four are zero, Total is left as it was.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' Cap3 trae el salario capturado
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    '32A. INDEMNIZACION 20 DIAS POR AÑO
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS("32A").Capturado Then
                ' A captured 32A takes Cap1, or else Cap2, directly as an amount.
                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else
                ' Cap1 simplifies to AntiguedadDias times Antiguedad: 20 / 365 * (5 * 365) = 100
                ' days, and at a daily wage of 300 the Total is 30000.
                mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadDias / 365 * (mTRABAJADOR.Antiguedad * 365)
                mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
            End If

            ' All of 32A goes to PGR3 and is marked taxable here. c_EXENTOS_INDEMNIZACION_ later
            ' replaces Exento and Gravado but leaves PGR3 as it is.
            col("PGR3").Total += col("32A").Total

            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    '32B. GRATIFICACION POR RETIRO
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' 32B is set only from a capture. Otherwise its existing Total is what goes to PGR2,
            ' fully taxable.
            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If

            col("PGR2").Total += col("32B").Total

            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    '33. PRIMA DE ANTIGUEDAD
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            ' The day rate is the daily wage capped at twice the zone minimum. A minimum of 100
            ' and a wage of 300 give a rate of 200, so a captured Cap1 of 12 gives 2400. Cap2 is
            ' taken as an amount.
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > SalarioMinimo * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (SalarioMinimo * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                ' The value is computed only when Antiguedad is at least 15; below that, Total is
                ' left unchanged. A rate of 200, PrimaAntiguedad 12 and Antiguedad 16 give 200 *
                ' 12 * 16 = 38400, and Cap1 records PrimaAntiguedad.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    If mTRABAJADOR.SueldoDiario > SalarioMinimo * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = SalarioMinimo * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function


    Public Function p_40_PremioPuntualidad_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '--------------------------------------------------------------------------
        ' Calculado a la base de DVIG
        ' 40 = Dias * SueldoDiario * PremioPuntualidad
        '--------------------------------------------------------------------------
        Try

            Dim porc As Double = 1.16
            Dim smd As Double = gPARAMS02.SalarioMinimoDf
            Dim totFaltas As Double
            Dim PremioPunt As Double
            Dim ImporteDiario As Double

            With mCONCEPTOS("40")

                ' The factor comes from the worker's factor category: one parameter for C and
                ' another for every other value.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    PremioPunt = gPARAMS02.PremioPuntualidadCp
                Else
                    PremioPunt = gPARAMS02.PremioPuntualidadSp
                End If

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
                Else

                    ' Paid days are DVIG plus DPEND and DIASC, less each listed incapacity,
                    ' absence, permit and rest-day count. Fifteen paid days with 1 in DINCAP give
                    ' 14, and at a daily wage of 200 with a factor of 0.1 the Total is 280.
                    totFaltas = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total

                    totFaltas -= mCONCEPTOS("DINCAP").Total
                    totFaltas -= mCONCEPTOS("DIASF").Total
                    totFaltas -= mCONCEPTOS("DIASJ").Total
                    totFaltas -= mCONCEPTOS("DIASM").Total
                    totFaltas -= mCONCEPTOS("DIAST").Total
                    totFaltas -= mCONCEPTOS("DIASP").Total
                    totFaltas -= mCONCEPTOS("DIASR").Total
                    totFaltas -= mCONCEPTOS("DIASS").Total
                    totFaltas -= mCONCEPTOS("DIASX").Total

                    ImporteDiario = mTRABAJADOR.SueldoDiario * totFaltas
                    .Total = ImporteDiario * PremioPunt

                    ' Any day in DIASF or DIASS cancels the whole amount.
                    If mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASS").Total > 0 Then
                        .Total = 0
                    End If

                End If

                ' Concept 40 is fully taxable, but this method does not add it to PGR1.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad_fin : " & ex.Message)
        End Try


    End Function

    '44. LIQ. FONDO AHORROS PARA EMPLEADOS
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured 44 takes the first non-zero Cap as an amount. In both branches all of 44
            ' is exempt and EX44 is set to it. p_44A_LiquidacionFondoAhorroEmpresa then adds to
            ' EX44, so this method has to run first.
            With col("44")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then

                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' Otherwise 44 is balance 54 plus the current 42. When balance 54 is absent,
                    ' Total and Exento are not reset first, and 42 is added onto whatever they
                    ' held.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Works like 44 but for balance 54A, again adding the current 42. It accumulates into
            ' EX44 instead of replacing it.
            With col("44A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then

                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    .Exento = .Total
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    '30/12/2004 - CAMBIO EN EL PORCENTAJE DE VALES_CON_DESCUENTO

    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Calculado a la base de 45
        Try

            Dim periodo As CLS_PERIODO = mPERIODO
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim porc As Double = 1.16
            Dim mtp As Double
            Dim diasMes As Integer
            Dim factor As Double
            Dim DVIG As Double
            Dim VDValorUnitarioTrab As Double
            Dim VDmontoVales As Double
            Dim VDmontoValesMensual As Double

            ' This local DVIG is a working-day count: DVIG plus DFXV, DPEND and DIASC, less the
            ' listed absence, incapacity and rest-day counts.
            DVIG = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DFXV").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total

            DVIG -= mCONCEPTOS("DINCAP").Total
            DVIG -= mCONCEPTOS("DIASF").Total
            DVIG -= mCONCEPTOS("DIASJ").Total
            DVIG -= mCONCEPTOS("DIASM").Total
            DVIG -= mCONCEPTOS("DIAST").Total
            DVIG -= mCONCEPTOS("DIASP").Total
            DVIG -= mCONCEPTOS("DIASR").Total
            DVIG -= mCONCEPTOS("DIASS").Total
            DVIG -= mCONCEPTOS("DIASX").Total

            ' The monthly cap is the zone minimum times 30.4, rounded to a whole number. It is
            ' then prorated by the days worked over the days in the period's starting month, and
            ' rounded again. A minimum of 100 gives 3040, and 15 days of a 30-day month give 1520.
            diasMes = System.DateTime.DaysInMonth(Year(periodo.FechaInicial), Month(periodo.FechaInicial))
            VDValorUnitarioTrab = gPARAMS02.SalarioMinimoZona
            VDmontoValesMensual = VDValorUnitarioTrab * 30.4

            ' Rounding keeps the integer part and adds 1 only when the fraction is above 0.5, so
            ' 2.5 becomes 2 and 2.6 becomes 3. The Double reaches Decimal.Truncate through
            ' implicit conversion.
            If VDmontoValesMensual - Decimal.Truncate(VDmontoValesMensual) > 0.5 Then
                VDmontoValesMensual = Decimal.Truncate(VDmontoValesMensual) + 1
            Else
                VDmontoValesMensual = Decimal.Truncate(VDmontoValesMensual)
            End If

            VDmontoValesMensual = VDmontoValesMensual / diasMes * DVIG

            If VDmontoValesMensual - Decimal.Truncate(VDmontoValesMensual) > 0.5 Then
                VDmontoValesMensual = Decimal.Truncate(VDmontoValesMensual) + 1
            Else
                VDmontoValesMensual = Decimal.Truncate(VDmontoValesMensual)
            End If

            With col("45")

                ' A captured 45 takes Cap1 as its amount and is fully taxable: EX49 is 0, the
                ' whole amount goes to PGR1, and the Gravado of 49 is reset to its own Total.
                If .Capturado = True Then
                    .Total = .Cap1
                    mtp = 0
                    .Exento = mtp
                    '
                    .Gravado = .Total - mtp
                    '
                    col("EX49").Total = mtp
                    col("EXEN").Total += col("EX49").Total
                    col("PGR1").Total += col("45").Total - col("EX49").Total
                    '
                    col("49").Exento = mtp
                    col("49").Gravado = col("49").Total - col("49").Exento
                Else

                    VDmontoVales = 0

                    .Total = 0

                    factor = 0


                    ' The factor depends on whether the worker type starts with S. A daily wage of
                    ' 300, 15 days and a factor of 0.1 give 450, which is below a cap of 1520, so
                    ' 45 is 450.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        factor = gPARAMS02.ValesDespensaSp
                    Else
                        factor = gPARAMS02.ValesDespensaCp
                    End If

                    VDmontoVales = mTRABAJADOR.SueldoDiario * DVIG * factor

                    If VDmontoVales - Decimal.Truncate(VDmontoVales) > 0.5 Then
                        VDmontoVales = Decimal.Truncate(VDmontoVales) + 1
                    Else
                        VDmontoVales = Decimal.Truncate(VDmontoVales)
                    End If

                    ' The computed amount never exceeds the prorated monthly cap.
                    If VDmontoVales > VDmontoValesMensual Then
                        VDmontoVales = VDmontoValesMensual
                    End If

                    .Total = VDmontoVales
                    mtp = 0
                    .Exento = mtp
                    .Gravado = .Total - mtp


                    ' As in the captured case, nothing is exempt and all of 45 goes to PGR1.
                    col("EX49").Total = mtp
                    col("EXEN").Total += col("EX49").Total

                    col("PGR1").Total += col("45").Total - col("EX49").Total
                    col("49").Exento = mtp
                    col("49").Gravado = col("49").Total - col("49").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '49Y. LIQUIDACION  CAJA DE AHORROS
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        '-------------------------------------------------------------------------
        Try
            '
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Sets 49Y from a capture, or, when not captured, from balance 64 if it exists.
            ' Nothing is split or added to a base here, and without the balance, Total keeps its
            ' previous value.
            With col("49Y")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then

                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If Not mSALDOS("64") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    '49Z. LIQUIDACION  INTERESES_CAJA_AHORROS_EMP
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        'Inicio del procedimiento
        '-------------------------------------------------------------------------
        Try
            '
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' 49Z is set only from a capture; otherwise it keeps its Total.
            With col("49Z")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then

                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try


    End Function
#End Region

#Region "DEDUCCIONES"

    '
    '51. - I S P T   tablas con valores Actualizados 


    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'HECHO 03/11/2002
        'MODIFICADO 16/12/2003
        Try
            '' ******************************************
            '' Calculado de la base de Percepciones
            ''
            '' PGR1 = Percepciones Gravadas
            '' CRED = Subsidio al empleo
            '' 51 = ISPT
            '' 51 = IMP1 - (SUBS + CRED)
            '' ******************************************
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Works out 51 by projecting this payment's PGR1 to DiasProyecta days and applying the
            ' bracket from table 113 (base minus lower limit, times the rate, plus the fixed fee).
            ' The result is scaled back to the days paid, and the amount from table 115 held in
            ' CRED is subtracted. A positive result goes to 51 and a negative one to 51A. Captures
            ' on PGR1, IMP1, CRED, 51 and 51A each replace the computed value at their own stage.
            Dim PGR1 As Double
            Dim DIMP As Double                   ' Total  DIMP
            Dim VDCRED As Double                 ' Cuota del subsidio
            Dim VDTasa As Double                 'Acumulado de Tasa
            Dim VDCtaFija As Double              'Acumulado para la Cuota Fija
            Dim VDLimInf As Double               'Acumulado para Limite Inferior
            Dim DiasAcumdelMes As Double
            Dim DiasTrab As Double
            Dim DiasNomina As Double
            Dim Proyecta As Double               'variable que almacena directamente los Dias para Proyectar
            Dim Diff As Double
            Dim colAnual As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim Rgo As CLS_TABLAS_IMPUESTOS
            Dim RgoSubs As CLS_TABLAS_IMPUESTOS
            Dim RgoCred As CLS_TABLAS_IMPUESTOS

            ' The projection length comes from a global parameter and is used both to project the
            ' base and to prorate the results back.
            DiasAcumdelMes = gPARAMS02.DiasProyecta

            '*************************************************************
            ' se toma el dato del acumulado de Dvig
            ' para sacar el total de dias trabajados 
            '*************************************************************'

            DiasTrab = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total
            ' The days paid in this payment are DVIG, DVAC and DPEND; DiasTrab prorates both the
            ' projection and the final amounts.
            DiasNomina = colAnual("DVIG").AcumuladoMensual + colAnual("DVAC").AcumuladoMensual + colAnual("DPEND").AcumuladoMensual
            Proyecta = DiasTrab + DiasNomina

            ' At month end, the base is the month's accumulated PGR1 plus this payment, with no
            ' projection. Otherwise it is projected: 3000 over 15 days with 30.4 projection days
            ' gives 6080. With no days paid, the base is 0.
            If periodo.IsMesFin = True Then
                PGR1 = colAnual("PGR1").AcumuladoMensual + mCONCEPTOS("PGR1").Total
            Else
                If DiasTrab > 0 Then
                    PGR1 = (mCONCEPTOS("PGR1").Total / DiasTrab) * DiasAcumdelMes
                Else
                    PGR1 = 0
                End If
            End If

            ' A captured PGR1 replaces the computed base and is projected the same way, divided by
            ' DiasTrab.
            If col("PGR1").Cap1 <> 0 Then
                col("PGR1").Total = col("PGR1").Cap1
                PGR1 = (col("PGR1").Total / DiasTrab) * DiasAcumdelMes
            ElseIf col("PGR1").Cap2 <> 0 Then
                col("PGR1").Total = col("PGR1").Cap2
                PGR1 = (col("PGR1").Total / DiasTrab) * DiasAcumdelMes
            ElseIf col("PGR1").Cap3 <> 0 Then
                col("PGR1").Total = col("PGR1").Cap3
                PGR1 = (col("PGR1").Total / DiasTrab) * DiasAcumdelMes
            End If

            ' All three table rows are chosen by the same base, so a captured PGR1 also moves the
            ' CRED row.
            Rgo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)

            RgoSubs = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)

            RgoCred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

            '51. ISPT
            '-------------------------------------------------------------------------

            VDLimInf = Rgo.LimiteInferior
            VDCtaFija = Rgo.CuotaFija

            VDTasa = Rgo.Excedente / 100
            ' A base of 6080 with a lower limit of 5000, a rate of 10 and a fixed fee of 300 gives
            ' 1080 * 0.10 + 300 = 408, and 408 / 30.4 * 15 = 201.32 for IMP1.
            DIMP = (PGR1 - VDLimInf) * VDTasa + VDCtaFija

            col("IMP1").Total = DIMP / DiasAcumdelMes * DiasTrab

            If col("IMP1").Capturado = True Then
                If col("IMP1").Cap1 <> 0 Then
                    col("IMP1").Total = col("IMP1").Cap1
                ElseIf col("IMP1").Cap2 <> 0 Then
                    col("IMP1").Total = col("IMP1").Cap2
                ElseIf col("IMP1").Cap3 <> 0 Then
                    col("IMP1").Total = col("IMP1").Cap3
                End If
            End If

            ' SUBS is cleared, and CRED is the fixed amount from table 115, prorated the same way.
            ' Captures in the Cap fields of CRED replace it without Capturado being checked.
            col("SUBS").Total = 0
            '
            VDCRED = RgoCred.CuotaFija

            col("CRED").Total = VDCRED / DiasAcumdelMes * DiasTrab
            '
            If col("CRED").Cap1 <> 0 Then
                col("CRED").Total = col("CRED").Cap1
            ElseIf col("CRED").Cap2 <> 0 Then
                col("CRED").Total = col("CRED").Cap2
            ElseIf col("CRED").Cap3 <> 0 Then
                col("CRED").Total = col("CRED").Cap3
            End If

            '

            Diff = col("IMP1").Total - (col("SUBS").Total + col("CRED").Total)

            ' A positive difference is withheld in 51; a zero or negative one goes to 51A as a
            ' negative figure. IMP1 200 with CRED 260 gives 0 in 51 and -60 in 51A.
            If Diff > 0 Then
                col("51").Total = Diff
                col("51A").Total = 0
            Else
                col("51").Total = 0
                col("51A").Total = Diff
            End If


            ' Captured values for 51 and 51A override the split. The Cap fields of 51A apply
            ' without Capturado being checked.
            If col("51").Capturado = True Then
                If col("51").Cap1 <> 0 Then
                    col("51").Total = col("51").Cap1
                ElseIf col("51").Cap2 <> 0 Then
                    col("51").Total = col("51").Cap2
                ElseIf col("51").Cap3 <> 0 Then
                    col("51").Total = col("51").Cap3
                End If
            End If
            If col("51A").Cap1 <> 0 Then
                col("51A").Total = col("51A").Cap1
            ElseIf col("51A").Cap2 <> 0 Then
                col("51A").Total = col("51A").Cap2
            ElseIf col("51A").Cap3 <> 0 Then
                col("51A").Total = col("51A").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 51 on the month's cumulative taxable base rather than on a projection. This
    ''' payment's PGR1, plus the PGR1 already accumulated in the month, goes through tables 113 and
    ''' 115. The IMP1 and CRED already accumulated in the month are subtracted, so only the
    ''' increment lands in this payment. ProcesarCalculoFiniquito calls this version once PGR1 has
    ''' been totalled.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'HECHO 03/11/2002
        'MODIFICADO 16/12/2003
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PGR1 As Double
            Dim DIMP As Double                   ' Total  DIMP
            Dim VDTasa As Double                 'Acumulado de Tasa
            Dim VDCtaFija As Double              'Acumulado para la Cuota Fija
            Dim VDLimInf As Double               'Acumulado para Limite Inferior
            Dim colAnual As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mNum As Integer 'Numero de Recibos Menos 1
            Dim ImpuAnt As Double

            mNum = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
            If mNum <= 0 Then
                mNum = 1
            End If

            ' A captured PGR1 takes Cap1 as the whole base, without the month's accumulation being
            ' added.
            If col("PGR1").Capturado = True Then
                col("PGR1").Total = col("PGR1").Cap1
                PGR1 = col("PGR1").Total
            Else
                PGR1 = col("PGR1").Total + colAnual("PGR1").AcumuladoMensual
            End If

            'Buscar impuestos
            Dim tablaImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
            Dim tablaSubs As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
            Dim tablaCred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

            'ISR
            If col("IMP1").Capturado = True Then
                col("IMP1").Total = col("IMP1").Cap1
            Else
                VDLimInf = tablaImp.LimiteInferior
                VDCtaFija = tablaImp.CuotaFija
                VDTasa = tablaImp.Excedente / 100
                DIMP = (PGR1 - VDLimInf) * VDTasa + VDCtaFija
                ' If the cumulative base falls in a bracket that gives 1000 and IMP1 already holds
                ' 600 for this month, 400 is left for this payment.
                col("IMP1").Total = DIMP - colAnual("IMP1").AcumuladoMensual
            End If

            'SUBSIDIO
            If col("CRED").Capturado = True Then
                col("CRED").Total = col("CRED").Cap1
            Else

                VDCtaFija = tablaCred.CuotaFija
                col("CRED").Total = VDCtaFija - colAnual("CRED").AcumuladoMensual
            End If

            ' The net is split as in the other version: a positive value goes to 51 and anything
            ' else to 51A.
            ImpuAnt = col("IMP1").Total - col("CRED").Total


            If ImpuAnt > 0 Then
                col("51").Total = ImpuAnt
                col("51A").Total = 0
            Else
                col("51").Total = 0
                col("51A").Total = ImpuAnt
            End If

            ' Any non-zero 51A is cancelled: both results become 0, and CRED is lowered to IMP1 so
            ' that the two offset. IMP1 300 with CRED 500 gives -200 in 51A, which then ends with
            ' 51 and 51A at 0 and CRED at 300.
            If col("51A").Total <> 0 Then
                col("51").Total = 0
                col("51A").Total = 0
                col("CRED").Total = col("IMP1").Total
            End If

            ' Captures are applied last, so they win over the offset above. IMP1 and CRED are read
            ' from Cap1 again because the offset may have replaced CRED.
            If col("51").Capturado = True Then
                col("51").Total = col("51").Cap1
                col("51A").Total = 0
            End If

            If col("51A").Capturado = True Then
                col("51A").Total = col("51A").Cap1
                col("51").Total = 0
            End If

            If col("IMP1").Capturado = True Then
                col("IMP1").Total = col("IMP1").Cap1
            End If

            If col("CRED").Capturado = True Then
                col("CRED").Total = col("CRED").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    '52. PAG. OBRERO LEY IMSS
    Public Function d_52_Imss_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Acumulado de MIMP
        'HECHO 30-10-2002
        Try
            ' Computes 52 as the sum of five contributions on SueldoIntegrado, each with its own
            ' day count and a rate from the newest dbPORCIMSS row dated on or before the period
            ' start. One part is charged on the excess over three SalarioMinimoDf, two on the
            ' whole SueldoIntegrado, and two on SueldoIntegrado capped at ivst or cvst times
            ' SalarioMinimoDf. A capture in Cap1 replaces the result, and a daily wage at or below
            ' SalarioMinimoDf gives 0.
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim colAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim FInjust As Double
            Dim FaltasAnual As Double
            Dim SDI_M As Double
            Dim VDCanc As Double
            Dim VDCanc1 As Double
            Dim VDCanc2 As Double
            Dim VDCanc3 As Double
            Dim VDCanc6 As Double
            Dim Diff As Double
            Dim DiasMeses As Double
            Dim DiasPeriodo As Double
            Dim PorcAnual As Double
            Dim DiasInc As Double
            Dim DiasAus As Double
            Dim DiasDvig As Double
            Dim AjusteXV As Double
            Dim DiasCuotaExc As Double
            Dim DiasPrestDinero As Double
            Dim DiasGastosMed As Double
            Dim DiasInvalidez As Double
            Dim DiasCesantia As Double
            Dim ValorUnitarioMaxLey As Double
            Dim ValorUnitarioMaxZona As Double
            Dim factorprecio As Double

            Dim gdtPORCIMSST As DataRow()
            Dim Rw As DataRow
            Dim cpt As Double
            Dim pdt As Double
            Dim crpt As Double
            Dim ivt As Double
            Dim cvt As Double
            Dim cvst As Integer
            Dim ivst As Integer

            ValorUnitarioMaxLey = gPARAMS02.SalarioMinimoDf
            ValorUnitarioMaxZona = GetSalarioMinimo_(mTrab, periodo)
            DiasMeses = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' FaltasAnual starts from the month's accumulated DAUS, less permit and incapacity
            ' days.
            FaltasAnual = colAnuales("DAUS").AcumuladoMensual - colAnuales("DIASP").AcumuladoMensual

            FaltasAnual -= colAnuales("DINCAP").AcumuladoMensual + colAnuales("DIASM").AcumuladoMensual + _
            colAnuales("DIAST").AcumuladoMensual

            If VDCanc >= 7 Then
                FaltasAnual -= 7
            Else
                FaltasAnual = 0
            End If

            ' FInjust is this payment's DAUS less its incapacity days. It reduces only
            ' DiasInvalidez and DiasCesantia below.
            FInjust = col("DAUS").Total
            FInjust -= col("DINCAP").Total + col("DIASM").Total + col("DIAST").Total

            VDCanc = FaltasAnual + FInjust

            If VDCanc < 0 Then
                VDCanc = 0
            End If

            ' The base days for the contributions are DVIG, DPEND, DIASC, SEPD and DFXV.
            DiasPeriodo = col("DVIG").Total + col("DPEND").Total + _
                          col("DIASC").Total + col("SEPD").Total + _
                          col("DFXV").Total

            ' AjusteXV is 1 only for a 31-day month in a category starting with Q, at month end,
            ' for a worker type starting with C, with PagoConfianza set.
            AjusteXV = 0
            If DiasMeses = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And _
                mPERIODO.IsMesFin And Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "C" And _
                gPARAMS02.PagoConfianza Then
                AjusteXV = 1
            End If

            ' The first three day counts take incapacity days (DINCAP, DIASM, DIAST) off the base;
            ' the last two also take off FInjust. Fifteen base days with 2 of incapacity and 1 in
            ' FInjust give 13 and 12.
            DiasCuotaExc = DiasPeriodo - (col("DINCAP").Total + col("DIASM").Total + col("DIAST").Total)
            DiasPrestDinero = DiasPeriodo - (col("DINCAP").Total + col("DIASM").Total + col("DIAST").Total)
            DiasGastosMed = DiasPeriodo - (col("DINCAP").Total + col("DIASM").Total + col("DIAST").Total)
            DiasInvalidez = DiasPeriodo - FInjust - (col("DINCAP").Total + col("DIASM").Total + col("DIAST").Total)
            DiasCesantia = DiasPeriodo - FInjust - (col("DINCAP").Total + col("DIASM").Total + col("DIAST").Total)

            ' A captured 52 takes Cap1 and skips the whole computation.
            If col("52").Capturado = True Then
                col("52").Total = col("52").Cap1
            Else

                If mTrab.SueldoDiario <= ValorUnitarioMaxLey Then
                    col("52").Total = 0
                Else

                    PorcAnual = (col("DVAC").Total * col("21").Total + col("30").Total) / 365

                    factorprecio = (col("10").Total + col("19").Total + col("18").Total + _
                             col("17").Total + col("45").Total) / DiasPeriodo

                    SDI_M = mTrab.SueldoIntegrado

                    ' The newest rate row dated up to the period's start date is used. If there is none, every
                    ' rate stays 0 and 52 comes out 0.
                    gdtPORCIMSST = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    If gdtPORCIMSST.Length > 0 Then
                        Rw = gdtPORCIMSST(0)
                        ' Null columns count as 0. ivst and cvst are Integers that multiply
                        ' SalarioMinimoDf to form the caps below.
                        cpt = IIf(IsDBNull(Rw.Item("cpt")) = True, 0, Rw.Item("cpt"))
                        pdt = IIf(IsDBNull(Rw.Item("pdt")) = True, 0, Rw.Item("pdt"))
                        crpt = IIf(IsDBNull(Rw.Item("crpt")) = True, 0, Rw.Item("crpt"))
                        ivt = IIf(IsDBNull(Rw.Item("ivt")) = True, 0, Rw.Item("ivt"))
                        cvt = IIf(IsDBNull(Rw.Item("cvt")) = True, 0, Rw.Item("cvt"))
                        cvst = IIf(IsDBNull(Rw.Item("cvst")) = True, 0, Rw.Item("cvst"))
                        ivst = IIf(IsDBNull(Rw.Item("ivst")) = True, 0, Rw.Item("ivst"))
                    End If

                    DiasDvig = col("DVIG").Total + col("DVAC").Total + col("DPEND").Total + _
                     col("DIASC").Total + col("SEPD").Total + AjusteXV + col("DFXV").Total

                    DiasInc = col("DINCAP").Total + col("DIASM").Total + col("DIAST").Total

                    If periodo.Categoria = "QUINCENAL" And _
                       DiasInc >= 15 Then
                        DiasDvig = DiasDvig - AjusteXV
                    End If

                    DiasAus = col("DAUS").Total - DiasInc

                    If DiasDvig <= 0 Then
                        DiasDvig = 0
                    End If

                    If DiasInc <= 0 Then
                        DiasInc = 0
                    End If

                    If DiasAus <= 0 Then
                        DiasAus = 0
                    End If

                    If DiasDvig < DiasInc + DiasAus Then
                        DiasInc = 0
                    End If

                    ' Only the part of SueldoIntegrado above three SalarioMinimoDf pays cpt. An
                    ' SDI of 500 with a unit of 100, cpt 0.4 and 13 days gives 200 * 0.004 * 13 =
                    ' 10.4, and an SDI at or under the threshold gives 0.
                    Diff = (SDI_M - ValorUnitarioMaxLey * 3) * (cpt / 100) * DiasCuotaExc

                    If Diff < 0 Then
                        Diff = 0
                    End If

                    ' pdt and crpt apply to the full SueldoIntegrado.
                    VDCanc1 = SDI_M * (pdt / 100) * DiasPrestDinero

                    VDCanc2 = SDI_M * (crpt / 100) * DiasGastosMed

                    ' The base is capped at ivst times SalarioMinimoDf. With ivst 25 and a unit of
                    ' 100 the cap is 2500, so an SDI of 3000 is charged as 2500 while an SDI of
                    ' 500 is charged as it is. cvst caps the next part the same way.
                    If mTrab.SueldoIntegrado >= ivst * ValorUnitarioMaxLey Then
                        VDCanc3 = ValorUnitarioMaxLey * ivst * (ivt / 100) * DiasInvalidez
                    Else
                        VDCanc3 = mTrab.SueldoIntegrado * (ivt / 100) * DiasInvalidez
                    End If

                    If mTrab.SueldoIntegrado >= cvst * ValorUnitarioMaxLey Then
                        VDCanc6 = ValorUnitarioMaxLey * cvst * (cvt / 100) * DiasCesantia
                    Else
                        VDCanc6 = mTrab.SueldoIntegrado * (cvt / 100) * DiasCesantia
                    End If

                    If Diff < 0 Then
                        Diff = 0
                    End If

                    ' 52 is the sum of the five parts, and 52A is cleared.
                    col("52").Total = Diff + VDCanc1 + VDCanc2 + VDCanc3 + VDCanc6

                    col("52A").Total = 0


                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_Imss_fin : " & ex.Message)
        End Try
    End Function

    '53. VALES DE DESPENSA
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Calculado a la base de 45
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Unless captured, 53 copies the current 45, so it depends on 45 already holding this
            ' run's value.
            If col("53").Capturado = True Then
                col("53").Total = col("53").Cap1
            Else
                col("53").Total = col("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    '54B. DEV. FONDO DE AHORROS TRABAJADOR

    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'Datos del Archivo de Acumulados
        Try
            ' When 54B is not captured and balance 54 exists, 54B is balances 54 and 54A plus
            ' twice the current 42, less the 54B accumulated in the year: 5000 + 5000 + 2 * 200 -
            ' 1000 = 9400. Balance 54A is read without its own check, so it has to exist whenever
            ' 54 does.
            Dim AcumuladoAport As Double = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS("54B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf Not mSALDOS("54") Is Nothing Then
                    .Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + _
                    mCONCEPTOS("42").Total * 2 - AcumuladoAport
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 56 for credit types 1 to 4; a Tipo_mov_infonavit of 1 gives 0. The day count is
    ''' either the worker's DiasCalculoInfonavit plus DFXV, less absence and incapacity rows since
    ''' the credit start, or this payment's paid days less DAUS. The credit type then selects a
    ''' percentage of SueldoIntegrado, a fixed monthly amount or a multiple of SalarioMinimoDf, each
    ''' prorated to those days. Other credit types leave 56 unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim colAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim SMDF As Double                   'Variable del Salario Minimo
            Dim DiasDvig As Double               'Variable para calcular los dias de Vigencia
            Dim DiasMeses As Double              'Variable para calcular los dias del mes
            Dim DiasFalta As Integer             'Variable que almacena los dias de Falta
            Dim Diff As Double
            Dim Descuento As Double = 0          'solo si pasa regla de Rangos
            Dim ValorUnitarioMaxZona As Double
            Dim SDI_M As Double
            Dim criterio As String
            Dim rowsX As DataRow()

            DiasMeses = System.DateTime.DaysInMonth(periodo.FechaInicial.Year, periodo.FechaInicial.Month)

            With mCONCEPTOS("56")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                        If mTRABAJADOR.TipoCredito = 1 _
                        Or mTRABAJADOR.TipoCredito = 2 _
                        Or mTRABAJADOR.TipoCredito = 3 _
                        Or mTRABAJADOR.TipoCredito = 4 Then

                            If mTRABAJADOR.InfonavitProporcional Then

                                ' In the proportional case, each row the two filters select takes
                                ' one day off, and the result is floored at 0. The filters pick
                                ' absences of types F, O, P, R and S and incapacities of types I,
                                ' M and T for this worker, from the credit start to the period
                                ' end. Quotes in the worker key are doubled, so the key stays a
                                ' single value inside the filter expression.
                                DiasDvig = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS("DFXV").Total

                                'si hubo falta(s) e incapacidades y la persona liquida...
                                criterio = "(cve146='" & mTrab.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mTrab.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & _
                                           Format(periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                                rowsX = gdtFALTAS.Select(criterio)
                                DiasFalta = rowsX.Length

                                criterio = "(CLAVE_TRABAJADOR='" & mTrab.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mTrab.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & _
                                       Format(periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                                rowsX = gdtINCAPACIDADES.Select(criterio)

                                DiasFalta += rowsX.Length
                                DiasDvig -= DiasFalta
                                If DiasDvig <= 0 Then
                                    DiasDvig = 0
                                End If

                            Else
                                'Agregué el dia del ultimo movimiento
                                DiasDvig = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DIASC").Total + _
                                                    mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + _
                                                    mCONCEPTOS("DFXV").Total
                                ' In this branch, the days are the payment's DVIG, DIASC, DPEND,
                                ' SEPD and DFXV less DAUS, with no floor at 0.
                                DiasDvig -= mCONCEPTOS("DAUS").Total
                            End If

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                ' For types 1 and 4, credits granted up to 30 January 1998 look up
                                ' the percentage in gdtDESCUENTOsINFONAVIT, using SueldoIntegrado
                                ' measured in zone minimum wages. The column is chosen by a
                                ' ValorCredito of 20, 25 or 30, and any other value is used as the
                                ' percentage itself. If no range matches, Descuento stays 0 and so
                                ' does 56. Later credits use ValorCredito as the percentage.
                                If mTrab.FechaOtorgamiento <= New Date(1998, 1, 30) Then

                                    ValorUnitarioMaxZona = GetSalarioMinimo_(mTrab, periodo)

                                    SDI_M = (mTrab.SueldoIntegrado / ValorUnitarioMaxZona)
                                    rowsX = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SDI_M & " AND Rango_superior >= " & SDI_M)

                                    If rowsX.Length > 0 Then
                                        If mTrab.ValorCredito = 20 Then
                                            'tabla "CR1-VGTB0771" Rango Anterior a 1997-98
                                            Descuento = CDbl(rowsX(0)("20%"))
                                        ElseIf mTrab.ValorCredito = 25 Then
                                            Descuento = CDbl(rowsX(0)("25%"))
                                        ElseIf mTrab.ValorCredito = 30 Then
                                            Descuento = CDbl(rowsX(0)("30%"))
                                        Else
                                            Descuento = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    Descuento = mTRABAJADOR.ValorCredito

                                End If

                                ' A percentage of 20 on an SDI of 500 over 15 days gives 20 * 500
                                ' * 15 / 100 = 1500.
                                .Total = Descuento * (mTRABAJADOR.SueldoIntegrado * DiasDvig) / 100
                                Diff = mTRABAJADOR.SueldoIntegrado * DiasMeses * (Descuento / 100)

                            ElseIf mTRABAJADOR.TipoCredito = 2 Then

                                If DiasMeses > 0 Then

                                    ' Type 2 prorates a monthly ValorCredito by the days in the
                                    ' period's month: 3000 / 30 * 15 = 1500.
                                    .Total = (mTRABAJADOR.ValorCredito / DiasMeses) * DiasDvig

                                    Diff = mTRABAJADOR.ValorCredito

                                    Diff = (Diff / 30) * DiasMeses

                                Else
                                    .Total = 0
                                    Diff = 0

                                End If

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then    ' Veces el Salario Minimo General

                                SMDF = gPARAMS02.SalarioMinimoDf
                                ' Type 3 multiplies SalarioMinimoDf by ValorCredito, doubles it,
                                ' and prorates it over Dias_Bim of the period: 100 * 20 * 2 / 61 *
                                ' 15 gives about 983.61.
                                .Total = (SMDF * mTRABAJADOR.ValorCredito * 2) / periodo.Dias_Bim * DiasDvig

                                Diff = (SMDF * mTRABAJADOR.ValorCredito)
                                Diff = (Diff / 30) * DiasMeses

                            End If
                        End If
                    Else
                        .Total = 0
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavit_fin : " & ex.Message)
        End Try

    End Function


    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Modificado 31/10/2002
            'Modificado 16/01/2006
            '
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim finicial As DateTime
            Dim ffinal As DateTime
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim DiasNomina As Integer
            Dim DI As Integer
            Dim rows As DataRow()
            Dim criterio As String
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

            DiasNomina = 0
            DI = 0
            '
            '
            If col("DINCAP").Capturado = True Then
                col("DINCAP").Total = col("DINCAP").Cap1

            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteIncapacidades = "A" Then

                    finicial = periodo.FechaCorteInicial
                    ffinal = periodo.FechaCorteFinal

                Else ' pago corte nominal

                    finicial = periodo.FechaInicial
                    ffinal = periodo.FechaFinal

                End If

                ' A last movement inside the window moves its start, so the days before that
                ' movement are not counted.
                If mTrab.FechaUltimoMov >= finicial And mTrab.FechaUltimoMov <= ffinal Then

                    finicial = mTrab.FechaUltimoMov

                End If

                criterio = "(cve146='" & mTrab.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(finicial, "dd/MM/yyyy") & "' and fha194<='" & _
                           Format(ffinal, "dd/MM/yyyy") & "') and (tipo ='I')"
                rows = gdtFALTAS.Select(criterio)
                DiasNomina = rows.Length

                ' For categories starting with S, six or more rows become 7: 6 rows give 7, while
                ' 5 rows stay 5.
                If Mid(periodo.Categoria.Trim, 1, 1) = "S" And DiasNomina >= 6 Then
                    DiasNomina = 7
                End If

                col("DINCAP").Cap1 = DiasNomina
                col("DINCAP").Total = DiasNomina

            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    '
    '
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Aguinaldo As Integer = 0
        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Either a capture, or any non-zero Cap1 even without the capture flag, sets DVIG
            ' directly from Cap1.
            If col("DVIG").Cap1 <> 0 Or col("DVIG").Capturado = True Then
                col("DVIG").Total = col("DVIG").Cap1
            Else
                ' With PagoConfianza, month-end payments for worker types other than SA are held
                ' to 15 days when the period has at least 15 and the worker has more than 15. For
                ' example, 16 worked and 2 in DVAC give 13. In the other cases DVAC is taken off
                ' DiasTrabajados, and the result is floored at 0 below.
                If gPARAMS02.PagoConfianza = True Then
                    If mTrab.TipoTrabajador.Trim <> "SA" And periodo.IsMesFin Then
                        If periodo.Dias >= 15 And mTrab.DiasTrabajados > 15 Then
                            col("DVIG").Total = 15 - col("DVAC").Total
                        Else
                            col("DVIG").Total = mTrab.DiasTrabajados - col("DVAC").Total
                        End If
                    Else
                        col("DVIG").Total = mTrab.DiasTrabajados - col("DVAC").Total

                    End If

                Else
                    col("DVIG").Total = mTrab.DiasTrabajados - col("DVAC").Total
                End If
            End If

            If col("DVIG").Total < 0 Then
                col("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '
    '
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim ausentismos As DataTable
            Dim Mes As Integer = CInt(periodo.FechaCorteFinal.Month.ToString) - 1
            Dim año As Integer = periodo.FechaCorteFinal.Year.ToString
            Dim fecha1 As Date
            Dim fecha2 As Date
            Dim cuenta1 As Integer
            Dim rows As DataRow()    'Variable para Seleccionar las filas de una tabla
            Dim criterio As String        'condicion del criterio
            '
            '
            If Mes <= 0 Then
                Mes = 12
                año = año - 1
            End If

            fecha1 = New Date(año, Mes, 23)
            fecha2 = New Date(periodo.FechaCorteFinal.Year, periodo.FechaCorteFinal.Month, 22)

            'agregado ('F','I','O','P','R','S','PE')
            ausentismos = mTrab.GetAusentismos
            ' Counts absences of types F, I, O, P, R, S and PE between the period's cut dates;
            ' with no absence table, the count is 0.
            If Not ausentismos Is Nothing Then
                criterio = "(fecha_ausentismo>=#" & Format(periodo.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                           "(fecha_ausentismo<=#" & Format(periodo.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                           "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                rows = ausentismos.Select(criterio)
                cuenta1 = rows.Length
            End If
            col("DAUS").Total = 0

            ' DAUS takes that count and is subtracted from DVIG, which must already be set. The
            ' floor keeps DVIG at 0 when absences exceed it: DVIG 3 with 5 absences gives 0.
            col("DAUS").Total = cuenta1

            col("DVIG").Total -= col("DAUS").Total

            If col("DVIG").Total < 0 Then
                col("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function


    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Modificado 13/11/2002
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Toto, resta As Double

            ' The net is rounded to a whole number, and the difference goes to REDO and into DEDU
            ' so that PERC minus DEDU still equals TOTA. A net of 1234.56 rounds to 1235, REDO
            ' becomes -0.44, and DEDU drops by 0.44. Math.Round sends an exact .5 to the even
            ' neighbour, so 1234.5 gives 1234.
            col("TOTA").Total = col("PERC").Total - col("DEDU").Total
            Toto = Math.Round(col("TOTA").Total, 0)
            resta = col("TOTA").Total - Toto

            resta = Math.Round(resta, 2)

            col("REDO").Total = resta

            col("TOTA").Total = Toto

            col("DEDU").Total += col("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits 32, 32A and 33 against one shared exempt cap of 90 SalarioMinimoDf per year of
    ''' Antiguedad. The cap is filled by 32 first, then 32A, then 33, and the results go to EX32,
    ''' EX32A and EX33 and to each concept's Exento and Gravado. This method must run after the
    ''' three concepts are set; ProcesarCalculoFiniquito calls it right after them.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim antig As Integer
            Dim valorUnitarioMaxLey As Double
            Dim P32 As Double
            Dim P32A As Double
            Dim P33 As Double
            Dim EX32 As Double
            Dim EX32A As Double
            Dim EX33 As Double
            Dim Pgr21 As Double
            Dim TotEX3 As Double

            ' Antiguedad is rounded to whole years with Math.Round, so 4.5 gives 4 and 4.6 gives
            ' 5. Zero years make the cap 0, and then every amount is taxable.
            antig = CInt(Math.Round(mTRABAJADOR.Antiguedad, 0))

            valorUnitarioMaxLey = gPARAMS02.SalarioMinimoDf
            TotEX3 = valorUnitarioMaxLey * 90 * antig
            Pgr21 = mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total

            P32 = mCONCEPTOS("32").Total
            P32A = mCONCEPTOS("32A").Total
            P33 = mCONCEPTOS("33").Total
            EX32 = 0
            EX32A = 0
            EX33 = 0

            ' A unit of 100 and 5 years give a cap of 45000. With 32 at 30000, 32A at 10000 and 33
            ' at 8000, the sum of 48000 is over the cap. So 32 and 32A are fully exempt, 33 gets
            ' the remaining 5000, and 3000 of 33 is taxable.
            If Pgr21 > 0 Then
                If Pgr21 <= TotEX3 Then
                    EX32 = P32
                    EX32A = P32A
                    EX33 = P33

                Else
                    If P32 >= TotEX3 Then
                        EX32 = TotEX3

                    Else
                        EX32 = P32
                        If P32A >= (TotEX3 - EX32) Then
                            EX32A = TotEX3 - EX32

                        Else
                            EX32A = P32A
                            If P33 >= (TotEX3 - EX32 - EX32A) Then
                                EX33 = TotEX3 - EX32 - EX32A
                            Else
                                EX33 = P33

                            End If

                        End If

                    End If
                End If

            Else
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

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Runs the whole settlement in a fixed order over one shared concept collection. Day counts
    ''' come first, since the perceptions price those days. The perceptions follow, keeping
    ''' dependent pairs in order: 20A before 21, 32 through 33 before their shared exemption, and 44
    ''' before 44A. The totals and PGR1 come before the tax step that reads them, and deductions and
    ''' provisions then come before the totals are taken again. LiqPrestamos is passed only to
    ''' fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
                              ByVal LiqPrestamos As Boolean)
        Try

            With Me

                ' PERCEPCIONES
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

                .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '1ER. PERCEPCION SUELDO DE VIGENCIA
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

                .p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' This step clears its own concepts before adding taxable parts to PGR1, and it is
                ' called once in the sequence.
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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
                ' 20A runs before 21, so a percentage capture on 21 works on this run's 20A.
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
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' 32, 32A, 32B and 33 are all set before c_EXENTOS_INDEMNIZACION_ splits 32, 32A
                ' and 33.
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_40_PremioPuntualidad_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' 44 sets EX44 and 44A adds to it, so these two calls must stay in this order.
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'se van a ascender las percepciones calculadas

                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                ' The perception totals, exemptions and PGR1 are gathered before the tax step
                ' below reads PGR1.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' DEDUCCIONES

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' The cumulative-month version of 51 is the one used here, and its captured
                ' overrides run last inside it.
                .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_52_Imss_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                .d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_56_CreditoInfonavit_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

                ' DEDUCCION CALCULOS PROVISIONALES
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'se vuelve a ascender PERCEPCIONES
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' se vuelve a ascender DEDUCCIONES
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC and DEDU are recomputed just before these steps, so the closing steps see
                ' totals that include every deduction and provision above.
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With

        Catch ex As Exception
            ' The outer handler sees only errors that escape the called methods. The methods of
            ' this class catch their own errors, so a failure in one of them shows its message and
            ' the sequence carries on.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
