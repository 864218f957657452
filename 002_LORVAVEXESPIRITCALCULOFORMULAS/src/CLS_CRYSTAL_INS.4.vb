' Computes vacation-related and several flat-amount payroll concepts for one worker and one
' period. Each method reads captured inputs (Capturado, Cap1–Cap3) from the shared concept
' collection and writes Total, Exento and Gravado back into that same collection. Most earnings
' also add their total into the running PGR1 concept, and the premium variants add their exempt
' part EX21 into EXEN. p_21_PRIMA_VACACIONAL_ picks a proportional, anniversary or captured
' variant through gPARAMS02.TipoPrimaVacacional. The proportional variant reads the totals of
' concepts 20 and 20A, so those must be computed first, and p_20A also marks concept 21 as
' captured. Every method catches its own exceptions, shows them in a MessageBox and returns no
' value.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

#Region " Conceptos  "

    '______________________________________________________________________________________________________
    '=> VACACIONES
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Any failure, such as a missing concept key, is shown to the user and swallowed. The
        ' concepts may then be left partly updated.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' With captured input, Cap1 is a day count and Cap2 is a fixed amount. Cap1
                    ' wins when it is nonzero. For example, 6 days at a daily wage of 400 gives
                    ' 2400.
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = (.Item("20").Cap1 * mTRABAJADOR.SueldoDiario)
                            ' Copies the captured days into DVAC.Cap1, so the vacation-days
                            ' concept shows the same count that was paid.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' Without captured input, the days come from DVAC.Total. When that is zero
                        ' or less, Total keeps whatever value it already had.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = (mTRABAJADOR.SueldoDiario * .Item("DVAC").Total)
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' Adds the amount into PGR1 whichever branch ran, including a prior Total that
                    ' was left unchanged.
                    .Item("PGR1").Total += .Item("20").Total
                    ' The whole vacation amount is taxable, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    '______________________________________________________________________________________________________
    '=>VACACIONES PROPORCIONAL NOMINA
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Errors are reported and swallowed. Concept 21 may already be marked captured when a
        ' later step fails.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DiasEdoCta() As DataRow
                    Dim DiasVacaciones As Integer = 0
                    Dim Porc_Vaca As Double = 0

                    ' Counts the days in the month of the period start, for example 31 for any
                    ' January period.
                    Dim Total_Días As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim DiaExtra As Integer = 0
                    ' Adds one extra day only when all of these hold: a 31-day month, a Categoria
                    ' starting with "Q", the last period of the month, a worker type starting with
                    ' "C", and PagoConfianza switched on.
                    If Total_Días = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        If mPERIODO.IsMesFin Then
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                                If gPARAMS02.PagoConfianza Then DiaExtra = 1
                            End If
                        End If
                    End If

                    ' Completed years of service at the period end, plus one. Example: hired in
                    ' December 2023 with a period ending in January 2024 gives 0 + 1 = 1.
                    Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Looks up the worker type and seniority row in dbTIPOSINTEGRACION. Single
                    ' quotes in the worker type are doubled so the filter expression stays valid.
                    DiasEdoCta = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")

                    Dim mFactorQuincenal As Double = 0
                    ' With no matching row, the factor stays 0, so both 20A.Total and 21.Cap1
                    ' become 0.
                    If DiasEdoCta.Length > 0 Then
                        DiasVacaciones = DiasEdoCta(0).Item("dias_vacaciones")
                        Porc_Vaca = DiasEdoCta(0).Item("porcentaje_prima")
                        ' Gives vacation days earned per day worked. For example, 12 days / 365 =
                        ' 0.032877.
                        mFactorQuincenal = DiasVacaciones / 365
                    End If

                    ' Marking 21 as captured, with this factor in Cap1, sends
                    ' p_21_PRIMA_VACACIONAL_ into its captured branch instead of its dispatch. The
                    ' premium is then Cap1 × daily wage × f_pvaca%.
                    .Item("21").Cap1 = mFactorQuincenal
                    .Item("21").Capturado = True

                    .Item("20A").Cap1 = mFactorQuincenal
                    ' Pays the factor for each regular, pending and extra day. For example,
                    ' 0.032877 × (15 + 0 + 0) × 500 = 246.58.
                    .Item("20A").Total = mFactorQuincenal * (.Item("DNOM").Total + .Item("DPEND").Total + DiaExtra) * mTRABAJADOR.SueldoDiario

                    ' The proportional vacation amount is fully taxable.
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
    '______________________________________________________________________________________________________
    '=> PRIMA VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Errors are reported and swallowed, so EX21 and PGR1 may hold values from a partial
        ' update.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Sets the exemption cap at 15 daily UMA, or 15 daily minimum wages when
                        ' Exento_UMA is false. For example, with a daily UMA of 100 the cap is
                        ' 1500.
                        Dim mExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        ' A captured Cap1 is a day count and a captured Cap2 is a fixed amount.
                        ' When both are zero the premium is 0.
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                ' Days × daily wage × premium percent. For example, 6 × 400 × 25 /
                                ' 100 = 600.
                                .Item("21").Total = ((.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100))
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            Else
                                .Item("21").Total = 0
                            End If
                            ' Outside the first period of the year, the exempt amount already
                            ' accumulated this year for EX21 is subtracted from the cap. The
                            ' result is then floored at zero.
                            If Not mCONCEPTOSANUALES Is Nothing AndAlso Not mPERIODO.IsAnioInicio Then mExento -= mCONCEPTOSANUALES.Item("EX21").AcumuladoAnual
                            If mExento < 0 Then mExento = 0
                            ' Clears EX21 first, so a zero premium leaves no exempt amount from an
                            ' earlier run.
                            .Item("EX21").Total = 0
                            If .Item("21").Total <> 0 Then
                                ' When the remaining cap covers the whole premium, all of it is
                                ' exempt. Otherwise only the cap is exempt and the rest is
                                ' taxable.
                                If mExento > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += .Item("21").Total - mExento
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = mExento
                                    .Item("21").Exento = mExento
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                        Else
                            ' Non-captured premiums are computed by the variant named in
                            ' TipoPrimaVacacional: "P" proportional, "A" anniversary, "C"
                            ' captured. Any other value leaves concept 21 untouched.
                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    '______________________________________________________________________________________________________
    '=> PRIMA VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                       , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Errors are reported and swallowed, so EXEN may miss this period's EX21 contribution.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' Uses the same 15-day UMA or minimum-wage exemption cap as the other
                        ' premium methods.
                        Dim mExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        ' Captured input is tried in this order: Cap1 as days, Cap2 as an amount,
                        ' Cap3 as a percentage applied to the 20 and 20A totals.
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = ((.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100))
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            ElseIf .Item("21").Cap3 <> 0 Then
                                ' The percentage is applied to vacation pay already computed. For
                                ' example, (2400 + 246.58) × 25 / 100 = 661.65.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If

                        Else
                            ' Without captured input, the premium is f_pvaca percent of the
                            ' vacation and proportional vacation totals. This relies on p_20 and
                            ' p_20A having run for this period.
                            .Item("21").Total = ((.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100))
                            ' Cap1 is filled with the sum of the two Cap1 values, so the premium
                            ' line shows its day basis.
                            .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1

                        End If

                        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                        '== ACUMULADOR ANUAL +
                        Dim mACUM_ANUAL As Double
                        ' With annual accumulations available, the exemption left for the year is
                        ' the cap minus what EX21 has already accumulated.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    ' The first period of the year has nothing accumulated, so the
                                    ' whole cap is available.
                                    mACUM_ANUAL = mExento    'Los acumulados son los conceptos actuales  
                                Else
                                    ' When the cap and the accumulated amount print the same, the
                                    ' remaining exemption is set to exactly zero.
                                    If mExento.ToString = .AcumuladoAnual.ToString Then
                                        mACUM_ANUAL = 0
                                    Else
                                        ' For example, a cap of 1500 with 900 already accumulated
                                        ' leaves 600 exempt for this period.
                                        mACUM_ANUAL = mExento - .AcumuladoAnual
                                    End If
                                End If
                                If mACUM_ANUAL < 0 Then mACUM_ANUAL = 0
                                ' A remaining exemption above the premium makes the entire premium
                                ' exempt and Gravado zero.
                                If mACUM_ANUAL > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    ' A partial exemption covers part of the premium, and the
                                    ' remainder is taxable.
                                    If mACUM_ANUAL > 0 Then
                                        'Se pasa la parte exenta tomando en cuenta el acumulado Anual
                                        mCONCEPTOS.Item("EX21").Total = mACUM_ANUAL
                                        mCONCEPTOS.Item("21").Exento = mACUM_ANUAL
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        'Como se alcanzo o completó el Acumulado anual no se genera exento
                                        mCONCEPTOS.Item("EX21").Total = 0
                                        mCONCEPTOS.Item("21").Exento = 0
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If
                            End With
                        Else

                            'El exento se toma del recibo del trabajador
                            'SI EL TOTAL ES SUPERIOR AL EXENTO AL NO QUERER OPTAR POR PERIODO ANUAL
                            If mExento > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += .Item("21").Total - mExento
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                ' Otherwise EX21 and Exento take the full cap, and Gravado is the
                                ' premium minus the cap.
                                .Item("EX21").Total = mExento
                                .Item("21").Exento = mExento
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    '______________________________________________________________________________________________________
    '=> PRIMA VACACIONAL ANIVERSARIO
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                       , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Errors are reported and swallowed. An invalid anniversary date string ends up here.
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    '<======>
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Exit Function
                    End If
                    '<======>

                    Dim mResult01 As Double = 0
                    ' These are Integers, so any fraction in f_vaca or f_pvaca is rounded when
                    ' assigned.
                    Dim mDiasVac As Integer, mPrima_Vac As Integer
                    Dim PrimaAniversario As Boolean = False


                    ' Uses the same 15-day UMA or minimum-wage exemption cap as the other premium
                    ' methods.
                    Dim mExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    ' A FechaIngreso left at the default Date value falls back to FechaAlta.
                    Dim FechaAlta As Date = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)   'Fecha Ingreso
                    If Not mPERIODO.IsBisiesto Then
                        'Si el año en proceso no es bisiesto validar la fecha de ingreso unicamente
                        'buscando anivsario de Marzo 1, esto es fecha 28 de Febrero
                        If FechaAlta.Day.ToString = "29" And FechaAlta.Month.ToString = "2" Then
                            ' Moving a February 29 hire date to February 28 keeps the anniversary
                            ' date string valid in non-leap years. Without it, CDate would throw
                            ' below.
                            FechaAlta = FechaAlta.AddDays(-1)
                        End If
                    End If
                    ' The anniversary in the processing year is built as day/month/year text. This
                    ' relies on CDate reading it day first.
                    Dim strFechaAniversario As String = FechaAlta.Day.ToString & "/" & FechaAlta.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                    Dim FechaInicialPV As Date
                    Dim FechaFinalPV As Date


                    ' With "PA", the window is the pay period itself and the premium is always
                    ' eligible for calculation.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        FechaInicialPV = mPERIODO.FechaInicial
                        FechaFinalPV = mPERIODO.FechaFinal
                        PrimaAniversario = True
                    End If

                    ' With "IM" or "FM", the window is the whole accumulation month. The flag is
                    ' set only in that month's first or last period respectively.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        'Determianción de periodo para prima vacacional
                        FechaInicialPV = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                        ' Dias_Mes is used as the last day of MesAcumula to close the window.
                        FechaFinalPV = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                        If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                            'Bandera para calcular
                            PrimaAniversario = True
                        End If
                        If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            'Bandera para calcular
                            PrimaAniversario = True
                        End If
                    End If
                    mDiasVac = mTRABAJADOR.f_vaca
                    mPrima_Vac = mTRABAJADOR.f_pvaca
                    ' The premium is paid only when the flag is set, the hire date precedes the
                    ' window, and the anniversary falls inside the window. For example, a hire on
                    ' 15/3/2019 with a PA period of 1/3/2024–15/3/2024 qualifies.
                    If PrimaAniversario And FechaAlta < FechaInicialPV And FechaInicialPV <= CDate(strFechaAniversario) And FechaFinalPV >= CDate(strFechaAniversario) Then
                        'FRECUENCIA_PRIMAVAC en paracontn 
                        'All = Todas las Quincenas ó Mes Según se calcule. 
                        'IM = Solo en el primer mes del ejercicio, FM=Solo en el último mes del ejercicio
                        'PA = En el mes que caiga el aniversario
                        mResult01 = DateDiff(DateInterval.Day, FechaAlta, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                        mResult01 = CDec(Decimal.Truncate(mResult01))
                        mResult01 = mResult01 + 1
                        ' Entitled vacation days × daily wage × premium percent. For example, 12 ×
                        ' 400 × 25 / 100 = 1200.
                        .Item("21").Total = ((mDiasVac * mTRABAJADOR.SueldoDiario) * (mPrima_Vac / 100))
                        ' Cap1 shows the day count used for the premium.
                        .Item("21").Cap1 = mDiasVac   'muestra los dias de vacaciones que corresponde en concepto 20
                        ' The annual exemption logic is the same as in the proportional variant.
                        ' It leaves EX21 unchanged when the premium is not due in this period.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES.Item("EX21")
                                Dim mACUM_ANUAL As Double
                                If mPERIODO.IsAnioInicio Then
                                    mACUM_ANUAL = mExento    'Los acumulados son los conceptos actuales  
                                Else
                                    ' Trimmed text forms that match mean the year's exemption is
                                    ' used up, so zero remains.
                                    If mExento.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                        mACUM_ANUAL = 0
                                    Else
                                        mACUM_ANUAL = mExento - .AcumuladoAnual
                                    End If
                                End If
                                If mACUM_ANUAL < 0 Then mACUM_ANUAL = 0
                                ' The premium is fully exempt, partly exempt, or fully taxable
                                ' depending on how much annual exemption remains.
                                If mACUM_ANUAL > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf mACUM_ANUAL > 0 Then
                                    'Se pasa la parte exenta tomando en cuenta el acumulado Anual
                                    mCONCEPTOS.Item("EX21").Total = mACUM_ANUAL
                                    mCONCEPTOS.Item("21").Exento = mACUM_ANUAL
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf mACUM_ANUAL = 0 Then
                                    'Como se alcanzo o completó el Acumulado anual no se genera exento
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End With
                        Else
                            '=================
                            'SI EL TOTAL ES SUPERIOR AL EXENTO AL NO QUERER OPTAR POR PERIODO ANUAL
                            If .Item("21").Total > mExento Then
                                .Item("EX21").Total = mExento
                                .Item("PGR1").Total += .Item("21").Total - mExento
                                .Item("21").Exento = mExento
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                ' A premium at or below the cap is entirely exempt.
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End If
                    ' This also runs when no premium was due. EXEN then receives whatever EX21
                    ' already held.
                    .Item("EXEN").Total += .Item("EX21").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    '______________________________________________________________________________________________________
    '=> PRIMA VACACIONAL CAPTURADA
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                       , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Errors are reported and swallowed, possibly after Cap2 has been overwritten.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' Uses the same 15-day UMA or minimum-wage exemption cap as the other
                        ' premium methods.
                        Dim mExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


                        ' Only captured input changes the total. Otherwise 21.Total keeps its
                        ' previous value and the exemption is still applied to it.
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                ' Cap2 is overwritten with the worker's premium percent, so the
                                ' line shows the rate actually applied to the Cap1 days.
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                .Item("21").Total = ((.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (.Item("21").Cap2 / 100))
                            Else
                                ' When Cap1 is zero, Cap3 is taken as the premium amount.
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        End If
                        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                        '== ACUMULADOR ANUAL +
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES.Item("EX21")
                                Dim mACUM_ANUAL As Double
                                If mPERIODO.IsAnioInicio Then
                                    mACUM_ANUAL = mExento    'Los acumulados son los conceptos actuales  
                                Else
                                    ' The remaining annual exemption is computed directly, with no
                                    ' text comparison. It is floored at zero on the next line.
                                    mACUM_ANUAL = mExento - .AcumuladoAnual
                                End If
                                If mACUM_ANUAL < 0 Then mACUM_ANUAL = 0
                                ' The premium is fully exempt, partly exempt, or fully taxable
                                ' depending on the exemption left for the year.
                                If mACUM_ANUAL > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    If mACUM_ANUAL > 0 Then
                                        'Se pasa la parte exenta tomando en cuenta el acumulado Anual
                                        mCONCEPTOS.Item("EX21").Total = mACUM_ANUAL
                                        mCONCEPTOS.Item("21").Exento = mACUM_ANUAL
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        'Como se alcanzo o completó el Acumulado anual no se genera exento
                                        mCONCEPTOS.Item("EX21").Total = 0
                                        mCONCEPTOS.Item("21").Exento = 0
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If
                            End With
                        Else
                            'El exento se toma del recibo del trabajador
                            'SI EL TOTAL ES SUPERIOR AL EXENTO AL NO QUERER OPTAR POR PERIODO ANUAL
                            If mExento > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += .Item("21").Total - mExento
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = mExento
                                .Item("21").Exento = mExento
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                        .Item("EXEN").Total += .Item("EX21").Total


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    '______________________________________________________________________________________________________
    '=> PRIMA VACACIONAL DE VACACIONES ANTERIORES
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Errors are reported and swallowed.
        Try
            With mCONCEPTOS
                ' A captured Cap1 is the amount. Otherwise Total keeps its prior value.
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                ' The prior-year premium is added to PGR1 and is fully taxable, with no exemption
                ' cap.
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    '______________________________________________________________________________________________________
    '=> PREMIO X PRODUCTIVIDAD
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Errors are reported and swallowed.
        Try
            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2 and Cap3 is taken as the amount. For example,
                ' Cap1 = 0 and Cap2 = 800 gives 800. All zeros keep the prior Total.
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                ' The bonus is fully taxable and is added to PGR1.
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    '______________________________________________________________________________________________________
    '=> GRATIFICACION 10 DE MAYO
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Errors are reported and swallowed.
        Try
            With mCONCEPTOS
                ' The captured Cap1 is the amount, and it is fully taxable.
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
    '______________________________________________________________________________________________________
    '=> DESCUENTO PAGO EN EXCESO
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Errors are reported and swallowed.
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then
                    ' The captured amount is negated to act as a deduction. For example, Cap1 =
                    ' 300 gives -300. Unlike the earnings here, it is not added to PGR1.
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    '______________________________________________________________________________________________________
    '=> INCENTIVO
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Errors are reported and swallowed.
        Try
            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2 and Cap3 is taken as the amount. All zeros keep
                ' the prior Total.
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
    '______________________________________________________________________________________________________
    '=> AYUDA PARA RENTA
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Errors are reported and swallowed.
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim mDiasTrabajados As Double
                    Dim TotalMES As Integer = 0

                    ' Counts the days in the month of the period start. This is the divisor when
                    ' no company or category rule applies.
                    TotalMES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    ' The days paid are valid, vacation, SEPD and pending days, less the DIASF,
                    ' DIASP and DIASS days.
                    mDiasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                    mDiasTrabajados = mDiasTrabajados - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)
                    ' The captured Cap1 is a full-period amount, prorated by the days paid.
                    If .Item("27").Capturado Then
                        If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                            ' For company "008", the daily amount is based on 30 days. For
                            ' example, 3000 / 30 × 15 = 1500.
                            .Item("27").Total = (.Item("27").Cap1 / 30) * mDiasTrabajados
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                ' CategoriaFactor "C" divides by 15 days.
                                .Item("27").Total = (.Item("27").Cap1 / 15) * mDiasTrabajados
                            Else
                                ' Otherwise the divisor is the actual month length. For example,
                                ' 3000 / 31 × 15 = 1451.61.
                                .Item("27").Total = (.Item("27").Cap1 / TotalMES) * mDiasTrabajados
                            End If
                        End If

                    End If
                    ' The rent aid is added to PGR1 and is fully taxable. It is included even when
                    ' Total keeps a prior value because nothing was captured.
                    .Item("PGR1").Total += .Item("27").Total
                    .Item("27").Exento = 0
                    .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
    '______________________________________________________________________________________________________
    '=> AYUDA para Combustible
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Errors are reported and swallowed.
        Try
            With mCONCEPTOS
                ' The captured Cap1 is the amount. It is added to PGR1 and is fully taxable.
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

#End Region


End Class
