' Computes payroll concepts for one worker and period by reading and writing entries of a shared
' concept collection keyed by codes such as "21", "EX21", "PGR1" and "EXEN". The vacation premium
' entry point chooses a proportional, anniversary or captured variant from the company key,
' CategoriaFactor and gPARAMS02. Each variant sets the "21" total and splits it into an exempt
' part, capped at fifteen times GetSalarioMinimo_, and a taxable part. The taxable excess is added
' to "PGR1" and "EX21" is added to "EXEN". The other concepts copy captured amounts into Total,
' mark them fully taxable and, except "24", add them to "PGR1". Totals are accumulated with +=, so
' running a method twice on the same collection adds its amounts twice, and every method catches
' its exceptions and shows them in a MessageBox instead of propagating them.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CALDENOR
    Implements I_FORMULARIO
    ''' <summary>
    ''' When "21" is captured, the total is worked out here. Cap1 is taken as days, so Cap1 6,
    ''' SueldoDiario 500 and f_pvaca 25 give 6 × 500 × 0.25 = 750. Otherwise Cap2 is used as a ready
    ''' amount, and with both at zero the total is 0. When it is not captured, company "003" goes to
    ''' the anniversary variant only for category "C", and other "003" categories get nothing here.
    ''' Every other company is routed by gPARAMS02.TipoPrimaVacacional ("P", "A" or "C"); any other
    ''' value computes nothing.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'SE VALIDA LA PR1MA VACACIONAL
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR

                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALES1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                ' Exemption cap for the premium: fifteen times the value from GetSalarioMinimo_,
                ' so a returned 100 gives a cap of 1500.
                Dim mMINIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                'EVALUA PRIMA VACACIONAL CAPTURADA
                If mCONCEPTOS1("21").Capturado Then
                    'Doble Cap para 003A
                    'CALCULA EL TOTAL
                    If mCONCEPTOS1("21").Cap1 <> 0 Then
                        mCONCEPTOS1("21").Total = mCONCEPTOS1("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If mCONCEPTOS1("21").Cap2 <> 0 Then
                            mCONCEPTOS1("21").Total = mCONCEPTOS1("21").Cap2
                        Else
                            mCONCEPTOS1("21").Total = 0
                        End If

                    End If
                    'Doble Cap para 003A
                    'CALCULA EL EXENTO
                    If mCONCEPTOS1("21").Total <> 0 Then

                        ' The comparison is strict, so a total equal to the cap goes to the else
                        ' branch, where the whole cap is exempt and nothing taxable remains. With
                        ' a cap of 1500, a total of 750 is fully exempt, while a total of 2000
                        ' gives Exento 1500, Gravado 500 and adds 500 to "PGR1".
                        If mMINIMO > mCONCEPTOS1("21").Total Then
                            mCONCEPTOS1("EX21").Total = mCONCEPTOS1("21").Total
                            mCONCEPTOS1("21").Exento = mCONCEPTOS1("21").Total
                            mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento

                        Else
                            mCONCEPTOS1("EX21").Total = mMINIMO
                            mCONCEPTOS1("PGR1").Total += Math.Max(mCONCEPTOS1("21").Total - mMINIMO, 0)
                            mCONCEPTOS1("21").Exento = mMINIMO
                            mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                        End If

                    End If

                Else

                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            ' These calls reach the lowercase-p methods below because Visual Basic
                            ' names are case-insensitive.
                            P_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO1, mCONCEPTOS1, mCONCEPTOSANUALES1)
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim <> "003" Then

                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                P_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO1, mCONCEPTOS1, mCONCEPTOSANUALES1)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                P_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO1, mCONCEPTOS1, mCONCEPTOSANUALES1)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                P_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO1, mCONCEPTOS1, mCONCEPTOSANUALES1)
                            End If

                        End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For a captured "21", Cap1 is tried first (days × SueldoDiario × f_pvaca percent), then Cap2
    ''' as an amount, then Cap3 as a percentage of the "20" plus "20A" totals. When not captured,
    ''' the total is f_pvaca percent of those two totals; for example 3000 + 0 at 25 gives 750, and
    ''' Cap1 becomes the sum of their Cap1. "20" and "20A" must therefore already be calculated in
    ''' mCONCEPTOS. The exempt split uses what is left of the yearly cap when an annual collection
    ''' is passed, otherwise the per-call cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'SE VALIDA LA PR1MA VACACIONAL
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR

                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALES1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim mMINIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                Dim I As Integer
                Dim mEXENTOAPLICADO As Double = 0
                Dim mCONCEPTO As CLS_CONCEPTO

                'EVALUA PRIMA VACACIONAL CAPTURADA
                If mCONCEPTOS1("21").Capturado Then
                    'SE LE SOBREPONE EL VALOR SI EXISTE PRIMER SISTEMA PARA PRIMA VACACIONAL
                    If mCONCEPTOS1("21").Cap1 <> 0 Then
                        mCONCEPTOS1("21").Total = mCONCEPTOS1("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If mCONCEPTOS1("21").Cap2 <> 0 Then
                            mCONCEPTOS1("21").Total = mCONCEPTOS1("21").Cap2
                        Else
                            'TIPO PRIMA VACACIONAL C
                            If mCONCEPTOS1("21").Cap3 <> 0 Then
                                'PRIMA VACACIONAL TOTAL
                                mCONCEPTOS1("21").Total = (mCONCEPTOS1("20").Total + mCONCEPTOS1("20A").Total) * (mCONCEPTOS1("21").Cap3 / 100)
                            Else
                                mCONCEPTOS1("21").Total = 0
                            End If

                        End If

                    End If

                Else
                    'PRIMA VACACIONAL TOTAL
                    mCONCEPTOS1("21").Total = (mCONCEPTOS1("20").Total + mCONCEPTOS1("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    'PRIMA VACACIONAL CAP 1
                    mCONCEPTOS1("21").Cap1 = mCONCEPTOS1("20").Cap1 + mCONCEPTOS1("20A").Cap1
                End If

                ' The remaining yearly exemption is the whole cap in the period that starts the
                ' year; in any other period it is the cap less the "EX21" amount already
                ' accumulated in the year.
                If Not mCONCEPTOSANUALES1 Is Nothing Then
                    mCONCEPTO = mCONCEPTOSANUALES1("EX21")
                    If mPERIODO1.IsAnioInicio Then
                        mEXENTOAPLICADO = mMINIMO
                    Else
                        ' The values are compared through their string forms, so the remainder is
                        ' forced to 0 only when both print identically. Otherwise the subtraction
                        ' runs; for example, a cap of 1500 with 900 accumulated leaves 600.
                        If mMINIMO.ToString = mCONCEPTO.AcumuladoAnual.ToString Then
                            mEXENTOAPLICADO = 0
                        Else
                            mEXENTOAPLICADO = mMINIMO - mCONCEPTO.AcumuladoAnual
                        End If

                    End If
                    ' Accumulated exemption above the cap would give a negative remainder, which
                    ' is treated as exhausted.
                    If mEXENTOAPLICADO < 0 Then
                        mEXENTOAPLICADO = 0
                    End If

                    ' The remaining exemption covers the whole total, so all of it is exempt; a
                    ' remainder of 600 against a total of 500 gives Exento 500 and Gravado 0.
                    If mEXENTOAPLICADO > mCONCEPTOS1("21").Total Then
                        mCONCEPTOS1("EX21").Total = mCONCEPTOS1("21").Total
                        mCONCEPTOS1("21").Exento = mCONCEPTOS1("21").Total
                        mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                    Else
                        ' This is a partial cover. A remainder of 600 against a total of 750 gives
                        ' "EX21" 600, Exento 600 and Gravado 150, and adds 150 to "PGR1".
                        If mEXENTOAPLICADO > 0 Then
                            mCONCEPTOS1("EX21").Total = mEXENTOAPLICADO
                            mCONCEPTO = mCONCEPTOS1("PGR1")
                            mCONCEPTO.Total += mCONCEPTOS1("21").Total - mEXENTOAPLICADO
                            mCONCEPTOS1("21").Exento = mEXENTOAPLICADO
                            mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                        Else
                            'Capturada ANUAL
                            mCONCEPTOS1("EX21").Total = 0.01
                            ' With the yearly exemption used up, "EX21" and Exento receive 0.01,
                            ' while Gravado and "PGR1" receive the full Total.
                            mCONCEPTOS1("21").Exento = 0.01
                            mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total
                            mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("21").Total
                        End If
                    End If
                Else
                    ' Without annual data the per-call cap applies, and Total must also be
                    ' positive to be treated as fully exempt.
                    If mMINIMO > mCONCEPTOS1("21").Total And mCONCEPTOS1("21").Total > 0 Then
                        mCONCEPTOS1("EX21").Total = mCONCEPTOS1("21").Total
                        mCONCEPTOS1("21").Exento = mCONCEPTOS1("21").Total
                        mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                    Else
                        mCONCEPTOS1("EX21").Total = mMINIMO
                        ' Math.Max keeps "PGR1" from being reduced when Total is zero or negative.
                        ' That is the only way to reach this branch with Total below the cap.
                        mCONCEPTOS1("PGR1").Total += Math.Max(mCONCEPTOS1("21").Total - mMINIMO, 0)
                        mCONCEPTOS1("21").Exento = mMINIMO
                        mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                    End If
                End If

                ' "EXEN" gathers exempt amounts across concepts, so each call adds the current
                ' "EX21" total to it once.
                mCONCEPTO = mCONCEPTOS1("EXEN")
                mCONCEPTO.Total += mCONCEPTOS1("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Company "003" with category "S" is handed to the proportional variant. Otherwise the premium
    ''' is charged only in the call whose date window, chosen by gPARAMS02.Frecuencia_PrimaVac,
    ''' contains the worker's anniversary in the Ejercicio year. The amount is f_vaca days ×
    ''' SueldoDiario × f_pvaca percent. For company "009" it is then prorated by days, and the
    ''' result is split into exempt and taxable parts as in the proportional variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'SE VALIDA LA PR1MA VACACIONAL
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR

                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALES1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS1, mCONCEPTOSANUALES1)
                Else
                    Dim mMINIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                    Dim fechaVac As Date
                    ' The starting date is FechaIngreso unless that field is unset
                    ' (Date.MinValue), in which case FechaAlta is used.
                    fechaVac = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                    Dim mFechaInicioaplicable As String

                    'Si el trabajador tiene capturado el último día del mes de febrero 29, poner 28 
                    'para que calcule habiendo traído el dato de la baja.

                    If Not CType(mPERIODO, CLS_PERIODO).IsBisiesto And fechaVac.Day.ToString = "29" And fechaVac.Month.ToString = "2" Then
                        ' A 29 February start in a non-leap exercise would give an invalid date
                        ' when the string built below is parsed, so it is moved back to 28
                        ' February.
                        fechaVac = fechaVac.AddDays(-1)
                    End If

                    ' The anniversary is built as a "day/month/year" string and CDate parses it
                    ' with the current culture, so day-first ordering is expected. For example, a
                    ' start of 15/03/2010 with Ejercicio 2024 gives "15/3/2024".
                    mFechaInicioaplicable = fechaVac.Day.ToString & "/" & fechaVac.Month.ToString & "/" & CType(mPERIODO, CLS_PERIODO).Ejercicio.ToString.Trim
                    Dim mEXENTOAPLICADO As Double = 0
                    Dim CONVERSION As Integer
                    Dim mPVacProporcional As Boolean = False
                    Dim mFechaFin As Date
                    Dim mFechaIni As Date

                    ' With "PA" the window is the period itself, and the premium can be charged in
                    ' any period.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        mFechaIni = CType(mPERIODO, CLS_PERIODO).FechaInicial
                        mFechaFin = CType(mPERIODO, CLS_PERIODO).FechaFinal
                        mPVacProporcional = True
                    End If

                    ' With "IM" or "FM" the window is the whole MesAcumula month of Ejercicio,
                    ' ending on day Dias_Mes. The premium is allowed only in the period flagged as
                    ' month start ("IM") or month end ("FM"). With any other frequency the flag
                    ' stays False and no premium is computed.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        mFechaIni = CDate("1/" & mPERIODO.MesAcumula & "/" & CType(mPERIODO, CLS_PERIODO).Ejercicio)
                        mFechaFin = CDate(CType(mPERIODO, CLS_PERIODO).Dias_Mes & "/" & CType(mPERIODO, CLS_PERIODO).MesAcumula & "/" & CType(mPERIODO, CLS_PERIODO).Ejercicio)
                        If CType(mPERIODO, CLS_PERIODO).IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                            mPVacProporcional = True
                        End If
                        If CType(mPERIODO, CLS_PERIODO).IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            mPVacProporcional = True
                        End If

                    End If

                    Dim mPrimaVacacionalDias As Integer = mTRABAJADOR.f_vaca
                    Dim mPrimaVacacionalperc As Integer = mTRABAJADOR.f_pvaca


                    ' The premium is charged only when the flag is set, the start date is before
                    ' the window and the anniversary falls inside the window, ends included. For a
                    ' window of 1/6/2024–30/6/2024, a start of 15/06/2015 gives the anniversary
                    ' 15/6/2024, which is inside, so it is charged. A start of 10/06/2024 is not
                    ' before the window, so it is skipped.
                    If Not mPVacProporcional = False And fechaVac < mFechaIni And mFechaIni <= CDate(mFechaInicioaplicable) And mFechaFin >= CDate(mFechaInicioaplicable) Then
                        'AQUI REVISA SI LA PRIMA VACACIONAL ES POR ANIVERSARIO (DE MANERA PROPORCIONAL O COMPLETA)O SOLAMENTE 1% EXENCIÓN DE 15 UMAS
                        Dim A As Double = DateDiff(DateInterval.Day, fechaVac, CType(mPERIODO, CLS_PERIODO).FechaInicial.AddMonths(-2)) / 365
                        A = Decimal.Truncate(CType(A, Decimal))
                        A += 1


                        ' This is the full premium; for example, 12 days × 400 × 25 / 100 = 1200.
                        ' Cap1 records the days.
                        mCONCEPTOS1("21").Total = mPrimaVacacionalDias * mTRABAJADOR.SueldoDiario * (mPrimaVacacionalperc / 100)
                        mCONCEPTOS1("21").Cap1 = mPrimaVacacionalDias
                        ' Company "009" stores the full premium's daily share (Total / 365) in
                        ' Cap3 and then replaces Total with that share times a day count.
                        If mTRABAJADOR.ClaveCompania.Trim = "009" Then

                            'Tipo PV "C" (PDF)
                            '15/01/2014 al 15/01/2015
                            'DIAS al MES 30
                            mCONCEPTOS1("21").Cap3 = mCONCEPTOS1("21").Total / 365

                            ' DateDiff counts the days from 16/01/2014 to the anniversary in the
                            ' system clock's current year. Anding that count with a Boolean
                            ' converts True to -1 (all bits set), which keeps the count, and False
                            ' to 0. CONVERSION is therefore 0 unless the period ends on or after
                            ' that anniversary.
                            CONVERSION = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(fechaVac.Day.ToString & "/" & fechaVac.Month.ToString & "/" & Date.Now.Year)) And (CType(mPERIODO, CLS_PERIODO).FechaFinal >= CDate(fechaVac.Day.ToString & "/" & fechaVac.Month.ToString & "/" & Date.Now.Year))
                            mCONCEPTOS1("21").Total = mCONCEPTOS1("21").Cap3 * CONVERSION

                        End If


                        ' The yearly remaining exemption is worked out as in the proportional
                        ' variant, with both strings trimmed before the equality test.
                        If Not mCONCEPTOSANUALES1 Is Nothing Then
                            Dim mCONCEPTO As CLS_CONCEPTO
                            mCONCEPTO = mCONCEPTOSANUALES1("EX21")
                            If mPERIODO1.IsAnioInicio Then
                                mEXENTOAPLICADO = mMINIMO
                            Else
                                If mMINIMO.ToString.Trim = mCONCEPTO.AcumuladoAnual.ToString.Trim Then
                                    mEXENTOAPLICADO = 0
                                Else
                                    mEXENTOAPLICADO = mMINIMO - mCONCEPTO.AcumuladoAnual
                                End If

                            End If
                            If mEXENTOAPLICADO < 0 Then
                                mEXENTOAPLICADO = 0
                            End If

                            ' A remainder larger than the total makes the total fully exempt. A
                            ' positive remainder below it becomes the exempt part, and the excess
                            ' goes to "PGR1".
                            If mEXENTOAPLICADO > mCONCEPTOS1("21").Total Then
                                mCONCEPTOS1("EX21").Total = mCONCEPTOS1("21").Total
                                mCONCEPTOS1("21").Exento = mCONCEPTOS1("21").Total
                                mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                            Else
                                If mEXENTOAPLICADO > 0 Then
                                    mCONCEPTOS1("EX21").Total = mEXENTOAPLICADO
                                    mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("21").Total - mEXENTOAPLICADO
                                    mCONCEPTOS1("21").Exento = mEXENTOAPLICADO
                                    mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                                Else
                                    'Capturada ANUAL
                                    If mEXENTOAPLICADO = 0 Then
                                        ' With no exemption left, 0.01 is recorded as exempt and
                                        ' Gravado is Total less 0.01, so the two parts add up to
                                        ' Total and only that Gravado goes to "PGR1".
                                        mCONCEPTOS1("EX21").Total = 0.01
                                        mCONCEPTOS1("21").Exento = 0.01
                                        mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                                        mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("21").Gravado
                                    End If
                                End If
                            End If
                        Else
                            ' Without annual data, a total above the cap is split into the cap as
                            ' exempt and the rest as taxable for "PGR1". A total at or below the
                            ' cap is fully exempt.
                            If mCONCEPTOS1("21").Total > mMINIMO And mCONCEPTOS1("21").Total > 0 Then
                                mCONCEPTOS1("EX21").Total = mMINIMO
                                mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("21").Total - mMINIMO
                                mCONCEPTOS1("21").Exento = mMINIMO
                                mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                            Else
                                mCONCEPTOS1("EX21").Total = mCONCEPTOS1("21").Total
                                mCONCEPTOS1("21").Exento = mCONCEPTOS1("21").Total
                                mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                            End If
                        End If
                    End If
                    ' This sits outside the charging condition, so it also runs when no premium
                    ' was charged in this call and adds whatever "EX21" already holds.
                    mCONCEPTOS1("EXEN").Total += mCONCEPTOS1("EX21").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When "21" is captured, Cap1 gives days × SueldoDiario × f_pvaca percent; otherwise Cap3 is
    ''' taken as the amount. When not captured, Total is left as already held in the collection. The
    ''' yearly remainder is a plain subtraction with no string equality test, so an exhausted
    ''' exemption leads to "EX21" 0 and the whole Total going to "PGR1".
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'SE VALIDA LA PR1MA VACACIONAL
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR

                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALES1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim mMINIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                Dim mEXENTOAPLICADO As Double

                'EVALUA PRIMA VACACIONAL CAPTURADA
                If mCONCEPTOS1("21").Capturado Then
                    If mCONCEPTOS1("21").Cap1 <> 0 Then
                        ' f_pvaca is written into Cap2 so the concept records the percentage used;
                        ' Cap1 8, SueldoDiario 300 and f_pvaca 25 give 600.
                        mCONCEPTOS1("21").Cap2 = mTRABAJADOR.f_pvaca
                        mCONCEPTOS1("21").Total = mCONCEPTOS1("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS1("21").Cap2 / 100)
                    Else
                        mCONCEPTOS1("21").Total = mCONCEPTOS1("21").Cap3
                    End If
                End If

                'Se obtiene el concepto como estaba en mes anterior
                If Not mCONCEPTOSANUALES1 Is Nothing Then
                    Dim mCONCEPTO As CLS_CONCEPTO
                    mCONCEPTO = mCONCEPTOSANUALES1("EX21")
                    If mPERIODO1.IsAnioInicio Then
                        mEXENTOAPLICADO = mMINIMO
                    Else
                        ' For example, a cap of 1500 with 1200 already exempted this year leaves
                        ' 300.
                        mEXENTOAPLICADO = mMINIMO - mCONCEPTO.AcumuladoAnual
                    End If
                    If mEXENTOAPLICADO < 0 Then
                        mEXENTOAPLICADO = 0
                    End If

                    If mEXENTOAPLICADO > mCONCEPTOS1("21").Total Then

                        mCONCEPTOS1("EX21").Total = mCONCEPTOS1("21").Total
                        mCONCEPTOS1("21").Exento = mCONCEPTOS1("21").Total
                        mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento

                    Else
                        ' The remainder may be 0 here, in which case "EX21" and Exento are 0 and
                        ' the whole Total is taxable, with no 0.01 marker.
                        mCONCEPTOS1("EX21").Total = mEXENTOAPLICADO
                        mCONCEPTO = mCONCEPTOS1("PGR1")
                        mCONCEPTO.Total += mCONCEPTOS1("21").Total - mEXENTOAPLICADO
                        mCONCEPTOS1("21").Exento = mEXENTOAPLICADO
                        mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                    End If
                Else
                    ' Without annual data, a positive total under the per-call cap is fully
                    ' exempt.
                    If mMINIMO > mCONCEPTOS1("21").Total And mCONCEPTOS1("21").Total > 0 Then
                        mCONCEPTOS1("EX21").Total = mCONCEPTOS1("21").Total
                        mCONCEPTOS1("21").Exento = mCONCEPTOS1("21").Total
                        mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                    Else
                        mCONCEPTOS1("EX21").Total = mMINIMO
                        ' Math.Max keeps a zero or negative Total from reducing "PGR1".
                        mCONCEPTOS1("PGR1").Total += Math.Max(mCONCEPTOS1("21").Total - mMINIMO, 0)
                        mCONCEPTOS1("21").Exento = mMINIMO
                        mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                    End If
                End If

                Dim mCONCEPTO1 As CLS_CONCEPTO
                mCONCEPTO1 = mCONCEPTOS1("EXEN")
                ' The exempt amount of "21" joins the "EXEN" running total.
                mCONCEPTO1.Total += mCONCEPTOS1("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' "21A" is fully taxable. A captured concept takes Cap1 as its total; otherwise the existing
    ''' Total is kept and is still added to "PGR1".
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS1("21A").Capturado Then
                mCONCEPTOS1("21A").Total = mCONCEPTOS1("21A").Cap1
            End If
            mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("21A").Total
            mCONCEPTOS1("21A").Exento = 0
            mCONCEPTOS1("21A").Gravado = mCONCEPTOS1("21A").Total - mCONCEPTOS1("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. With all three at
    ''' zero, Total stays as it was. The result is fully taxable and added to "PGR1".
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Not mCONCEPTOS1("22").Cap1 = 0 Then
                mCONCEPTOS1("22").Total = mCONCEPTOS1("22").Cap1
            ElseIf Not mCONCEPTOS1("22").Cap2 = 0 Then
                mCONCEPTOS1("22").Total = mCONCEPTOS1("22").Cap2
            ElseIf Not mCONCEPTOS1("22").Cap3 = 0 Then
                mCONCEPTOS1("22").Total = mCONCEPTOS1("22").Cap3
            End If
            mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("22").Total
            mCONCEPTOS1("22").Exento = 0
            mCONCEPTOS1("22").Gravado = mCONCEPTOS1("22").Total - mCONCEPTOS1("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fully taxable. A captured concept takes Cap1; otherwise the existing Total is kept and still
    ''' added to "PGR1".
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS1("23").Capturado Then
                mCONCEPTOS1("23").Total = mCONCEPTOS1("23").Cap1
            End If
            mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("23").Total
            mCONCEPTOS1("23").Exento = 0
            mCONCEPTOS1("23").Gravado = mCONCEPTOS1("23").Total - mCONCEPTOS1("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The deduction is stored as a negative amount, so Cap1 200 gives Total -200 and Gravado -200.
    ''' It is not added to "PGR1".
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS1("24").Capturado Then
                mCONCEPTOS1("24").Total = mCONCEPTOS1("24").Cap1 * (-1)
            End If
            mCONCEPTOS1("24").Exento = 0
            mCONCEPTOS1("24").Gravado = mCONCEPTOS1("24").Total - mCONCEPTOS1("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 regardless of Capturado, leaving Total
    ''' unchanged when all are zero. The result is fully taxable and added to "PGR1".
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Not mCONCEPTOS1("25").Cap1 = 0 Then
                mCONCEPTOS1("25").Total = mCONCEPTOS1("25").Cap1
            ElseIf Not mCONCEPTOS1("25").Cap2 = 0 Then
                mCONCEPTOS1("25").Total = mCONCEPTOS1("25").Cap2
            ElseIf Not mCONCEPTOS1("25").Cap3 = 0 Then
                mCONCEPTOS1("25").Total = mCONCEPTOS1("25").Cap3
            End If
            mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("25").Total
            mCONCEPTOS1("25").Exento = 0
            mCONCEPTOS1("25").Gravado = mCONCEPTOS1("25").Total - mCONCEPTOS1("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the captured amount by the payable days already counted in the collection; the day
    ''' concepts must be computed before this runs.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            ' These are the days of the calendar month that contains the period's first date.
            Dim mDiasDelMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO1.FechaInicial), DateAndTime.Month(mPERIODO1.FechaInicial))
            Dim mDiasTotales As Double
            ' Payable days are the DVIG, DVAC, SEPD and DPEND totals less the DIASF, DIASP and
            ' DIASS totals.
            mDiasTotales = mCONCEPTOS1("DVIG").Total + mCONCEPTOS1("DVAC").Total + mCONCEPTOS1("SEPD").Total + mCONCEPTOS1("DPEND").Total
            mDiasTotales = mDiasTotales - (mCONCEPTOS1("DIASF").Total + mCONCEPTOS1("DIASP").Total + mCONCEPTOS1("DIASS").Total)
            If mCONCEPTOS1("27").Capturado Then
                ' The divisor is 30 for company "008", 15 for category "C" and the days of the
                ' month otherwise. For example, Cap1 3000 with 28 payable days gives 2800 for
                ' "008"; in a 31-day month it gives 3000 / 31 × 28 ≈ 2709.68.
                If mTRABAJADOR1.ClaveCompania.Trim = "008" Then
                    mCONCEPTOS1("27").Total = (mCONCEPTOS1("27").Cap1 / 30) * mDiasTotales
                Else
                    If mTRABAJADOR1.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS1("27").Total = (mCONCEPTOS1("27").Cap1 / 15) * mDiasTotales

                    Else
                        mCONCEPTOS1("27").Total = (mCONCEPTOS1("27").Cap1 / mDiasDelMes) * mDiasTotales

                    End If

                End If
            End If
            ' A non-captured concept keeps its existing Total, which is still added to "PGR1".
            mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("27").Total
            mCONCEPTOS1("27").Exento = 0
            mCONCEPTOS1("27").Gravado = mCONCEPTOS1("27").Total - mCONCEPTOS1("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fully taxable. A captured concept takes Cap1; otherwise the existing Total is kept and still
    ''' added to "PGR1".
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS1("27B").Capturado Then
                mCONCEPTOS1("27B").Total = mCONCEPTOS1("27B").Cap1
            End If
            mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("27B").Total
            mCONCEPTOS1("27B").Exento = 0
            mCONCEPTOS1("27B").Gravado = mCONCEPTOS1("27B").Total - mCONCEPTOS1("27B").Exento
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            ' Total is reset first, so a non-captured concept contributes 0 to "PGR1" instead of
            ' any value left from before.
            mCONCEPTOS1("27D").Total = 0
            If mCONCEPTOS1("27D").Capturado Then
                mCONCEPTOS1("27D").Total = mCONCEPTOS1("27D").Cap1
            End If
            mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("27D").Total
            mCONCEPTOS1("27D").Exento = 0
            mCONCEPTOS1("27D").Gravado = mCONCEPTOS1("27D").Total - mCONCEPTOS1("27D").Exento
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

End Class
