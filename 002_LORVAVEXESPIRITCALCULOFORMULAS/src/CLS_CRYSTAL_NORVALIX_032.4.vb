' Computes income concepts for one worker and payroll period: vacation pay, proportional vacation,
' the vacation premium with its exempt and taxable parts, several captured bonuses, a negated
' discount, and a rent allowance. Every method reads and writes entries of the shared concept
' collection by string key, so results pass between methods through that collection, and several
' of them add into the PGR1 and EXEN accumulators. p_21_PRIMA_VACACIONAL_ chooses the premium
' variant from the worker's company key, CategoriaFactor and gPARAMS02.TipoPrimaVacacional, and
' the proportional variant reads the 20 and 20A totals, so those two must be computed first. Any
' exception is shown in a message box and the method stops there, so the collection can be left
' partly updated.
Imports System.Data
Imports System.Windows.Forms

Imports ConsoftCore.DB

Imports LORVAVEX.ESPIRIT.TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

    'Ingresos

    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Vacation pay for concept 20. When 20 is captured, a non-zero Cap1 is read as days: Total
        ' = days × daily wage, and the days are copied into DVAC.Cap1. A zero Cap1 means Cap2
        ' holds an amount that is used as it stands. When 20 is not captured, the DVAC total
        ' supplies the days instead. Example: Cap1 = 6 and SueldoDiario = 400 give Total = 2400
        ' and DVAC.Cap1 = 6.
        Try

            'Variables 
            Dim mcTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '20_VACACIONES
            If mcCONCEPTOS.Item("20").Capturado Then
                If mcCONCEPTOS.Item("20").Cap1 <> 0 Then
                    mcCONCEPTOS.Item("20").Total = mcCONCEPTOS.Item("20").Cap1 * mcTRABAJADOR.SueldoDiario
                    mcCONCEPTOS.Item("DVAC").Cap1 = mcCONCEPTOS.Item("20").Cap1
                Else
                    mcCONCEPTOS.Item("20").Total = mcCONCEPTOS.Item("20").Cap2
                End If
            Else
                'Estas Capturando los dias de vacaciones pagados
                If mcCONCEPTOS.Item("DVAC").Total > 0 Then
                    ' Only a positive DVAC total recalculates; when it is zero or negative,
                    ' 20.Total keeps the value it had before the call.
                    mcCONCEPTOS.Item("20").Total = mcTRABAJADOR.SueldoDiario * mcCONCEPTOS.Item("DVAC").Total
                    mcCONCEPTOS.Item("20").Cap1 = mcCONCEPTOS.Item("DVAC").Total
                End If
            End If

            ' PGR1 collects totals from this method and from the bonus methods further down.
            mcCONCEPTOS.Item("PGR1").Total += mcCONCEPTOS.Item("20").Total

            ' Concept 20 is fully taxable: Exento is 0, so Gravado equals Total.
            mcCONCEPTOS.Item("20").Exento = 0
            mcCONCEPTOS.Item("20").Gravado = mcCONCEPTOS.Item("20").Total - mcCONCEPTOS.Item("20").Exento


        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional vacation for concept 20A. The days for the worker type and seniority come from
    ''' dbTIPOSINTEGRACION and become a per-day fraction, days / 365. That fraction is stored as
    ''' Cap1 of both 21 and 20A. Total = fraction × (DNOM + DPEND + optional extra day) × daily
    ''' wage. Example: 12 days gives 0.03288; with 15 nominal days, 0 pending, no extra day and a
    ''' wage of 500, Total is about 246.58.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            'Variables 
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mcTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mePERIODO As CLS_PERIODO = mPERIODO

            Dim vrNOMINALES() As DataRow
            Dim vdDiasNom As Integer
            Dim vdCalculoVac As Double
            Dim vvPorcentajePrima As Double


            ' Days in the month of the period's start date; only a 31-day month can trigger the
            ' extra day below.
            Dim vgDiasEnMes = DateTime.DaysInMonth(VB.Year(mePERIODO.FechaInicial), VB.month(mePERIODO.FechaInicial))
            Dim vgQuincenaTrab As Integer = 0
            Dim fiprojecnom1 As Integer


            ' One extra day (vgQuincenaTrab = 1) is added only when all of these hold: 31-day
            ' month, a category starting with "Q", the period flagged as month end, a worker type
            ' starting with "C", and gPARAMS02.PagoConfianza.
            If vgDiasEnMes = 31 And VB.Strings.Mid(mePERIODO.Categoria, 1, 1) = "Q" And mePERIODO.IsMesFin = True And VB.Mid(mcTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then vgQuincenaTrab = 1

            'Se le suma un dia como extra.

            'De los años que lleva el trabajador en empresa buscamos su equivalente en la tabla de tipos de integracion
            fiprojecnom1 = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The antiguedad key is the number of completed years between hire date and
            ' period end, plus one. A December hire with a period ending the next January gives 0
            ' + 1 = 1. Only the first matching row is used. With no match, days, fraction and
            ' premium percentage stay 0.
            vrNOMINALES = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & fiprojecnom1 & "'")

            vdDiasNom = 0
            vdCalculoVac = 0
            vvPorcentajePrima = 0

            If vrNOMINALES.Length > 0 Then
                vdDiasNom = CInt(vrNOMINALES(0)("dias_vacaciones"))
                vvPorcentajePrima = CDbl(vrNOMINALES(0)("porcentaje_prima"))
                ' VB's / operator returns Double even for Integer operands, so 12 / 365 gives
                ' about 0.0329 and not 0.
                vdCalculoVac = vdDiasNom / 365
            End If

            ' Setting Capturado with a non-zero Cap1 makes a later p_21_PRIMA_VACACIONAL_ call
            ' take its captured branch, where the premium becomes Cap1 × wage × f_pvaca / 100.
            mcCONCEPTOS.Item("21").Cap1 = vdCalculoVac
            mcCONCEPTOS.Item("21").Capturado = True

            '20A_PARTE_PROPORCIONAL_DE_VACACIONES
            mcCONCEPTOS.Item("20A").Cap1 = vdCalculoVac
            mcCONCEPTOS.Item("20A").Total = vdCalculoVac * (mcCONCEPTOS.Item("DNOM").Total + mcCONCEPTOS.Item("DPEND").Total + vgQuincenaTrab) * mcTRABAJADOR.SueldoDiario
            ' 20A is fully taxable. Unlike concept 20, it is not added to PGR1 here.
            mcCONCEPTOS.Item("20A").Exento = 0
            mcCONCEPTOS.Item("20A").Gravado = mcCONCEPTOS.Item("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Vacation premium, concept 21. A captured 21 is valued here: a non-zero Cap1 is days × wage ×
    ''' f_pvaca percent, otherwise a non-zero Cap2 is used as an amount, otherwise 0. The captured
    ''' value is then split against a 15-day exempt cap. A concept that is not captured is passed to
    ''' the proportional, anniversary or captured variant, and those variants also add EX21 to EXEN;
    ''' this captured branch does not.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            'Variables 
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mcTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mcPERIODO As CLS_PERIODO = mPERIODO
            Dim mcCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' The exempt cap is 15 daily UMA when the concept's Exento_UMA flag is set, otherwise
            ' 15 daily minimum wages. Example: a daily UMA of 100 gives a cap of 1500.
            Dim vvULTIMOSU As Double = If(mcCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If mcCONCEPTOS.Item("21").Capturado Then
                If mcCONCEPTOS.Item("21").Cap1 <> 0 Then
                    mcCONCEPTOS.Item("21").Total = mcCONCEPTOS.Item("21").Cap1 * mcTRABAJADOR.SueldoDiario * (mcTRABAJADOR.f_pvaca / 100)
                ElseIf mcCONCEPTOS.Item("21").Cap2 <> 0 Then
                    mcCONCEPTOS.Item("21").Total = mcCONCEPTOS.Item("21").Cap2
                Else
                    mcCONCEPTOS.Item("21").Total = 0
                End If

                ' EX21 is reset first, so a zero total leaves no exemption. 21.Exento and
                ' 21.Gravado are not touched in that case.
                mcCONCEPTOS.Item("EX21").Total = 0
                If mcCONCEPTOS.Item("21").Total <> 0 Then
                    ' A total below the cap is fully exempt. Example: cap 1500 and total 1200 give
                    ' Exento 1200 and Gravado 0.
                    If vvULTIMOSU > mcCONCEPTOS.Item("21").Total Then
                        mcCONCEPTOS.Item("EX21").Total = mcCONCEPTOS.Item("21").Total
                        mcCONCEPTOS.Item("PGR1").Total += (mcCONCEPTOS.Item("21").Total - vvULTIMOSU)
                        mcCONCEPTOS.Item("21").Exento = mcCONCEPTOS.Item("21").Total
                        mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                    Else
                        ' At or above the cap, only the cap is exempt. Example: cap 1500 and total
                        ' 2000 give Exento 1500 and Gravado 500.
                        mcCONCEPTOS.Item("EX21").Total = vvULTIMOSU

                        mcCONCEPTOS.Item("21").Exento = vvULTIMOSU
                        mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                    End If
                End If

            Else
                ' Company key 003 uses the anniversary rule only for CategoriaFactor "C"; any
                ' other 003 category gets no premium calculation from this branch.
                If mcTRABAJADOR.ClaveCompania.Trim() = "003" And mcTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mcTRABAJADOR, mcPERIODO, mcCONCEPTOS, mcCONCEPTOSANUALES)
                End If

                ' Other companies choose the variant by TipoPrimaVacacional: "P" proportional, "A"
                ' anniversary, "C" captured. Any other value leaves concept 21 unchanged.
                If mcTRABAJADOR.ClaveCompania.Trim() <> "003" Then
                    'Proporcional al tiempo trabajado a partir de su fecha de ingreso que sea menor de un año
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mcTRABAJADOR, mcPERIODO, mcCONCEPTOS, mcCONCEPTOSANUALES)
                        'Calculada en base a la Fecha de ingreso
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mcTRABAJADOR, mcPERIODO, mcCONCEPTOS, mcCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mcTRABAJADOR, mcPERIODO, mcCONCEPTOS, mcCONCEPTOSANUALES)
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional premium. The total comes either from the captured fields or from the vacation
    ''' already paid in this run, (20 + 20A totals) × f_pvaca / 100. That is why p_20_VACACIONES_
    ''' and p_20A_VacacionesProporcionNom must have run on the same collection first. The exempt
    ''' part is then limited by the annual room left under the cap when an annual collection is
    ''' given, or by the per-period cap when it is not. EX21 is added to EXEN at the end.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            'Variables 
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mcTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mcPERIODO As CLS_PERIODO = mPERIODO
            Dim mcCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mc21 As CLS_CONCEPTO

            Dim vvULTIMOSU As Double = If(mcCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If mcCONCEPTOS.Item("21").Capturado Then
                If mcCONCEPTOS.Item("21").Cap1 <> 0 Then
                    mcCONCEPTOS.Item("21").Total = mcCONCEPTOS.Item("21").Cap1 * mcTRABAJADOR.SueldoDiario * (mcTRABAJADOR.f_pvaca / 100)
                ElseIf mcCONCEPTOS.Item("21").Cap2 <> 0 Then
                    mcCONCEPTOS.Item("21").Total = mcCONCEPTOS.Item("21").Cap2
                ElseIf mcCONCEPTOS.Item("21").Cap3 <> 0 Then
                    ' A captured Cap3 is a percentage applied to the vacation paid. Example: 20 =
                    ' 2400, 20A = 246.58 and Cap3 = 25 give Total = 661.65.
                    mcCONCEPTOS.Item("21").Total = (mcCONCEPTOS.Item("20").Total + mcCONCEPTOS.Item("20A").Total) * (mcCONCEPTOS.Item("21").Cap3 / 100)
                Else
                    mcCONCEPTOS.Item("21").Total = 0
                End If
            Else
                mcCONCEPTOS.Item("21").Total = (mcCONCEPTOS.Item("20").Total + mcCONCEPTOS.Item("20A").Total) * (mcTRABAJADOR.f_pvaca / 100)
                ' Cap1 records the combined vacation base, 20.Cap1 + 20A.Cap1, which is days plus
                ' the per-day fraction.
                mcCONCEPTOS.Item("21").Cap1 = mcCONCEPTOS.Item("20").Cap1 + mcCONCEPTOS.Item("20A").Cap1
            End If

            Dim vvPrimaVacaProporcional As Double

            ' With annual accumulations, the exemption still available is the cap minus what EX21
            ' has already accumulated this year. The full cap is used in the year's first period,
            ' and a negative result becomes 0. Example: cap 1500 and 1200 accumulated leave 300.
            If mcCONCEPTOSANUALES IsNot Nothing Then
                mc21 = mcCONCEPTOSANUALES.Item("EX21")

                'Calculada en base a la Fecha de ingreso
                'Si llevara menos de un año o cumpliera menos de un año
                'en base o meses trabajados
                If mcPERIODO.IsAnioInicio Then
                    vvPrimaVacaProporcional = vvULTIMOSU
                Else
                    If vvULTIMOSU.ToString() = mc21.AcumuladoAnual.ToString() Then
                        vvPrimaVacaProporcional = 0
                    Else
                        vvPrimaVacaProporcional = vvULTIMOSU - mc21.AcumuladoAnual
                    End If

                End If
                If vvPrimaVacaProporcional < 0 Then
                    vvPrimaVacaProporcional = 0
                End If


                ' The exempt amount is the smaller of the available room and the total. Example:
                ' room 300 and total 661.65 give Exento 300 and Gravado 361.65. When the two are
                ' equal, the Else branch yields the same result.
                If vvPrimaVacaProporcional > mcCONCEPTOS.Item("21").Total Then
                    mcCONCEPTOS.Item("EX21").Total = mcCONCEPTOS.Item("21").Total

                    mcCONCEPTOS.Item("21").Exento = mcCONCEPTOS.Item("21").Total
                    mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                Else
                    If vvPrimaVacaProporcional > 0 Then
                        mcCONCEPTOS.Item("EX21").Total = vvPrimaVacaProporcional

                        mcCONCEPTOS.Item("21").Exento = vvPrimaVacaProporcional
                        mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                    Else
                        mcCONCEPTOS.Item("EX21").Total = 0

                        mcCONCEPTOS.Item("21").Exento = 0
                        mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                    End If
                End If
            Else
                ' Without an annual collection, only the per-period cap applies. A zero or
                ' negative total gets EX21 = 0 and Exento = 0, so Gravado equals the total.
                If vvULTIMOSU > mcCONCEPTOS.Item("21").Total And mcCONCEPTOS.Item("21").Total > 0 Then
                    mcCONCEPTOS.Item("EX21").Total = mcCONCEPTOS.Item("21").Total

                    mcCONCEPTOS.Item("PGR1").Total += (mcCONCEPTOS.Item("21").Total - vvULTIMOSU)
                    mcCONCEPTOS.Item("21").Exento = mcCONCEPTOS.Item("21").Total
                    mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                Else
                    mcCONCEPTOS.Item("EX21").Total = If(mcCONCEPTOS.Item("21").Total > 0, vvULTIMOSU, 0)

                    mcCONCEPTOS.Item("21").Exento = mcCONCEPTOS.Item("EX21").Total
                    mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                End If
            End If

            'Totalizadores EXENTO
            mcCONCEPTOS.Item("EXEN").Total += mcCONCEPTOS.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary premium. Company 003 with CategoriaFactor exactly "S" (not trimmed) goes to the
    ''' proportional variant instead. In every other case the premium is computed only in a payment
    ''' window that contains the hire anniversary in the period's exercise year: f_vaca days × wage
    ''' × f_pvaca percent. Its exempt part is then split the same way as in the proportional
    ''' variant. Outside such a window, concept 21 is not recalculated, but EX21 is still added to
    ''' EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            'Variables 
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mcTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mcPERIODO As CLS_PERIODO = mPERIODO
            Dim mcCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mc21 As CLS_CONCEPTO

            Dim vvAntiguedad As Double = 0, vvDiasVacaciones As Integer = 0, vvDiasPrima As Integer = 0,
                vvULTIMOSU As Double, vvPrimaVaca As Double

            Dim vvFechaIngreso As DateTime
            Dim vvFechaPago15 As String

            Dim vvFechaInicialPago As DateTime, vvFechaFinalPago As DateTime, vvEsMes As Boolean = False


            If mcTRABAJADOR.ClaveCompania.Trim() = "003" And mcTRABAJADOR.CategoriaFactor = "S" Then
                'Proporcional al tiempo trabajado a partir de su fecha de ingreso que sea menor de un año
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mcTRABAJADOR, mcPERIODO, mcCONCEPTOS, mcCONCEPTOSANUALES)

            Else
                vvULTIMOSU = If(mcCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' A FechaIngreso equal to Date.MinValue is treated as unset, and FechaAlta is used
                ' instead.
                vvFechaIngreso = If(mcTRABAJADOR.FechaIngreso = Date.MinValue, mcTRABAJADOR.FechaAlta, mcTRABAJADOR.FechaIngreso)

                ' In a non-leap period, a hire date of 29 February is moved to the 28th, so the
                ' "29/2/<exercise>" text built below still parses with CDate.
                If mcPERIODO.IsBisiesto = False And vvFechaIngreso.Day.ToString() = "29" And vvFechaIngreso.Month.ToString() = "2" Then
                    vvFechaIngreso = vvFechaIngreso.AddDays(-1.0)
                End If

                ' The anniversary is built as day/month/exercise text and parsed later with CDate.
                ' This needs the current culture to read the day first.
                vvFechaPago15 = vvFechaIngreso.Day.ToString() & "/" & vvFechaIngreso.Month.ToString() + "/" & mcPERIODO.Ejercicio.ToString().Trim()

                ' "PA" uses the period's own dates as the window and always allows payment.
                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                    vvFechaInicialPago = mcPERIODO.FechaInicial
                    vvFechaFinalPago = mcPERIODO.FechaFinal
                    vvEsMes = True
                End If


                ' "IM" and "FM" use the whole accumulation month, from day 1 to Dias_Mes. Payment
                ' is allowed only in the month's first period ("IM") or last period ("FM"). Any
                ' other frequency leaves vvEsMes False, so no premium is computed.
                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                    'Calcular Primas tomando en cuenta dias del mes
                    vvFechaInicialPago = "1" & "/" & mcPERIODO.MesAcumula & "/" & mcPERIODO.Ejercicio
                    vvFechaFinalPago = CDate(mcPERIODO.Dias_Mes & "/" & mcPERIODO.MesAcumula & "/" & mcPERIODO.Ejercicio)

                    If mcPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                        vvEsMes = True
                    End If

                    If mcPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                        vvEsMes = True
                    End If
                End If

                vvDiasVacaciones = mcTRABAJADOR.f_vaca
                vvDiasPrima = mcTRABAJADOR.f_pvaca

                ' The worker must have been hired before the window starts, and the anniversary
                ' must fall inside it, ends included. Example: hired on 10/03 of an earlier year,
                ' and a PA period from 01/03 to 15/03 of the exercise. The premium is 12 days ×
                ' 500 × 25 / 100 = 1500.
                If vvEsMes = True And vvFechaIngreso < vvFechaInicialPago And vvFechaInicialPago <= CDate(vvFechaPago15) _
                    And vvFechaFinalPago >= CDate(vvFechaPago15) Then

                    vvAntiguedad = DateDiff(DateInterval.Day, vvFechaIngreso, mcPERIODO.FechaInicial.AddMonths(-2)) / 365
                    'Antiguedad en años completos
                    vvAntiguedad = Decimal.Truncate(vvAntiguedad)
                    vvAntiguedad = vvAntiguedad + 1
                    vvPrimaVaca = vvDiasVacaciones * mcTRABAJADOR.SueldoDiario * (vvDiasPrima / 100)

                    mcCONCEPTOS.Item("21").Total = vvPrimaVaca
                    ' Cap1 keeps the vacation days the premium was based on.
                    mcCONCEPTOS.Item("21").Cap1 = vvDiasVacaciones

                    ' For company key 009, the premium is converted to a per-day amount in Cap3,
                    ' and Total becomes that amount × vvDSPV.
                    If mcTRABAJADOR.ClaveCompania.Trim() = "009" Then
                        mcCONCEPTOS.Item("21").Cap3 = mcCONCEPTOS.Item("21").Total / 365

                        Dim vvDSPV As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(vvFechaIngreso.Day.ToString() + "/" +
                            vvFechaIngreso.Month.ToString() & "/" & DateTime.Now.Year), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) And
                            (mcPERIODO.FechaFinal >= CDate(vvFechaIngreso.Day.ToString() + "/" + vvFechaIngreso.Month.ToString() & "/" & DateTime.Now.Year))

                        mcCONCEPTOS.Item("21").Total = mcCONCEPTOS.Item("21").Cap3 * vvDSPV
                    End If

                    ' Same annual-room exemption as the proportional variant. vvPrimaVaca is
                    ' reused here to hold the available room, replacing the premium amount.
                    If mcCONCEPTOSANUALES IsNot Nothing Then
                        mc21 = mcCONCEPTOSANUALES.Item("EX21")

                        'Calculada en base a la Fecha de ingreso
                        'Si llevara menos de un año o cumpliera menos de un año
                        'en base o meses trabajados
                        If mcPERIODO.IsAnioInicio Then
                            vvPrimaVaca = vvULTIMOSU
                        Else
                            If vvULTIMOSU.ToString().Trim() = mc21.AcumuladoAnual.ToString().Trim() Then
                                vvPrimaVaca = 0
                            Else
                                vvPrimaVaca = vvULTIMOSU - mc21.AcumuladoAnual
                            End If
                        End If

                        If vvPrimaVaca < 0 Then
                            vvPrimaVaca = 0
                        End If


                        If vvPrimaVaca > mcCONCEPTOS.Item("21").Total Then
                            mcCONCEPTOS.Item("EX21").Total = mcCONCEPTOS.Item("21").Total

                            mcCONCEPTOS.Item("21").Exento = mcCONCEPTOS.Item("21").Total
                            mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                        Else
                            If vvPrimaVaca > 0 Then
                                mcCONCEPTOS.Item("EX21").Total = vvPrimaVaca

                                mcCONCEPTOS.Item("21").Exento = vvPrimaVaca
                                mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                            ElseIf vvPrimaVaca = 0 Then
                                mcCONCEPTOS.Item("EX21").Total = 0

                                mcCONCEPTOS.Item("21").Exento = 0
                                mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                            End If
                        End If
                    Else
                        ' Without annual data, the per-period cap applies, with the same results
                        ' as in the proportional variant.
                        If vvULTIMOSU > mcCONCEPTOS.Item("21").Total And mcCONCEPTOS.Item("21").Total > 0 Then
                            mcCONCEPTOS.Item("EX21").Total = mcCONCEPTOS.Item("21").Total

                            mcCONCEPTOS.Item("PGR1").Total += (mcCONCEPTOS.Item("21").Total - vvULTIMOSU)
                            mcCONCEPTOS.Item("21").Exento = mcCONCEPTOS.Item("21").Total
                            mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                        Else
                            mcCONCEPTOS.Item("EX21").Total = If(mcCONCEPTOS.Item("21").Total > 0, vvULTIMOSU, 0)

                            mcCONCEPTOS.Item("21").Exento = mcCONCEPTOS.Item("EX21").Total
                            mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                        End If
                    End If
                End If

                'Totalizadores EXENTO
                mcCONCEPTOS.Item("EXEN").Total += mcCONCEPTOS.Item("EX21").Total
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured premium. Values concept 21 only when it is marked captured: a non-zero Cap1 is days
    ''' priced at the worker's f_pvaca percent, and otherwise Cap3 is used as an amount. When it is
    ''' not captured, Total keeps its prior value. The exemption split matches the other variants
    ''' but has no equal-text shortcut, and EX21 is added to EXEN at the end.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            'Variables 
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mcTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mcPERIODO As CLS_PERIODO = mPERIODO
            Dim mcCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mc21 As CLS_CONCEPTO

            Dim vvULTIMOSU As Double = If(mcCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If mcCONCEPTOS.Item("21").Capturado Then
                If mcCONCEPTOS.Item("21").Cap1 <> 0 Then
                    ' Cap2 is overwritten with the worker's premium percentage, so any captured
                    ' Cap2 is replaced before it is used as the rate.
                    mcCONCEPTOS.Item("21").Cap2 = mcTRABAJADOR.f_pvaca
                    mcCONCEPTOS.Item("21").Total = mcCONCEPTOS.Item("21").Cap1 * mcTRABAJADOR.SueldoDiario * (mcCONCEPTOS.Item("21").Cap2 / 100)
                Else
                    mcCONCEPTOS.Item("21").Total = mcCONCEPTOS.Item("21").Cap3
                End If
            End If

            Dim vvPrimaVacaCaptura As Double

            If mcCONCEPTOSANUALES IsNot Nothing Then
                mc21 = mcCONCEPTOSANUALES.Item("EX21")

                'Calculada en base a la Fecha de ingreso
                'Si llevara menos de un año o cumpliera menos de un año
                'en base o meses trabajados
                If mcPERIODO.IsAnioInicio Then
                    vvPrimaVacaCaptura = vvULTIMOSU
                Else
                    ' The available room is the cap minus the EX21 annual accumulation, floored at
                    ' 0 just below. Example: cap 1500 and 1600 accumulated give 0, so nothing is
                    ' exempt.
                    vvPrimaVacaCaptura = vvULTIMOSU - mc21.AcumuladoAnual
                End If
                If vvPrimaVacaCaptura < 0 Then
                    vvPrimaVacaCaptura = 0
                End If


                If vvPrimaVacaCaptura > mcCONCEPTOS.Item("21").Total Then
                    mcCONCEPTOS.Item("EX21").Total = mcCONCEPTOS.Item("21").Total

                    mcCONCEPTOS.Item("21").Exento = mcCONCEPTOS.Item("21").Total
                    mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                Else
                    If vvPrimaVacaCaptura > 0 Then
                        mcCONCEPTOS.Item("EX21").Total = vvPrimaVacaCaptura

                        mcCONCEPTOS.Item("21").Exento = vvPrimaVacaCaptura
                        mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                    Else
                        mcCONCEPTOS.Item("EX21").Total = 0

                        mcCONCEPTOS.Item("21").Exento = 0
                        mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                    End If
                End If
            Else
                If vvULTIMOSU > mcCONCEPTOS.Item("21").Total And mcCONCEPTOS.Item("21").Total > 0 Then
                    mcCONCEPTOS.Item("EX21").Total = mcCONCEPTOS.Item("21").Total

                    mcCONCEPTOS.Item("PGR1").Total += (mcCONCEPTOS.Item("21").Total - vvULTIMOSU)
                    mcCONCEPTOS.Item("21").Exento = mcCONCEPTOS.Item("21").Total
                    mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                Else
                    mcCONCEPTOS.Item("EX21").Total = If(mcCONCEPTOS.Item("21").Total > 0, vvULTIMOSU, 0)

                    mcCONCEPTOS.Item("21").Exento = mcCONCEPTOS.Item("EX21").Total
                    mcCONCEPTOS.Item("21").Gravado = mcCONCEPTOS.Item("21").Total - mcCONCEPTOS.Item("21").Exento
                End If
            End If

            'Totalizadores EXENTO
            mcCONCEPTOS.Item("EXEN").Total += mcCONCEPTOS.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Previous-exercise vacation, concept 21A. A captured 21A takes Cap1 as its amount. The total,
    ''' captured or already present, is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            'Variables 
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mcCONCEPTOS.Item("21A").Capturado Then
                mcCONCEPTOS.Item("21A").Total = mcCONCEPTOS.Item("21A").Cap1
            End If

            mcCONCEPTOS.Item("PGR1").Total += mcCONCEPTOS.Item("21A").Total
            mcCONCEPTOS.Item("21A").Exento = 0
            mcCONCEPTOS.Item("21A").Gravado = mcCONCEPTOS.Item("21A").Total - mcCONCEPTOS.Item("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Productivity bonus, concept 22. The first non-zero of Cap1, Cap2 and Cap3 becomes the total,
    ''' with no Capturado check. When all three are zero, the prior total stays. Example: Cap1 = 0
    ''' and Cap2 = 800 give 800. The total goes to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            'Variables 
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '22_PREMIO_POR_PRODUCTIVIDAD
            If mcCONCEPTOS.Item("22").Cap1 <> 0 Then
                mcCONCEPTOS.Item("22").Total = mcCONCEPTOS.Item("22").Cap1
            ElseIf mcCONCEPTOS.Item("22").Cap2 <> 0 Then
                mcCONCEPTOS.Item("22").Total = mcCONCEPTOS.Item("22").Cap2
            ElseIf mcCONCEPTOS.Item("22").Cap3 <> 0 Then
                mcCONCEPTOS.Item("22").Total = mcCONCEPTOS.Item("22").Cap3
            End If

            'Prepara Calculo para calculo de vacaciones proporcionales de Prima vacacional y PTU
            mcCONCEPTOS.Item("PGR1").Total += mcCONCEPTOS.Item("22").Total
            mcCONCEPTOS.Item("22").Exento = 0
            mcCONCEPTOS.Item("22").Gravado = mcCONCEPTOS.Item("22").Total - mcCONCEPTOS.Item("22").Exento


        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 23 works like 21A: a captured Cap1 is the amount, it is added to PGR1, and it is
    ''' fully taxable.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            'Variables 
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mcCONCEPTOS.Item("23").Capturado Then
                mcCONCEPTOS.Item("23").Total = mcCONCEPTOS.Item("23").Cap1
            End If

            mcCONCEPTOS.Item("PGR1").Total += mcCONCEPTOS.Item("23").Total
            mcCONCEPTOS.Item("23").Exento = 0
            mcCONCEPTOS.Item("23").Gravado = mcCONCEPTOS.Item("23").Total - mcCONCEPTOS.Item("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Discount concept 24. A captured Cap1 is stored negated; Cap1 = 300 gives Total = −300 and
    ''' Gravado = −300, which lowers the taxable sum. It is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            'Variables 
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mcCONCEPTOS.Item("24").Capturado Then
                mcCONCEPTOS.Item("24").Total = mcCONCEPTOS.Item("24").Cap1 * -1
            End If

            mcCONCEPTOS.Item("24").Exento = 0
            mcCONCEPTOS.Item("24").Gravado = mcCONCEPTOS.Item("24").Total - mcCONCEPTOS.Item("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Incentive, concept 25. It is chosen like concept 22, from the first non-zero of Cap1, Cap2
    ''' and Cap3, then added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            'Variables 
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mcCONCEPTOS.Item("25").Cap1 <> 0 Then
                mcCONCEPTOS.Item("25").Total = mcCONCEPTOS.Item("25").Cap1
            ElseIf mcCONCEPTOS.Item("25").Cap2 <> 0 Then
                mcCONCEPTOS.Item("25").Total = mcCONCEPTOS.Item("25").Cap2
            ElseIf mcCONCEPTOS.Item("25").Cap3 <> 0 Then
                mcCONCEPTOS.Item("25").Total = mcCONCEPTOS.Item("25").Cap3
            End If

            'Prepara Calculo para calculo de vacaciones proporcionales de Prima vacacional y PTU
            mcCONCEPTOS.Item("PGR1").Total += mcCONCEPTOS.Item("25").Total
            mcCONCEPTOS.Item("25").Exento = 0
            mcCONCEPTOS.Item("25").Gravado = mcCONCEPTOS.Item("25").Total - mcCONCEPTOS.Item("25").Exento

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rent allowance, concept 27. A captured Cap1 is treated as an amount for a full base period
    ''' and prorated by the days counted below. The base is 30 days for company key 008, 15 days for
    ''' CategoriaFactor "C", and otherwise the number of days in the period's starting month.
    ''' Example: Cap1 = 3000 in a 31-day month with 15 days gives about 1451.61. When 27 is not
    ''' captured, its prior total is kept. The total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            'Variables 
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mcTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mePERIODO As CLS_PERIODO = mPERIODO
            Dim vgDiasEnMes = DateTime.DaysInMonth(VB.Year(mePERIODO.FechaInicial), VB.month(mePERIODO.FechaInicial))

            Dim vvDiasProporcion As Double = 0

            ' Days counted = DVIG + DVAC + SEPD + DPEND − (DIASF + DIASP + DIASS). Example: 15 + 0
            ' + 0 + 0 − 2 = 13. The result can be negative, which gives a negative allowance.
            vvDiasProporcion += mcCONCEPTOS.Item("DVIG").Total + mcCONCEPTOS.Item("DVAC").Total + mcCONCEPTOS.Item("SEPD").Total + mcCONCEPTOS.Item("DPEND").Total
            vvDiasProporcion -= mcCONCEPTOS.Item("DIASF").Total + mcCONCEPTOS.Item("DIASP").Total + mcCONCEPTOS.Item("DIASS").Total

            If mcCONCEPTOS.Item("27").Capturado Then

                If mcTRABAJADOR.ClaveCompania.Trim() = "008" Then
                    mcCONCEPTOS.Item("27").Total = (mcCONCEPTOS.Item("27").Cap1 / 30) * vvDiasProporcion
                Else
                    If mcTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        ' With a 15-day base, a worker who counts 15 days receives exactly Cap1:
                        ' 3000 / 15 × 15 = 3000.
                        mcCONCEPTOS.Item("27").Total = (mcCONCEPTOS.Item("27").Cap1 / 15) * vvDiasProporcion
                    Else
                        mcCONCEPTOS.Item("27").Total = (mcCONCEPTOS.Item("27").Cap1 / vgDiasEnMes) * vvDiasProporcion
                    End If
                End If
            End If

            mcCONCEPTOS.Item("PGR1").Total += mcCONCEPTOS.Item("27").Total
            mcCONCEPTOS.Item("27").Exento = 0
            mcCONCEPTOS.Item("27").Gravado = mcCONCEPTOS.Item("27").Total - mcCONCEPTOS.Item("27").Exento

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try

    End Function

End Class
