' Computes a set of payroll income concepts for one worker and period. Each method reads captured
' inputs (Capturado, Cap1, Cap2, Cap3) from a concepts collection keyed by code and writes Total,
' Exento and Gravado back into that same collection. Taxable amounts are added to the "PGR1"
' entry, and some exempt amounts to "EXEN", so these entries accumulate across calls and each call
' adds to them again. The vacation premium dispatcher p_21_PRIMA_VACACIONAL_ chooses the
' proportional, anniversary or captured variant. Several formulas read other entries ("20", "20A",
' "DVIG" and others), so those must be filled before these methods run. Each method catches its
' own exceptions, shows a MessageBox and returns Nothing.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES
Imports System.Text.RegularExpressions 'libreria para REGEX
Imports System.Windows.Forms
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_SFO : Implements I_FORMULARIO

#Region "INGRESOS"


#Region "p_21_PRIMA_VACACIONAL_(() "

    ''' <summary>
    ''' Dispatches concept 21. If the entry is captured, it computes Total here from Cap1 as days or
    ''' from Cap2 as an amount. It then splits Total into an exempt part capped at mMB and a taxable
    ''' remainder. Otherwise it delegates by company key, category and
    ''' gPARAMS02.TipoPrimaVacacional. The captured path here does not add to EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' 21     PRIMA VACACIONAL A LOS 6 PERIODOS.
        Dim mCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODOS As CLS_PERIODO = mPERIODO
        Dim mCOLPROCESADO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES       ' COLECCION OBJETO.   
        Dim mMB As Double
        Try

            ' The exemption ceiling is 15 times the GetSalarioMinimo_ result. For example, a
            ' result of 100 gives mMB = 1500. The same formula is repeated in each variant.
            mMB = (GetSalarioMinimo_(mTRABAJADOR_, mPERIODOS)) * 15


            If mCOL_CONCEPTO.Item("21").Capturado = True Then
                If mCOL_CONCEPTO.Item("21").Cap1 <> 0 Then ' ESTA CONCEPTO SOLO LLEVA UNA CAP.
                    ' Cap1 is treated as days. For example, 6 days × SueldoDiario 500 × f_pvaca 25
                    ' / 100 = 750.
                    mCOL_CONCEPTO.Item("21").Total = (mCOL_CONCEPTO.Item("21").Cap1 * mTRABAJADOR_.SueldoDiario * (mTRABAJADOR_.f_pvaca / 100))
                ElseIf mCOL_CONCEPTO.Item("21").Cap2 <> 0 Then 'EN SEGUNDA POSIBILIDAD LA PV SE PUEDE PAGAR DE FORMA ANUAL.
                    mCOL_CONCEPTO.Item("21").Total = (mCOL_CONCEPTO.Item("21").Cap2)
                Else
                    mCOL_CONCEPTO.Item("21").Total = 0
                End If


                ' When Total is zero, EX21, Exento and Gravado keep whatever values they already
                ' held.
                If mCOL_CONCEPTO.Item("21").Total <> 0 Then

                    ' The comparison is strict. If Total is 2000 and mMB is 1500, the else branch
                    ' sets Exento to 1500 and Gravado to 500. If Total equals mMB, the else branch
                    ' also runs, with Gravado 0.
                    If mMB > mCOL_CONCEPTO.Item("21").Total Then
                        mCOL_CONCEPTO.Item("EX21").Total = mCOL_CONCEPTO.Item("21").Total

                        mCOL_CONCEPTO.Item("PGR1").Total += ((mCOL_CONCEPTO.Item("21").Total) - mCOL_CONCEPTO.Item("EX21").Total)

                        mCOL_CONCEPTO.Item("21").Exento = mCOL_CONCEPTO.Item("21").Total
                        mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                    Else

                        mCOL_CONCEPTO.Item("EX21").Total = mMB
                        mCOL_CONCEPTO.Item("21").Exento = mMB
                        mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                    End If

                End If
            Else
                ' Company "003" reaches the anniversary variant only for category "C". Other "003"
                ' categories compute nothing in this dispatcher, because the next test excludes
                ' "003".
                If mTRABAJADOR_.ClaveCompania.Trim = "003" And mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR_, mPERIODOS, mCOL_CONCEPTO, mCOLPROCESADO)
                End If
                If mTRABAJADOR_.ClaveCompania.Trim <> "003" Then

                    ' Only "P", "A" and "C" are handled. Any other TipoPrimaVacacional leaves
                    ' concept 21 untouched.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_, mPERIODOS, mCOL_CONCEPTO, mCOLPROCESADO)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR_, mPERIODOS, mCOL_CONCEPTO, mCOLPROCESADO)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR_, mPERIODOS, mCOL_CONCEPTO, mCOLPROCESADO)
                    End If
                End If

            End If

        Catch ex As Exception
            ' A failure, such as a missing key in the collection, is swallowed after the message.
            ' Entries already written stay changed.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function
#End Region

#Region "p_21_PRIMA_VACACIONAL_PROPORCIONAL_() "

    ''' <summary>
    ''' Computes concept 21 from captures or, when not captured, as a percentage of concepts 20 plus
    ''' 20A. The split into exempt and taxable uses the year-to-date exemption from the annual
    ''' collection when one is passed, and mMB alone otherwise.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODOS As CLS_PERIODO = mPERIODO
        Dim mCOLPROCESADO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES       ' COLECCION OBJETO.

        Try

            Dim mMB As Double
            mMB = (GetSalarioMinimo_(mTRABAJADOR_, mPERIODOS)) * 15

            If mCOL_CONCEPTO.Item("21").Capturado = True Then
                If mCOL_CONCEPTO.Item("21").Cap1 <> 0 Then ' ESTA CONCEPTO SOLO LLEVA UNA CAP.
                    mCOL_CONCEPTO.Item("21").Total = (mCOL_CONCEPTO.Item("21").Cap1 * mTRABAJADOR_.SueldoDiario * (mTRABAJADOR_.f_pvaca / 100))
                ElseIf mCOL_CONCEPTO.Item("21").Cap2 <> 0 Then 'EN SEGUNDA POSIBILIDAD LA PV SE PUEDE PAGAR DE FORMA ANUAL.
                    mCOL_CONCEPTO.Item("21").Total = (mCOL_CONCEPTO.Item("21").Cap2)
                ElseIf mCOL_CONCEPTO.Item("21").Cap3 <> 0 Then
                    ' Cap3 is a percentage of 20 + 20A. For example, 20 = 3000, 20A = 1000 and
                    ' Cap3 = 25 gives Total 1000.
                    mCOL_CONCEPTO.Item("21").Total = (mCOL_CONCEPTO.Item("20").Total + mCOL_CONCEPTO.Item("20A").Total) * (mCOL_CONCEPTO.Item("21").Cap3 / 100)
                Else
                    mCOL_CONCEPTO.Item("21").Total = 0
                End If
            Else

                ' Uses the worker's f_pvaca percentage over 20 + 20A, so those entries must
                ' already be computed.
                mCOL_CONCEPTO.Item("21").Total = (mCOL_CONCEPTO.Item("20").Total + mCOL_CONCEPTO.Item("20A").Total) * (mTRABAJADOR_.f_pvaca / 100)
                ' Overwrites Cap1 with the combined Cap1 of 20 and 20A, so later readers of Cap1
                ' see that sum.
                mCOL_CONCEPTO.Item("21").Cap1 = (mCOL_CONCEPTO.Item("20").Cap1 + mCOL_CONCEPTO.Item("20A").Cap1)

            End If

            ' With an annual collection, the exemption still available is mMB minus EX21's
            ' AcumuladoAnual. At the start of the fiscal year the full mMB is available.
            If mCOLPROCESADO IsNot Nothing Then

                Dim ConceptoYaCalculado As CLS_CONCEPTO = mCOLPROCESADO.Item("EX21")
                Dim mTOTAL_EXEN As Double = 0

                If mPERIODOS.IsAnioInicio Then ' Si es el inicio de ejercicio, el total exento asignado a la masa bruta
                    mTOTAL_EXEN = mMB
                Else
                    ' Compares the string forms, so exactly equal values give zero remaining.
                    ' Otherwise the code subtracts, and a negative result is clamped to 0 below.
                    If mMB.ToString() = ConceptoYaCalculado.AcumuladoAnual.ToString() Then
                        mTOTAL_EXEN = 0
                    Else
                        ' For example, mMB 1500 and an accumulated 900 leave 600. A Total of 1000
                        ' then gets Exento 600, Gravado 400, and PGR1 increases by 400.
                        mTOTAL_EXEN = mMB - ConceptoYaCalculado.AcumuladoAnual
                    End If

                End If

                If mTOTAL_EXEN < 0 Then mTOTAL_EXEN = 0

                ' The test is strict, so when the remaining exemption equals Total, the ElseIf
                ' branch runs. It gives the same exempt value and adds 0 to PGR1.
                If mTOTAL_EXEN > mCOL_CONCEPTO.Item("21").Total Then 'Toda la prima es EXENTA 21
                    mCOL_CONCEPTO.Item("EX21").Total = mCOL_CONCEPTO.Item("21").Total
                    mCOL_CONCEPTO.Item("21").Exento = mCOL_CONCEPTO.Item("21").Total
                    mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                ElseIf mTOTAL_EXEN > 0 Then 'Se requiere parte GRAVADA
                    mCOL_CONCEPTO.Item("EX21").Total = mTOTAL_EXEN
                    mCOL_CONCEPTO.Item("PGR1").Total += ((mCOL_CONCEPTO.Item("21").Total) - mTOTAL_EXEN)
                    mCOL_CONCEPTO.Item("21").Exento = mTOTAL_EXEN
                    mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                Else
                    ' When no exemption remains, a token 0.01 is still recorded as exempt and
                    ' the rest of Total is reported as taxable, never below 0.
                    mCOL_CONCEPTO.Item("EX21").Total = 0.01
                    mCOL_CONCEPTO.Item("21").Exento = 0.01
                    mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                    If mCOL_CONCEPTO.Item("21").Gravado < 0 Then mCOL_CONCEPTO.Item("21").Gravado = 0
                End If

            Else

                ' Without an annual collection, a positive Total below mMB is fully exempt.
                ' Otherwise exempt becomes Math.Min(mMB, Total). For a zero or negative Total,
                ' that minimum is Total itself.
                If (mMB > mCOL_CONCEPTO.Item("21").Total) And (mCOL_CONCEPTO.Item("21").Total > 0) Then 'Toda la prima es EXENTA 21
                    mCOL_CONCEPTO.Item("EX21").Total = mCOL_CONCEPTO.Item("21").Total
                    mCOL_CONCEPTO.Item("PGR1").Total += ((mCOL_CONCEPTO.Item("21").Total) - mCOL_CONCEPTO.Item("EX21").Total)
                    mCOL_CONCEPTO.Item("21").Exento = mCOL_CONCEPTO.Item("21").Total
                    mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                Else
                    mCOL_CONCEPTO.Item("EX21").Total = Math.Min(mMB, mCOL_CONCEPTO.Item("21").Total)
                    mCOL_CONCEPTO.Item("21").Exento = mCOL_CONCEPTO.Item("EX21").Total
                    mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                End If


            End If

            ' Runs on every successful path. Calling this method twice on the same collection adds
            ' EX21 to EXEN twice.
            mCOL_CONCEPTO.Item("EXEN").Total += mCOL_CONCEPTO.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try


    End Function


#End Region

#Region "p_21_PRIMA_VACACIONAL_ANIVERSARIO_() "

    ''' <summary>
    ''' Pays concept 21 only when the hire anniversary in the fiscal year falls inside the
    ''' configured window and the worker was hired before the window starts. Company "003" with
    ''' category "S" delegates to the proportional variant. That test compares CategoriaFactor
    ''' untrimmed.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim mCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mtrabajador_ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPeriodoS As CLS_PERIODO = mPERIODO
        Dim mCONCEPTOS_ANUALES_PROCESADO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
        Try

            Dim MesesEternos As Integer = 0
            Dim dias_trancurridos1 As Double
            Dim FechasConParam As String
            Dim Fecha1 As Date
            Dim Fecha2 As Date
            Dim Respuesta As Boolean = False
            Dim Bisiesto As Integer = 0

            If mtrabajador_.ClaveCompania.Trim = "003" And mtrabajador_.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mtrabajador_, mPeriodoS, mCOL_CONCEPTO, mCONCEPTOS_ANUALES_PROCESADO)

            Else


                Dim DFIJa As Integer = 0
                ' Same exemption ceiling as the other variants: 15 times the GetSalarioMinimo_
                ' result.
                Dim mMB As Double = (GetSalarioMinimo_(mtrabajador_, mPeriodoS)) * 15
                ' #12:00:00 AM# is the default Date value, so an unset FechaIngreso falls back to
                ' FechaAlta. IIf evaluates both arguments.
                Dim fechaIngreso As Date = IIf(mtrabajador_.FechaIngreso = #12:00:00 AM#, mtrabajador_.FechaAlta, mtrabajador_.FechaIngreso)

                ' A 29 February hire date becomes 28 February when the period's year is not a leap
                ' year. Without this, the anniversary string would not form a valid date.
                If (Not mPeriodoS.IsBisiesto) And fechaIngreso.Day.ToString = "29" And fechaIngreso.Month.ToString = "2" Then
                    fechaIngreso = fechaIngreso.AddDays(-1)
                End If

                ' Builds a day/month/year string for this fiscal year's anniversary. CDate parses
                ' it later using the current culture's date order, so a month-first culture would
                ' read it differently.
                FechasConParam = fechaIngreso.Day.ToString & "/" & fechaIngreso.Month.ToString & "/" & mPeriodoS.Ejercicio.ToString().Trim

                ' "PA" uses the period's own dates and is always eligible. "IM" and "FM" use the
                ' whole MesAcumula month and are eligible only on that month's first or last
                ' period. Any other value leaves Respuesta False, so no premium is computed.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    Fecha1 = mPeriodoS.FechaInicial
                    Fecha2 = mPeriodoS.FechaFinal
                    Respuesta = True
                End If

                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ' String-to-Date conversion with Dias_Mes as the last day of the month. It
                    ' depends on the same day-first culture order.
                    Fecha1 = "1/" & mPeriodoS.MesAcumula & "/" & mPeriodoS.Ejercicio
                    Fecha2 = mPeriodoS.Dias_Mes & "/" & mPeriodoS.MesAcumula & "/" & mPeriodoS.Ejercicio
                    If mPeriodoS.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        Respuesta = True
                    End If
                    If mPeriodoS.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        Respuesta = True
                    End If
                End If


                ' f_vaca gives the days and f_pvaca the percentage. Both are stored in Integer
                ' variables, so fractional values are rounded.
                DFIJa = mtrabajador_.f_vaca
                MesesEternos = mtrabajador_.f_pvaca

                ' For example, a hire on 10 March 2015, fiscal year 2020 and a "PA" period of 1–15
                ' March 2020 give an anniversary of 10 March 2020. That lies in the window, so the
                ' premium is paid.
                If Respuesta = True And fechaIngreso < Fecha1 And (Fecha1 <= CDate(FechasConParam)) And (Fecha2 >= CDate(FechasConParam)) Then
                    ' Years of service are measured to two months before the period start,
                    ' truncated, plus one. From the hire date in the example, that gives 1758 days
                    ' / 365 = 4.816, which becomes 4 and then 5.
                    dias_trancurridos1 = DateDiff(DateInterval.Day, fechaIngreso, mPeriodoS.FechaInicial.AddMonths(-2)) / 365
                    dias_trancurridos1 = CDbl(Decimal.Truncate(CDec(dias_trancurridos1)))
                    dias_trancurridos1 += 1

                    ' For example, 12 days × SueldoDiario 400 × 25 / 100 = 1200. Cap1 then records
                    ' the 12 days.
                    mCOL_CONCEPTO.Item("21").Total = DFIJa * mtrabajador_.SueldoDiario * (MesesEternos / 100)
                    mCOL_CONCEPTO.Item("21").Cap1 = DFIJa

                    '------------------ EL CAMPO CAP 3 SE VUELVE DIAS DE V.V.V.A. -------------
                    If mtrabajador_.ClaveCompania.Trim = "009" Then
                        ' For company "009", Cap3 becomes Total / 365. Total then becomes Cap3
                        ' times Bisiesto. Bisiesto is a Long And a Boolean, where True converts to
                        ' -1 and False to 0. Total therefore becomes Cap3 × the day count from the
                        ' fixed date literal to this year's anniversary when FechaFinal has
                        ' reached that anniversary, and 0 otherwise. For example, 1200 / 365 × 100
                        ' days ≈ 328.77.
                        mCOL_CONCEPTO.Item("21").Cap3 = mCOL_CONCEPTO.Item("21").Total / 365

                        Dim dias_trancurridos2 As Long = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(fechaIngreso.Day.ToString & "/" & fechaIngreso.Month.ToString & "/" & Now.Year))
                        Dim Bisie As Boolean = mPeriodoS.FechaFinal >= CDate(fechaIngreso.Day.ToString & "/" & fechaIngreso.Month.ToString & "/" & Now.Year)
                        Bisiesto = (dias_trancurridos2 And Bisie)
                        mCOL_CONCEPTO.Item("21").Total = mCOL_CONCEPTO.Item("21").Cap3 * Bisiesto
                    End If


                    ' Same remaining-exemption calculation as the proportional variant, except
                    ' that the string comparison trims both sides.
                    If mCONCEPTOS_ANUALES_PROCESADO IsNot Nothing Then

                        Dim ConceptoYaCalculado As CLS_CONCEPTO = mCONCEPTOS_ANUALES_PROCESADO.Item("EX21")
                        Dim mTOTAL_EXEN As Double = 0

                        If mPeriodoS.IsAnioInicio Then ' Si es el inicio de ejercicio, el total exento asignado a la masa bruta
                            mTOTAL_EXEN = mMB
                        Else
                            If mMB.ToString().Trim = ConceptoYaCalculado.AcumuladoAnual.ToString().Trim Then
                                mTOTAL_EXEN = 0
                            Else
                                mTOTAL_EXEN = mMB - ConceptoYaCalculado.AcumuladoAnual
                            End If

                        End If

                        If mTOTAL_EXEN < 0 Then mTOTAL_EXEN = 0

                        ' Within this annual branch, the method does not add any taxable remainder
                        ' to PGR1.
                        If mTOTAL_EXEN > mCOL_CONCEPTO.Item("21").Total Then 'Toda la prima es EXENTA 21
                            mCOL_CONCEPTO.Item("EX21").Total = mCOL_CONCEPTO.Item("21").Total
                            mCOL_CONCEPTO.Item("21").Exento = mCOL_CONCEPTO.Item("21").Total
                            mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                        ElseIf mTOTAL_EXEN > 0 Then 'Se requiere parte GRAVADA
                            mCOL_CONCEPTO.Item("EX21").Total = mTOTAL_EXEN
                            mCOL_CONCEPTO.Item("21").Exento = mTOTAL_EXEN
                            mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento

                        ElseIf mTOTAL_EXEN = 0 Then

                            mCOL_CONCEPTO.Item("EX21").Total = 0.01
                            mCOL_CONCEPTO.Item("21").Exento = 0.01
                            mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                            If mCOL_CONCEPTO.Item("21").Gravado < 0 Then mCOL_CONCEPTO.Item("21").Gravado = 0
                        End If

                    Else

                        ' Without an annual collection, the logic matches the proportional
                        ' variant. The one difference is that the Math.Min branch also adds Total
                        ' minus EX21 to PGR1.
                        If (mMB > mCOL_CONCEPTO.Item("21").Total) And (mCOL_CONCEPTO.Item("21").Total > 0) Then 'Toda la prima es EXENTA 21
                            mCOL_CONCEPTO.Item("EX21").Total = mCOL_CONCEPTO.Item("21").Total
                            mCOL_CONCEPTO.Item("PGR1").Total += ((mCOL_CONCEPTO.Item("21").Total) - mCOL_CONCEPTO.Item("EX21").Total)
                            mCOL_CONCEPTO.Item("21").Exento = mCOL_CONCEPTO.Item("21").Total
                            mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                        Else
                            mCOL_CONCEPTO.Item("EX21").Total = Math.Min(mMB, mCOL_CONCEPTO.Item("21").Total)
                            mCOL_CONCEPTO.Item("PGR1").Total += ((mCOL_CONCEPTO.Item("21").Total) - mCOL_CONCEPTO.Item("EX21").Total)
                            mCOL_CONCEPTO.Item("21").Exento = mCOL_CONCEPTO.Item("EX21").Total
                            mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                        End If

                    End If

                End If

                ' Runs even when the anniversary conditions failed. In that case EX21's existing
                ' Total is added to EXEN.
                mCOL_CONCEPTO.Item("EXEN").Total += mCOL_CONCEPTO.Item("EX21").Total

            End If

        Catch ex As Exception
            ' The message includes the exception text, such as a failed CDate parse of the
            ' anniversary string.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

#End Region

#Region "p_21_PRIMA_VACACIONAL_CAPTURADA_()"
    ''' <summary>
    ''' Captured concept 21 uses either Cap1 days times f_pvaca percent, which is stored into Cap2,
    ''' or Cap3 as an amount. An uncaptured entry keeps its existing Total. The exemption split
    ''' follows the same pattern as the other variants.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        '21     PRIMA VACACIONAL A LOS 6 PERIODOS.
        Dim mCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODOS As CLS_PERIODO = mPERIODO
        Dim mCOLPROCESADO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES       ' COLECCION OBJETO.   

        Dim mMB As Double
        Try

            mMB = (GetSalarioMinimo_(mTRABAJADOR_, mPERIODOS)) * 15

            If mCOL_CONCEPTO.Item("21").Capturado = True Then
                If mCOL_CONCEPTO.Item("21").Cap1 <> 0 Then ' ESTA CONCEPTO SOLO LLEVA UNA CAP.
                    mCOL_CONCEPTO.Item("21").Cap2 = (mTRABAJADOR_.f_pvaca)
                    ' For example, Cap1 10 × SueldoDiario 300 × 25 / 100 = 750.
                    mCOL_CONCEPTO.Item("21").Total = (mCOL_CONCEPTO.Item("21").Cap1 * mTRABAJADOR_.SueldoDiario * (mCOL_CONCEPTO.Item("21").Cap2 / 100))
                Else
                    mCOL_CONCEPTO.Item("21").Total = (mCOL_CONCEPTO.Item("21").Cap3)
                End If
            End If

            If mCOLPROCESADO IsNot Nothing Then

                Dim ConceptoYaCalculado As CLS_CONCEPTO = mCOLPROCESADO.Item("EX21")
                Dim mTOTAL_EXEN As Double = 0

                If mPERIODOS.IsAnioInicio Then ' Si es el inicio de ejercicio, el total exento asignado a la masa bruta
                    mTOTAL_EXEN = mMB
                Else
                    ' There is no string-equality shortcut here. Any negative difference is
                    ' clamped to 0 on the next step.
                    mTOTAL_EXEN = mMB - ConceptoYaCalculado.AcumuladoAnual
                End If

                If mTOTAL_EXEN < 0 Then mTOTAL_EXEN = 0

                ' A remaining exemption equal to or below Total goes to the else branch. For
                ' example, 600 remaining against a Total of 1000 gives Exento 600 and adds 400 to
                ' PGR1. With 0 remaining, the whole Total goes to PGR1.
                If mTOTAL_EXEN > mCOL_CONCEPTO.Item("21").Total Then 'Toda la prima es EXENTA 21
                    mCOL_CONCEPTO.Item("EX21").Total = mCOL_CONCEPTO.Item("21").Total
                    mCOL_CONCEPTO.Item("21").Exento = mCOL_CONCEPTO.Item("21").Total
                    mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                Else
                    mCOL_CONCEPTO.Item("EX21").Total = mTOTAL_EXEN
                    mCOL_CONCEPTO.Item("PGR1").Total += ((mCOL_CONCEPTO.Item("21").Total) - mTOTAL_EXEN)
                    mCOL_CONCEPTO.Item("21").Exento = mTOTAL_EXEN
                    mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                End If
            Else

                ' When Total is at or above mMB here, exempt is capped at mMB and no taxable
                ' remainder is added to PGR1.
                If (mMB > mCOL_CONCEPTO.Item("21").Total) And (mCOL_CONCEPTO.Item("21").Total > 0) Then 'Toda la prima es EXENTA 21
                    mCOL_CONCEPTO.Item("EX21").Total = mCOL_CONCEPTO.Item("21").Total
                    mCOL_CONCEPTO.Item("PGR1").Total += ((mCOL_CONCEPTO.Item("21").Total) - mCOL_CONCEPTO.Item("EX21").Total)
                    mCOL_CONCEPTO.Item("21").Exento = mCOL_CONCEPTO.Item("21").Total
                    mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                Else
                    mCOL_CONCEPTO.Item("EX21").Total = Math.Min(mMB, mCOL_CONCEPTO.Item("21").Total)
                    mCOL_CONCEPTO.Item("21").Exento = mCOL_CONCEPTO.Item("EX21").Total
                    mCOL_CONCEPTO.Item("21").Gravado = mCOL_CONCEPTO.Item("21").Total - mCOL_CONCEPTO.Item("21").Exento
                End If
            End If

            mCOL_CONCEPTO.Item("EXEN").Total += mCOL_CONCEPTO.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try


    End Function

#End Region

#Region "p_21ANT_P_VACACION_EJER_ANT_() "

    ''' <summary>
    ''' Concept 21A: a captured Cap1 becomes Total, and the whole Total is taxable and added to
    ''' PGR1. An uncaptured entry still adds its existing Total.
    ''' </summary>
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '21A    PRIMA VACACIONAL ejercicio ANTERIOR EMPLEADOS FIJOS E INTERINOS. 0156
        'Las cuotas de vacaciones establecidas en el Artículo 54 de la Ley Federal del Trabajo, se pagarán conjuntamente con el mes inmediato posterior 
        'al cumplimiento del año de servicio, las que se computaron para efectos de subsidio, sí se embargaran            

        Dim mCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            If mCOL_CONCEPTO.Item("21A").Capturado = True Then
                mCOL_CONCEPTO.Item("21A").Total = mCOL_CONCEPTO.Item("21A").Cap1
            End If

            mCOL_CONCEPTO.Item("PGR1").Total += mCOL_CONCEPTO.Item("21A").Total
            mCOL_CONCEPTO.Item("21A").Exento = 0 ' EL CONCEPTO SE ASIGNA COMPLETO COMO GRAVADO
            mCOL_CONCEPTO.Item("21A").Gravado = mCOL_CONCEPTO.Item("21A").Total - mCOL_CONCEPTO.Item("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "p_22_PREMIOS_PRODUCTIVIDAD_()"

    ''' <summary>
    ''' Concept 22 takes the first nonzero of Cap1, Cap2 and Cap3, without checking Capturado. For
    ''' example, Cap1 0 and Cap2 500 give 500. If all are zero, Total keeps its prior value.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '22     PREMIO POR PRODUCTIVIDAD
        Dim mCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try

            'AL PRINCIPO SE DFINE QUE SI TIENE CAPTURA TOTAL SE ASIGNA.
            If mCOL_CONCEPTO.Item("22").Cap1 <> 0 Then

                mCOL_CONCEPTO.Item("22").Total = (mCOL_CONCEPTO.Item("22").Cap1)

            ElseIf mCOL_CONCEPTO.Item("22").Cap2 <> 0 Then

                mCOL_CONCEPTO.Item("22").Total = (mCOL_CONCEPTO.Item("22").Cap2)

            ElseIf mCOL_CONCEPTO.Item("22").Cap3 <> 0 Then

                mCOL_CONCEPTO.Item("22").Total = (mCOL_CONCEPTO.Item("22").Cap3)

            End If

            ' The whole amount is taxable, so the full Total goes into PGR1.
            mCOL_CONCEPTO.Item("PGR1").Total += mCOL_CONCEPTO.Item("22").Total
            mCOL_CONCEPTO.Item("22").Exento = 0
            mCOL_CONCEPTO.Item("22").Gravado = mCOL_CONCEPTO.Item("22").Total - mCOL_CONCEPTO.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "p_23_GRATIFICACION_10_MAYO_() "

    ''' <summary>
    ''' Concept 23: a captured Cap1 becomes Total, and the whole Total is taxable and added to PGR1.
    ''' </summary>
    Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'GRATIFICACION COMO PREMIO AL 10 DE MAYO (TODO SINDICALIZADO) 
        Dim mCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try

            If mCOL_CONCEPTO.Item("23").Capturado = True Then
                mCOL_CONCEPTO.Item("23").Total = (mCOL_CONCEPTO.Item("23").Cap1)
            End If

            mCOL_CONCEPTO.Item("PGR1").Total += mCOL_CONCEPTO.Item("23").Total
            mCOL_CONCEPTO.Item("23").Exento = 0
            mCOL_CONCEPTO.Item("23").Gravado = mCOL_CONCEPTO.Item("23").Total - mCOL_CONCEPTO.Item("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "p_24_DESCUENTO_PAGO_EN_EXCESO"

    ''' <summary>
    ''' Concept 24 stores the captured amount as a negative Total. For example, Cap1 300 gives -300,
    ''' and Gravado is also -300. Unlike the other concepts here, it is not added to PGR1.
    ''' </summary>
    Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'cuando se baja un percepcion total que ya se pago en su totalidad existen secundarios que se denominan PAGOS EN EXCESO.
        ' SI PAGAS EN UN QUINCNAL LO QUE DEBES PAGAR MENSUAL, LO DEL SEGUNDO QUINCENAL TEND[AS QUE DESCONTARLO, 
        ' SE PAGO al 50% y se pago de mas por 50% para acomodarlo. AUNQUE SEA TOOTAL TENDRAS QUE DESCONTARLO EN EL OTRO PERIOD O.

        Dim mCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try

            If mCOL_CONCEPTO.Item("24").Capturado = True Then
                mCOL_CONCEPTO.Item("24").Total = (mCOL_CONCEPTO.Item("24").Cap1 * -1)
            End If

            mCOL_CONCEPTO.Item("24").Exento = 0 ' EL CONCEPTO SE ASIGNA COMPLETO COMO GRAVADO
            mCOL_CONCEPTO.Item("24").Gravado = mCOL_CONCEPTO.Item("24").Total - mCOL_CONCEPTO.Item("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "p_25_INCENTIVO"

    ''' <summary>
    ''' Concept 25 uses the same first-nonzero rule as concept 22. For example, Cap1 0, Cap2 0 and
    ''' Cap3 250 give 250. The result is fully taxable.
    ''' </summary>
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'INCENTIVO 
        ' VALUACION REAL 22/JULIO/2012 TEXTUALMENTE 25 INCENTIVO 022 GRA
        Dim mCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try

            'AL PRINCIPO SE DFINE QUE SI TIENE CAPTURA TOTAL SE ASIGNA.
            If mCOL_CONCEPTO.Item("25").Cap1 <> 0 Then
                mCOL_CONCEPTO.Item("25").Total = (mCOL_CONCEPTO.Item("25").Cap1)
            ElseIf mCOL_CONCEPTO.Item("25").Cap2 <> 0 Then
                mCOL_CONCEPTO.Item("25").Total = (mCOL_CONCEPTO.Item("25").Cap2)
            ElseIf mCOL_CONCEPTO.Item("25").Cap3 <> 0 Then
                mCOL_CONCEPTO.Item("25").Total = (mCOL_CONCEPTO.Item("25").Cap3)
            End If

            mCOL_CONCEPTO.Item("PGR1").Total += mCOL_CONCEPTO.Item("25").Total
            mCOL_CONCEPTO.Item("25").Exento = 0
            mCOL_CONCEPTO.Item("25").Gravado = mCOL_CONCEPTO.Item("25").Total - mCOL_CONCEPTO.Item("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "p_27_AYUDA_RENTA() "

    ''' <summary>
    ''' Prorates the captured amount of concept 27 by worked days. The divisor is 30 for company
    ''' "008", 15 for category "C", and otherwise the number of days in the period's starting month.
    ''' The company test takes precedence over the category test.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        'AYUDA PARA EL PAGO DE LA RENTA PARA LOS TRABAJADORES CON CATEGORIA C
        Dim mCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mPERIO As CLS_PERIODO = mPERIODO
        Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR

        Try

            ' Days in the month of FechaInicial, for example 29 for February 2024.
            Dim I As Integer = DateTime.DaysInMonth(Year(mPERIO.FechaInicial), Month(mPERIO.FechaInicial))
            Dim DiasTrabajados As Double

            ' Worked days are DVIG + DVAC + SEPD + DPEND minus DIASF + DIASP + DIASS. Those
            ' entries must be filled first, and the result can be zero or negative.
            DiasTrabajados = mCOL_CONCEPTO.Item("DVIG").Total + mCOL_CONCEPTO.Item("DVAC").Total + mCOL_CONCEPTO.Item("SEPD").Total + mCOL_CONCEPTO.Item("DPEND").Total
            DiasTrabajados -= (mCOL_CONCEPTO.Item("DIASF").Total + mCOL_CONCEPTO.Item("DIASP").Total + mCOL_CONCEPTO.Item("DIASS").Total)

            If mCOL_CONCEPTO.Item("27").Capturado = True Then

                If mTRABAJ.ClaveCompania.Trim = "008" Then
                    mCOL_CONCEPTO.Item("27").Total = (mCOL_CONCEPTO.Item("27").Cap1 / 30) * DiasTrabajados
                ElseIf mTRABAJ.CategoriaFactor.Trim = "C" Then
                    mCOL_CONCEPTO.Item("27").Total = (mCOL_CONCEPTO.Item("27").Cap1 / 15) * DiasTrabajados
                Else
                    ' For example, Cap1 3000, a 31-day month and 14 worked days give 3000 / 31 ×
                    ' 14 ≈ 1354.84.
                    mCOL_CONCEPTO.Item("27").Total = (mCOL_CONCEPTO.Item("27").Cap1 / I) * DiasTrabajados
                End If

            End If

            mCOL_CONCEPTO.Item("PGR1").Total += mCOL_CONCEPTO.Item("27").Total
            mCOL_CONCEPTO.Item("27").Exento = 0 ' EL CONCEPTO SE ASIGNA COMPLETO COMO GRAVADO
            mCOL_CONCEPTO.Item("27").Gravado = mCOL_CONCEPTO.Item("27").Total - mCOL_CONCEPTO.Item("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "p_27B_AYUDA_GASOLINA_()"

    ''' <summary>
    ''' Concept 27B: a captured Cap1 becomes Total, and the whole Total is taxable and added to
    ''' PGR1.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'AYUDA PARA EL PAGO DE LA GASOLINA
        Dim mCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try

            If mCOL_CONCEPTO.Item("27B").Capturado = True Then
                mCOL_CONCEPTO.Item("27B").Total = (mCOL_CONCEPTO.Item("27B").Cap1)
            End If

            mCOL_CONCEPTO.Item("PGR1").Total += mCOL_CONCEPTO.Item("27B").Total
            mCOL_CONCEPTO.Item("27B").Exento = 0 ' EL CONCEPTO SE ASIGNA COMPLETO COMO GRAVADO
            mCOL_CONCEPTO.Item("27B").Gravado = mCOL_CONCEPTO.Item("27B").Total - mCOL_CONCEPTO.Item("27B").Exento
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "p_27D_AYUDA_TRANSPORTE_()"
    ''' <summary>
    ''' Concept 27D: the captured Cap1 becomes Total and is fully taxable.
    ''' </summary>
    Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'AYUDA PARA EL PAGO DE TRANSPORTE
        Dim mCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mPERIOD As CLS_PERIODO = mPERIODO

        Try

            ' Resetting first means an uncaptured 27D adds 0 to PGR1, rather than a value left
            ' from an earlier calculation.
            mCOL_CONCEPTO.Item("27D").Total = 0
            If mCOL_CONCEPTO.Item("27D").Capturado = True Then
                mCOL_CONCEPTO.Item("27D").Total = (mCOL_CONCEPTO.Item("27D").Cap1)
            End If

            mCOL_CONCEPTO.Item("PGR1").Total += mCOL_CONCEPTO.Item("27D").Total
            mCOL_CONCEPTO.Item("27D").Exento = 0 ' EL CONCEPTO SE ASIGNA COMPLETO COMO GRAVADO
            mCOL_CONCEPTO.Item("27D").Gravado = mCOL_CONCEPTO.Item("27D").Total - mCOL_CONCEPTO.Item("27D").Exento
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try

    End Function
#End Region

#End Region


    End Class
End Namespace
