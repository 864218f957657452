' Computes one worker's earnings concepts for a payroll period: vacation pay, proportional
' vacation pay, the vacation premium and its variants, the prior-year premium, productivity award,
' May 10 gratuity, excess-payment discount, incentive and rent aid. Each method reads captured
' inputs (Capturado, Cap1 to Cap3) and day counters from the shared concept collection by code,
' then writes Total, Exento and Gravado back into it and adds to shared totals such as PGR1 and
' EXEN. Order matters: p_20A marks concept 21 as captured, and the proportional premium reads the
' 20 and 20A totals, so those run before p_21. Errors are caught and shown in a message box, not
' rethrown, so a failed concept keeps its earlier values.
Imports System.Math
Imports System.Data

Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SYMERIO_518
    Implements I_FORMULARIO

#Region " percepciones "
    'p_20 VACACIONES
    'p_20A VACACIONES EN NOMINA
    'p_21 PRIMA_VACACIONAL
    'p_21A PRIMA_VACACIONAL_EJERCICO_ANTERIOR
    'p_22 PREMIO_X_PRODUCTIVIDAD
    'p_23 GRATIFICACION_10_DE_MAYO
    'p_24 DESCUENTO_PAGO_EN_EXCESO
    'p_25 INCENTIVO
    'p_27 AYUDA_RENTA
#End Region


#Region " p_20_VACACIONES_ "
    ''' <summary>
    ''' Vacation pay, concept 20. When captured, Cap1 is a day count paid at SueldoDiario and copied
    ''' into DVAC.Cap1. A zero Cap1 makes Cap2 a fixed amount. When not captured, DVAC.Total days
    ''' are used instead. Example: Cap1 = 6, SueldoDiario = 500 gives Total 3000.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lsRelabora As String
            Dim liAntiguedad As Integer

            'VACACIONES
            If lCONCEPTOS("20").Capturado = True Then
                If lCONCEPTOS("20").Cap1 <> 0 Then
                    lCONCEPTOS("20").Total = lCONCEPTOS("20").Cap1 * lTRABAJADOR.SueldoDiario
                    lCONCEPTOS("DVAC").Cap1 = lCONCEPTOS("20").Cap1
                Else
                    lCONCEPTOS("20").Total = lCONCEPTOS("20").Cap2
                End If
            Else
                ' If the concept is not captured and DVAC.Total is zero or less, Total keeps
                ' whatever value it already held, and that value is still added to PGR1 below.
                If lCONCEPTOS("DVAC").Total > 0 Then
                    lCONCEPTOS("20").Total = lTRABAJADOR.SueldoDiario * lCONCEPTOS("DVAC").Total
                    lCONCEPTOS("20").Cap1 = lCONCEPTOS("DVAC").Total
                End If
            End If
            ' Vacation pay is fully taxable. It joins the PGR1 running total, and Exento is forced
            ' to zero, so Gravado equals Total.
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("20").Total
            lCONCEPTOS("20").Exento = 0
            lCONCEPTOS("20").Gravado = lCONCEPTOS("20").Total - lCONCEPTOS("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_20A_VacacionesProporcionNom "
    ''' <summary>
    ''' Proportional vacation paid in each payroll, concept 20A. The worker-type and seniority row
    ''' gives yearly vacation days. These become a per-day fraction, which is multiplied by the days
    ''' paid (DNOM + DPEND + an optional bonus day) and the daily salary. The same fraction is
    ''' written to concept 21 and 21 is marked captured, so a later p_21 call takes its captured
    ''' branch.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Factor() As DataRow

            Dim NumDiasMes As Integer
            Dim BonoQinMay31 As Integer = 0

            Dim antiguedad As Integer
            Dim dias_vacaciones As Integer
            Dim DiasTrabajados As Double
            Dim Porcentaje_Prima As Double

            NumDiasMes = System.DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))

            ' BonoQinMay31 adds one extra day to the multiplier only when all of these hold: the
            ' month of the period start has 31 days, the period category starts with Q, the period
            ' is the month end, the worker type starts with C, and PagoConfianza is on.
            If NumDiasMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin = True And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then BonoQinMay31 = 1

            ' Completed years plus one. A worker hired in December has antiguedad 1 in
            ' January of the next year. This value must match the table's antiguedad
            ' column, which the filter compares as text.
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Only the first matching row is read. With no match, the day count, percentage and
            ' fraction all stay zero, so 20A and 21.Cap1 come out as zero.
            Factor = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            dias_vacaciones = 0
            Porcentaje_Prima = 0
            DiasTrabajados = 0

            If Factor.Length > 0 Then
                dias_vacaciones = Factor(0)("dias_vacaciones")
                Porcentaje_Prima = Factor(0)("porcentaje_prima")
                ' Example: 12 vacation days gives 12/365 ≈ 0.032877 per day. With DNOM 15, DPEND
                ' 0, no bonus day and salary 400, Total = 0.032877 × 15 × 400 ≈ 197.26.
                DiasTrabajados = dias_vacaciones / 365
            End If

            'Vacaciones en nomina
            Conceptos("21").Cap1 = DiasTrabajados
            ' Setting Capturado here is what routes p_21_PRIMA_VACACIONAL_ into its captured
            ' branch. There, Cap1 is this fraction rather than a whole day count.
            Conceptos("21").Capturado = True
            Conceptos("20A").Cap1 = DiasTrabajados
            Conceptos("20A").Total = DiasTrabajados * (Conceptos("DNOM").Total + Conceptos("DPEND").Total + BonoQinMay31) * Trabajador.SueldoDiario
            Conceptos("20A").Exento = 0
            Conceptos("20A").Gravado = Conceptos("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_21_PRIMA_VACACIONAL "
    ''' <summary>
    ''' Dispatcher for the vacation premium, concept 21. When captured, it pays Cap1 days × salary ×
    ''' f_pvaca percent, or else the Cap2 amount, or else zero, and splits the exempt part against
    ''' the limit. When not captured, company 003 with category C goes to the anniversary variant.
    ''' Other companies choose by TipoPrimaVacacional: P proportional, A anniversary, C captured.
    ''' Company 003 with any other category, or any other type value, leaves 21 untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' The exemption limit is 15 days of the daily UMA when the concept is flagged
            ' Exento_UMA, otherwise 15 days of SalarioMinimoDf. Example: UMA_Diario 100 gives
            ' 1500.
            Dim LimInfPrimaVac As Double = IIf(lCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            'Vacaciones
            If lCONCEPTOS("21").Capturado = True Then
                If lCONCEPTOS("21").Cap1 <> 0 Then
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap1 * lTRABAJADOR.SueldoDiario * (lTRABAJADOR.f_pvaca / 100)
                ElseIf lCONCEPTOS("21").Cap2 <> 0 Then
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap2
                Else
                    lCONCEPTOS("21").Total = 0
                End If

                lCONCEPTOS("EX21").Total = 0
                If lCONCEPTOS("21").Total <> 0 Then
                    ' Below the limit the whole premium is exempt. PGR1 receives Total minus the
                    ' limit, which is negative in this branch: Total 1000 with limit 1500 adds
                    ' -500.
                    If LimInfPrimaVac > lCONCEPTOS("21").Total Then
                        lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                        lCONCEPTOS("PGR1").Total = lCONCEPTOS("PGR1").Total + (lCONCEPTOS("21").Total - LimInfPrimaVac)
                        lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    Else
                        ' At or above the limit, the exempt part is the limit and the rest is
                        ' taxable. Example: Total 2000 with limit 1500 leaves Gravado 500. This
                        ' captured path does not add EX21 to EXEN, unlike the three variants.
                        lCONCEPTOS("EX21").Total = LimInfPrimaVac
                        lCONCEPTOS("21").Exento = LimInfPrimaVac
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    End If
                End If
            Else
                ' CategoriaFactor is trimmed here. The anniversary variant compares against "S"
                ' without trimming.
                If lTRABAJADOR.ClaveCompania.Trim = "003" And lTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                End If

                If lTRABAJADOR.ClaveCompania.Trim <> "003" Then
                    'VACACIONES DE ACUERDO A PARAMETROS
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)

                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_21_PRIMA_VACACIONAL_PROPORCIONAL_ "
    ''' <summary>
    ''' Premium as a percentage of vacation pay already computed. Captured input can be days (Cap1),
    ''' a fixed amount (Cap2) or a percentage (Cap3) applied to 20 + 20A. Otherwise f_pvaca percent
    ''' of 20 + 20A is used. The exemption is then reduced by what EX21 has already accumulated in
    ''' the year, when annual data is given.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim lCON As CLS_CONCEPTO


            Dim LimInfPrimaVac As Double = IIf(lCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            'Vacaciones
            If lCONCEPTOS("21").Capturado = True Then
                If lCONCEPTOS("21").Cap1 <> 0 Then
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap1 * lTRABAJADOR.SueldoDiario * (lTRABAJADOR.f_pvaca / 100)
                ElseIf lCONCEPTOS("21").Cap2 <> 0 Then
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap2
                ElseIf lCONCEPTOS("21").Cap3 <> 0 Then
                    lCONCEPTOS("21").Total = (lCONCEPTOS("20").Total + lCONCEPTOS("20A").Total) * (lCONCEPTOS("21").Cap3 / 100)
                Else
                    lCONCEPTOS("21").Total = 0
                End If
            Else
                ' Example: concept 20 Total 3000, 20A Total 0, f_pvaca 25 gives 750. Cap1 records
                ' the combined day count from both vacation concepts.
                lCONCEPTOS("21").Total = (lCONCEPTOS("20").Total + lCONCEPTOS("20A").Total) * (lTRABAJADOR.f_pvaca / 100)
                lCONCEPTOS("21").Cap1 = lCONCEPTOS("20").Cap1 + lCONCEPTOS("20A").Cap1
            End If

            ' With annual data, the remaining exemption is the limit minus EX21's annual
            ' accumulation, or the full limit in the first period of the year. Example: limit
            ' 1500, accumulated 1200, leaves 300. A premium of 750 is then 300 exempt and 450
            ' taxable.
            If Not lCONCEPTOSANUALES Is Nothing Then
                Dim AcumuladoExentoAF21 As Double

                lCON = lCONCEPTOSANUALES("EX21")
                If lPERIODO.IsAnioInicio Then
                    AcumuladoExentoAF21 = LimInfPrimaVac
                Else
                    ' The limit and the accumulation are compared by their text forms. Equal text
                    ' yields zero remaining exemption.
                    If LimInfPrimaVac.ToString = lCON.AcumuladoAnual.ToString Then
                        AcumuladoExentoAF21 = 0
                    Else
                        AcumuladoExentoAF21 = LimInfPrimaVac - lCON.AcumuladoAnual
                    End If
                End If

                ' An accumulation above the limit would give a negative remainder. It is clamped
                ' to zero, so the whole premium becomes taxable.
                If AcumuladoExentoAF21 < 0 Then AcumuladoExentoAF21 = 0
                If AcumuladoExentoAF21 > lCONCEPTOS("21").Total Then
                    lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                Else
                    If AcumuladoExentoAF21 > 0 Then
                        lCONCEPTOS("EX21").Total = AcumuladoExentoAF21
                        lCONCEPTOS("21").Exento = AcumuladoExentoAF21
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    Else
                        lCONCEPTOS("EX21").Total = 0
                        lCONCEPTOS("21").Exento = 0
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    End If

                End If
            Else
                ' Without annual data the per-payment cap applies. A Total of zero falls to the
                ' else branch, so Exento becomes the full limit and Gravado its negative.
                If LimInfPrimaVac > lCONCEPTOS("21").Total And lCONCEPTOS("21").Total > 0 Then
                    lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                    lCONCEPTOS("PGR1").Total = lCONCEPTOS("PGR1").Total + (lCONCEPTOS("21").Total - LimInfPrimaVac)
                    lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                Else
                    lCONCEPTOS("EX21").Total = LimInfPrimaVac
                    lCONCEPTOS("21").Exento = LimInfPrimaVac
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                End If
            End If
            ' EXEN accumulates EX21 whichever branch set it.
            lCONCEPTOS("EXEN").Total += lCONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_21_PRIMA_VACACIONAL_ANIVERSARIO_ "
    ''' <summary>
    ''' Premium paid once a year, on the worker's hire anniversary. It pays only if the frequency
    ''' setting makes this period payable and the anniversary in the fiscal year falls inside the
    ''' payment window. Company 003 with category S is handed to the proportional variant instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim lCON As CLS_CONCEPTO
            Dim Factor() As DataRow

            Dim fecha_ingreso_trabajador As Date
            Dim InicioPaper As Date
            Dim FinPaper As Date


            Dim dias_vacaciones As Integer = 0
            Dim porcentaje_prima As Integer = 0
            Dim Antiguedad As Double

            Dim ValorPrimaVacacionalDiarioMINIMO As Double
            Dim FechaPrimaVac As String

            Dim PagaPrimaVac As Boolean = False

            If lTRABAJADOR.ClaveCompania.Trim = "003" And lTRABAJADOR.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                Exit Function
            End If


            ValorPrimaVacacionalDiarioMINIMO = IIf(lCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' A Date at its default midnight value means FechaIngreso was never set, so FechaAlta
            ' is used as the hire date.
            fecha_ingreso_trabajador = IIf(lTRABAJADOR.FechaIngreso = #12:00:00 AM#, lTRABAJADOR.FechaAlta, lTRABAJADOR.FechaIngreso)


            ' A February 29 hire date is moved to February 28 in non-leap periods, so that the
            ' anniversary text built below is a real date.
            If Not lPERIODO.IsBisiesto And fecha_ingreso_trabajador.Day.ToString = "29" And fecha_ingreso_trabajador.Month.ToString = "2" Then
                fecha_ingreso_trabajador = fecha_ingreso_trabajador.AddDays(-1)
            End If


            ' Anniversary as day/month/year text in the fiscal year, for example hire 14 March
            ' with Ejercicio 2024 gives "14/3/2024". It is converted implicitly where it is
            ' compared with the window dates.
            FechaPrimaVac = fecha_ingreso_trabajador.Day.ToString & "/" & fecha_ingreso_trabajador.Month.ToString & "/" & lPERIODO.Ejercicio.ToString.Trim

            ' With PA, the window is the period itself and every period is payable. With IM or FM,
            ' the window is the whole accumulation month, and only the first (IM) or last (FM)
            ' period of that month pays. Any other setting leaves PagaPrimaVac False, so nothing
            ' is computed, though EXEN still receives EX21's current Total.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                InicioPaper = lPERIODO.FechaInicial
                FinPaper = lPERIODO.FechaFinal
                PagaPrimaVac = True
            End If
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                ' The month bounds are built as day/month/year text from MesAcumula, Dias_Mes and
                ' Ejercicio.
                InicioPaper = CDate("1/" & lPERIODO.MesAcumula & "/" & lPERIODO.Ejercicio)
                FinPaper = CDate(lPERIODO.Dias_Mes & "/" & lPERIODO.MesAcumula & "/" & lPERIODO.Ejercicio)
                If lPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then PagaPrimaVac = True
                If lPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then PagaPrimaVac = True
            End If


            dias_vacaciones = lTRABAJADOR.f_vaca
            porcentaje_prima = lTRABAJADOR.f_pvaca

            ' The premium is paid only when the worker was hired before the window start and the
            ' anniversary lies inside the window, bounds included. A worker hired within the
            ' window gets nothing this period.
            If PagaPrimaVac = True And fecha_ingreso_trabajador < InicioPaper And InicioPaper <= FechaPrimaVac And FinPaper >= FechaPrimaVac Then

                Antiguedad = DateDiff(DateInterval.Day, fecha_ingreso_trabajador, lPERIODO.FechaInicial.AddMonths(-2)) / 365
                Antiguedad = Truncate(CDec(Antiguedad))
                Antiguedad += 1


                ' Example: f_vaca 12, SueldoDiario 500, f_pvaca 25 gives 12 × 500 × 0.25 = 1500.
                ' Cap1 records the days used.
                lCONCEPTOS("21").Total = dias_vacaciones * lTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
                lCONCEPTOS("21").Cap1 = dias_vacaciones
                ' For company 009, Cap3 stores Total/365 as a daily value, and Total is replaced
                ' by that daily value multiplied by DiasPrimaVa.
                If lTRABAJADOR.ClaveCompania.Trim = "009" Then
                    lCONCEPTOS("21").Cap3 = lCONCEPTOS("21").Total / 365
                    Dim DiasPrimaVa As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(fecha_ingreso_trabajador.Day.ToString & "/" & fecha_ingreso_trabajador.Month.ToString & "/" & System.DateTime.Now.Year)) And lPERIODO.FechaFinal >= CDate(fecha_ingreso_trabajador.Day.ToString & "/" & fecha_ingreso_trabajador.Month.ToString & "/" & System.DateTime.Now.Year)
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap3 * DiasPrimaVa
                End If


                ' Same remaining-exemption logic as the proportional variant: full limit at the
                ' start of the year, else the limit less EX21's annual accumulation, clamped at
                ' zero.
                If Not lCONCEPTOSANUALES Is Nothing Then
                    Dim AcumuladoExentoAF21 As Double
                    lCON = lCONCEPTOSANUALES("EX21")
                    If lPERIODO.IsAnioInicio Then
                        AcumuladoExentoAF21 = ValorPrimaVacacionalDiarioMINIMO
                    Else
                        If ValorPrimaVacacionalDiarioMINIMO.ToString.Trim = lCON.AcumuladoAnual.ToString.Trim Then
                            AcumuladoExentoAF21 = 0
                        Else
                            AcumuladoExentoAF21 = ValorPrimaVacacionalDiarioMINIMO - lCON.AcumuladoAnual
                        End If
                    End If

                    If AcumuladoExentoAF21 < 0 Then AcumuladoExentoAF21 = 0
                    If AcumuladoExentoAF21 > lCONCEPTOS("21").Total Then
                        lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    ElseIf AcumuladoExentoAF21 > 0 Then
                        lCONCEPTOS("EX21").Total = AcumuladoExentoAF21
                        lCONCEPTOS("21").Exento = AcumuladoExentoAF21
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    ElseIf AcumuladoExentoAF21 = 0 Then
                        lCONCEPTOS("EX21").Total = 0
                        lCONCEPTOS("21").Exento = 0
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    End If
                Else
                    ' Without annual data, a Total above the limit is exempt up to the limit, and
                    ' the excess is added to PGR1. Example: Total 1800, limit 1500 gives Exento
                    ' 1500, Gravado 300, PGR1 +300. Otherwise everything is exempt, and a Total of
                    ' zero leaves all parts at zero.
                    If ValorPrimaVacacionalDiarioMINIMO < lCONCEPTOS("21").Total And lCONCEPTOS("21").Total > 0 Then
                        lCONCEPTOS("EX21").Total = ValorPrimaVacacionalDiarioMINIMO
                        lCONCEPTOS("PGR1").Total = lCONCEPTOS("PGR1").Total + (lCONCEPTOS("21").Total - ValorPrimaVacacionalDiarioMINIMO)
                        lCONCEPTOS("21").Exento = ValorPrimaVacacionalDiarioMINIMO
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    Else
                        lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    End If
                End If
            End If
            lCONCEPTOS("EXEN").Total += lCONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_21_PRIMA_VACACIONAL_CAPTURADA_ "
    ''' <summary>
    ''' Premium taken from captured values. When captured, Cap1 days are paid at f_pvaca percent,
    ''' with that percentage stored in Cap2. A zero Cap1 makes Cap3 the amount. When not captured,
    ''' Total keeps its prior value, but the exemption split below still runs on it.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim lCON As CLS_CONCEPTO

            Dim ValorPrimaVacacionalDiarioMINIMO As Double


            ValorPrimaVacacionalDiarioMINIMO = IIf(lCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            'Vacaciones
            If lCONCEPTOS("21").Capturado = True Then
                If lCONCEPTOS("21").Cap1 <> 0 Then
                    lCONCEPTOS("21").Cap2 = lTRABAJADOR.f_pvaca
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap1 * lTRABAJADOR.SueldoDiario * (lCONCEPTOS("21").Cap2 / 100)
                Else
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap3
                End If
            End If

            If Not lCONCEPTOSANUALES Is Nothing Then
                Dim AcumuladoExentoAF21 As Double
                lCON = lCONCEPTOSANUALES("EX21")
                If lPERIODO.IsAnioInicio Then
                    AcumuladoExentoAF21 = ValorPrimaVacacionalDiarioMINIMO
                Else
                    ' Unlike the other variants, there is no text comparison here: the remainder
                    ' is a plain subtraction, clamped at zero next.
                    AcumuladoExentoAF21 = ValorPrimaVacacionalDiarioMINIMO - lCON.AcumuladoAnual
                End If
                If AcumuladoExentoAF21 < 0 Then AcumuladoExentoAF21 = 0
                If AcumuladoExentoAF21 > lCONCEPTOS("21").Total Then
                    lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                Else
                    If AcumuladoExentoAF21 > 0 Then
                        lCONCEPTOS("EX21").Total = AcumuladoExentoAF21
                        lCONCEPTOS("21").Exento = AcumuladoExentoAF21
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    Else
                        lCONCEPTOS("EX21").Total = 0
                        lCONCEPTOS("21").Exento = 0
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    End If
                End If
            Else
                ' Without annual data, a Total below the limit is fully exempt, and PGR1 gets the
                ' negative difference. Otherwise Exento is the limit, which for a Total of zero
                ' makes Gravado negative.
                If ValorPrimaVacacionalDiarioMINIMO > lCONCEPTOS("21").Total And lCONCEPTOS("21").Total > 0 Then
                    lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                    lCONCEPTOS("PGR1").Total = lCONCEPTOS("PGR1").Total + (lCONCEPTOS("21").Total - ValorPrimaVacacionalDiarioMINIMO)
                    lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                Else
                    lCONCEPTOS("EX21").Total = ValorPrimaVacacionalDiarioMINIMO
                    lCONCEPTOS("21").Exento = ValorPrimaVacacionalDiarioMINIMO
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                End If
            End If
            lCONCEPTOS("EXEN").Total += lCONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_21A_P_VACACION_EJER_ANT_ "
    ''' <summary>
    ''' Prior-year vacation premium, concept 21A. When captured, Cap1 is the amount. It is fully
    ''' taxable and added to PGR1. When not captured, the existing Total is used as is.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("21A").Capturado = True Then
                lCONCEPTOS("21A").Total = lCONCEPTOS("21A").Cap1
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("21A").Total
            lCONCEPTOS("21A").Exento = 0
            lCONCEPTOS("21A").Gravado = lCONCEPTOS("21A").Total - lCONCEPTOS("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_22_PREMIOxPRODUCTIVIDAD_ "
    ''' <summary>
    ''' Productivity award, concept 22. It takes the first non-zero of Cap1, Cap2, Cap3 without
    ''' checking Capturado. If all three are zero, Total keeps its earlier value and still goes into
    ''' PGR1 as fully taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("22").Cap1 <> 0 Then
                lCONCEPTOS("22").Total = lCONCEPTOS("22").Cap1
            ElseIf lCONCEPTOS("22").Cap2 <> 0 Then
                lCONCEPTOS("22").Total = lCONCEPTOS("22").Cap2
            ElseIf lCONCEPTOS("22").Cap3 <> 0 Then
                lCONCEPTOS("22").Total = lCONCEPTOS("22").Cap3
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("22").Total
            lCONCEPTOS("22").Exento = 0
            lCONCEPTOS("22").Gravado = lCONCEPTOS("22").Total - lCONCEPTOS("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_23_GRATIFICACION_10_MAYO_ "
    ''' <summary>
    ''' May 10 gratuity, concept 23. When captured, Cap1 is the amount. It is added to PGR1 and
    ''' fully taxable.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("23").Capturado = True Then
                lCONCEPTOS("23").Total = lCONCEPTOS("23").Cap1
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("23").Total
            lCONCEPTOS("23").Exento = 0
            lCONCEPTOS("23").Gravado = lCONCEPTOS("23").Total - lCONCEPTOS("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_24_DESCUENTO_PAGO_EN_EXCESO_ "
    ''' <summary>
    ''' Excess-payment discount, concept 24. The captured Cap1 is negated, so Cap1 200 gives Total
    ''' and Gravado -200. Unlike the other earnings here, it is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'DESCUENTO_PAGO_EN_EXCESO
            If lCONCEPTOS("24").Capturado = True Then
                lCONCEPTOS("24").Total = lCONCEPTOS("24").Cap1 * -1
            End If
            lCONCEPTOS("24").Exento = 0
            lCONCEPTOS("24").Gravado = lCONCEPTOS("24").Total - lCONCEPTOS("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_25_INCENTIVO_ "
    ''' <summary>
    ''' Incentive, concept 25, with the same first-non-zero selection as concept 22: no Capturado
    ''' check, and the earlier Total is kept when all captures are zero.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("25").Cap1 <> 0 Then
                lCONCEPTOS("25").Total = lCONCEPTOS("25").Cap1
            ElseIf lCONCEPTOS("25").Cap2 <> 0 Then
                lCONCEPTOS("25").Total = lCONCEPTOS("25").Cap2
            ElseIf lCONCEPTOS("25").Cap3 <> 0 Then
                lCONCEPTOS("25").Total = lCONCEPTOS("25").Cap3
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("25").Total
            lCONCEPTOS("25").Exento = 0
            lCONCEPTOS("25").Gravado = lCONCEPTOS("25").Total - lCONCEPTOS("25").Exento

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_27_AYUDA_RENTA_ "
    ''' <summary>
    ''' Rent aid, concept 27. The captured Cap1 is treated as an amount for a base number of days
    ''' and prorated by the days actually counted in this period. Uncaptured, the existing Total is
    ''' passed on to PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lnDiasFactor As Double
            Dim NumDiasMes As Integer
            NumDiasMes = System.DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

            ' Counted days are DVIG + DVAC + SEPD + DPEND, less the sum of DIASF, DIASP and DIASS.
            ' Example: 15 + 0 + 0 + 0 − (1 + 0 + 0) = 14.
            lnDiasFactor = lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total
            lnDiasFactor -= lCONCEPTOS("DIASF").Total + lCONCEPTOS("DIASP").Total + lCONCEPTOS("DIASS").Total

            If lCONCEPTOS("27").Capturado = True Then
                ' The base is 30 days for company 008, 15 for category C, and otherwise the number
                ' of days in the month of the period start. Example: Cap1 3000, company 008, 14
                ' days gives 3000/30 × 14 = 1400.
                If lTRABAJADOR.ClaveCompania.Trim = "008" Then
                    lCONCEPTOS("27").Total = (lCONCEPTOS("27").Cap1 / 30) * lnDiasFactor
                Else
                    If lTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        lCONCEPTOS("27").Total = (lCONCEPTOS("27").Cap1 / 15) * lnDiasFactor
                    Else
                        lCONCEPTOS("27").Total = (lCONCEPTOS("27").Cap1 / NumDiasMes) * lnDiasFactor
                    End If
                End If

            End If
            ' Rent aid is fully taxable and joins PGR1.
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("27").Total
            lCONCEPTOS("27").Exento = 0
            lCONCEPTOS("27").Gravado = lCONCEPTOS("27").Total - lCONCEPTOS("27").Exento

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
