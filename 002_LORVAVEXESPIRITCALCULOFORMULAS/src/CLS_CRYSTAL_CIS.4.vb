' Works out the vacation premium (concept 21) and several bonus and allowance concepts for one
' worker in one payroll period. It writes Total, Exento and Gravado onto entries of a concepts
' collection keyed by code. p_21_PRIMA_VACACIONAL_ is the entry point for concept 21: it prices
' captured amounts itself, and otherwise picks the proportional, anniversary or captured variant
' from the company key, the category factor and gPARAMS02.TipoPrimaVacacional. Each variant caps
' the exempt part at fifteen times GetSalarioMinimo_, less the annual EX21 accumulation when an
' annual collection is passed, and adds EX21 into EXEN. The remaining routines take captured
' values as their total, mark it fully taxable and mostly add it into PGR1. Every routine catches
' its own exceptions and shows them in a message box, so callers get no return value or error
' signal.
Imports Microsoft.VisualBasic
Imports System.math
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient


Partial Public Class CLS_CRYSTAL_CIS
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Handles concept 21 directly when it was captured. A captured Cap1 is a day count priced at
    ''' the daily wage and the f_pvaca percentage, for example 6 × 200 × 25 / 100 = 300. Otherwise a
    ''' nonzero Cap2 is taken as a fixed amount. Unlike the variants it calls, this captured branch
    ''' does not add EX21 into EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' The exempt ceiling is fifteen times the GetSalarioMinimo_ value, so a value of 100
            ' gives a ceiling of 1500.
            Dim mSalario_Minimo As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15

            With CONCEPTOS
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If

                    ' A zero total skips the split, so EX21, Exento and Gravado keep whatever
                    ' values they already held.
                    If .Item("21").Total <> 0 Then
                        ' Below the ceiling the whole premium is exempt and Gravado becomes 0, for
                        ' example 300 against 1500. At or above it, the ceiling is exempt and the
                        ' rest is taxed, for example 2000 gives 1500 exempt and 500 taxable.
                        If mSalario_Minimo > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total - mSalario_Minimo)

                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mSalario_Minimo
                            .Item("21").Exento = mSalario_Minimo

                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    If TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                    End If

                    If TRABAJADOR.ClaveCompania.Trim <> "003" Then
                        ' "P", "A" and "C" select the proportional, anniversary and captured
                        ' variants. Any other value leaves concept 21 and EXEN untouched.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                        End If
                    End If

                End If
            End With

        Catch ex As Exception
            ' The exception is reported and swallowed, and any writes made to the collection
            ' before it happened stay in place.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives the premium from the vacation-pay concepts 20 and 20A, then splits it against the
    ''' exempt ceiling, which can be reduced by what was already exempted this year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mSalario_Minimo As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15
            Dim mSalario_Minimo_A_Pagar As Double

            With CONCEPTOS
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ' Cap3 is a percentage of vacation pay: with 20 = 1000, 20A = 200 and Cap3 =
                    ' 25, the total is 300.
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' Uncaptured premiums apply f_pvaca to the vacation pay already on 20 and 20A,
                    ' so those concepts must be computed before this one. Cap1 is filled with
                    ' their combined day counts for display.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (TRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' An annual collection is present, so the ceiling left to use is the full ceiling
                ' in the year's first period. In later periods it is the full ceiling minus the
                ' EX21 already accumulated this year.
                If CONCEPTOSANUALES IsNot Nothing Then 'Es Calculo Aguinaldo 
                    With CONCEPTOSANUALES.Item("EX21")
                        If PERIODO.IsAnioInicio Then
                            mSalario_Minimo_A_Pagar = mSalario_Minimo
                        Else
                            ' When the accumulated amount prints the same as the ceiling, nothing
                            ' remains to exempt.
                            If mSalario_Minimo.ToString = .AcumuladoAnual.ToString Then
                                mSalario_Minimo_A_Pagar = 0.0
                            Else
                                mSalario_Minimo_A_Pagar = mSalario_Minimo - .AcumuladoAnual
                            End If
                        End If
                        ' An accumulation above the ceiling would leave a negative remainder, for
                        ' example 1500 − 1800 = −300, so it is clamped to zero.
                        If mSalario_Minimo_A_Pagar < 0 Then
                            mSalario_Minimo_A_Pagar = 0
                        End If
                    End With
                    ' There are three outcomes here. If the remainder exceeds the total,
                    ' everything is exempt. If a positive remainder is no larger than the total,
                    ' the remainder is exempt and the excess goes to PGR1, for example 400 exempt
                    ' of 1000 leaves 600 taxed and added. If nothing remains, 0.01 is recorded as
                    ' exempt while Gravado carries the full total.
                    If mSalario_Minimo_A_Pagar > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf mSalario_Minimo_A_Pagar > 0 Then
                        .Item("EX21").Total = mSalario_Minimo_A_Pagar
                        .Item("PGR1").Total += (.Item("21").Total - mSalario_Minimo_A_Pagar)
                        .Item("21").Exento = mSalario_Minimo_A_Pagar

                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0.01
                        .Item("21").Exento = 0.01

                        .Item("21").Gravado = .Item("21").Total
                    End If
                Else
                    ' With no annual collection, the full ceiling applies in every period. The
                    ' else branch also receives a zero total.
                    If mSalario_Minimo > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - mSalario_Minimo)
                        .Item("21").Exento = .Item("21").Total

                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mSalario_Minimo
                        .Item("21").Exento = mSalario_Minimo

                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EX21 is added into EXEN on every call, so running this variant twice for the
                ' same calculation counts the exemption twice.
                .Item("EXEN").Total += .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays the premium only in the payroll window that contains the worker's anniversary in the
    ''' exercise year. Which window counts is set by gPARAMS02.Frecuencia_PrimaVac.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim FechaInicioAniversario As DateTime
            Dim FechaFinAniversario As DateTime
            Dim FechaString As String
            Dim mANIOS_ANTIG As Double
            Dim mESPECIAL As Integer = 0
            Dim mAñosTrabajados As Integer = 0
            Dim mCalculaAguinaldo As Boolean = False
            Dim mSalario_Minimo_A_Pagar As Double


            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


            ' Company "003" in category "S" is priced proportionally instead. The early exit
            ' avoids a second EXEN addition, because the proportional variant already adds EX21
            ' itself.
            If TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                Exit Function
            End If

            Dim mSalario_Minimo As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15
            Dim mFECHA_ANIVERSARIO As DateTime


            ' The anniversary is counted from FechaIngreso, falling back to FechaAlta when
            ' FechaIngreso holds the default date value. IIf evaluates both arguments before
            ' choosing.
            mFECHA_ANIVERSARIO = IIf(TRABAJADOR.FechaIngreso = Nothing, TRABAJADOR.FechaAlta, TRABAJADOR.FechaIngreso)
            If Not PERIODO.IsBisiesto And mFECHA_ANIVERSARIO.Day.ToString = "29" And mFECHA_ANIVERSARIO.Month.ToString = "2" Then
                mFECHA_ANIVERSARIO = mFECHA_ANIVERSARIO.AddDays(-1)
            End If

            ' Builds the anniversary in the exercise year as day/month/year text. Later CDate
            ' calls parse it with the current culture's date order.
            FechaString = mFECHA_ANIVERSARIO.Day.ToString & "/" & mFECHA_ANIVERSARIO.Month.ToString & "/" & PERIODO.Ejercicio.ToString.Trim

            ' "PA" uses the period's own dates as the window and always allows the calculation.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                FechaInicioAniversario = PERIODO.FechaInicial
                FechaFinAniversario = PERIODO.FechaFinal
                mCalculaAguinaldo = True
            End If

            ' "IM" and "FM" widen the window to the whole accrual month, from day 1 to Dias_Mes.
            ' They allow the calculation only in the first ("IM") or last ("FM") period of that
            ' month. Any other frequency leaves the flag false and nothing is priced.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                FechaInicioAniversario = CDate("1/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio)
                FechaFinAniversario = CDate(PERIODO.Dias_Mes & "/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio)

                If PERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    mCalculaAguinaldo = True
                End If

                If PERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    mCalculaAguinaldo = True
                End If
            End If

            ' f_vaca supplies the day count that multiplies the daily wage, and f_pvaca supplies
            ' the premium percentage.
            mAñosTrabajados = TRABAJADOR.f_vaca
            mESPECIAL = TRABAJADOR.f_pvaca

            ' Pays only when the calculation is allowed, hiring happened before the window opened,
            ' and the anniversary falls inside the window. For example, a hire on 10 March with a
            ' period from 1 to 15 March of the exercise year qualifies.
            If mCalculaAguinaldo And mFECHA_ANIVERSARIO < FechaInicioAniversario And FechaInicioAniversario <= CDate(FechaString) And FechaFinAniversario >= CDate(FechaString) Then
                mANIOS_ANTIG = DateDiff(DateInterval.Day, mFECHA_ANIVERSARIO, PERIODO.FechaInicial.AddMonths(-2)) / 365
                mANIOS_ANTIG = Fix(mANIOS_ANTIG)
                mANIOS_ANTIG += 1

                With CONCEPTOS
                    ' The premium is days × daily wage × percentage. Cap1 keeps the day count so
                    ' the concept shows how it was priced.
                    .Item("21").Total = mAñosTrabajados * TRABAJADOR.SueldoDiario * (mESPECIAL / 100)
                    .Item("21").Cap1 = mAñosTrabajados

                    If TRABAJADOR.ClaveCompania.Trim = "009" Then
                        ' For company "009", Cap3 holds one 365th of the premium, and the total is
                        ' then rebuilt from that daily share.
                        .Item("21").Cap3 = .Item("21").Total / 365
                        Dim mBono As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(mFECHA_ANIVERSARIO.Day.ToString & "/" & mFECHA_ANIVERSARIO.Month.ToString & "/" & Date.Now.Year)) And PERIODO.FechaFinal >= CDate(mFECHA_ANIVERSARIO.Day.ToString & "/" & mFECHA_ANIVERSARIO.Month.ToString & "/" & Date.Now.Year)

                        .Item("21").Total = .Item("21").Cap3 * mBono
                    End If

                    ' The remaining ceiling is worked out as in the proportional variant. Here,
                    ' though, a positive remainder below the total adds nothing to PGR1, and a
                    ' zero remainder records 0.01 exempt with the rest taxed.
                    If CONCEPTOSANUALES IsNot Nothing Then 'Es Calculo Aguinaldo 
                        With CONCEPTOSANUALES.Item("EX21")
                            If PERIODO.IsAnioInicio Then
                                mSalario_Minimo_A_Pagar = mSalario_Minimo
                            Else
                                If mSalario_Minimo.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                    mSalario_Minimo_A_Pagar = 0.0
                                Else
                                    mSalario_Minimo_A_Pagar = mSalario_Minimo - .AcumuladoAnual
                                End If
                            End If
                            If mSalario_Minimo_A_Pagar < 0 Then
                                mSalario_Minimo_A_Pagar = 0
                            End If
                        End With
                        If mSalario_Minimo_A_Pagar > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mSalario_Minimo_A_Pagar > 0 Then
                            .Item("EX21").Total = mSalario_Minimo_A_Pagar
                            .Item("21").Exento = mSalario_Minimo_A_Pagar
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mSalario_Minimo_A_Pagar = 0 Then
                            .Item("EX21").Total = 0.01
                            .Item("21").Exento = 0.01
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        If mSalario_Minimo > .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = mSalario_Minimo
                            .Item("PGR1").Total += (.Item("21").Total - mSalario_Minimo)
                            .Item("21").Exento = mSalario_Minimo

                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total

                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End With
            End If

            ' EXEN is increased even when the window test failed, using whatever EX21 already
            ' held.
            With CONCEPTOS
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices concept 21 from captured values only, then splits it against the exempt ceiling like
    ''' the other variants.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mSalario_Minimo As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15
            Dim mSalario_Minimo_A_Pagar As Double

            With CONCEPTOS
                ' A nonzero Cap1 is priced as days, with Cap2 overwritten by the worker's f_pvaca
                ' percentage. Otherwise Cap3 is taken as a fixed amount. An uncaptured concept
                ' keeps its existing Total.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Cap2 = TRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * TRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                If CONCEPTOSANUALES IsNot Nothing Then 'Es Calculo Aguinaldo 
                    With CONCEPTOSANUALES.Item("EX21")
                        If PERIODO.IsAnioInicio Then
                            mSalario_Minimo_A_Pagar = mSalario_Minimo
                        Else
                            ' Unlike the other variants there is no equality shortcut: the
                            ' accumulation is subtracted and the clamp below handles any
                            ' overshoot.
                            mSalario_Minimo_A_Pagar = mSalario_Minimo - .AcumuladoAnual
                        End If
                        If mSalario_Minimo_A_Pagar < 0 Then
                            mSalario_Minimo_A_Pagar = 0
                        End If
                    End With
                    ' When the remainder is zero, the else branch sets EX21 to 0 and adds the
                    ' whole premium to PGR1.
                    If mSalario_Minimo_A_Pagar > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mSalario_Minimo_A_Pagar
                        .Item("PGR1").Total += (.Item("21").Total - mSalario_Minimo_A_Pagar)
                        .Item("21").Exento = mSalario_Minimo_A_Pagar

                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If mSalario_Minimo > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - mSalario_Minimo)
                        .Item("21").Exento = .Item("21").Total

                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mSalario_Minimo
                        .Item("21").Exento = mSalario_Minimo

                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' As in the other variants, EX21 is added into EXEN once per call.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 21A takes a captured Cap1 as its amount. Uncaptured, it keeps its existing Total,
    ''' which is still added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With CONCEPTOS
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
    ''' Uses the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. When all three are
    ''' zero, the existing Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With CONCEPTOS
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
    ''' Concept 23 takes a captured Cap1 as its amount, adds it to PGR1 and makes it fully taxable.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With CONCEPTOS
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
    ''' Stores the captured Cap1 as a negative amount, for example 250 becomes −250. It is not added
    ''' to PGR1, and Gravado ends up equal to that negative total.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With CONCEPTOS
                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero selection as concept 22, applied to concept 25.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With CONCEPTOS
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
    ''' Prorates a captured monthly rent allowance by the days actually paid in the period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mAFECTADO As Integer
            ' Number of days in the month where the period starts, used as the divisor for the
            ' default case below.
            mAFECTADO = DateTime.DaysInMonth(Year(mPERIODO2.FechaInicial), Month(mPERIODO2.FechaInicial))
            Dim mDIAS_VAC_INC_SEP_PEND As Double

            ' Paid days are the sum of DVIG, DVAC, SEPD and DPEND, minus DIASF, DIASP and DIASS
            ' together. For example, 15 − (2 + 0 + 0) = 13.
            mDIAS_VAC_INC_SEP_PEND = CONCEPTOS.Item("DVIG").Total + _
                                     CONCEPTOS.Item("DVAC").Total + _
                                     CONCEPTOS.Item("SEPD").Total + _
                                     CONCEPTOS.Item("DPEND").Total

            mDIAS_VAC_INC_SEP_PEND -= CONCEPTOS.Item("DIASF").Total + _
                                      CONCEPTOS.Item("DIASP").Total + _
                                      CONCEPTOS.Item("DIASS").Total

            With CONCEPTOS
                If .Item("27").Capturado Then
                    ' The divisor is 30 for company "008", 15 for category "C", and the month's
                    ' length otherwise. For example, Cap1 3000 with 13 paid days under "008" gives
                    ' 3000 / 30 × 13 = 1300.
                    If TRABAJADOR.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = .Item("27").Cap1 / 30 * mDIAS_VAC_INC_SEP_PEND
                    Else
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = .Item("27").Cap1 / 15 * mDIAS_VAC_INC_SEP_PEND
                        Else
                            .Item("27").Total = .Item("27").Cap1 / mAFECTADO * mDIAS_VAC_INC_SEP_PEND
                        End If
                    End If

                End If

                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 27B takes a captured Cap1 as its amount. Uncaptured, it keeps its existing Total,
    ''' which is still added to PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With CONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                .Item("PGR1").Total += .Item("27B").Total

                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 27D first resets its Total to zero, so when nothing was captured it contributes
    ''' nothing to PGR1, unlike 27B.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            With CONCEPTOS
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If

                .Item("PGR1").Total += .Item("27D").Total

                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try

    End Function


#End Region

End Class
