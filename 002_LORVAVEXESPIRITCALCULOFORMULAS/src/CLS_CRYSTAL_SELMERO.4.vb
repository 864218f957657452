' Calculates several perception concepts for one worker and period. Results are written into the
' concept collection passed in as Total, Exento and Gravado, and the same collection is shared
' with the class's other formula methods, which the functions' own return values leave unused. For
' the vacation premium (concept 21), p_21_PRIMA_VACACIONAL_ either computes a captured amount
' itself or dispatches, by company key and gPARAMS02.TipoPrimaVacacional, to the proportional,
' anniversary or captured variant. Each variant splits the premium into an exempt part, capped at
' 15 times GetSalarioMinimo_ or at what remains of that cap for the year, and a taxable part,
' posting amounts to EX21, EXEN and PGR1. The remaining perceptions take a captured or existing
' amount and treat it as fully taxable. Concepts such as 20, 20A and the day counts must already
' be filled in before these run.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_ENTIDADES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_CRYSTAL_SELMERO
    Implements I_FORMULARIO

#Region "PERCEPCION "
    'PRIMA VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' When concept 21 was captured, this computes and splits it here against the full 15-day
        ' cap without looking at yearly accumulation. Otherwise it hands the work to one of the
        ' variants below.
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim SalarioMinimoPrima As Double


            ' The cap is fifteen times the daily minimum from GetSalarioMinimo_; for example a
            ' minimum of 200 gives 3000.
            SalarioMinimoPrima = GetSalarioMinimo_(lTRABAJADOR, lPERIODO) * 15  'ASEGURADO "C",CONFIANZA "E"

            If lCONCEPTOS("21").Capturado = True Then
                ' Cap1 takes precedence over Cap2. For example, 12 days at a daily salary of 500
                ' with f_pvaca 25 gives 12 * 500 * 0.25 = 1500.
                If lCONCEPTOS("21").Cap1 <> 0 Then 'Cantidad 1 = Dias de vacaciones, Cantidad 2=Prima vacacional (%1)
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap1 * lTRABAJADOR.SueldoDiario * (lTRABAJADOR.f_pvaca / 100)
                ElseIf lCONCEPTOS("21").Cap2 <> 0 Then 'Cantidad 1 = importe
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap2
                Else
                    lCONCEPTOS("21").Total = 0
                End If

                If lCONCEPTOS("21").Total <> 0 Then
                    ' With a cap of 3000, a total of 1500 is fully exempt and Gravado is 0. A
                    ' total of 4000 takes the Else branch, with 3000 exempt and 1000 taxable.
                    If SalarioMinimoPrima > lCONCEPTOS("21").Total Then
                        lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                        mCONCEPTO = lCONCEPTOS("PGR1")
                        mCONCEPTO.Total += (lCONCEPTOS("21").Total - SalarioMinimoPrima)
                        lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    Else
                        lCONCEPTOS("EX21").Total = SalarioMinimoPrima
                        lCONCEPTOS("21").Exento = SalarioMinimoPrima
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    End If
                End If
            Else
                ' Company 003 uses the anniversary rule only for category C. Other 003 categories
                ' get no calculation here, so concept 21 keeps whatever Total it already had.
                If lTRABAJADOR.ClaveCompania.Trim = "003" And lTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                End If
                ' Any TipoPrimaVacacional other than P, A or C leaves concept 21 uncalculated.
                If lTRABAJADOR.ClaveCompania.Trim <> "003" Then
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
            ' Errors are shown and swallowed, so the collection can be left partly updated and the
            ' caller is not told.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This variant pays the premium as a percentage of concepts 20 and 20A, so both must be
    ''' computed earlier in the run. It then splits the premium against the yearly exempt allowance
    ''' and always posts EX21 into EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim SalarioMinimoPrima As Double
            Dim SMGA As Double


            SalarioMinimoPrima = GetSalarioMinimo_(lTRABAJADOR, lPERIODO) * 15  'ASEGURADO "C",CONFIANZA "E"

            If lCONCEPTOS("21").Capturado = True Then
                If lCONCEPTOS("21").Cap1 <> 0 Then 'Cantidad 1 = Dias de vacaciones, Cantidad 2=Prima vacacional (%1)
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap1 * lTRABAJADOR.SueldoDiario * (lTRABAJADOR.f_pvaca / 100)
                ElseIf lCONCEPTOS("21").Cap2 <> 0 Then 'Cantidad 1 = importe
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap2
                ElseIf lCONCEPTOS("21").Cap3 <> 0 Then
                    ' Cap3 is a percentage of the 20 plus 20A totals; for example (2000 + 500) *
                    ' 25 / 100 = 625.
                    lCONCEPTOS("21").Total = (lCONCEPTOS("20").Total + lCONCEPTOS("20A").Total) * (lCONCEPTOS("21").Cap3 / 100)
                Else
                    lCONCEPTOS("21").Total = 0
                End If
            Else
                ' When nothing was captured, the worker's own percentage applies. Cap1 is filled
                ' with the combined day count of 20 and 20A so the days show on the concept.
                lCONCEPTOS("21").Total = (lCONCEPTOS("20").Total + lCONCEPTOS("20A").Total) * (lTRABAJADOR.f_pvaca / 100)
                lCONCEPTOS("21").Cap1 = lCONCEPTOS("20").Cap1 + lCONCEPTOS("20A").Cap1
            End If

            ' With annual data, the exempt cap becomes what is left of the yearly allowance after
            ' the EX21 accumulated so far. For example, a cap of 3000 with 2000 accumulated leaves
            ' 1000.
            If lCONCEPTOSANUALES IsNot Nothing Then
                mCONCEPTO = lCONCEPTOSANUALES("EX21")
                If lPERIODO.IsAnioInicio = True Then
                    SMGA = SalarioMinimoPrima
                Else
                    ' Equality is tested on the string forms, so a cap and an accumulation that
                    ' print the same leave nothing remaining.
                    If SalarioMinimoPrima.ToString = mCONCEPTO.AcumuladoAnual.ToString Then
                        SMGA = 0
                    Else
                        SMGA = SalarioMinimoPrima - mCONCEPTO.AcumuladoAnual
                    End If
                End If
                ' An accumulation above the cap would make the remainder negative, so it is
                ' floored at zero.
                If SMGA < 0 Then SMGA = 0

                ' With SMGA 1000 and a total of 1500, the Else branch exempts 1000 and sends 500
                ' to PGR1 as taxable.
                If SMGA > lCONCEPTOS("21").Total Then
                    lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                Else
                    If SMGA > 0 Then
                        lCONCEPTOS("EX21").Total = SMGA
                        mCONCEPTO = lCONCEPTOS("PGR1")
                        mCONCEPTO.Total += (lCONCEPTOS("21").Total - SMGA)
                        lCONCEPTOS("21").Exento = SMGA
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    Else
                        ' With no room left, a token 0.01 is recorded as exempt and the rest of
                        ' the total is taxable.
                        lCONCEPTOS("EX21").Total = 0.01
                        lCONCEPTOS("21").Exento = 0.01
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    End If
                End If
            Else
                ' Without annual data, each period is measured against the full cap on its own.
                If SalarioMinimoPrima > lCONCEPTOS("21").Total And lCONCEPTOS("21").Total > 0 Then
                    lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                    mCONCEPTO = lCONCEPTOS("PGR1")
                    mCONCEPTO.Total += (lCONCEPTOS("21").Total - SalarioMinimoPrima)
                    lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                Else
                    lCONCEPTOS("EX21").Total = SalarioMinimoPrima
                    lCONCEPTOS("21").Exento = SalarioMinimoPrima
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                End If
            End If

            ' EXEN collects the EX21 amount chosen by whichever branch ran above.
            mCONCEPTO = lCONCEPTOS("EXEN")
            mCONCEPTO.Total += lCONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This variant pays f_vaca days of salary at the worker's percentage only in the period whose
    ''' window contains the hire anniversary for the fiscal year. The amount is then split against
    ''' the cap the same way as the proportional variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim SalarioMinimoPrima As Double
            Dim SMGA As Double


            Dim fecha1 As Date
            Dim fecha2 As Date
            Dim EntreFechas As Boolean = False
            Dim Anios As Double

            Dim Fec_Ingreso As Date
            Dim txFechaIng As String
            Dim N_Aniver As Integer = 0
            Dim lnPrima As Double

            Dim mTempPrimaVac As Integer = 0
            Dim mTempPorcVac As Integer = 0
            ' Company 003 category S is handed to the proportional variant. The category is
            ' compared without trimming here, unlike the dispatch in p_21_PRIMA_VACACIONAL_.
            If lTRABAJADOR.ClaveCompania.Trim = "003" And lTRABAJADOR.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                Exit Function
            End If

            SalarioMinimoPrima = GetSalarioMinimo_(lTRABAJADOR, lPERIODO) * 15  'ASEGURADO "C",CONFIANZA "E"
            ' An unset FechaIngreso, the default Date, falls back to FechaAlta.
            Fec_Ingreso = IIf(lTRABAJADOR.FechaIngreso = Nothing, lTRABAJADOR.FechaAlta, lTRABAJADOR.FechaIngreso)
            ' A 29 February hire date is moved to the 28th in non-leap periods so the anniversary
            ' string built next is a real date.
            If lPERIODO.IsBisiesto = False And Fec_Ingreso.Day.ToString = "29" And Fec_Ingreso.Month.ToString = "2" Then
                Fec_Ingreso = Fec_Ingreso.AddDays(-1)
            End If

            ' The anniversary is built as day/month/fiscal year and read back with CDate, so the
            ' current culture must parse day first. For example, hired 10/3/2015 with Ejercicio
            ' 2024 gives "10/3/2024".
            txFechaIng = Fec_Ingreso.Day.ToString + "/" + Fec_Ingreso.Month.ToString + "/" + lPERIODO.Ejercicio.ToString.Trim
            ' PA uses the period's own dates and is always eligible. IM and FM use the whole
            ' accumulation month, eligible only in the period that starts or ends that month. Any
            ' other frequency leaves EntreFechas False, and no premium is computed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                fecha1 = lPERIODO.FechaInicial
                fecha2 = lPERIODO.FechaFinal
                EntreFechas = True
            End If
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                fecha1 = CDate("1/" & lPERIODO.MesAcumula & "/" & lPERIODO.Ejercicio)
                fecha2 = CDate(lPERIODO.Dias_Mes & "/" & lPERIODO.MesAcumula & "/" & lPERIODO.Ejercicio)
                If lPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    EntreFechas = True
                End If
                If lPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    EntreFechas = True
                End If
            End If

            ' These are Integer locals, so fractional vacation days or percentages are rounded
            ' when assigned.
            mTempPrimaVac = lTRABAJADOR.f_vaca
            mTempPorcVac = lTRABAJADOR.f_pvaca

            ' The hire date must fall strictly before the window start, and the anniversary must
            ' fall inside the window. For example, a PA period from 1/3/2024 to 15/3/2024 with
            ' hire date 10/3/2015 qualifies, while someone hired inside the window does not.
            If EntreFechas = True And _
                Fec_Ingreso < fecha1 And fecha1 <= CDate(txFechaIng) And fecha2 >= CDate(txFechaIng) Then
                Anios = DateDiff(DateInterval.Day, Fec_Ingreso, CDate(lPERIODO.FechaInicial).AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365

                Anios = Decimal.Truncate(Anios) 'obtener exacto
                Anios += 1
                ' For example, f_vaca 12, daily salary 500 and 25 percent give 12 * 500 * 0.25 =
                ' 1500. Cap1 records the 12 days.
                lCONCEPTOS("21").Total = (mTempPrimaVac * lTRABAJADOR.SueldoDiario * (mTempPorcVac / 100))
                lCONCEPTOS("21").Cap1 = mTempPrimaVac
                If lTRABAJADOR.ClaveCompania.Trim = "009" Then
                    ' For company 009, the annual premium is reduced to a daily amount in Cap3.
                    ' Total is then rebuilt as that daily amount times N_Aniver.
                    lCONCEPTOS("21").Cap3 = lCONCEPTOS("21").Total / 365 'SE OBTIENE LA PRIMA POR DIA ANUAL
                    N_Aniver = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(DateAndTime.Day(Fec_Ingreso).ToString + "/" + Month(Fec_Ingreso).ToString + "/" + CStr(Date.Now.Year))) And lPERIODO.FechaFinal >= CDate(DateAndTime.Day(Fec_Ingreso).ToString + "/" + Month(Fec_Ingreso).ToString + "/" + CStr(Date.Now.Year))
                    lnPrima = lCONCEPTOS("21").Cap3 * N_Aniver
                    lCONCEPTOS("21").Total = lnPrima
                End If

                If lCONCEPTOSANUALES IsNot Nothing Then
                    mCONCEPTO = lCONCEPTOSANUALES("EX21")
                    If lPERIODO.IsAnioInicio = True Then
                        SMGA = SalarioMinimoPrima
                    Else
                        If SalarioMinimoPrima.ToString.Trim = mCONCEPTO.AcumuladoAnual.ToString.Trim Then
                            SMGA = 0
                        Else
                            SMGA = SalarioMinimoPrima - mCONCEPTO.AcumuladoAnual
                        End If
                    End If
                    If SMGA < 0 Then SMGA = 0

                    ' The remaining-allowance logic mirrors the proportional variant. When SMGA is
                    ' exactly 0, a token 0.01 is recorded as exempt.
                    If SMGA > lCONCEPTOS("21").Total Then
                        lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    Else
                        If SMGA > 0 Then
                            lCONCEPTOS("EX21").Total = SMGA
                            lCONCEPTOS("21").Exento = SMGA
                            lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                        Else
                            If SMGA = 0 Then
                                lCONCEPTOS("EX21").Total = 0.01
                                lCONCEPTOS("21").Exento = 0.01
                                lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                            End If
                        End If
                    End If
                Else
                    ' Without annual data, a total of 4000 against a cap of 3000 exempts 3000 and
                    ' adds the 1000 excess to PGR1. A smaller total is fully exempt.
                    If lCONCEPTOS("21").Total > SalarioMinimoPrima Then
                        lCONCEPTOS("EX21").Total = SalarioMinimoPrima
                        mCONCEPTO = lCONCEPTOS("PGR1")
                        mCONCEPTO.Total += (lCONCEPTOS("21").Total - SalarioMinimoPrima)
                        lCONCEPTOS("21").Exento = SalarioMinimoPrima
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    Else
                        lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    End If
                End If
            End If


            ' This runs even when no anniversary fell in the window, adding whatever EX21 already
            ' holds.
            mCONCEPTO = lCONCEPTOS("EXEN")
            mCONCEPTO.Total += lCONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This variant takes the premium from captured amounts only. An uncaptured concept 21 keeps
    ''' its existing Total and still goes through the exempt split.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim SalarioMinimoPrima As Double
            Dim SMGA As Double

            SalarioMinimoPrima = GetSalarioMinimo_(lTRABAJADOR, lPERIODO) * 15  'ASEGURADO "C",CONFIANZA "E"

            If lCONCEPTOS("21").Capturado = True Then
                ' With captured days, Cap2 is overwritten by the worker's f_pvaca, so any
                ' percentage typed into Cap2 is replaced. Without days, Cap3 is taken as the
                ' amount.
                If lCONCEPTOS("21").Cap1 <> 0 Then 'Cantidad 1 = Dias de vacaciones, Cantidad 2=Prima vacacional (%1)
                    lCONCEPTOS("21").Cap2 = lTRABAJADOR.f_pvaca
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap1 * lTRABAJADOR.SueldoDiario * (lCONCEPTOS("21").Cap2 / 100)
                Else 'Cantidad 1 = importe
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap3
                End If
            End If

            If lCONCEPTOSANUALES IsNot Nothing Then
                mCONCEPTO = lCONCEPTOSANUALES("EX21")
                If lPERIODO.IsAnioInicio = True Then
                    SMGA = SalarioMinimoPrima
                Else
                    ' No string comparison is made here; a negative result is floored on the next
                    ' line.
                    SMGA = SalarioMinimoPrima - mCONCEPTO.AcumuladoAnual
                End If
                If SMGA < 0 Then SMGA = 0
                If SMGA > lCONCEPTOS("21").Total Then
                    lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                Else
                    ' When SMGA is 0, the whole total goes to PGR1 with no token exemption. For
                    ' example, a total of 1500 gives EX21 0 and Gravado 1500.
                    lCONCEPTOS("EX21").Total = SMGA
                    mCONCEPTO = lCONCEPTOS("PGR1")
                    mCONCEPTO.Total += (lCONCEPTOS("21").Total - SMGA)
                    lCONCEPTOS("21").Exento = SMGA
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                End If
            Else
                If SalarioMinimoPrima > lCONCEPTOS("21").Total And lCONCEPTOS("21").Total > 0 Then
                    lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                    mCONCEPTO = lCONCEPTOS("PGR1")
                    mCONCEPTO.Total += (lCONCEPTOS("21").Total - SalarioMinimoPrima)
                    lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                Else
                    lCONCEPTOS("EX21").Total = SalarioMinimoPrima
                    lCONCEPTOS("21").Exento = SalarioMinimoPrima
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                End If
            End If

            mCONCEPTO = lCONCEPTOS("EXEN")
            mCONCEPTO.Total += lCONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function
    'PRIMA VACACIONAL EJERCICIO ANTERIOR
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured entry takes its amount from Cap1; otherwise the existing Total is kept. The
        ' whole amount is taxable and added to PGR1.
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("21A").Capturado = True Then
                lCONCEPTOS("21A").Total = lCONCEPTOS("21A").Cap1
            End If
            Dim mCONCEPTO As CLS_CONCEPTO = lCONCEPTOS("PGR1")
            mCONCEPTO.Total += lCONCEPTOS("21A").Total
            lCONCEPTOS("21A").Exento = 0
            lCONCEPTOS("21A").Gravado = lCONCEPTOS("21A").Total - lCONCEPTOS("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " + ex.Message)
        End Try
    End Function
    'PREMIO POR PRODUCTIVIDAD
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first nonzero of Cap1, Cap2 and Cap3 becomes the Total, whether or not the concept
        ' is marked captured. For example, Cap1 0, Cap2 800 and Cap3 300 give 800. If all three
        ' are zero, the previous Total stays. The whole amount is taxable.
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCONCEPTO As CLS_CONCEPTO

            If lCONCEPTOS("22").Cap1 <> 0 Then
                lCONCEPTOS("22").Total = lCONCEPTOS("22").Cap1
            ElseIf lCONCEPTOS("22").Cap2 <> 0 Then
                lCONCEPTOS("22").Total = lCONCEPTOS("22").Cap2
            ElseIf lCONCEPTOS("22").Cap3 <> 0 Then
                lCONCEPTOS("22").Total = lCONCEPTOS("22").Cap3
            End If
            mCONCEPTO = lCONCEPTOS("PGR1")
            mCONCEPTO.Total += lCONCEPTOS("22").Total
            lCONCEPTOS("22").Exento = 0
            lCONCEPTOS("22").Gravado = lCONCEPTOS("22").Total - lCONCEPTOS("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function
    'GRATIFICACION POR JORNALEROS
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured entry takes Cap1 as its amount; otherwise the existing Total stays. The whole
        ' amount is taxable and added to PGR1.
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCONCEPTO As CLS_CONCEPTO

            If lCONCEPTOS("23").Capturado = True Then
                lCONCEPTOS("23").Total = lCONCEPTOS("23").Cap1
            End If
            mCONCEPTO = lCONCEPTOS("PGR1")
            mCONCEPTO.Total += lCONCEPTOS("23").Total
            lCONCEPTOS("23").Exento = 0
            lCONCEPTOS("23").Gravado = lCONCEPTOS("23").Total - lCONCEPTOS("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " + ex.Message)
        End Try
    End Function
    'PAGO EN EXCESO
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The captured amount is stored negated, so a Cap1 of 250 gives a Total and Gravado of
        ' -250. Unlike the other concepts here, it is not added to PGR1.
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("24").Capturado = True Then
                lCONCEPTOS("24").Total = lCONCEPTOS("24").Cap1 * (-1)
            End If
            lCONCEPTOS("24").Exento = 0
            lCONCEPTOS("24").Gravado = lCONCEPTOS("24").Total - lCONCEPTOS("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " + ex.Message)
        End Try
    End Function
    'INCENTIVO
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This uses the same first-nonzero rule as concept 22: Cap1, then Cap2, then Cap3,
        ' regardless of Capturado. The whole amount is taxable.
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCONCEPTO As CLS_CONCEPTO

            If lCONCEPTOS("25").Cap1 <> 0 Then
                lCONCEPTOS("25").Total = lCONCEPTOS("25").Cap1
            ElseIf lCONCEPTOS("25").Cap2 <> 0 Then
                lCONCEPTOS("25").Total = lCONCEPTOS("25").Cap2
            ElseIf lCONCEPTOS("25").Cap3 <> 0 Then
                lCONCEPTOS("25").Total = lCONCEPTOS("25").Cap3
            End If
            mCONCEPTO = lCONCEPTOS("PGR1")
            mCONCEPTO.Total += lCONCEPTOS("25").Total
            lCONCEPTOS("25").Exento = 0
            lCONCEPTOS("25").Gravado = lCONCEPTOS("25").Total - lCONCEPTOS("25").Exento

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " + ex.Message)
        End Try
    End Function

    'AYUDA RENTA
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The captured amount is prorated by the net days in the period. An uncaptured concept
        ' keeps its Total, and all of it is taxable.
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim DiasEnMes As Integer
            Dim DiasDeAyuda As Double

            DiasEnMes = Date.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))
            ' Net days are the DVIG, DVAC, SEPD and DPEND counts minus DIASF, DIASP and DIASS, so
            ' those concepts must already hold day counts. For example, 15 - 2 = 13.
            DiasDeAyuda = lCONCEPTOS("DVIG").Total + _
                          lCONCEPTOS("DVAC").Total + _
                          lCONCEPTOS("SEPD").Total + _
                          lCONCEPTOS("DPEND").Total
            DiasDeAyuda -= lCONCEPTOS("DIASF").Total + _
                          lCONCEPTOS("DIASP").Total + _
                          lCONCEPTOS("DIASS").Total


            If lCONCEPTOS("27").Capturado = True Then
                ' The company 008 check is made before the category check. For example, Cap1 3000
                ' / 30 * 13 days = 1300. Category C divides by 15 instead. Everyone else divides
                ' by the days in the month of the period's start, such as 29 for February 2024.
                If lTRABAJADOR.ClaveCompania.Trim = "008" Then 'SE DIVIDE ENTRE "30"
                    lCONCEPTOS("27").Total = (lCONCEPTOS("27").Cap1 / 30) * DiasDeAyuda
                ElseIf lTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    lCONCEPTOS("27").Total = (lCONCEPTOS("27").Cap1 / 15) * DiasDeAyuda
                Else
                    lCONCEPTOS("27").Total = (lCONCEPTOS("27").Cap1 / DiasEnMes) * DiasDeAyuda
                End If
            End If

            mCONCEPTO = lCONCEPTOS("PGR1")
            mCONCEPTO.Total += lCONCEPTOS("27").Total
            lCONCEPTOS("27").Exento = 0
            lCONCEPTOS("27").Gravado = lCONCEPTOS("27").Total - lCONCEPTOS("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " + ex.Message)
        End Try
    End Function
    'AYUDA GASOLINA
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' A captured entry takes Cap1 as its amount; otherwise the existing Total stays. The whole
        ' amount is taxable and added to PGR1.
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCONCEPTO As CLS_CONCEPTO

            If lCONCEPTOS("27B").Capturado = True Then
                lCONCEPTOS("27B").Total = lCONCEPTOS("27B").Cap1
            End If
            mCONCEPTO = lCONCEPTOS("PGR1")
            mCONCEPTO.Total += lCONCEPTOS("27B").Total
            lCONCEPTOS("27B").Exento = 0
            lCONCEPTOS("27B").Gravado = lCONCEPTOS("27B").Total - lCONCEPTOS("27B").Exento
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " + ex.Message)
        End Try
    End Function
    'AYUDA PARA TRANSPORTE
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This follows the same pattern as concept 27B, except the Total is cleared before the
        ' captured check.
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim mCONCEPTO As CLS_CONCEPTO

            ' Clearing the Total first means an uncaptured period yields 0 here, instead of
            ' carrying a previous amount into PGR1.
            lCONCEPTOS("27D").Total = 0
            If lCONCEPTOS("27D").Capturado = True Then
                lCONCEPTOS("27D").Total = lCONCEPTOS("27D").Cap1
            End If
            mCONCEPTO = lCONCEPTOS("PGR1")
            mCONCEPTO.Total += lCONCEPTOS("27D").Total
            lCONCEPTOS("27D").Exento = 0
            lCONCEPTOS("27D").Gravado = lCONCEPTOS("27D").Total - lCONCEPTOS("27D").Exento

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " + ex.Message)
        End Try
    End Function

#End Region

End Class
