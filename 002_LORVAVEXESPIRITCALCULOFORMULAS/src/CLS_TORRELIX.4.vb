' Works out the vacation premium (concept "21") and several other earnings and deductions of a
' payroll run. Every result is written into entries of the shared concept collection, looked up by
' code: Total, Exento and Gravado, plus running sums in "PGR1" and "EXEN". p_21_PRIMA_VACACIONAL_
' is the entry point. It either prices a captured premium itself or, by company and
' gPARAMS02.TipoPrimaVacacional, hands off to the proportional, anniversary or captured variant.
' Each variant splits the premium against an exempt limit of fifteen times GetSalarioMinimo_, less
' what "EX21" has already accumulated in the annual collection. Each method catches its own
' exceptions and shows them in a MessageBox, so a failure part-way leaves the collection partly
' updated.
Imports System
Imports Microsoft.VisualBasic
Imports System.Windows.Forms

Partial Public Class CLS_TORRELIX
    Implements I_FORMULARIO

#Region " Funciones Calculo NORMALES "

    ''' <summary>
    ''' Captured premiums are priced and split here. Uncaptured ones are handed to a variant chosen
    ''' by company and parameter. Unlike the variants, the captured branch does not add "EX21" into
    ''' "EXEN" and does not consult the annual collection.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' The exempt ceiling is fifteen minimum wages, for example 100 × 15 = 1500 when
            ' GetSalarioMinimo_ returns 100.
            Dim LimiteExentoOrdinario As Double = GetSalarioMinimo_(mTRA, mPER) * 15

            'EN LA PROPIEDAD CAP1 SE CAPTURA LOS DIAS DEL PERIODO DE LA PRIMA VACACIONAL
            'EN LA PROPIEDAD CAP2 SE CAPTURA EL IMPORTE DE LA PRIMA VACACIONAL
            If mCON("21").Capturado Then
                ' Cap1 wins over Cap2. With 10 days, a daily wage of 200 and f_pvaca 25, the total
                ' is 10 × 200 × 0.25 = 500.
                If mCON("21").Cap1 <> 0 Then
                    mCON("21").Total = mCON("21").Cap1 * mTRA.SueldoDiario * (mTRA.f_pvaca / 100)
                Else
                    If mCON("21").Cap2 <> 0 Then
                        mCON("21").Total = (mCON("21").Cap2)
                    Else
                        mCON("21").Total = 0
                    End If
                End If

                ' A zero total leaves "EX21", Exento and Gravado with whatever values they already
                ' had.
                If mCON("21").Total <> 0 Then
                    ' Below the ceiling the whole premium is exempt and Gravado is 0. Otherwise
                    ' the ceiling is exempt and the rest taxed: a limit of 1500 on a 2000 total
                    ' gives Exento 1500 and Gravado 500.
                    If LimiteExentoOrdinario > mCON("21").Total Then
                        mCON("EX21").Total = mCON("21").Total
                        mCON("PGR1").Total += mCON("21").Total - LimiteExentoOrdinario
                        mCON("21").Exento = mCON("21").Total
                        mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                    Else
                        mCON("EX21").Total = LimiteExentoOrdinario
                        mCON("21").Exento = LimiteExentoOrdinario
                        mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                    End If
                End If
            Else

                ' Company "003" with category "C" always takes the anniversary rule, whatever
                ' TipoPrimaVacacional says. Company "003" with any other category gets no
                ' calculation here.
                If mTRA.ClaveCompania.Trim = "003" And mTRA.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRA, mPER, mCON, mANUALES)
                End If

                If mTRA.ClaveCompania.Trim <> "003" Then

                    ' A TipoPrimaVacacional other than "P", "A" or "C" leaves concept "21"
                    ' untouched.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRA, mPER, mCON, mANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRA, mPER, mCON, mANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRA, mPER, mCON, mANUALES)
                    End If

                End If

            End If
        Catch ex As Exception
            ' The exception is swallowed after the message, so the payroll run continues.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When not captured, the premium is a percentage of concepts "20" and "20A", so those must
    ''' already be computed before this is called. The exempt part is then added into "EXEN".
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim C2 As Double
            Dim CT_CCON As CLS_CONCEPTO

            Dim LimiteExentoOrdinario As Double = GetSalarioMinimo_(mTRA, mPER) * 15

            'EN LA PROPIEDAD CAP1 SE CAPTURA LOS DIAS DEL PERIODO DE LA PRIMA VACACIONAL
            'EN LA PROPIEDAD CAP2 SE CAPTURA EL IMPORTE DE LA PRIMA VACACIONAL
            'EN LA PROPIEDAD CAP3 SE CAPTURA EL PORCENTAJE DE PRIMA VACACIONAL 25%, 50%, 100%
            If mCON("21").Capturado Then
                If mCON("21").Cap1 <> 0 Then
                    mCON("21").Total = mCON("21").Cap1 * mTRA.SueldoDiario * (mTRA.f_pvaca / 100)
                Else
                    If mCON("21").Cap2 <> 0 Then
                        mCON("21").Total = (mCON("21").Cap2)
                    Else
                        ' Cap3 is a percentage of "20" plus "20A". For example, 3000 and 0 with
                        ' Cap3 = 25 give 750.
                        If mCON("21").Cap3 <> 0 Then
                            mCON("21").Total = (mCON("20").Total + mCON("20A").Total) * (mCON("21").Cap3 / 100)
                        Else
                            mCON("21").Total = 0
                        End If
                    End If
                End If
            Else
                ' With "20" at 3000, "20A" at 0 and f_pvaca 25, the total is 750. Cap1 then
                ' records the combined days of both concepts.
                mCON("21").Total = (mCON("20").Total + mCON("20A").Total) * (mTRA.f_pvaca / 100)
                mCON("21").Cap1 = (mCON("20").Cap1 + mCON("20A").Cap1)
            End If

            ' With an annual collection, C2 is the part of the yearly ceiling not yet used by
            ' earlier "EX21" amounts.
            If mANUALES IsNot Nothing Then
                CT_CCON = mANUALES("EX21")
                ' In the first period of the year nothing has accumulated yet, so the whole
                ' ceiling is available.
                If mPER.IsAnioInicio Then
                    C2 = LimiteExentoOrdinario
                Else

                    ' The two values are compared by their text forms. Identical text means the
                    ' ceiling is used up, and C2 becomes 0.
                    If LimiteExentoOrdinario.ToString = CT_CCON.AcumuladoAnual.ToString Then
                        C2 = 0
                    Else

                        C2 = LimiteExentoOrdinario - CT_CCON.AcumuladoAnual
                    End If
                End If
                ' An accumulation above the ceiling would make C2 negative, so it is floored at
                ' zero.
                If C2 < 0 Then
                    C2 = 0
                End If
                ' Example: a ceiling of 1500 with 1200 accumulated gives C2 = 300. A total of 500
                ' then gives "EX21" 300, adds 200 to "PGR1", and sets Gravado to 200.
                If C2 > mCON("21").Total Then
                    mCON("EX21").Total = mCON("21").Total
                    mCON("21").Exento = mCON("21").Total
                    mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                Else
                    If C2 > 0 Then
                        mCON("EX21").Total = C2
                        mCON("PGR1").Total += mCON("21").Total - C2
                        mCON("21").Exento = C2
                        mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                    Else
                        ' When no exemption remains, 0.01 is recorded as exempt while Gravado
                        ' keeps the full total and "PGR1" is not increased.
                        mCON("EX21").Total = 0.01
                        mCON("21").Exento = 0.01
                        mCON("21").Gravado = mCON("21").Total
                    End If
                End If
            Else
                ' Without an annual collection, the ceiling is applied to this payment alone.
                If LimiteExentoOrdinario > mCON("21").Total And mCON("21").Total > 0 Then
                    mCON("EX21").Total = mCON("21").Total
                    mCON("PGR1").Total += mCON("21").Total - LimiteExentoOrdinario
                    mCON("21").Exento = mCON("21").Total
                    mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                Else
                    mCON("EX21").Total = LimiteExentoOrdinario
                    mCON("21").Exento = LimiteExentoOrdinario
                    mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                End If
            End If
            ' "EXEN" accumulates on every call, so calling this twice for one worker adds "EX21"
            ' twice.
            mCON("EXEN").Total += mCON("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the full vacation days' premium only when the hire anniversary falls inside the payment
    ''' window chosen by gPARAMS02.Frecuencia_PrimaVac. Otherwise concept "21" keeps its existing
    ''' total.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim C2 As Double
            Dim CT_CCON As CLS_CONCEPTO

            ' This company-and-category pair delegates to the proportional rule. Exit Function
            ' then skips the "EXEN" addition at the end, because the proportional rule already
            ' adds it. The category is compared untrimmed here.
            If (mTRA.ClaveCompania.Trim = "003" And mTRA.CategoriaFactor = "S") Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRA, mPER, mCON, mANUALES)
                Exit Function

            End If

            Dim LimiteExentoOrdinario As Double = GetSalarioMinimo_(mTRA, mPER) * 15
            ' An unset FechaIngresos equals the default Date, midnight of 1 January year 1. In
            ' that case FechaAlta serves as the hire date.
            Dim FechaIngresoST As Date = IIf(mTRA.FechaIngreso = #12:00:00 AM#, mTRA.FechaAlta, mTRA.FechaIngreso)
            Dim FechaIngresoNew As Date
            ' A 29 February hire date becomes 28 February in a non-leap period, so that the
            ' anniversary built next is a real date. FechaIngresoST itself is changed,
            ' so the comparisons and DateDiff below also use the 28th.
            If Not mPER.IsBisiesto And FechaIngresoST.Day.ToString = "29" And FechaIngresoST.Month.ToString = "2" Then
                FechaIngresoST = FechaIngresoST.AddDays(-1)
            End If


            ' This builds the anniversary in the period's fiscal year as a date, and the month
            ' bounds further down are built as dates too, so no culture is involved.
            FechaIngresoNew = New Date(mPER.Ejercicio, FechaIngresoST.Month, FechaIngresoST.Day)


            Dim FechaInicialDate As Date
            Dim FechaFinalDate As Date
            Dim bndIsPeriodoPV As Boolean = False

            'Verifica Fechas
            'FECHA FINAL DEL PERIDO (INCIO SI SE PAGO DIAS PROPORCIONALES)
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                FechaInicialDate = mPER.FechaInicial
                FechaFinalDate = mPER.FechaFinal
                bndIsPeriodoPV = True
            End If
            'FECHA FINAL DEL MES SI SE PAGA PRIMA Y FINIQUITO POR FIN DE MES
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                ' Dias_Mes must be the true length of MesAcumula, or New Date throws and the catch
                ' below reports it.
                FechaInicialDate = New Date(mPER.Ejercicio, mPER.MesAcumula, 1)
                FechaFinalDate = New Date(mPER.Ejercicio, mPER.MesAcumula, mPER.Dias_Mes)
                If mPER.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    bndIsPeriodoPV = True
                End If
                If mPER.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    bndIsPeriodoPV = True
                End If
            End If

            'DIAS DE VACACIONES DEL TRABAJADOR (PARA CALCULAR LOS AVOS)
            Dim DiasVacaciones As Integer = mTRA.f_vaca
            'PROPORCION DE PYMA VACACIONAL
            Dim PrimaVacacional As Integer = mTRA.f_pvaca
            Dim Diferencia As Double
            Dim AVOS As Double

            ' The worker must be hired before the window opens, and the anniversary must fall
            ' inside it. For example, a hire on 10 March 2015 with a window of 1–15 March and
            ' Ejercicio 2023 puts the anniversary, 10 March 2023, inside the window, so the
            ' premium is paid.
            If bndIsPeriodoPV And FechaIngresoST < FechaInicialDate And FechaInicialDate <= FechaIngresoNew And FechaFinalDate >= FechaIngresoNew Then

                'DIFERENCIA ENTRE LA FECHA DE INGRESO Y LA FECHA FINAL DEL PERIODO
                Diferencia = DateDiff(DateInterval.Day, FechaIngresoST, mPER.FechaInicial.AddMonths(-2)) / 365
                'ANUALIDADES
                AVOS = Convert.ToDouble(Decimal.Truncate(Diferencia))
                'SUMA UN AÑO
                AVOS += 1
                'CALCULO DE LA PRIMA VACACIONAL POR AVOS DEL TRABAJADOR
                mCON("21").Total = DiasVacaciones * mTRA.SueldoDiario * (PrimaVacacional / 100)
                ' Cap1 records the vacation days priced, the same days used in the total above.
                ' With f_vaca 12, a wage of 300 and f_pvaca 25, the total is 12 × 300 × 0.25 =
                ' 900.
                mCON("21").Cap1 = DiasVacaciones

                'Si es de la compania 009.
                If mTRA.ClaveCompania.Trim = "009" Then
                    ' For company "009", Cap3 keeps a daily rate of the premium. For example, 3650
                    ' / 365 = 10.
                    mCON("21").Cap3 = mCON("21").Total / 365

                    Dim DiasLaborados As Integer = DateDiff(DateInterval.Day, New Date(2014, 1, 16), New Date(Now.Year, FechaIngresoST.Month, FechaIngresoST.Day)) And mPER.FechaFinal >= New Date(Now.Year, FechaIngresoST.Month, FechaIngresoST.Day)

                    ' The premium is rescaled to the daily rate times DiasLaborados, for example
                    ' 10 × 200 = 2000.
                    mCON("21").Total = mCON("21").Cap3 * DiasLaborados
                End If
                'CALCULO DEL EXENTO
                If Not mANUALES Is Nothing Then
                    ' This follows the same remaining-ceiling rule as the proportional variant.
                    ' Here, though, the taxed remainder is not added to "PGR1".
                    CT_CCON = mANUALES("EX21")
                    If mPER.IsAnioInicio Then
                        C2 = LimiteExentoOrdinario
                    Else

                        If LimiteExentoOrdinario.ToString.Trim = CT_CCON.AcumuladoAnual.ToString.Trim Then
                            C2 = 0
                        Else

                            C2 = LimiteExentoOrdinario - CT_CCON.AcumuladoAnual
                        End If
                    End If
                    If C2 < 0 Then
                        C2 = 0
                    End If
                    If C2 > mCON("21").Total Then
                        mCON("EX21").Total = mCON("21").Total
                        mCON("21").Exento = mCON("21").Total
                        mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                    Else
                        If C2 > 0 Then
                            mCON("EX21").Total = C2
                            mCON("21").Exento = C2
                            mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                        Else
                            ' C2 was floored at zero above, so this test always holds when
                            ' reached.
                            If C2 = 0 Then
                                mCON("EX21").Total = 0.01
                                mCON("21").Exento = 0.01
                                mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                            End If
                        End If
                    End If
                Else
                    ' Without an annual collection, the split uses only this payment's total
                    ' against the ceiling.
                    If LimiteExentoOrdinario > mCON("21").Total And mCON("21").Total > 0 Then
                        mCON("EX21").Total = LimiteExentoOrdinario
                        mCON("PGR1").Total += mCON("21").Total - LimiteExentoOrdinario
                        mCON("21").Exento = LimiteExentoOrdinario
                        mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                    Else
                        mCON("EX21").Total = mCON("21").Total
                        mCON("21").Exento = mCON("21").Total
                        mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                    End If
                End If
            End If
            ' This runs whether or not the anniversary test passed, so "EXEN" receives whatever
            ' "EX21" holds at this point.
            mCON("EXEN").Total += mCON("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 days are priced at f_pvaca, and that percentage is stored into Cap2. Otherwise Cap3 is
    ''' taken as the amount. If the concept is not captured, its existing total is split as is.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim C2 As Double
            Dim CT_CCON As CLS_CONCEPTO

            Dim LimiteExentoOrdinario As Double = GetSalarioMinimo_(mTRA, mPER) * 15

            'EN LA PROPIEDAD CAP1 SE CAPTURA LOS DIAS DEL PERIODO DE LA PRIMA VACACIONAL
            'EN LA PROPIEDAD CAP3 SE CAPTURA EL IMPORTE DE LA PRIMA VACACIONAL
            If mCON("21").Capturado Then
                If mCON("21").Cap1 <> 0 Then
                    mCON("21").Cap2 = mTRA.f_pvaca
                    mCON("21").Total = mCON("21").Cap1 * mTRA.SueldoDiario * (mCON("21").Cap2 / 100)
                Else
                    mCON("21").Total = (mCON("21").Cap3)
                End If
            End If


            If mANUALES IsNot Nothing Then
                CT_CCON = mANUALES("EX21")
                If mPER.IsAnioInicio Then
                    C2 = LimiteExentoOrdinario
                Else
                    ' Unlike the other variants, there is no text comparison and no 0.01 path.
                    ' When C2 is 0, "EX21" is 0 and the whole total goes to Gravado and "PGR1".
                    C2 = LimiteExentoOrdinario - CT_CCON.AcumuladoAnual
                End If
                If C2 < 0 Then
                    C2 = 0
                End If
                ' Example: C2 = 300 with a total of 200 makes all 200 exempt. A total of 500 gives
                ' Exento 300, Gravado 200, and adds 200 to "PGR1".
                If C2 > mCON("21").Total Then
                    mCON("EX21").Total = mCON("21").Total
                    mCON("21").Exento = mCON("21").Total
                    mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                Else
                    mCON("EX21").Total = C2
                    mCON("PGR1").Total += mCON("21").Total - C2
                    mCON("21").Exento = C2
                    mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                End If
            Else
                ' Without an annual collection, the ceiling is applied to this payment alone.
                If LimiteExentoOrdinario > mCON("21").Total And mCON("21").Total > 0 Then
                    mCON("EX21").Total = mCON("21").Total
                    mCON("PGR1").Total += mCON("21").Total - LimiteExentoOrdinario
                    mCON("21").Exento = mCON("21").Total
                    mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                Else
                    mCON("EX21").Total = LimiteExentoOrdinario
                    mCON("21").Exento = LimiteExentoOrdinario
                    mCON("21").Gravado = mCON("21").Total - mCON("21").Exento
                End If
            End If
            mCON("EXEN").Total += mCON("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The captured Cap1 becomes the total. An uncaptured concept keeps its existing total. Either
    ''' way the whole amount is taxed and added to "PGR1".
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("21A").Capturado Then
                mCON("21A").Total = mCON("21A").Cap1
            End If
            mCON("PGR1").Total += mCON("21A").Total
            mCON("21A").Exento = 0
            mCON("21A").Gravado = mCON("21A").Total - mCON("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The total takes the first non-zero of Cap1, Cap2 and Cap3. If all three are zero, the
    ''' earlier total stays. No Capturado check applies, and the whole amount is taxed.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("22").Cap1 <> 0 Then
                mCON("22").Total = mCON("22").Cap1
            Else
                If mCON("22").Cap2 <> 0 Then
                    mCON("22").Total = mCON("22").Cap2
                Else
                    If mCON("22").Cap3 <> 0 Then
                        mCON("22").Total = mCON("22").Cap3
                    End If
                End If
            End If

            mCON("PGR1").Total += mCON("22").Total
            mCON("22").Exento = 0
            mCON("22").Gravado = mCON("22").Total - mCON("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' The captured Cap1 becomes the total. The amount is fully taxed and added into "PGR1".
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCON("23").Capturado Then
                mCON("23").Total = mCON("23").Cap1
            End If
            mCON("PGR1").Total += mCON("23").Total
            mCON("23").Exento = 0
            mCON("23").Gravado = mCON("23").Total - mCON("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The captured amount is stored negated, so a Cap1 of 500 gives -500. The deduction is not
    ''' added to "PGR1", and its Gravado is negative too.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("24").Capturado Then
                mCON("24").Total = mCON("24").Cap1 * -1
            End If
            mCON("24").Exento = 0
            mCON("24").Gravado = mCON("24").Total - mCON("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The same first-non-zero rule over Cap1, Cap2 and Cap3 is used as for concept "22". The
    ''' result is fully taxed and added to "PGR1".
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("25").Cap1 <> 0 Then
                mCON("25").Total = mCON("25").Cap1
            Else
                If mCON("25").Cap2 <> 0 Then
                    mCON("25").Total = mCON("25").Cap2
                Else
                    If mCON("25").Cap3 <> 0 Then
                        mCON("25").Total = mCON("25").Cap3
                    End If
                End If

            End If

            mCON("PGR1").Total += mCON("25").Total
            mCON("25").Exento = 0
            mCON("25").Gravado = mCON("25").Total - mCON("25").Exento

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try

    End Function


    'NOTA 28 DE AGOSTO DEL 2006
    '----------------------------
    'ESTA FORMULA DEBE DE DIVIDIR EL IMPORTE DEL CAP1 ENTRE 30 CUANDO LA COMPANIA ES 008
    '
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR

            Dim DiasAPagar As Double
            ' The month length comes from the period's start date. For example, a period starting
            ' in January gives 31.
            Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

            ' Paid days are the sum of "DVIG", "DVAC", "SEPD" and "DPEND" less "DIASF", "DIASP"
            ' and "DIASS". All of those concepts must already be computed before this runs.
            DiasAPagar = mCON("DVIG").Total + mCON("DVAC").Total + mCON("SEPD").Total + mCON("DPEND").Total

            DiasAPagar -= (mCON("DIASF").Total + mCON("DIASP").Total + mCON("DIASS").Total)

            If mCON("27").Capturado Then
                ' The monthly Cap1 is prorated by paid days. The divisor is 30 for company "008",
                ' 15 for category "C", and the month's length otherwise. For example, 3000 / 31 ×
                ' 15 ≈ 1451.61.
                If mTRA.ClaveCompania.Trim = "008" Then
                    mCON("27").Total = mCON("27").Cap1 / 30 * DiasAPagar
                Else
                    If mTRA.CategoriaFactor.Trim = "C" Then
                        mCON("27").Total = mCON("27").Cap1 / 15 * DiasAPagar
                    Else
                        mCON("27").Total = mCON("27").Cap1 / DiasDelMes * DiasAPagar
                    End If

                End If
            End If

            ' An uncaptured concept adds its existing total to "PGR1" unchanged.
            mCON("PGR1").Total += mCON("27").Total
            mCON("27").Exento = 0
            mCON("27").Gravado = mCON("27").Total - mCON("27").Exento

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The captured Cap1 becomes the total. An uncaptured concept keeps its earlier total,
            ' which is still added to "PGR1" and taxed.
            If mCON("27B").Capturado Then
                mCON("27B").Total = mCON("27B").Cap1
            End If
            mCON("PGR1").Total += mCON("27B").Total
            mCON("27B").Exento = 0
            mCON("27B").Gravado = mCON("27B").Total - mCON("27B").Exento

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try

    End Function

    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            ' The total is cleared first, so an uncaptured transport aid contributes 0 to "PGR1"
            ' rather than a stale amount.
            mCON("27D").Total = 0
            If mCON("27D").Capturado Then
                mCON("27D").Total = mCON("27D").Cap1
            End If
            mCON("PGR1").Total += mCON("27D").Total
            mCON("27D").Exento = 0
            mCON("27D").Gravado = mCON("27D").Total - mCON("27D").Exento

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try

    End Function


#End Region

End Class
