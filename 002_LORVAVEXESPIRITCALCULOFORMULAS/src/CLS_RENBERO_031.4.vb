Imports LORVAVEX.ESPIRIT.CalculoNominaBL
Imports LORVAVEX.ESPIRIT.BaseDatos
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.ReportesBL
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL_REPORTES

Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.FuncionesGlobales


Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO


#Region "Funciones del calculo de nomina"

#Region "A M A S S U N"

''' <summary>
''' Prices vacation concept "20" from captured days, a captured amount or the vacation days already
''' in "DVAC". All of it is treated as taxable.
''' </summary>
Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
        Dim tTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


        If tCONCEPTOS.Item("20").Capturado = True Then
            ' Cap1 holds days. For example, 3 days at a SueldoDiario of 500 give a Total of 1500,
            ' and the same 3 days are copied into DVAC.Cap1 so both concepts agree.
            If tCONCEPTOS.Item("20").Cap1 <> 0 Then
                tCONCEPTOS.Item("20").Total = (tCONCEPTOS.Item("20").Cap1 * tTRABAJADOR.SueldoDiario)
                tCONCEPTOS.Item("DVAC").Cap1 = tCONCEPTOS.Item("20").Cap1
            Else
                ' With no captured days, Cap2 is taken as a ready amount. If both are zero, Total
                ' becomes 0.
                tCONCEPTOS.Item("20").Total = tCONCEPTOS.Item("20").Cap2
            End If

        Else
            ' When "20" was not captured, the days come from DVAC.Total. If DVAC is zero or
            ' negative, the previous Total of "20" is kept as is.
            If tCONCEPTOS.Item("DVAC").Total > 0 Then
                tCONCEPTOS.Item("20").Total = tTRABAJADOR.SueldoDiario * tCONCEPTOS.Item("DVAC").Total


                tCONCEPTOS.Item("20").Cap1 = tCONCEPTOS.Item("DVAC").Total   ' NO SE IMPRIMIA EN COMPROBANTES
            End If


        End If

        ' Exento is forced to 0, so the whole Total is taxable and goes into the PGR1 running
        ' total.
        tCONCEPTOS.Item("PGR1").Total += tCONCEPTOS.Item("20").Total
        tCONCEPTOS.Item("20").Exento = 0
        tCONCEPTOS.Item("20").Gravado = tCONCEPTOS.Item("20").Total - tCONCEPTOS.Item("20").Exento

    Catch ex As Exception
        MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
    End Try
End Function
''' <summary>
''' Accrues the vacation share earned in this payroll as "20A": the yearly vacation days for the
''' worker's service year divided by 365, times the paid days, times the daily wage. It also seeds
''' concept "21" with the same proportion.
''' </summary>
Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
        Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim tTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim tPERIODO As CLS_PERIODO = mPERIODO

        Dim DiasFaltaAuxiliar() As DataRow
        Dim DiasVacAuxiliar As Integer
        Dim PorPrim As Double
        Dim Proporcion As Double
        Dim BisiestoActual As Integer
        Dim DiasAdicionales As Integer = 0
        ' Holds the number of days in the month of the period's start date. Only the value 31
        ' matters below.
        BisiestoActual = DateTime.DaysInMonth(Year(tPERIODO.FechaInicial), Month(tPERIODO.FechaInicial))

        ' One extra day is paid only when all of these hold: the month has 31 days, the period
        ' category starts with "Q", the period closes the month, the worker type starts with "C",
        ' and PagoConfianza is on.
        If BisiestoActual = 31 And Mid(tPERIODO.Categoria, 1, 1) = "Q" And tPERIODO.IsMesFin = True And Mid(tTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then

            DiasAdicionales = 1

        End If

        Dim AniosAntiguedadActual As Integer
        ' Completed anniversaries up to the period end, plus 1, give the service year used to
        ' look up the factor table. Example: a December hire with a January period end gives 0 + 1 = 1.
        AniosAntiguedadActual = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
        AniosAntiguedadActual += IIf(mTRABAJADOR.FechaIngreso.AddYears(AniosAntiguedadActual) > mPERIODO.FechaFinal, 0, 1)
        ' Looks up the factor row for the worker type and service year in the in-memory table.
        ' Single quotes in the type are doubled so the Select filter text stays valid.
        DiasFaltaAuxiliar = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & AniosAntiguedadActual & "'")
        DiasVacAuxiliar = 0
        PorPrim = 0
        Proporcion = 0
        ' When no row matches, DiasVacAuxiliar and Proporcion stay 0, so "20A" comes out as 0 and
        ' "21" is seeded with 0.
        If DiasFaltaAuxiliar.Length > 0 Then
            DiasVacAuxiliar = CInt(DiasFaltaAuxiliar(0).Item("dias_vacaciones"))
            PorPrim = DiasFaltaAuxiliar(0).Item("porcentaje_prima")
            ' For example, 12 vacation days give 12 / 365 ≈ 0.032877 of a vacation day per worked
            ' day.
            Proporcion = DiasVacAuxiliar / 365
        End If
        ' Marking "21" as captured with the proportion in Cap1 sends a later
        ' p_21_PRIMA_VACACIONAL_ call into its captured branch, which prices Cap1 × SueldoDiario ×
        ' f_pvaca / 100.
        tCONCEPTOS.Item("21").Cap1 = Proporcion
        tCONCEPTOS.Item("21").Capturado = True


        tCONCEPTOS.Item("20A").Cap1 = Proporcion
        ' Example: a proportion of 0.032877 × (15 DNOM + 0 DPEND + 1 extra) = 0.526 days, and at a
        ' SueldoDiario of 500 that is about 263.01.
        tCONCEPTOS.Item("20A").Total = ((Proporcion * (tCONCEPTOS.Item("DNOM").Total + tCONCEPTOS.Item("DPEND").Total + DiasAdicionales)) * tTRABAJADOR.SueldoDiario)

        tCONCEPTOS.Item("20A").Exento = 0
        tCONCEPTOS.Item("20A").Gravado = tCONCEPTOS.Item("20A").Total

    Catch ex As Exception
        MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
    End Try
End Function

''' <summary>
''' Entry point for the vacation premium "21". A captured value is priced and split here against a
''' per-period cap. Otherwise the work is routed by company key and premium type to one of the three
''' helpers below.
''' </summary>
Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

    Try
        Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim tTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim tPERIODO As CLS_PERIODO = mPERIODO
        Dim tCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


        ' The exemption cap is fifteen times either the daily UMA or the daily minimum-wage
        ' figure, chosen by the concept's Exento_UMA flag. The three helpers repeat this same
        ' rule.
        Dim tExcento As Double = IIf(tCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

        If tCONCEPTOS.Item("21").Capturado = True Then

            If tCONCEPTOS.Item("21").Cap1 <> 0 Then

                ' Cap1 is taken as days. For example, 12 days × 500 × f_pvaca 25 / 100 = 1500.
                ' Cap2 is used only when Cap1 is zero.
                tCONCEPTOS.Item("21").Total = (((tCONCEPTOS.Item("21").Cap1 * tTRABAJADOR.SueldoDiario) * (tTRABAJADOR.f_pvaca / 100)))

            ElseIf tCONCEPTOS.Item("21").Cap2 <> 0 Then
                tCONCEPTOS.Item("21").Total = tCONCEPTOS.Item("21").Cap2
            Else
                tCONCEPTOS.Item("21").Total = 0
            End If

            ' EX21 is cleared first so that a zero premium leaves no exempt amount from an earlier
            ' calculation.
            tCONCEPTOS.Item("EX21").Total = 0

            '----------------------------------------------------------------------------------
            If tCONCEPTOS.Item("21").Total <> 0 Then
                ' Below the cap the whole premium is exempt. Otherwise, for example, a cap of 1500
                ' against a Total of 2000 gives Exento 1500 and Gravado 500, and the 500 is added
                ' to PGR1.
                If tExcento > tCONCEPTOS.Item("21").Total Then
                    tCONCEPTOS.Item("EX21").Total = tCONCEPTOS.Item("21").Total
                    tCONCEPTOS.Item("21").Exento = tCONCEPTOS.Item("21").Total
                    tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento
                Else
                    tCONCEPTOS.Item("EX21").Total = tExcento
                    tCONCEPTOS.Item("PGR1").Total += tCONCEPTOS.Item("21").Total - tExcento
                    tCONCEPTOS.Item("21").Exento = tExcento
                    tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento
                End If
            End If
        Else
            ' For company "003", only CategoriaFactor "C" is handled here, through the anniversary
            ' helper. The TipoPrimaVacacional switch below applies only to other companies.
            If tTRABAJADOR.ClaveCompania.Trim = "003" And tTRABAJADOR.CategoriaFactor.Trim = "C" Then
                '22-ENERO-2014 PRIMA VACACIONAL ES CONSIDERADA OBLIGADA PRIMERO POR ANTIGUEDAD MENSUAL
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(tTRABAJADOR, tPERIODO, tCONCEPTOS, tCONCEPTOSANUALES)

            End If

            If tTRABAJADOR.ClaveCompania.Trim <> "003" Then

                ' "P", "A" and "C" select the proportional, anniversary and captured helpers. Any
                ' other value leaves "21" untouched.
                If gPARAMS02.TipoPrimaVacacional = "P" Then

                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(tTRABAJADOR, tPERIODO, tCONCEPTOS, tCONCEPTOSANUALES)

                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(tTRABAJADOR, tPERIODO, tCONCEPTOS, tCONCEPTOSANUALES)

                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then

                    p_21_PRIMA_VACACIONAL_CAPTURADA_(tTRABAJADOR, tPERIODO, tCONCEPTOS, tCONCEPTOSANUALES)

                End If
            End If

        End If


    Catch ex As Exception
        MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
    End Try
End Function

''' <summary>
''' Vacation premium as a percentage of the vacation pay already computed in "20" and "20A". The
''' exempt part is capped by the yearly allowance still unused when annual accumulations are
''' supplied, and by the plain per-period cap otherwise.
''' </summary>
Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
    Try

        Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim tTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim tPERIODO As CLS_PERIODO = mPERIODO
        Dim tCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
        Dim tCONCEPTOANUAL As CLS_CONCEPTO


        Dim tExcento As Double = IIf(tCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
        Dim tExcentoChecar As Double


        If tCONCEPTOS.Item("21").Capturado = True Then
            If tCONCEPTOS.Item("21").Cap1 <> 0 Then

                tCONCEPTOS.Item("21").Total = (((tCONCEPTOS.Item("21").Cap1 * tTRABAJADOR.SueldoDiario) * (tTRABAJADOR.f_pvaca / 100)))

            ElseIf tCONCEPTOS.Item("21").Cap2 <> 0 Then
                tCONCEPTOS.Item("21").Total = tCONCEPTOS.Item("21").Cap2
            ElseIf tCONCEPTOS.Item("21").Cap3 <> 0 Then
                ' Cap3 is read as a percentage of vacation pay. For example, Cap3 25 on a combined
                ' 1763 gives 440.75.
                tCONCEPTOS.Item("21").Total = ((tCONCEPTOS.Item("20").Total + tCONCEPTOS.Item("20A").Total) * (tCONCEPTOS.Item("21").Cap3 / 100))
            Else
                tCONCEPTOS.Item("21").Total = 0
            End If
        Else

            ' Both "20" and "20A" must already hold this period's totals. With 1500 + 263 and an
            ' f_pvaca of 25, the premium is 440.75.
            tCONCEPTOS.Item("21").Total = ((tCONCEPTOS.Item("20").Total + tCONCEPTOS.Item("20A").Total) * (tTRABAJADOR.f_pvaca / 100))
            ' Cap1 records the vacation days behind the premium, so the days shown match the two
            ' source concepts.
            tCONCEPTOS.Item("21").Cap1 = tCONCEPTOS.Item("20").Cap1 + tCONCEPTOS.Item("20A").Cap1

        End If




        '----------------------------------------------------------------------------------
        If Not tCONCEPTOSANUALES Is Nothing Then

            ' AcumuladoAnual of "EX21" is the exemption already used this year. At the first
            ' period of the year the whole cap is still available.
            tCONCEPTOANUAL = tCONCEPTOSANUALES.Item("EX21")

            If tPERIODO.IsAnioInicio = True Then
                tExcentoChecar = tExcento
            Else
                ' The values are compared as text, so when the accumulation formats the same as
                ' the cap, nothing is left to exempt.
                If tExcento.ToString = tCONCEPTOANUAL.AcumuladoAnual.ToString Then
                    tExcentoChecar = 0
                Else
                    tExcentoChecar = tExcento - tCONCEPTOANUAL.AcumuladoAnual
                End If
            End If

            ' An accumulation above the cap would give a negative remainder, so it is clamped to
            ' zero.
            If tExcentoChecar < 0 Then tExcentoChecar = 0

            ' For example, a cap of 1500 with 1000 already used leaves 500. A premium of 800 then
            ' splits into Exento 500 and Gravado 300, and a premium of 400 is fully exempt.
            If tExcentoChecar > tCONCEPTOS.Item("21").Total Then

                tCONCEPTOS.Item("EX21").Total = tCONCEPTOS.Item("21").Total
                tCONCEPTOS.Item("21").Exento = tCONCEPTOS.Item("21").Total
                tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento
            Else

                If tExcentoChecar > 0 Then
                    tCONCEPTOS.Item("EX21").Total = tExcentoChecar
                    tCONCEPTOS.Item("21").Exento = tExcentoChecar
                    tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento
                Else
                    tCONCEPTOS.Item("EX21").Total = 0
                    tCONCEPTOS.Item("21").Exento = 0
                    tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento
                End If

            End If

        Else
            '----------------------------------------------------------------------------------
            If tExcento > tCONCEPTOS.Item("21").Total And tCONCEPTOS.Item("21").Total > 0 Then
                tCONCEPTOS.Item("EX21").Total = tCONCEPTOS.Item("21").Total
                tCONCEPTOS.Item("21").Exento = tCONCEPTOS.Item("21").Total
                tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento
            Else
                ' Without annual data the full cap applies to this period alone, and whatever
                ' exceeds it is added to PGR1 as taxable.
                tCONCEPTOS.Item("EX21").Total = tExcento
                tCONCEPTOS.Item("PGR1").Total += tCONCEPTOS.Item("21").Total - tExcento
                tCONCEPTOS.Item("21").Exento = tExcento
                tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento


            End If
        End If

        ' The exempt amount of this period joins the EXEN running total.
        tCONCEPTOS.Item("EXEN").Total += tCONCEPTOS.Item("EX21").Total

    Catch ex As Exception
        MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
    End Try
End Function
''' <summary>
''' Pays the full yearly vacation premium once, in the period or month whose window contains this
''' year's hiring anniversary. The exempt part follows the same cap logic as the proportional
''' helper.
''' </summary>
Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
    Try
        Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim tTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim tPERIODO As CLS_PERIODO = mPERIODO
        Dim tCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
        Dim tCONCEPTOANUAL As CLS_CONCEPTO
        Dim RecTrabajadores() As DataRow

        Dim FechaIngresoAuxiliar As Date
        Dim AniosSerTrab As Double
        Dim DiasVaca As Integer = 0
        Dim DiasPV As Integer = 0
        Dim ExcentoChecar As Double
        Dim PrimaVacacional_Exenta As Double
        Dim DiasAniversario As Integer
        Dim AnioAniversarioAmas As String
        Dim FechaIniVaca As Date = Nothing
        Dim FechaFinVaca As Date = Nothing
        Dim VacacionesPA As Boolean = False

        ' Company "003" with category "S" is priced proportionally instead. The Exit Function
        ' means the EXEN update at the end of this method is not repeated, because the
        ' proportional helper already did it.
        If tTRABAJADOR.ClaveCompania.Trim = "003" And tTRABAJADOR.CategoriaFactor = "S" Then
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(tTRABAJADOR, tPERIODO, tCONCEPTOS, tCONCEPTOSANUALES)
            Exit Function
        End If


        PrimaVacacional_Exenta = IIf(tCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
        ' An unset FechaIngreso equals the default Date value, and in that case FechaAlta is used
        ' as the start of service.
        FechaIngresoAuxiliar = IIf(tTRABAJADOR.FechaIngreso = Nothing, tTRABAJADOR.FechaAlta, tTRABAJADOR.FechaIngreso)

        ' A Feb 29 hire is moved to Feb 28 when the period is not a leap year, because the
        ' "29/2/year" text built below would otherwise make ParseExact throw.
        If tPERIODO.IsBisiesto = False And FechaIngresoAuxiliar.Day.ToString = "29" And FechaIngresoAuxiliar.Month.ToString = "2" Then
            FechaIngresoAuxiliar = FechaIngresoAuxiliar.AddDays(-1)
        End If

        ' The anniversary is built as day/month/year text and read below with that explicit
        ' format, whatever the current culture.
        AnioAniversarioAmas = FechaIngresoAuxiliar.Day.ToString & "/" & FechaIngresoAuxiliar.Month.ToString & "/" & tPERIODO.Ejercicio.ToString.Trim


        ' "PA" uses the period's own dates as the window, and every period is eligible.
        If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
            FechaIniVaca = tPERIODO.FechaInicial
            FechaFinVaca = tPERIODO.FechaFinal
            VacacionesPA = True
        End If
        ' "IM" and "FM" use the whole accumulation month as the window, but pay only in the first
        ' or the last period of that month respectively. Any other frequency leaves VacacionesPA
        ' False, so no premium is computed.
        If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
            FechaIniVaca = Date.ParseExact("1" & "/" & tPERIODO.MesAcumula & "/" & tPERIODO.Ejercicio, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            FechaFinVaca = Date.ParseExact(tPERIODO.Dias_Mes & "/" & tPERIODO.MesAcumula & "/" & tPERIODO.Ejercicio, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            If tPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                VacacionesPA = True
            End If
            If tPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                VacacionesPA = True
            End If
        End If


        DiasVaca = tTRABAJADOR.f_vaca

        DiasPV = tTRABAJADOR.f_pvaca

        ' The worker must have been hired before the window starts, and this year's anniversary
        ' must fall inside the window. For example, a hire on day 10 of month 3 pays in the window
        ' covering month 3 of Ejercicio, but not in the hiring year itself.
        If VacacionesPA = True And FechaIngresoAuxiliar < FechaIniVaca And FechaIniVaca <= Date.ParseExact(AnioAniversarioAmas, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture) And FechaFinVaca >= Date.ParseExact(AnioAniversarioAmas, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture) Then 'Si la fecha de ingreso del Trabajador es menor al inicio de vacaciones calendario
            AniosSerTrab = (DateDiff(DateInterval.Day, FechaIngresoAuxiliar, tPERIODO.FechaInicial.AddMonths(-2)) / 365)
            AniosSerTrab = Decimal.Truncate(AniosSerTrab)
            AniosSerTrab = AniosSerTrab + 1
            '--------------------------------------------------------------------------------
            tCONCEPTOS.Item("21").Total = (DiasVaca * tTRABAJADOR.SueldoDiario) * (DiasPV / 100)
            tCONCEPTOS.Item("21").Cap1 = DiasVaca

            If tTRABAJADOR.ClaveCompania.Trim = "009" Then
                ' For company "009", Cap3 keeps the premium per day of the year, and the Total is
                ' then rescaled by DiasAniversario.
                tCONCEPTOS.Item("21").Cap3 = tCONCEPTOS.Item("21").Total / 365
                DiasAniversario = DateDiff(DateInterval.Day, Date.ParseExact("16/01/2014", "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture), Date.ParseExact(FechaIngresoAuxiliar.Day.ToString & "/" & FechaIngresoAuxiliar.Month.ToString & "/" & Date.Now.Year, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) And tPERIODO.FechaFinal >= Date.ParseExact(FechaIngresoAuxiliar.Day.ToString & "/" & FechaIngresoAuxiliar.Month.ToString & "/" & Date.Now.Year, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                tCONCEPTOS.Item("21").Total = tCONCEPTOS.Item("21").Cap3 * DiasAniversario
            End If


            '------------------------------------------------------

            If Not tCONCEPTOSANUALES Is Nothing Then

                tCONCEPTOANUAL = tCONCEPTOSANUALES.Item("EX21")
                ' Same remaining-allowance rule as the proportional helper: the full cap applies
                ' in the first period of the year, and after that the cap minus EX21's yearly
                ' accumulation is used, with equal text forms counting as fully used.
                If tPERIODO.IsAnioInicio = True Then
                    ExcentoChecar = PrimaVacacional_Exenta
                Else
                    If PrimaVacacional_Exenta.ToString.Trim = tCONCEPTOANUAL.AcumuladoAnual.ToString.Trim Then
                        ExcentoChecar = 0
                    Else

                        ExcentoChecar = PrimaVacacional_Exenta - tCONCEPTOANUAL.AcumuladoAnual
                    End If
                End If
                '-------------------------------------------------------------------------
                If ExcentoChecar < 0 Then ExcentoChecar = 0

                If ExcentoChecar > tCONCEPTOS.Item("21").Total Then

                    tCONCEPTOS.Item("EX21").Total = tCONCEPTOS.Item("21").Total
                    tCONCEPTOS.Item("21").Exento = tCONCEPTOS.Item("21").Total
                    tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento
                Else

                    If ExcentoChecar > 0 Then
                        tCONCEPTOS.Item("EX21").Total = ExcentoChecar
                        tCONCEPTOS.Item("21").Exento = ExcentoChecar
                        tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento
                    ElseIf ExcentoChecar = 0 Then
                        tCONCEPTOS.Item("EX21").Total = 0
                        tCONCEPTOS.Item("21").Exento = 0
                        tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento
                    End If

                End If

            Else
                '----------------------------------------------------------------------------------
                If tCONCEPTOS.Item("21").Total > PrimaVacacional_Exenta And tCONCEPTOS.Item("21").Total > 0 Then
                    ' Without annual data only the excess over the per-period cap is taxable and
                    ' added to PGR1. A premium at or below the cap is fully exempt.
                    tCONCEPTOS.Item("EX21").Total = PrimaVacacional_Exenta
                    tCONCEPTOS.Item("PGR1").Total += tCONCEPTOS.Item("21").Total - PrimaVacacional_Exenta
                    tCONCEPTOS.Item("21").Exento = PrimaVacacional_Exenta
                    tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento
                Else
                    tCONCEPTOS.Item("EX21").Total = tCONCEPTOS.Item("21").Total
                    tCONCEPTOS.Item("21").Exento = tCONCEPTOS.Item("21").Total
                    tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento


                End If
            End If

        End If
        ' This runs even when no anniversary matched, adding whatever EX21 currently holds into
        ' EXEN.
        tCONCEPTOS.Item("EXEN").Total += tCONCEPTOS.Item("EX21").Total

    Catch ex As Exception
        MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
    End Try

End Function

''' <summary>
''' Premium from captured data only: captured days priced at the worker's premium percentage, or a
''' captured amount in Cap3. It is then split into exempt and taxable parts like the other helpers.
''' </summary>
Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

    Try
        Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim tTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim tPERIODO As CLS_PERIODO = mPERIODO
        Dim tCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
        Dim tCONCEPTOANUAL As CLS_CONCEPTO
        Dim ExcentoChecar As Double


        Dim tExcento As Double = IIf(tCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

        If tCONCEPTOS.Item("21").Capturado = True Then

            If tCONCEPTOS.Item("21").Cap1 <> 0 Then
                ' Cap2 is overwritten with the worker's premium percentage before pricing, so a
                ' percentage typed into Cap2 is not used.
                tCONCEPTOS.Item("21").Cap2 = tTRABAJADOR.f_pvaca

                tCONCEPTOS.Item("21").Total = ((tCONCEPTOS.Item("21").Cap1) * tTRABAJADOR.SueldoDiario) * (tCONCEPTOS.Item("21").Cap2 / 100)
            Else
                ' Without captured days, Cap3 is taken as the amount. When "21" is not captured at
                ' all, its existing Total is split as it is.
                tCONCEPTOS.Item("21").Total = tCONCEPTOS.Item("21").Cap3
            End If


        End If
        '----------------------------------------------------------------------------------
        If Not tCONCEPTOSANUALES Is Nothing Then

            tCONCEPTOANUAL = tCONCEPTOSANUALES.Item("EX21")
            If tPERIODO.IsAnioInicio = True Then
                ExcentoChecar = tExcento
            Else
                ' Unlike the other two helpers, the remaining allowance is a plain subtraction,
                ' and a negative result is clamped just below.
                ExcentoChecar = tExcento - tCONCEPTOANUAL.AcumuladoAnual
            End If
            '-------------------------------------------------------------------------
            If ExcentoChecar < 0 Then ExcentoChecar = 0

            If ExcentoChecar > tCONCEPTOS.Item("21").Total Then

                tCONCEPTOS.Item("EX21").Total = tCONCEPTOS.Item("21").Total
                tCONCEPTOS.Item("21").Exento = tCONCEPTOS.Item("21").Total
                tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento
            Else

                If ExcentoChecar > 0 Then
                    tCONCEPTOS.Item("EX21").Total = ExcentoChecar
                    tCONCEPTOS.Item("21").Exento = ExcentoChecar
                    tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento
                Else
                    tCONCEPTOS.Item("EX21").Total = 0
                    tCONCEPTOS.Item("21").Exento = 0
                    tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento
                End If

            End If

        Else
            '----------------------------------------------------------------------------------
            If tExcento > tCONCEPTOS.Item("21").Total And tCONCEPTOS.Item("21").Total > 0 Then
                tCONCEPTOS.Item("EX21").Total = tCONCEPTOS.Item("21").Total
                tCONCEPTOS.Item("21").Exento = tCONCEPTOS.Item("21").Total
                tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento
            Else
                tCONCEPTOS.Item("EX21").Total = tExcento
                tCONCEPTOS.Item("PGR1").Total += tCONCEPTOS.Item("21").Total - tExcento
                tCONCEPTOS.Item("21").Exento = tExcento
                tCONCEPTOS.Item("21").Gravado = tCONCEPTOS.Item("21").Total - tCONCEPTOS.Item("21").Exento


            End If
        End If
        ' The exempt part is added to the EXEN running total, as in the other helpers.
        tCONCEPTOS.Item("EXEN").Total += tCONCEPTOS.Item("EX21").Total


    Catch ex As Exception
        MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
    End Try
End Function


''' <summary>
''' Premium for the previous fiscal year: a captured amount taken from Cap1, fully taxable, and
''' added to PGR1. When it is not captured, the existing Total is kept.
''' </summary>
Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try

        Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


        If tCONCEPTOS.Item("21A").Capturado = True Then

            tCONCEPTOS.Item("21A").Total = tCONCEPTOS.Item("21A").Cap1


        End If

        tCONCEPTOS.Item("PGR1").Total += tCONCEPTOS.Item("21A").Total
        tCONCEPTOS.Item("21A").Exento = 0
        tCONCEPTOS.Item("21A").Gravado = tCONCEPTOS.Item("21A").Total - tCONCEPTOS.Item("21A").Exento

    Catch ex As Exception
        MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
    End Try
End Function


''' <summary>
''' Productivity prize: the first non-zero of Cap1, Cap2 and Cap3 becomes the Total, whether or not
''' it is flagged as captured. If all three are zero, the previous Total is kept. The whole amount
''' is taxable.
''' </summary>
Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
        Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


        If tCONCEPTOS.Item("22").Cap1 <> 0 Then
            tCONCEPTOS.Item("22").Total = tCONCEPTOS.Item("22").Cap1   'Monto fijo 

        ElseIf tCONCEPTOS.Item("22").Cap2 <> 0 Then
            tCONCEPTOS.Item("22").Total = tCONCEPTOS.Item("22").Cap2
        ElseIf tCONCEPTOS.Item("22").Cap3 <> 0 Then
            tCONCEPTOS.Item("22").Total = tCONCEPTOS.Item("22").Cap3
        End If

        tCONCEPTOS.Item("PGR1").Total += tCONCEPTOS.Item("22").Total
        tCONCEPTOS.Item("22").Exento = 0
        tCONCEPTOS.Item("22").Gravado = tCONCEPTOS.Item("22").Total - tCONCEPTOS.Item("22").Exento

    Catch ex As Exception
        MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
    End Try
End Function

''' <summary>
''' A captured Cap1 becomes the Total. The amount is fully taxable and added to PGR1.
''' </summary>
Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
        Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        If tCONCEPTOS.Item("23").Capturado = True Then
            tCONCEPTOS.Item("23").Total = tCONCEPTOS.Item("23").Cap1
        End If

        tCONCEPTOS.Item("PGR1").Total += tCONCEPTOS.Item("23").Total
        tCONCEPTOS.Item("23").Exento = 0
        tCONCEPTOS.Item("23").Gravado = tCONCEPTOS.Item("23").Total - tCONCEPTOS.Item("23").Exento

    Catch ex As Exception
        MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
    End Try
End Function
''' <summary>
''' The excess-payment discount is captured as a positive amount and stored negated. For example,
''' 300 becomes a Total of −300, and Gravado is negative too. This concept is not added to PGR1.
''' </summary>
Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
        Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        If tCONCEPTOS.Item("24").Capturado = True Then
            tCONCEPTOS.Item("24").Total = (tCONCEPTOS.Item("24").Cap1 * (-1))
        End If

        tCONCEPTOS.Item("24").Exento = 0
        tCONCEPTOS.Item("24").Gravado = tCONCEPTOS.Item("24").Total - tCONCEPTOS.Item("24").Exento

    Catch ex As Exception
        MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
    End Try
End Function


''' <summary>
''' Incentive priced like the productivity prize: the first non-zero capture field wins, and
''' everything is taxable and added to PGR1.
''' </summary>
Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
        Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        If tCONCEPTOS.Item("25").Cap1 <> 0 Then
            tCONCEPTOS.Item("25").Total = tCONCEPTOS.Item("25").Cap1

        ElseIf tCONCEPTOS.Item("25").Cap2 <> 0 Then
            tCONCEPTOS.Item("25").Total = tCONCEPTOS.Item("25").Cap2
        ElseIf tCONCEPTOS.Item("25").Cap3 <> 0 Then
            tCONCEPTOS.Item("25").Total = tCONCEPTOS.Item("25").Cap3
        End If

        tCONCEPTOS.Item("PGR1").Total += tCONCEPTOS.Item("25").Total
        tCONCEPTOS.Item("25").Exento = 0
        tCONCEPTOS.Item("25").Gravado = tCONCEPTOS.Item("25").Total - tCONCEPTOS.Item("25").Exento

    Catch ex As Exception
        MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
    End Try
End Function


''' <summary>
''' Rent help: a captured amount is turned into a daily rate and multiplied by the net days worked
''' in the period. The divisor depends on the company key and CategoriaFactor.
''' </summary>
Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
        Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim tPeriodo As CLS_PERIODO = mPERIODO
        Dim tTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        Dim DiasMesAuxiliar As Integer
        DiasMesAuxiliar = System.DateTime.DaysInMonth(Year(tPeriodo.FechaInicial), Month(tPeriodo.FechaInicial))

        Dim DiasCalc As Double
        ' Net days are DVIG + DVAC + SEPD + DPEND, less the days in DIASF, DIASP and DIASS. For
        ' example, 15 + 0 + 0 + 0 − 1 = 14.
        DiasCalc = (tCONCEPTOS.Item("DVIG").Total + tCONCEPTOS.Item("DVAC").Total + tCONCEPTOS.Item("SEPD").Total + tCONCEPTOS.Item("DPEND").Total)
        '-------------------------------------------------------------------------------------------------------------------------------------
        DiasCalc -= (tCONCEPTOS.Item("DIASF").Total + tCONCEPTOS.Item("DIASP").Total + tCONCEPTOS.Item("DIASS").Total)
        If tCONCEPTOS.Item("27").Capturado = True Then
            ' Company "008" divides by 30, category "C" by 15, and everyone else by the days in
            ' the period's starting month. For example, 3000 over 15 net days pays 1500 at "008",
            ' and about 1451.61 in a 31-day month.
            If tTRABAJADOR.ClaveCompania.Trim = "008" Then
                tCONCEPTOS.Item("27").Total = tCONCEPTOS.Item("27").Cap1 / 30 * DiasCalc
            Else
                If tTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    tCONCEPTOS.Item("27").Total = tCONCEPTOS.Item("27").Cap1 / 15 * DiasCalc
                Else
                    tCONCEPTOS.Item("27").Total = (tCONCEPTOS.Item("27").Cap1 / DiasMesAuxiliar) * DiasCalc
                End If
            End If
        End If

        ' Fully taxable. When it is not captured, the existing Total is kept and still added to
        ' PGR1.
        tCONCEPTOS.Item("PGR1").Total += tCONCEPTOS.Item("27").Total
        tCONCEPTOS.Item("27").Exento = 0
        tCONCEPTOS.Item("27").Gravado = tCONCEPTOS.Item("27").Total - tCONCEPTOS.Item("27").Exento
    Catch ex As Exception
        MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
    End Try
End Function


#End Region

#End Region

End Class
