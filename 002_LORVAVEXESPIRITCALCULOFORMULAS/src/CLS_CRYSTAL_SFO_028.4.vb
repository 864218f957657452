' Computes a worker's vacation-related payroll concepts for one period. It also computes premiums,
' awards, an overpayment discount and rent aid. Every method reads and writes CLS_CONCEPTO items
' in the shared mCONCEPTOS collection by concept code, and adds amounts into "PGR1" and exempt
' amounts into "EXEN". Order matters: the proportional premium reads the "20" and "20A" totals, so
' vacation pay must be computed first. p_20A also sets "21".Cap1 and marks "21" as captured, which
' decides the branch p_21 later takes. Each method catches its own exceptions and shows them in a
' message box, so fields written before the failure keep their new values.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports ConsoftLogic

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO


#Region "Calculos"


    ''' <summary>
    ''' Vacation pay. When captured, a nonzero Cap1 is taken as days at the daily wage and copied
    ''' into "DVAC".Cap1; otherwise Cap2 is taken as the amount. When not captured, the "DVAC" total
    ''' supplies the days. Example: Cap1 = 6 and SueldoDiario = 300 gives Total = 1800.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("20").Capturado Then
                        If Not .Item("20").Cap1 = 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' With no positive "DVAC" total, Total and Cap1 keep whatever values they
                        ' already had.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' The whole amount goes to "PGR1" because the exempt part is forced to zero
                    ' just below.
                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Proportional vacation for the days in this payroll. It looks up the vacation days for the
    ''' worker type and seniority year, turns them into a daily accrual of days/365, and pays that
    ''' accrual for each period day at the daily wage. Example: 12 days gives 0.032877; with DNOM
    ''' 15, DPEND 0 and wage 400, the total is 0.032877 × 15 × 400 ≈ 197.26.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim iDiasTrab As Integer
                        ' The number of days in the month where the period starts; it is used only
                        ' for the 31-day test below.
                        Dim aDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        iDiasTrab = 0

                        ' One extra day is paid only when all five tests hold: a 31-day month, a
                        ' period category starting with "Q", a month-end period, a worker type
                        ' starting with "C", and PagoConfianza set. Example: with DNOM = 15, the
                        ' second half of a 31-day month is paid for 16 days.
                        If aDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            iDiasTrab = 1
                        End If

                        ' Completed years at the period end, plus 1, so the first year looks up
                        ' antiguedad 1. A hire in December with a period ending the following
                        ' January gives 0 + 1 = 1.
                        Dim M_Ant As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Quotes in the worker type are doubled so they cannot break the DataTable
                        ' filter. Seniority is compared as a quoted string. When no row matches,
                        ' the accrual stays 0 and the "20A" total becomes 0.
                        Dim row As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad " & "= '" & M_Ant & "'")
                        Dim Dias_Correspondiente As Integer = 0
                        Dim P_Prima As Double = 0, TotalDias_Anual As Double = 0
                        If (row.Length > 0) Then
                            ' Only the first matching row is used.
                            Dias_Correspondiente = row(0).Item("dias_vacaciones")
                            P_Prima = row(0).Item("porcentaje_prima")
                            ' In VB "/" always divides as floating point, so 12 / 365 gives
                            ' 0.032877, not 0.
                            TotalDias_Anual = Dias_Correspondiente / 365
                        End If

                        ' This marks "21" as captured with the daily accrual in Cap1. A later p_21
                        ' then takes its captured branch and computes Cap1 × wage × f_pvaca/100.
                        ' Example: 0.032877 × 400 × 25% ≈ 3.29.
                        .Item("21").Cap1 = TotalDias_Anual
                        .Item("21").Capturado = True

                        ' The "20A" total is the accrual × (DNOM + DPEND + extra day) × daily
                        ' wage.
                        .Item("20A").Cap1 = TotalDias_Anual

                        '20230607 Ajuste, siempre debe ser Proporción de Nomina, tambien llevarlo a Nomina quincenal
                        .Item("20A").Total = TotalDias_Anual * (.Item("DNOM").Total + .Item("DPEND").Total + iDiasTrab) * mTRABAJADOR.SueldoDiario

                        ' The whole amount is taxable, but unlike p_20 this method does not add it
                        ' to "PGR1".
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Vacation premium entry point. The exempt cap is 15 daily UMA, or 15 daily minimum wages when
    ''' Exento_UMA is False; for example, UMA_Diario 100 gives a cap of 1500. A captured premium is
    ''' computed here. An uncaptured one is routed to the proportional, anniversary or captured
    ''' variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim mEXENTO_21 As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            If .Item("21").Capturado Then
                                ' The captured amount is chosen in order: Cap1 as days × wage ×
                                ' f_pvaca percent, then Cap2 as an amount, then zero.
                                If Not .Item("21").Cap1 = 0 Then 'Prima vacacional Si viene Importe
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf Not .Item("21").Cap2 = 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    .Item("21").Total = 0
                                End If

                                ' "EX21" is reset first. When Total is not positive, the exempt
                                ' and taxable fields of "21" keep their earlier values.
                                .Item("EX21").Total = 0

                                If .Item("21").Total > 0 Then
                                    If Not .Item("21").Total = 0 Then
                                        ' When the cap exceeds the total, the whole total is
                                        ' exempt and "PGR1" receives total minus cap. Example:
                                        ' total 1000 and cap 1500 add -500 to "PGR1".
                                        If mEXENTO_21 > .Item("21").Total Then
                                            .Item("EX21").Total = .Item("21").Total
                                            .Item("PGR1").Total += .Item("21").Total - mEXENTO_21
                                            .Item("21").Exento = .Item("21").Total
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        Else
                                            ' Otherwise the cap is exempt and the rest is taxable.
                                            ' Example: total 2000 and cap 1500 give Exento 1500
                                            ' and Gravado 500. This branch does not add to "EXEN".
                                            .Item("EX21").Total = mEXENTO_21
                                            .Item("21").Exento = mEXENTO_21
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        End If
                                    End If
                                End If

                            Else


                                ' Company "003" with category "C" always goes to the anniversary
                                ' calculation, whatever TipoPrimaVacacional says.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    Exit Function
                                End If

                                ' For company "003" with any other category, an uncaptured premium
                                ' is not computed here.
                                If Not mTRABAJADOR.ClaveCompania.Trim = "003" Then

                                    ' TipoPrimaVacacional "P", "A" or "C" selects the variant. Any
                                    ' other value leaves "21" untouched.
                                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                        Exit Function
                                    End If

                                    If gPARAMS02.TipoPrimaVacacional = "A" Then
                                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                        Exit Function
                                    End If

                                    If gPARAMS02.TipoPrimaVacacional = "C" Then
                                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                        Exit Function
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
    ''' Proportional vacation premium. A captured premium comes from Cap1 days, then a Cap2 amount,
    ''' then Cap3 as a percentage of the vacation pay totals. An uncaptured premium is f_pvaca
    ''' percent of those totals. The exempt share is then limited by what remains of the yearly cap.
    ''' Example: 1800 + 197.26 at 25% gives 499.32.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            Dim mEXENTO_21 As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            'Primero valida si trae importe en cada una de las capturas posibles , prima vacacional, dias de vaca y ejecutbale
                            If .Item("21").Capturado Then
                                'Prima vacacional importe
                                If Not .Item("21").Cap1 = 0 Then 'Prima vacacional Si viene Importe
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                                    'Prima vacacional dias
                                ElseIf Not .Item("21").Cap2 = 0 Then
                                    .Item("21").Total = .Item("21").Cap2

                                    'Prima vacacional ejecutable
                                ElseIf Not .Item("21").Cap3 = 0 Then
                                    ' This reads the "20" and "20A" totals, so those concepts must
                                    ' already be computed in this run.
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)

                                Else
                                    .Item("21").Total = 0
                                End If

                            Else    ' Prima vacacional sin captura

                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                ' Cap1 records the combined vacation days behind the premium.
                                .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1

                            End If

                            ' With an annual collection, the exempt room is the cap minus the
                            ' year's accumulated "EX21", floored at zero. At the start of the year
                            ' the full cap is available. Example: cap 1500, accumulated 1200 and
                            ' total 499.32 give Exento 300 and Gravado 199.32.
                            Dim iDiasExentoAcum As Double = 0
                            If (Not mCONCEPTOSANUALES Is Nothing) Then
                                Dim uMCONCEPTO = mCONCEPTOSANUALES("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    iDiasExentoAcum = mEXENTO_21
                                Else
                                    ' When the cap and the accumulated value have the same text
                                    ' form, the room is set to zero directly.
                                    If (mEXENTO_21.ToString() = uMCONCEPTO.AcumuladoAnual.ToString()) Then
                                        iDiasExentoAcum = 0
                                    Else
                                        iDiasExentoAcum = (mEXENTO_21 - uMCONCEPTO.AcumuladoAnual)
                                    End If
                                End If

                                ' Accumulated exemptions above the cap would give negative room,
                                ' so the room is clamped to zero.
                                If iDiasExentoAcum < 0 Then
                                    iDiasExentoAcum = 0
                                End If

                                ' The total is exempt up to the remaining room. A total smaller
                                ' than the room is fully exempt; with no room, all of it is
                                ' taxable.
                                If iDiasExentoAcum > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf (iDiasExentoAcum > 0) Then
                                    .Item("EX21").Total = iDiasExentoAcum
                                    .Item("21").Exento = iDiasExentoAcum
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If


                            Else

                                ' Without an annual collection, the cap applies per period. When a
                                ' positive total is under the cap, "PGR1" again receives total
                                ' minus cap.
                                If mEXENTO_21 > .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += .Item("21").Total - mEXENTO_21
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    ' Math.Min keeps the exempt amount within the total. Example:
                                    ' total 2000 and cap 1500 give 1500 exempt and 500 taxable; a
                                    ' zero total gives zero for both.
                                    .Item("EX21").Total = Math.Min(mEXENTO_21, .Item("21").Total)
                                    .Item("21").Exento = Math.Min(mEXENTO_21, .Item("21").Total)
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                            ' The exempt premium is added to the payroll's running exempt sum.
                            .Item("EXEN").Total += .Item("EX21").Total

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Anniversary vacation premium. The full yearly premium is paid once: in the pay window that
    ''' contains the current year's anniversary of the hire date, and only for workers hired before
    ''' that window opens. The window is the period or its accumulation month, set by
    ''' Frecuencia_PrimaVac.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim dias_ajuste As Double


        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim P_Vacaciones, P_Prima As Integer
                        Dim Exento_Prima_vaca As Double = 0
                        Dim iDiasExentoAcum As Double
                        Dim FECHA_ANTG As Date
                        Dim FECHA_INGRESO As DateTime
                        Dim FECHA_INICIO_VACAC As DateTime
                        Dim FECHA_TERMINO_VACAC As DateTime
                        Dim Procesar As Boolean = False

                        '20201123 Ajuste a Primer Aniversario, siempre debe ser Proporcional
                        If (mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S") Then
                            ' Company "003" with category "S" is handed to the proportional
                            ' calculation instead.
                            Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Exit Function
                        End If
                        ' The exempt cap is 15 daily UMA or 15 daily minimum wages, as in the
                        ' other variants.
                        Exento_Prima_vaca = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        ' FechaAlta replaces FechaIngreso when FechaIngreso holds Date.MinValue.
                        FECHA_INGRESO = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                        ' A 29 February hire moves to 28 February in non-leap periods so the
                        ' anniversary is a valid date.
                        If Not mPERIODO.IsBisiesto = True Then
                            ' Day and month are compared through their string forms.
                            If FECHA_INGRESO.Day.ToString = "29" And FECHA_INGRESO.Month.ToString = "2" Then
                                FECHA_INGRESO = FECHA_INGRESO.AddDays(-1)
                            End If
                        End If
                        ' The anniversary and the month bounds below are built as dates from
                        ' their parts, so they do not depend on the culture's date order.
                        FECHA_ANTG = New Date(mPERIODO.Ejercicio, FECHA_INGRESO.Month, FECHA_INGRESO.Day)
                        ' With "PA" the window is the payroll period itself and the anniversary is
                        ' always checked.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                            FECHA_INICIO_VACAC = mPERIODO.FechaInicial
                            FECHA_TERMINO_VACAC = mPERIODO.FechaFinal
                            Procesar = True
                        End If
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            ' With "IM" or "FM" the window is the whole accumulation month. It is
                            ' checked only in the month's first period for "IM" or its last period
                            ' for "FM". Dias_Mes must be a valid day of MesAcumula; otherwise the
                            ' Date constructor throws and the catch shows the message. Any other
                            ' frequency leaves Procesar False, so nothing is computed.
                            FECHA_INICIO_VACAC = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, 1)
                            FECHA_TERMINO_VACAC = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, mPERIODO.Dias_Mes)
                            If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                Procesar = True
                            End If
                            If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                Procesar = True
                            End If
                        End If
                        ' The worker's vacation days and premium percent drive the yearly amount.
                        P_Vacaciones = mTRABAJADOR.f_vaca
                        P_Prima = mTRABAJADOR.f_pvaca

                        '20190917
                        'Validar Dias Ajuste


                        If (Procesar And FECHA_INGRESO < FECHA_INICIO_VACAC) And (FECHA_INICIO_VACAC <= FECHA_ANTG And FECHA_TERMINO_VACAC >= FECHA_ANTG) Then
                            ' Reached only when the hire date is before the window and the
                            ' anniversary falls inside it. This value is the whole number of years
                            ' from hire to two months before the period start, plus one. Example:
                            ' 2190 days / 365 = 6.0, truncated to 6, then 7.
                            dias_ajuste = DateDiff(DateInterval.Day, FECHA_INGRESO, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                            dias_ajuste = (Decimal.Truncate(CDec(dias_ajuste)))
                            dias_ajuste = dias_ajuste + 1
                            ' The full yearly premium is days × wage × percent. Example: 12 × 400
                            ' × 25% = 1200.
                            .Item("21").Total = P_Vacaciones * mTRABAJADOR.SueldoDiario * (P_Prima / 100)
                            .Item("21").Cap1 = P_Vacaciones
                            ' For company "009" the premium becomes a daily rate of Total/365
                            ' times diasp days.
                            If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                .Item("21").Cap3 = .Item("21").Total / 365
                                ' Integer And Boolean is a bitwise And, and True converts to -1.
                                ' So diasp keeps the day count from a fixed start date when the
                                ' period end is on or after this calendar year's anniversary (year
                                ' from Date.Now), and is 0 otherwise. Example: 100 And -1 = 100,
                                ' giving 1200/365 × 100 ≈ 328.77.
                                Dim diasp As Integer = DateDiff(DateInterval.Day, New Date(2014, 1, 16), New Date(Date.Now.Year, FECHA_INGRESO.Month, FECHA_INGRESO.Day)) And (mPERIODO.FechaFinal >= New Date(Date.Now.Year, FECHA_INGRESO.Month, FECHA_INGRESO.Day))
                                .Item("21").Total = .Item("21").Cap3 * diasp
                            End If

                            ' The exemption follows the yearly remaining-room rule used by the
                            ' proportional variant, but here the equality test uses trimmed string
                            ' forms.
                            If (Not mCONCEPTOSANUALES Is Nothing) Then
                                Dim uMCONCEPTO = mCONCEPTOSANUALES("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    iDiasExentoAcum = Exento_Prima_vaca
                                Else
                                    If (Exento_Prima_vaca.ToString().Trim() = uMCONCEPTO.AcumuladoAnual.ToString().Trim()) Then
                                        iDiasExentoAcum = 0
                                    Else
                                        iDiasExentoAcum = (Exento_Prima_vaca - uMCONCEPTO.AcumuladoAnual)
                                    End If
                                End If

                                If iDiasExentoAcum < 0 Then
                                    iDiasExentoAcum = 0
                                End If

                                If iDiasExentoAcum > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf (iDiasExentoAcum > 0) Then
                                    .Item("EX21").Total = iDiasExentoAcum
                                    .Item("21").Exento = iDiasExentoAcum
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf (iDiasExentoAcum = 0) Then
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If


                            Else
                                ' Without an annual collection the per-period cap applies, with
                                ' the same "PGR1" adjustment when the total is under the cap.
                                If Exento_Prima_vaca > .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += .Item("21").Total - Exento_Prima_vaca
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = Math.Min(Exento_Prima_vaca, .Item("21").Total)
                                    .Item("21").Exento = Math.Min(Exento_Prima_vaca, .Item("21").Total)
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                End If
                            End If
                        End If


                        ' This runs whether or not the anniversary was processed. When nothing was
                        ' processed, "EX21" still holds its previous total, and that total is
                        ' added.
                        .Item("EXEN").Total += .Item("EX21").Total


                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Captured vacation premium. Only a captured "21" gets a new total. The exempt split then uses
    ''' the remaining yearly room, like the proportional variant but without the string-equality
    ''' shortcut.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim uMCONCEPTO As CLS_CONCEPTO

                            Dim mEXENTO_21 As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            If .Item("21").Capturado Then
                                If Not .Item("21").Cap1 = 0 Then 'Prima vacacional Si viene Importe
                                    ' Cap2 is overwritten with the worker's premium percent, so
                                    ' the stored percent matches the one used in the product.
                                    ' Example: 10 days × 400 × 25% = 1000.
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                                Else
                                    ' With Cap1 zero, Cap3 is taken as the amount.
                                    .Item("21").Total = .Item("21").Cap3
                                End If
                            End If

                            ' When "21" was not captured, its existing Total still goes through
                            ' the exempt split below.
                            Dim iDiasExentoAcum As Double
                            If (Not mCONCEPTOSANUALES Is Nothing) Then
                                uMCONCEPTO = mCONCEPTOSANUALES("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    iDiasExentoAcum = mEXENTO_21
                                Else
                                    ' Remaining room is the cap minus the year's accumulated
                                    ' "EX21". Example: 1500 - 1200 = 300.
                                    iDiasExentoAcum = (mEXENTO_21 - uMCONCEPTO.AcumuladoAnual)
                                End If

                                If iDiasExentoAcum < 0 Then
                                    iDiasExentoAcum = 0
                                End If

                                If iDiasExentoAcum > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf (iDiasExentoAcum > 0) Then
                                    .Item("EX21").Total = iDiasExentoAcum
                                    .Item("21").Exento = iDiasExentoAcum
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                End If


                            Else
                                ' Without an annual collection the per-period cap rule applies,
                                ' including the total-minus-cap added to "PGR1".
                                If mEXENTO_21 > .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += .Item("21").Total - mEXENTO_21
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = Math.Min(mEXENTO_21, .Item("21").Total)
                                    .Item("21").Exento = Math.Min(mEXENTO_21, .Item("21").Total)
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                            ' The exempt premium is added to the payroll's exempt sum.
                            .Item("EXEN").Total += .Item("EX21").Total

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Premium for a prior year's vacation. When captured, Cap1 is the amount. The whole amount is
    ''' taxable and is added to "PGR1".
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total += .Item("21A").Total 'se gravan los pesos.
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Productivity award. The first nonzero of Cap1, Cap2 and Cap3 becomes the total, whether or
    ''' not the concept is captured. When all three are zero, Total keeps its earlier value.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If Not .Item("22").Cap1 = 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf Not .Item("22").Cap2 = 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf Not .Item("22").Cap3 = 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                ' The award is added to "PGR1" in full, since none of it is exempt.
                .Item("PGR1").Total += .Item("22").Total 'se gravan los pesos.

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' When captured, Cap1 is the amount. The whole amount is taxable and is added to "PGR1".
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("23").Capturado Then
                    .Item("23").Total = .Item("23").Cap1
                End If
                .Item("PGR1").Total += .Item("23").Total 'se gravan los pesos.
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Discount for overpayment. When captured, the sign of Cap1 is flipped, so Cap1 100 gives
    ''' Total -100. It is not added to "PGR1", and Gravado equals the negative total.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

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
    ''' Incentive. The first nonzero of Cap1, Cap2 and Cap3 becomes the total. When all three are
    ''' zero, Total is left as it was.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If Not .Item("25").Cap1 = 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf Not .Item("25").Cap2 = 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf Not .Item("25").Cap3 = 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If

                ' The incentive is added to "PGR1" in full, since none of it is exempt.
                .Item("PGR1").Total += .Item("25").Total 'se gravan los pesos.

                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rent aid prorated by payable days. Cap1 is a base amount, divided by a base day count that
    ''' depends on company and category, then multiplied by the period's net days.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim aDias As Double
                        ' Days in the month where the period starts; this is the divisor for the
                        ' general case.
                        Dim aDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        ' Payable days add up the DVIG, DVAC, SEPD and DPEND totals.
                        aDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                        ' The whole sum of DIASF, DIASP and DIASS is subtracted. Example: DVIG 15
                        ' and DIASF 1 give 14 days.
                        aDias -= .Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total

                        If .Item("27").Capturado Then
                            ' For company "008" the base is 30 days. Example: Cap1 3000 and 14
                            ' days give 1400.
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                .Item("27").Total = (.Item("27").Cap1 / 30) * aDias
                            Else
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    ' For category "C" the base is 15 days. Example: 3000 / 15 ×
                                    ' 14 = 2800.
                                    .Item("27").Total = (.Item("27").Cap1 / 15) * aDias
                                Else
                                    '20220510 La diferencia es que en el caso base el pago se realiza con base en 15 días, y en el After se está haciendo la base con 30 la Ayuda de Renta
                                    .Item("27").Total = .Item("27").Cap1 / aDiasMes * aDias

                                End If
                            End If
                        End If

                        ' When not captured, the earlier Total is still added to "PGR1".
                        .Item("PGR1").Total += .Item("27").Total

                        ' Rent aid has no exempt part, so the whole total is taxable.
                        .Item("27").Exento = 0
                        .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
