' Computes vacation pay, the vacation premium and several other payroll concepts for one worker
' and period. Each function writes into a shared collection of concepts keyed by code: it reads
' captured inputs (Capturado, Cap1 to Cap3) or other concepts' totals, sets Total, and splits
' Total into Exento and Gravado. Several functions add their taxable amounts to PGR1, and the
' premium variants add their exempt amount to EXEN. Call order matters because the vacation
' functions feed the premium. The proportional premium multiplies the totals of 20 and 20A. p_20A
' also marks 21 as captured with a Cap1 factor. p_21_PRIMA_VACACIONAL_ either computes a captured
' premium itself or hands off to the aniversario, proportional or captured variant, chosen by
' company key and gPARAMS02.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_CALDENOR_034
    Implements I_FORMULARIO
    ''' <summary>
    ''' Computes vacation pay (concept 20). When 20 is captured, a nonzero Cap1 is a day count
    ''' multiplied by SueldoDiario; otherwise Cap2 is taken as the amount. When 20 is not captured,
    ''' the day count comes from the DVAC total. For example, 6 days at a daily wage of 400 give
    ''' 2400. The whole amount is taxable.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' DVAC.Cap1 is set to the captured days, while the uncaptured branch
                            ' below reads DVAC.Total instead.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If

                    Else
                        ' With no capture and a DVAC total of zero or less, Total and Cap1 keep
                        ' whatever values they already held, and that Total is still added to PGR1
                        ' below.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    ' PGR1 is a running sum across concepts, so running this function twice for
                    ' the same worker adds the amount twice.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With

        Catch ex As Exception
            ' On any error the message is shown and the function ends. Assignments already made
            ' stay in the collection, and since no return value is set, the caller receives
            ' Nothing.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay for the payroll (20A) from the seniority table. The
    ''' result is vacation days per day of the year, times the days paid in the period, times the
    ''' daily wage. It also leaves concept 21 captured with the same factor in Cap1.
    ''' </summary>
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim DiasMes As Integer
                        Dim RowsDT As DataRow()
                        Dim DiasVac As Integer = 0
                        Dim FactorPrima As Double = 0
                        Dim PrimaVac As Double = 0

                        ' Holds the number of days in the month of the period start (28 to 31);
                        ' only the value 31 is tested, to decide the extra day.
                        Dim Dias30 As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim MesQuincenaDoble As Integer = 0

                        ' An extra paid day is counted only when all five conditions hold: a
                        ' 31-day month, a category starting with Q, the last period of the month,
                        ' a worker type starting with C and the PagoConfianza setting on.
                        If Dias30 = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin _
                            And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
                            And gPARAMS02.PagoConfianza = True Then '<---agregue gPARAMS.PagoConfianza para validar si aplica Quincena Doble 28/02/2023
                            MesQuincenaDoble = 1
                        End If

                        ' Completed years plus one. For example, a December hire with a period
                        ' ending in January gives 0 + 1 = 1. The result is matched against the
                        ' antiguedad column.
                        DiasMes = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Single quotes in the worker type are doubled so the DataTable.Select
                        ' filter stays a valid string literal. The seniority value is compared as
                        ' text against the antiguedad column, so the row must hold the same
                        ' digits.
                        RowsDT = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & DiasMes & "'")
                        ' When no row matches, DiasVac and PrimaVac stay at zero, so 20A comes out
                        ' as zero and 21 is still marked captured with Cap1 zero.
                        If RowsDT.Length > 0 Then
                            DiasVac = RowsDT(0).Item("dias_vacaciones")
                            FactorPrima = RowsDT(0).Item("porcentaje_prima")
                            PrimaVac = DiasVac / 365
                        End If
                        ' Marking 21 as captured with Cap1 set makes a later
                        ' p_21_PRIMA_VACACIONAL_ call take its captured branch. That branch
                        ' computes Cap1 × SueldoDiario × f_pvaca / 100 instead of dispatching by
                        ' TipoPrimaVacacional. With Cap1 zero it falls through to Cap2.
                        mCONCEPTOS.Item("21").Cap1 = PrimaVac
                        mCONCEPTOS.Item("21").Capturado = True
                        mCONCEPTOS.Item("20A").Cap1 = PrimaVac
                        ' Example: 12 vacation days give 12 / 365 ≈ 0.032877. With DNOM 15, DPEND
                        ' 0 and the extra day 1, the factor is 16 × 0.032877 ≈ 0.52603, and at a
                        ' daily wage of 500 the total is about 263.01. Nothing is added to PGR1
                        ' here.
                        mCONCEPTOS.Item("20A").Total = (PrimaVac * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + MesQuincenaDoble) * mTRABAJADOR.SueldoDiario)
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the vacation premium (21). A captured value is computed here with only the
    ''' per-period exemption check. Otherwise the work goes to the aniversario, proportional or
    ''' captured variant, chosen by company key and gPARAMS02.TipoPrimaVacacional.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            ' The exemption cap is 15 daily UMA when the concept's Exento_UMA flag
                            ' is set, otherwise 15 daily minimum wages; a daily UMA of 100 gives
                            ' 1500. IIf evaluates both operands, so both parameters are read
                            ' either way.
                            Dim EXENTOS As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            Dim oCONCEPTO As CLS_CONCEPTO


                            If mCONCEPTOS.Item("21").Capturado Then

                                ' Cap1 is a day count priced at the daily wage and the worker's
                                ' premium percentage, e.g. 12 × 500 × 25 / 100 = 1500. Cap2 is a
                                ' fixed amount; with neither set, the total is zero.
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                Else
                                    mCONCEPTOS.Item("21").Total = 0
                                End If

                                mCONCEPTOS.Item("EX21").Total = 0
                                ' Only the per-period cap applies here; the annual accumulated
                                ' exemption is not consulted in this branch. With a total of 2000
                                ' and a cap of 1500, the split is 1500 exempt and 500 taxable.
                                If mCONCEPTOS.Item("21").Total <> 0 Then
                                    If EXENTOS > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - EXENTOS)
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = EXENTOS
                                        mCONCEPTOS.Item("21").Exento = EXENTOS
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If


                            Else
                                ' Company 003 goes to the aniversario variant only for category
                                ' factor C, and other 003 categories get no calculation here. All
                                ' other companies follow TipoPrimaVacacional, and a value other
                                ' than P, A or C leaves 21 untouched.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, _
                                                    mPERIODO, mCONCEPTOS, _
                                                    mCONCEPTOSANUALES)
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, _
                                                    mPERIODO, mCONCEPTOS, _
                                                    mCONCEPTOSANUALES)
                                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, _
                                                    mPERIODO, mCONCEPTOS, _
                                                    mCONCEPTOSANUALES)
                                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, _
                                                    mPERIODO, mCONCEPTOS, _
                                                    mCONCEPTOSANUALES)
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the premium as a percentage of the vacation pay already in 20 and 20A, so those
    ''' concepts must hold their totals for the period before this runs. When an annual collection
    ''' is given, the exempt part is limited to what remains of the yearly cap.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim EXENTOS As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim oCONCEPTO As CLS_CONCEPTO

                            If mCONCEPTOS.Item("21").Capturado Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                                Else
                                    mCONCEPTOS.Item("21").Total = 0
                                End If
                            Else
                                ' Uncaptured example: 2400 of vacation pay plus 263 proportional,
                                ' at an f_pvaca of 25, give 2663 × 0.25 = 665.75.
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
                            End If

                            ' Validamos si se tendra que cobrar la prima vacacional en el sistema o sólo traer la proporcional
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                ' The remaining exemption is the cap minus what EX21 has
                                ' accumulated in the year, floored at zero; in the first period of
                                ' the year the full cap applies. Example: a cap of 1500 and 900
                                ' accumulated leave 600, so a premium of 665.75 splits into 600
                                ' exempt and 65.75 taxable.
                                oCONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                Dim EXENTOSAUX As Double = 0
                                If mPERIODO.IsAnioInicio = True Then
                                    EXENTOSAUX = EXENTOS
                                Else
                                    ' Equal text forms give zero, the same result the subtraction
                                    ' would give.
                                    If EXENTOS.ToString = oCONCEPTO.AcumuladoAnual.ToString Then
                                        EXENTOSAUX = 0
                                    Else
                                        EXENTOSAUX = EXENTOS - oCONCEPTO.AcumuladoAnual
                                    End If
                                End If
                                If EXENTOSAUX < 0 Then
                                    EXENTOSAUX = 0
                                End If
                                ' If the remaining exemption exceeds the premium, the whole
                                ' premium is exempt. A remaining exemption of zero makes the
                                ' premium fully taxable.
                                If EXENTOSAUX > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    If EXENTOSAUX > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = EXENTOSAUX
                                        mCONCEPTOS.Item("21").Exento = EXENTOSAUX
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = 0
                                        mCONCEPTOS.Item("21").Exento = 0
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If
                            Else
                                ' Without an annual collection only the per-period cap is applied,
                                ' as in the dispatcher's captured branch.
                                If EXENTOS > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - EXENTOS)
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = EXENTOS
                                    mCONCEPTOS.Item("21").Exento = EXENTOS
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If

                            ' EXEN collects exempt amounts across concepts. This line runs on
                            ' every path that completes, adding whatever EX21 now holds.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the premium only in the period whose window contains the worker's anniversary in the
    ''' exercise year. The amount is vacation days (f_vaca) times the daily wage times the premium
    ''' percentage, with the exemption limited as in the proportional variant. Company 003 with
    ''' category factor S is sent to the proportional calculation instead.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim oCONCEPTO As CLS_CONCEPTO

                            Dim FechaBase As Date
                            Dim AntG As Double
                            Dim f_vaca As Integer = 0
                            Dim n_mes As Integer = 0
                            Dim ResultadoAuxAntG As Integer
                            Dim FechaBaseString As String
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date
                            Dim PagaPrima As Boolean = False
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, _
                                    mPERIODO, mCONCEPTOS, _
                                     mCONCEPTOSANUALES)
                                Exit Function
                            End If
                            Dim EXENTOS As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' A FechaIngreso equal to Nothing (the default date) means no hire
                            ' date was set, so FechaAlta is used.
                            FechaBase = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                            ' A 29 February base date is moved to the 28th in non-leap exercises,
                            ' so the anniversary string below names a real date.
                            If mPERIODO.IsBisiesto = False And FechaBase.Day.ToString = "29" And FechaBase.Month.ToString = "2" Then
                                FechaBase = FechaBase.AddDays(-1)
                            End If


                            ' Builds the anniversary in the exercise year as day/month/year. CDate
                            ' parses it with the current culture, so this relies on a day-first
                            ' date order.
                            FechaBaseString = FechaBase.Day.ToString & "/" & FechaBase.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                            ' PA uses the period's own dates and always allows payment. IM and FM
                            ' use the whole accumulation month, from day 1 to Dias_Mes, but allow
                            ' payment only in its first (IM) or last (FM) period. Any other
                            ' setting leaves PagaPrima false, so no premium is computed.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                                PagaPrima = True
                            End If
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                FechaInicial = CDate("1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                FechaFinal = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                                If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                    PagaPrima = True
                                End If

                                If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                    PagaPrima = True
                                End If

                            End If
                            f_vaca = mTRABAJADOR.f_vaca
                            n_mes = mTRABAJADOR.f_pvaca
                            ' Payment requires the base date to fall before the window start and
                            ' the anniversary to fall inside the window. Example: a hire on the
                            ' 10th of March of an earlier year, with MesAcumula 3 and IM, pays in
                            ' the first March period, because the anniversary lies between the 1st
                            ' and the last day of March.
                            If PagaPrima = True And FechaBase < FechaInicial And FechaInicial <= CDate(FechaBaseString) And FechaFinal >= CDate(FechaBaseString) Then
                                AntG = DateDiff(DateInterval.Day, FechaBase, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                                AntG = Decimal.Truncate(AntG)
                                AntG = AntG + 1
                                ' Example: f_vaca 12, a daily wage of 500 and n_mes (taken from
                                ' f_pvaca) 25 give 12 × 500 × 0.25 = 1500.
                                mCONCEPTOS.Item("21").Total = f_vaca * mTRABAJADOR.SueldoDiario * (n_mes / 100)

                                mCONCEPTOS.Item("21").Cap1 = f_vaca

                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                    ' For company 009, Cap3 keeps the premium divided by 365, and
                                    ' that value becomes the base of the recomputed total.
                                    mCONCEPTOS.Item("21").Cap3 = mCONCEPTOS.Item("21").Total / 365
                                    ResultadoAuxAntG = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(FechaBaseString)) And (mPERIODO.FechaFinal >= CDate(FechaBaseString))
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3 * ResultadoAuxAntG
                                End If

                                ' Uses the same remaining-exemption rule as the proportional
                                ' variant: the full cap in the first period of the year, otherwise
                                ' the cap minus the year's accumulated EX21, floored at zero.
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    oCONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                    Dim EXENTOSAUX As Double = 0
                                    If mPERIODO.IsAnioInicio = True Then
                                        EXENTOSAUX = EXENTOS
                                    Else
                                        If EXENTOS.ToString.Trim = oCONCEPTO.AcumuladoAnual.ToString.Trim Then
                                            EXENTOSAUX = 0
                                        Else
                                            EXENTOSAUX = EXENTOS - oCONCEPTO.AcumuladoAnual
                                        End If
                                    End If
                                    If EXENTOSAUX < 0 Then
                                        EXENTOSAUX = 0
                                    End If
                                    If EXENTOSAUX > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf EXENTOSAUX > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = EXENTOSAUX
                                        mCONCEPTOS.Item("21").Exento = EXENTOSAUX
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf EXENTOSAUX = 0 Then
                                        mCONCEPTOS.Item("EX21").Total = 0
                                        mCONCEPTOS.Item("21").Exento = 0
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                Else
                                    If EXENTOS > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = EXENTOS
                                        ' The amount above the cap is added to PGR1, e.g. 2000 −
                                        ' 1500 = 500.
                                        mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - EXENTOS)
                                        mCONCEPTOS.Item("21").Exento = EXENTOS
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If
                            End If
                            ' Runs even when no premium was paid in this period, so EXEN receives
                            ' whatever EX21 already held.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the premium only from captured values. When 21 is not captured, its Total is kept
    ''' as it stands and only the exemption split is redone.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim EXENTOS As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim oCONCEPTO As CLS_CONCEPTO
                            If mCONCEPTOS.Item("21").Capturado Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    ' Cap2 is overwritten with the worker's premium percentage, so
                                    ' the captured day count in Cap1 is priced as Cap1 ×
                                    ' SueldoDiario × f_pvaca / 100. Without Cap1, Cap3 is taken as
                                    ' the amount.
                                    mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)

                                Else
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                                End If
                            End If

                            Dim EXENTOSAUX As Double = 0
                            ' The remaining exemption is the cap minus the accumulated EX21,
                            ' floored at zero, except in the first period of the year, where the
                            ' full cap applies.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                oCONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio = True Then
                                    EXENTOSAUX = EXENTOS
                                Else
                                    EXENTOSAUX = EXENTOS - oCONCEPTO.AcumuladoAnual
                                End If
                                If EXENTOSAUX < 0 Then
                                    EXENTOSAUX = 0
                                End If
                                If EXENTOSAUX > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf EXENTOSAUX > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = EXENTOSAUX
                                    mCONCEPTOS.Item("21").Exento = EXENTOSAUX
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            Else
                                If EXENTOS > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - EXENTOS)
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = EXENTOS
                                    mCONCEPTOS.Item("21").Exento = EXENTOS
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the total; otherwise the existing total is kept. The whole amount is
    ''' taxable and added to PGR1.
    ''' </summary>
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. When all three
    ''' are zero, the previous total stays and is still added to PGR1.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as 21A: a captured Cap1 becomes the total, which is fully taxable
    ''' and added to PGR1.
    ''' </summary>
    Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then
                    .Item("23").Total = .Item("23").Cap1
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the total from a captured Cap1 and marks it all taxable. Unlike the perception concepts
    ''' around it, the amount is not added to PGR1.
    ''' </summary>
    Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1
                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero rule as 22 over Cap1, Cap2 and Cap3, with the result fully
    ''' taxable and added to PGR1.
    ''' </summary>
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates a captured monthly amount by the days counted in the period. An uncaptured total is
    ''' kept and still added to PGR1.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' Ayuda Renta Sera Proporcional en esta Clase
                        Dim Dias30 As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim DiasLab As Double

                        ' Days counted are the sum of the first four day concepts less the last
                        ' three; a negative result makes the total negative.
                        DiasLab = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        DiasLab = DiasLab - (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASS").Total)

                        If mCONCEPTOS.Item("27").Capturado Then
                            ' Company 008 divides the amount by 30, category factor C by 15, and
                            ' the rest by the days in the month of the period start. Example: 3000
                            ' in a 31-day month with 14 days gives 3000 / 31 × 14 ≈ 1354.84.
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 30) * DiasLab
                            Else
                                'si PAGO QO2 entonces calculamos la Ayuda Renta entre 15
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 15) * DiasLab
                                Else
                                    mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / Dias30) * DiasLab
                                End If
                            End If
                        End If
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27").Total
                        mCONCEPTOS.Item("27").Exento = 0
                        mCONCEPTOS.Item("27").Gravado = mCONCEPTOS.Item("27").Total - mCONCEPTOS.Item("27").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

End Class
