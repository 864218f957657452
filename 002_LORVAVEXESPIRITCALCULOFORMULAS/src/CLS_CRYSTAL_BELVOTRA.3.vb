' Computes the vacation premium and several other payroll earning concepts for one worker and
' period. It writes Total, Exento, Gravado and capture fields directly into the concept objects of
' the passed collection. p_21_PRIMA_VACACIONAL_ is the entry point for concept 21: it settles a
' captured amount itself, or dispatches by company key and gPARAMS02.TipoPrimaVacacional to the
' proportional, anniversary or captured variant. Those variants share one exemption rule: fifteen
' times GetSalarioMinimo_, less what EX21 has already accumulated this year, is exempt and the
' rest is taxable, with some paths adding the excess to PGR1. The remaining methods each resolve
' their own concept from Cap1 to Cap3, and every method shows errors in a message box instead of
' raising them.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO

    ''' <summary>
    ''' PRIMA VACACIONAL UNICA
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Results travel only through the passed concept objects, since the function has no
        ' Return. Any exception is shown and swallowed, so concepts may be left partly updated.
        Try

            Dim mCONCEPTONOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' COLECCION DE CONCEPTOS DEL TRABAJADOR
            ' EJEMPLO: mCONCEPTONOM("ID DE CONCEPTO")

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO       '--- contiene la definicion del Periodo actual

            Dim mCONCEPTOSANU As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' The annual exemption ceiling is fifteen times the value from GetSalarioMinimo_; for
            ' example, 100 gives 1500.
            Dim mSALARIO As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRAB, mPER) * 15


            ' A captured concept 21 is settled here and the function exits, so neither the company
            ' check nor TipoPrimaVacacional applies. EX21 is not added into EXEN on this path, as
            ' the helper methods do.
            If mCONCEPTONOM("21").Capturado Then

                If mCONCEPTONOM("21").Cap1 <> 0 Then
                    ' Cap1 holds days: 6 days × SueldoDiario 200 × f_pvaca 25 / 100 gives 300.
                    ' Cap2 is a fixed amount, used only when Cap1 is zero.
                    mCONCEPTONOM("21").Total = mCONCEPTONOM("21").Cap1 * mTRAB.SueldoDiario * (mTRAB.f_pvaca / 100)
                ElseIf mCONCEPTONOM("21").Cap2 <> 0 Then
                    mCONCEPTONOM("21").Total = mCONCEPTONOM("21").Cap2
                Else
                    mCONCEPTONOM("21").Total = 0
                End If

                ' From the second period of the year on, the ceiling is reduced by the exempt
                ' amount already accumulated in EX21 and floored at zero; for example, 1500 − 1000
                ' leaves 500. A missing annual collection keeps the full ceiling.
                If Not mCONCEPTOSANU Is Nothing AndAlso Not mPER.IsAnioInicio Then
                    mSALARIO = mSALARIO - mCONCEPTOSANU("EX21").AcumuladoAnual
                    If mSALARIO < 0 Then mSALARIO = 0
                End If

                If mCONCEPTONOM("21").Total <> 0 Then
                    ' When the remaining ceiling exceeds the premium, the whole premium is exempt.
                    ' Otherwise only the ceiling is exempt: Total 800 with 500 left gives Exento
                    ' 500 and Gravado 300. A zero total writes nothing to EX21 or to the split.
                    If mSALARIO > mCONCEPTONOM("21").Total Then

                        mCONCEPTONOM("EX21").Total = mCONCEPTONOM("21").Total
                        mCONCEPTONOM("PGR1").Total += mCONCEPTONOM("21").Total - mSALARIO

                        mCONCEPTONOM("21").Exento = mCONCEPTONOM("21").Total
                        mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento

                    Else

                        mCONCEPTONOM("EX21").Total = mSALARIO
                        mCONCEPTONOM("21").Exento = mSALARIO
                        mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento
                    End If
                End If

                '---  13/02/2013 Prima Vacacional capturada en Nomina
                Exit Function
            End If

            ' Company key "003" with category "C" always uses the anniversary rule, whatever
            ' TipoPrimaVacacional says.
            If mTRAB.ClaveCompania.Trim = "003" And mTRAB.CategoriaFactor.Trim = "C" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRAB, mPER, mCONCEPTONOM, mCONCEPTOSANU)
                Exit Function
            End If


            ' For company "003" with any other category, none of the variants runs, so concept 21
            ' keeps whatever it held. An unrecognised TipoPrimaVacacional likewise leaves it
            ' untouched.
            If Not mTRAB.ClaveCompania.Trim = "003" Then
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, mPER, mCONCEPTONOM, mCONCEPTOSANU)

                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRAB, mPER, mCONCEPTONOM, mCONCEPTOSANU)

                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRAB, mPER, mCONCEPTONOM, mCONCEPTOSANU)

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' PRIMA VACACIONAL PROPORCIONAL
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Reached from the dispatcher with TipoPrimaVacacional "P", and from the anniversary
        ' method for company "003" category "S". It derives the premium, splits it into exempt and
        ' taxable parts, and adds the exempt part to EXEN.
        Try
            Dim mCONCEPTOSANU As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mCONCEPTONOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO       '--- contiene la definicion del Periodo actual

            Dim mSALARIO As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRAB, mPER) * 15
            Dim sumConceptoExento As Double

            If mCONCEPTONOM("21").Capturado Then

                ' Captured options apply in priority order: Cap1 as days at the premium
                ' percentage, Cap2 as a fixed amount, then Cap3 as a percentage of concepts 20 and
                ' 20A. For example, 20 and 20A totalling 2000 with Cap3 25 give 500.
                If mCONCEPTONOM("21").Cap1 <> 0 Then
                    mCONCEPTONOM("21").Total = mCONCEPTONOM("21").Cap1 * mTRAB.SueldoDiario * (mTRAB.f_pvaca / 100)
                ElseIf mCONCEPTONOM("21").Cap2 <> 0 Then
                    mCONCEPTONOM("21").Total = mCONCEPTONOM("21").Cap2
                ElseIf mCONCEPTONOM("21").Cap3 <> 0 Then
                    mCONCEPTONOM("21").Total = (mCONCEPTONOM("20").Total + mCONCEPTONOM("20A").Total) * (mCONCEPTONOM("21").Cap3 / 100)
                Else
                    mCONCEPTONOM("21").Total = 0
                End If

            Else
                ' When not captured, the premium is f_pvaca percent of concepts 20 plus 20A, so
                ' those must already be computed in the same run. Cap1 records their combined
                ' days.
                mCONCEPTONOM("21").Total = (mCONCEPTONOM("20").Total + mCONCEPTONOM("20A").Total) * (mTRAB.f_pvaca / 100)
                mCONCEPTONOM("21").Cap1 = mCONCEPTONOM("20").Cap1 + mCONCEPTONOM("20A").Cap1
            End If


            If Not mCONCEPTOSANU Is Nothing Then

                Dim mCONCEPTONOMEXEN21 As CLS_CONCEPTO = mCONCEPTOSANU("EX21")

                ' In the first period of the year, the whole ceiling is available and the EX21
                ' accumulation is ignored.
                If mPER.IsAnioInicio Then
                    sumConceptoExento = mSALARIO '----------------------
                Else
                    ' The ceiling and the accumulation are compared by their text forms; an exact
                    ' match means the year's exemption is used up.
                    If mSALARIO.ToString = mCONCEPTONOMEXEN21.AcumuladoAnual.ToString _
                     Then
                        sumConceptoExento = 0       '--- No hay salario exento disponible
                    Else
                        sumConceptoExento = mSALARIO - mCONCEPTONOMEXEN21.AcumuladoAnual
                    End If
                End If
                If sumConceptoExento < 0 Then sumConceptoExento = 0

                ' A remaining exemption equal to the total falls to the else branch. There the
                ' whole total becomes exempt and a net zero is added to PGR1.
                If sumConceptoExento > mCONCEPTONOM("21").Total Then

                    mCONCEPTONOM("EX21").Total = mCONCEPTONOM("21").Total
                    mCONCEPTONOM("21").Exento = mCONCEPTONOM("21").Total
                    mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento

                Else
                    If sumConceptoExento > 0 Then

                        mCONCEPTONOM("EX21").Total = sumConceptoExento
                        mCONCEPTONOM("PGR1").Total += mCONCEPTONOM("21").Total - sumConceptoExento
                        mCONCEPTONOM("21").Exento = sumConceptoExento
                        mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento
                    Else
                        ' With nothing left to exempt, EX21 and Exento are set to 0.01 while
                        ' Gravado takes the full total.
                        mCONCEPTONOM("EX21").Total = 0.01
                        mCONCEPTONOM("21").Exento = 0.01
                        mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total
                    End If
                End If
            Else
                ' Without annual data, the ceiling is not reduced by prior exemptions, and a
                ' positive total below the ceiling is fully exempt.
                If (mSALARIO > mCONCEPTONOM("21").Total) And (mCONCEPTONOM("21").Total > 0) Then

                    mCONCEPTONOM("EX21").Total = mCONCEPTONOM("21").Total
                    mCONCEPTONOM("PGR1").Total += mCONCEPTONOM("21").Total - mSALARIO
                    mCONCEPTONOM("21").Exento = mCONCEPTONOM("21").Total
                    mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento

                Else

                    ' Otherwise the exempt part is clamped between zero and the ceiling. A zero or
                    ' negative total gives 0 exempt and Gravado equal to the total.
                    mCONCEPTONOM("EX21").Total = Math.Max(0, Math.Min(mSALARIO, mCONCEPTONOM("21").Total))
                    mCONCEPTONOM("21").Exento = mCONCEPTONOM("EX21").Total
                    mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento
                End If
            End If

            ' Whichever branch ran, the EX21 total is added into the running EXEN total.
            Dim mCONCEPTONOMEXEN As CLS_CONCEPTO = mCONCEPTONOM("EXEN")
            mCONCEPTONOMEXEN.Total += mCONCEPTONOM("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' PRIMA VACACIONAL ANIVERSARIO
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Pays the premium only when the hire anniversary falls inside the current payment window,
        ' then applies the same exemption split as the proportional method.
        Try
            Dim gratifica As Boolean = False
            Dim veces_gratif As Integer = 0
            Dim Fact As Double
            Dim gratificacion As Double
            Dim fecha_inicial_periodo As Date
            Dim fecha_final_periodo As Date
            Dim new_dias_pv As Integer = 0
            Dim mCONCEPTONOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' COLECCION DE CONCEPTOS DEL TRABAJADOR

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO       '--- contiene la definicion del Periodo actual

            Dim mCONCEPTOSANU As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' Company "003" with category "S" is delegated to the proportional method, which adds
            ' to EXEN itself. The EXEN addition below sits in the Else, so it does not repeat.
            If mTRAB.ClaveCompania.Trim = "003" And mTRAB.CategoriaFactor = "S" Then ' pv diferente C/S
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, mPER, mCONCEPTONOM, mCONCEPTOSANU)
            Else
                Dim mSALARIO As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRAB, mPER) * 15

                ' FechaIngreso is used unless it is the default Date, in which case FechaAlta is
                ' used.
                Dim fechaalta As Date = IIf(mTRAB.FechaIngreso = Nothing, mTRAB.FechaAlta, mTRAB.FechaIngreso)
                ' A 29 February hire date becomes 28 February when the period year is not a leap
                ' year, so the anniversary text built next stays a valid date.
                If mPERIODO.IsBisiesto = False And fechaalta.Day.ToString = "29" And fechaalta.Month.ToString = "2" Then
                    fechaalta = fechaalta.AddDays(-1)
                End If

                ' The anniversary in the current exercise is built as day/month/year text. Later
                ' comparisons against Date values convert it with the current culture, so
                ' day-first parsing is assumed.
                Dim dia_mes As String = fechaalta.Day.ToString & "/" & fechaalta.Month.ToString & "/" & mPER.Ejercicio.ToString.Trim ' FECHA INGRESO
                ' With frequency "PA", the window is the pay period itself, and every period may
                ' pay.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    fecha_inicial_periodo = mPER.FechaInicial
                    fecha_final_periodo = mPER.FechaFinal
                    gratifica = True
                End If
                ' With frequencies "IM" and "FM", the window is the whole accumulation month, and
                ' only its first ("IM") or last ("FM") period may pay. Any other frequency leaves
                ' gratifica False, and no premium is computed.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    fecha_inicial_periodo = CDate("1/" & mPER.MesAcumula & "/" & mPER.Ejercicio)
                    fecha_final_periodo = CDate(mPER.Dias_Mes & "/" & mPER.MesAcumula & "/" & mPER.Ejercicio)
                    If mPER.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then gratifica = True
                    If mPER.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then gratifica = True
                End If
                Dim dvac As Integer = mTRAB.f_vaca
                new_dias_pv = mTRAB.f_pvaca
                ' Payment requires a hire date before the window start and an anniversary inside
                ' the window. For example, a hire on day 10 of March in an earlier year pays in a
                ' window covering this year's March.
                If gratifica And (fechaalta < fecha_inicial_periodo) And (fecha_inicial_periodo <= dia_mes) And (fecha_final_periodo >= dia_mes) Then

                    ' Counts completed years from hire to two months before the period start,
                    ' truncated, plus one; for example, 3700 days gives 10.1, truncated to 10,
                    ' then 11.
                    Fact = DateDiff(DateInterval.Day, fechaalta, mPER.FechaInicial.AddMonths(-2)) / 365
                    Fact = Convert.ToDouble(Decimal.Truncate(Fact))
                    Fact += 1

                    ' Premium = f_vaca days × SueldoDiario × f_pvaca percent; for example, 12 ×
                    ' 300 × 25/100 = 900. Cap1 records the days.
                    mCONCEPTONOM("21").Total = dvac * mTRAB.SueldoDiario * (new_dias_pv / 100)
                    mCONCEPTONOM("21").Cap1 = dvac

                    If mTRAB.ClaveCompania.Trim = "009" Then
                        ' For company "009", Cap3 stores the premium spread over 365 days, and
                        ' Total becomes that daily amount times veces_gratif.
                        mCONCEPTONOM("21").Cap3 = mCONCEPTONOM("21").Total / 365 'AÑO

                        ' fecha de corte
                        Dim fechacorte As Long = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(dia_mes))
                        veces_gratif = (fechacorte And (mPER.FechaFinal >= CDate(dia_mes)))
                        mCONCEPTONOM("21").Total = (mCONCEPTONOM("21").Cap3 * veces_gratif)
                    End If

                    If Not mCONCEPTOSANU Is Nothing Then

                        Dim mCONCEPTONOMEXEN21 As CLS_CONCEPTO = mCONCEPTOSANU("EX21")

                        If mPER.IsAnioInicio Then
                            gratificacion = mSALARIO '----------------------
                        Else
                            ' Uses the same text comparison as the proportional method: an exact
                            ' match means no exemption remains.
                            If mSALARIO.ToString.Trim = mCONCEPTONOMEXEN21.AcumuladoAnual.ToString.Trim _
                             Then
                                gratificacion = 0       '--- No hay salario exento disponible
                            Else
                                gratificacion = mSALARIO - mCONCEPTONOMEXEN21.AcumuladoAnual
                            End If
                        End If
                        If gratificacion < 0 Then gratificacion = 0

                        ' Uses the same split as the proportional method, but the taxable excess
                        ' is not added to PGR1 on this path.
                        If gratificacion > mCONCEPTONOM("21").Total Then

                            mCONCEPTONOM("EX21").Total = mCONCEPTONOM("21").Total
                            mCONCEPTONOM("21").Exento = mCONCEPTONOM("21").Total
                            mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento

                        Else
                            If gratificacion > 0 Then
                                mCONCEPTONOM("EX21").Total = gratificacion
                                mCONCEPTONOM("21").Exento = gratificacion
                                mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento
                            Else
                                ' Reachable only at zero, since negatives were floored above. EX21
                                ' and Exento get 0.01, and Gravado gets the total less 0.01.
                                If gratificacion = 0 Then
                                    mCONCEPTONOM("EX21").Total = 0.01
                                    mCONCEPTONOM("21").Exento = 0.01
                                    mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento
                                End If
                            End If
                        End If
                    Else
                        ' Without annual data, a positive total below the ceiling is fully exempt;
                        ' otherwise the exempt part is clamped between zero and the ceiling.
                        If mSALARIO > mCONCEPTONOM("21").Total And (mCONCEPTONOM("21").Total > 0) Then

                            mCONCEPTONOM("EX21").Total = mCONCEPTONOM("21").Total
                            mCONCEPTONOM("21").Exento = mCONCEPTONOM("21").Total
                            mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento
                        Else
                            mCONCEPTONOM("EX21").Total = Math.Max(0, Math.Min(mSALARIO, mCONCEPTONOM("21").Total))
                            mCONCEPTONOM("21").Exento = mCONCEPTONOM("EX21").Total
                            mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento
                        End If
                    End If

                End If

                ' Runs even when no premium was paid this period, adding whatever EX21 already
                ' holds to EXEN.
                Dim mCONCEPTONOMEXEN As CLS_CONCEPTO = mCONCEPTONOM("EXEN")
                mCONCEPTONOMEXEN.Total += mCONCEPTONOM("EX21").Total

            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Selected by TipoPrimaVacacional "C". A captured Cap1 is days paid at f_pvaca percent,
    ''' recorded in Cap2; without Cap1, the Cap3 amount is the premium. When not captured, the
    ''' existing Total is split as it stands.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTONOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' COLECCION DE CONCEPTOS DEL TRABAJADOR

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO       '--- contiene la definicion del Periodo actual

            Dim mSALARIO As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRAB, mPER) * 15
            Dim mCONCEPTOSANU As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim sumConceptoExento As Double

            If mCONCEPTONOM("21").Capturado Then

                If mCONCEPTONOM("21").Cap1 <> 0 Then

                    mCONCEPTONOM("21").Cap2 = mTRAB.f_pvaca
                    mCONCEPTONOM("21").Total = mCONCEPTONOM("21").Cap1 * mTRAB.SueldoDiario * (mCONCEPTONOM("21").Cap2 / 100)

                Else
                    mCONCEPTONOM("21").Total = mCONCEPTONOM("21").Cap3
                End If

            End If


            If Not mCONCEPTOSANU Is Nothing Then

                Dim mCONCEPTONOMEXEN21 As CLS_CONCEPTO = mCONCEPTOSANU("EX21")

                If mPER.IsAnioInicio Then
                    sumConceptoExento = mSALARIO '----------------------
                Else
                    ' Unlike the other variants, there is no text-equality check; the difference
                    ' is simply floored at zero below.
                    sumConceptoExento = mSALARIO - mCONCEPTONOMEXEN21.AcumuladoAnual

                End If

                If sumConceptoExento < 0 Then sumConceptoExento = 0

                ' When the remaining exemption does not exceed the premium, the exempt part is the
                ' remainder, possibly zero, and the rest is added to PGR1. For example, 500 left
                ' of an 800 premium adds 300.
                If sumConceptoExento > mCONCEPTONOM("21").Total Then

                    mCONCEPTONOM("EX21").Total = mCONCEPTONOM("21").Total
                    mCONCEPTONOM("21").Exento = mCONCEPTONOM("21").Total
                    mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento

                Else

                    mCONCEPTONOM("EX21").Total = sumConceptoExento
                    mCONCEPTONOM("PGR1").Total += mCONCEPTONOM("21").Total - sumConceptoExento
                    mCONCEPTONOM("21").Exento = sumConceptoExento
                    mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento
                End If
            Else
                If mSALARIO > mCONCEPTONOM("21").Total And (mCONCEPTONOM("21").Total > 0) Then

                    mCONCEPTONOM("EX21").Total = mCONCEPTONOM("21").Total
                    mCONCEPTONOM("PGR1").Total += mCONCEPTONOM("21").Total - mSALARIO
                    mCONCEPTONOM("21").Exento = mCONCEPTONOM("21").Total
                    mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento

                Else

                    mCONCEPTONOM("EX21").Total = Math.Max(0, Math.Min(mSALARIO, mCONCEPTONOM("21").Total))
                    mCONCEPTONOM("21").Exento = mCONCEPTONOM("EX21").Total
                    mCONCEPTONOM("21").Gravado = mCONCEPTONOM("21").Total - mCONCEPTONOM("21").Exento
                End If
            End If

            Dim mCONCEPTONOMEXEN As CLS_CONCEPTO = mCONCEPTONOM("EXEN")
            mCONCEPTONOMEXEN.Total += mCONCEPTONOM("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' PRIMA VACACIONAL EJERCICIO ANTERIOR
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' A captured Cap1 replaces the total; otherwise the existing Total is kept. All of it is
        ' taxable and added to PGR1.
        Try
            Dim mCONCEPTONOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTONOM("21A").Capturado Then
                mCONCEPTONOM("21A").Total = mCONCEPTONOM("21A").Cap1
            End If

            mCONCEPTONOM("PGR1").Total += mCONCEPTONOM("21A").Total

            mCONCEPTONOM("21A").Exento = 0
            mCONCEPTONOM("21A").Gravado = mCONCEPTONOM("21A").Total - mCONCEPTONOM("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PREMIO POR PRODUCTIVIDAD
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado. If all three
        ' are zero, the previous Total stays and is still added to PGR1.
        Try

            Dim mCONCEPTONOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTONOM("22").Cap1 <> 0 Then
                mCONCEPTONOM("22").Total = mCONCEPTONOM("22").Cap1
            Else
                If mCONCEPTONOM("22").Cap2 <> 0 Then
                    mCONCEPTONOM("22").Total = mCONCEPTONOM("22").Cap2
                Else
                    If mCONCEPTONOM("22").Cap3 <> 0 Then
                        mCONCEPTONOM("22").Total = mCONCEPTONOM("22").Cap3
                    End If
                End If
            End If

            mCONCEPTONOM("PGR1").Total += mCONCEPTONOM("22").Total

            mCONCEPTONOM("22").Exento = 0
            mCONCEPTONOM("22").Gravado = mCONCEPTONOM("22").Total - mCONCEPTONOM("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is the amount, fully taxable and added to PGR1; an uncaptured concept keeps
    ''' its existing Total.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTONOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTONOM("23").Capturado Then
                mCONCEPTONOM("23").Total = mCONCEPTONOM("23").Cap1
            End If

            mCONCEPTONOM("PGR1").Total += mCONCEPTONOM("23").Total

            mCONCEPTONOM("23").Exento = 0
            mCONCEPTONOM("23").Gravado = mCONCEPTONOM("23").Total - mCONCEPTONOM("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is stored negated as a deduction, so 250 becomes −250. Unlike the earnings,
    ''' it is not added to PGR1, and its Gravado is negative.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTONOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTONOM("24").Capturado Then
                mCONCEPTONOM("24").Total = mCONCEPTONOM("24").Cap1 * -1
            End If

            mCONCEPTONOM("24").Exento = 0
            mCONCEPTONOM("24").Gravado = mCONCEPTONOM("24").Total - mCONCEPTONOM("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PAGO POR COMISION
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same first-non-zero rule as premium 22: Cap1, then Cap2, then Cap3, with the
        ' full amount taxable.
        Try

            Dim mCONCEPTONOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTONOM("25").Cap1 <> 0 Then
                mCONCEPTONOM("25").Total = mCONCEPTONOM("25").Cap1
            Else
                If mCONCEPTONOM("25").Cap2 <> 0 Then
                    mCONCEPTONOM("25").Total = mCONCEPTONOM("25").Cap2
                Else
                    If mCONCEPTONOM("25").Cap3 <> 0 Then
                        mCONCEPTONOM("25").Total = mCONCEPTONOM("25").Cap3
                    End If
                End If
            End If


            mCONCEPTONOM("PGR1").Total += mCONCEPTONOM("25").Total

            mCONCEPTONOM("25").Exento = 0
            mCONCEPTONOM("25").Gravado = mCONCEPTONOM("25").Total - mCONCEPTONOM("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' AYUDA RENTA
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cap1 is a monthly amount, prorated by the day count in RentasFinal.
        Try

            Dim mCONCEPTONOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO       '--- contiene la definicion del Periodo actual
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            Dim DiasMes As Integer

            ' Days in the calendar month of the period's start date, used as the divisor in the
            ' general case.
            DiasMes = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

            ' Days counted are DVIG, DVAC, SEPD and DPEND minus DIASF, DIASP and DIASS, all of
            ' which must be filled before this runs.
            Dim RentasFinal As Double = mCONCEPTONOM("DVIG").Total + mCONCEPTONOM("DVAC").Total + mCONCEPTONOM("SEPD").Total + mCONCEPTONOM("DPEND").Total
            RentasFinal = RentasFinal - (mCONCEPTONOM("DIASF").Total + mCONCEPTONOM("DIASP").Total + mCONCEPTONOM("DIASS").Total)

            If mCONCEPTONOM("27").Capturado Then

                ' The divisor depends on the case: company "008" uses 30, category "C" uses 15,
                ' and others use the month's days. For example, Cap1 3000 with 15 days gives 1500
                ' for "008" and about 1451.61 in a 31-day month.
                If mTRAB.ClaveCompania.Trim = "008" Then
                    mCONCEPTONOM("27").Total = mCONCEPTONOM("27").Cap1 / 30 * RentasFinal
                Else
                    If mTRAB.CategoriaFactor.Trim = "C" Then
                        mCONCEPTONOM("27").Total = mCONCEPTONOM("27").Cap1 / 15 * RentasFinal
                    Else
                        mCONCEPTONOM("27").Total = mCONCEPTONOM("27").Cap1 / DiasMes * RentasFinal
                    End If
                End If
            End If

            mCONCEPTONOM("PGR1").Total += mCONCEPTONOM("27").Total

            mCONCEPTONOM("27").Exento = 0
            mCONCEPTONOM("27").Gravado = mCONCEPTONOM("27").Total - mCONCEPTONOM("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the total, fully taxable and added to PGR1. When not captured, the
    ''' existing Total is kept and still added.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTONOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTONOM("27B").Capturado Then
                mCONCEPTONOM("27B").Total = mCONCEPTONOM("27B").Cap1
            End If

            mCONCEPTONOM("PGR1").Total += mCONCEPTONOM("27B").Total

            mCONCEPTONOM("27B").Exento = 0
            mCONCEPTONOM("27B").Gravado = mCONCEPTONOM("27B").Total - mCONCEPTONOM("27B").Exento
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTONOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO       '--- contiene la definicion del Periodo actual

            ' The total is reset first, so an uncaptured transport aid is always zero rather than
            ' keeping a previous value.
            mCONCEPTONOM("27D").Total = 0
            If mCONCEPTONOM("27D").Capturado Then
                mCONCEPTONOM("27D").Total = mCONCEPTONOM("27D").Cap1
            End If

            mCONCEPTONOM("PGR1").Total += mCONCEPTONOM("27D").Total

            mCONCEPTONOM("27D").Exento = 0
            mCONCEPTONOM("27D").Gravado = mCONCEPTONOM("27D").Total - mCONCEPTONOM("27D").Exento

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

End Class
