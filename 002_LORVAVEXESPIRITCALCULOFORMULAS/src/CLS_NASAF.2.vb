' Computes payroll concepts for one worker and period, each stored under a text key in a shared
' concept collection. A method reads the captured inputs of its concept (Cap1 to Cap3 and
' Capturado) and sets Total. It splits Total into exempt and taxable parts, using daily bases from
' gPARAMS02, and usually copies the exempt part into a mirror concept whose key starts with EX.
' Several methods add into the running totals PGR1 and EXEN in the same collection, so those build
' up across calls. Some concepts read the results of others (DVAC for 20; 20 and 20A for
' proportional 21), so call order matters, and the concept 21 entry point hands off to one of
' three variants that also use annual accumulations.
Imports Procnasa.v5._2._3._0
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Minetra.v5._2._3._0
Imports System.Windows.Forms
Imports System.Data

Partial Public Class CLS_NASAF
    Implements I_FORMULARIO

#Region "METODOS DE DETERMINACION DE LOS CONCEPTOS"
    ''' <summary>
    ''' Computes concept 17 as double pay: Cap1 days times daily salary times two, plus the flat
    ''' amount in Cap2, then splits it into exempt and taxable parts. Like every method here, it
    ''' writes only into the concept collection and returns Nothing. An exception is shown in a
    ''' message box and swallowed, so any fields written before the failure stay changed.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' The daily base for the exemption cap is the UMA when the concept's AplicaUma
                    ' text is exactly "SI", otherwise the minimum wage. IIf evaluates both
                    ' arguments either way.
                    Dim lUMA As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Example: Cap1 = 1, SueldoDiario = 500, Cap2 = 0 gives 1 * 500 * 2 + 0 =
                    ' 1000.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2

                    ' The whole amount, before any exemption, is added to PGR1, which keeps
                    ' building up across calls rather than being set here.
                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0

                    ' Half of the total is exempt, capped at five daily bases when Cap1 is below 2
                    ' and at ten otherwise. With the 1000 above, Cap1 = 1 and a base of 100: half
                    ' is 500, which is not above 5 * 100 = 500, so 500 is exempt and 500 taxable.
                    ' With a base of 80 the cap of 400 applies and the taxable part becomes 600.
                    If .Item("17").Cap1 < 2 Then

                        If .Item("17").Total / 2 > lUMA * 5 Then
                            .Item("17").Exento = lUMA * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else

                        If .Item("17").Total / 2 > lUMA * 10 Then
                            .Item("17").Exento = lUMA * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If

                    ' EX17 mirrors the exempt part as its own total, overwritten rather than added
                    ' to.
                    .Item("EX17").Total = .Item("17").Exento

                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same calculation as concept 17, applied to concept 18: double pay plus Cap2, the full amount
    ''' into PGR1, and half exempt up to five or ten daily bases depending on whether Cap1 is below
    ''' 2. EX18 mirrors the exempt part.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim lUMA As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2

                    .Item("PGR1").Total += .Item("18").Total

                    .Item("18").Exento = 0

                    If .Item("18").Cap1 < 2 Then

                        If .Item("18").Total / 2 > lUMA * 5 Then
                            .Item("18").Exento = lUMA * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else

                        If .Item("18").Total / 2 > lUMA * 10 Then
                            .Item("18").Exento = lUMA * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If

                    .Item("EX18").Total = .Item("18").Exento

                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 19 as a day count times daily salary times the PrimaDominical factor,
    ''' exempting up to one daily base per counted day. Nothing happens unless Cap1, Cap2 or
    ''' Capturado is set, and even with Capturado set, no branch runs when both counts are zero.
    ''' Unlike 17, 18, 20 and 22, this method does not add to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then

                            ' Cap2 takes priority over Cap1 and bypasses the exclusion checks
                            ' below, so a count entered in Cap2 is paid even for workers those
                            ' checks would exclude.
                            If .Item("19").Cap2 <> 0 Then

                                ' Example: Cap2 = 2, SueldoDiario = 500, PrimaDominical = 0.25
                                ' gives 250. With a base of 100 the cap is 200, so 200 is exempt
                                ' and 50 taxable.
                                .Item("19").Total = .Item("19").Cap2 * (mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical

                                ' Here the base is chosen by the Boolean Exento_UMA flag, not by
                                ' the "SI" text test used in 17 and 18.
                                Dim lUMA As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                If .Item("19").Total > lUMA * .Item("19").Cap2 Then
                                    .Item("EX19").Total = lUMA * .Item("19").Cap2

                                    .Item("19").Exento = lUMA * .Item("19").Cap2

                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total

                                    .Item("19").Exento = .Item("19").Total

                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If

                            ElseIf .Item("19").Cap1 <> 0 Then

                                ' Each exclusion list is searched for the code wrapped in commas,
                                ' so a match needs a comma before and after every entry, including
                                ' the first and last. A match clears Capturado and leaves the
                                ' method with Total, Exento and EX19 untouched.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                ' Workers whose first or second rest day is Sunday are excluded
                                ' the same way. The test is an exact match on uppercase "DOMINGO"
                                ' after trimming.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                ' Same formula and per-day cap as the Cap2 branch, now driven by
                                ' Cap1.
                                .Item("19").Total = .Item("19").Cap1 * (mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical

                                Dim lUMA As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                If .Item("19").Total > lUMA * .Item("19").Cap1 Then
                                    .Item("EX19").Total = lUMA * .Item("19").Cap1

                                    .Item("19").Exento = lUMA * .Item("19").Cap1

                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total

                                    .Item("19").Exento = .Item("19").Total

                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If

                        End If


                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 20. When captured, it pays Cap1 days times daily salary, or the Cap2 amount
    ''' when Cap1 is zero. Otherwise the day count comes from DVAC's total, so DVAC has to be filled
    ''' before this runs. In both cases the day count is copied to the other concept (DVAC.Cap1 or
    ''' 20.Cap1).
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    '======================================================================================================
                    'ESO SIGNIFICA QUE LAS VACACIONES SON CAPTURADAS
                    '======================================================================================================
                    If .Item("20").Capturado = True Then

                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        '======================================================================================================

                        If .Item("DVAC").Total > 0 Then
                            ' When not captured and DVAC's total is zero or negative, Total keeps
                            ' whatever value it already held, and that value is still added to
                            ' PGR1 below.
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    .Item("PGR1").Total += .Item("20").Total

                    ' Concept 20 has no exemption: Exento is always zero, so Gravado equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 21. When captured, Cap1 is a day count paid at the worker's f_pvaca
    ''' percentage of daily salary, else Cap2 is a direct amount, else the total is zero; the exempt
    ''' part is capped at 15 daily bases. When not captured, the work goes to the variant chosen by
    ''' TipoPrimaVacacional, and any value other than P, A or C leaves concept 21 unchanged.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR

                With mPERIODO
                    With mCONCEPTOS

                        ' lUMA already holds the yearly cap of 15 daily bases, e.g. 1500 with a
                        ' daily base of 100.
                        Dim lUMA As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        If .Item("21").Capturado = True Then

                            If .Item("21").Cap1 <> 0 Then '--> Dias
                                ' Example: Cap1 = 6, SueldoDiario = 500, f_pvaca = 25 gives 6 *
                                ' 500 * 0.25 = 750.
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0 Then '---> Porcentaje
                                .Item("21").Total = .Item("21").Cap2
                            Else '---> Importe
                                .Item("21").Total = 0
                            End If


                            ' EX21 is reset so that a zero total leaves no exemption. In that case
                            ' Exento and Gravado are not written at all.
                            .Item("EX21").Total = 0

                            If .Item("21").Total <> 0 Then
                                ' Below the cap the whole amount is exempt; at or above it,
                                ' exactly lUMA is exempt and the rest is taxable. With a cap of
                                ' 1500, a total of 750 is fully exempt, and 2000 splits into 1500
                                ' exempt and 500 taxable. This captured path does not add to EXEN,
                                ' while the three variants do.
                                If lUMA > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total

                                    .Item("PGR1").Total += .Item("21").Total - lUMA

                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = lUMA

                                    .Item("21").Exento = lUMA
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                            '==============================================================================
                        Else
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
    ''' <summary>
    ''' Proportional variant. When not captured, the premium is the f_pvaca percentage of the
    ''' amounts already computed for concepts 20 and 20A, so those must be calculated first. When
    ''' annual totals are given, the exempt part is limited to what remains of the yearly cap after
    ''' the EX21 exemptions already accumulated this year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR

                With mPERIODO
                    With mCONCEPTOS

                        Dim lUMA As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        '======================================================================================================
                        'ESO SIGNIFICA QUE LAS VACACIONES SON CAPTURADAS
                        '======================================================================================================
                        If .Item("21").Capturado = True Then

                            If .Item("21").Cap1 <> 0 Then '--> Dias
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0 Then  '---> Porcentaje
                                .Item("21").Total = .Item("21").Cap2
                            ' Cap3 is a percentage of 20 plus 20A: totals of 3000 and 0 with Cap3
                            ' = 25 give 750.
                            ElseIf .Item("21").Cap3 <> 0 Then  '---> % de la 20+20A
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If

                        Else

                            ' Example: 20 = 3000, 20A = 0, f_pvaca = 25 gives 750. Cap1 then
                            ' records the combined day counts of 20 and 20A.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)

                            .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1

                        End If
                        '======================================================================================================

                        If Not mCONCEPTOSANUALES Is Nothing Then


                            ' Inside this block the leading dot refers to the annual EX21, so
                            ' current-period concepts are reached through mCONCEPTOS explicitly.
                            With mCONCEPTOSANUALES.Item("EX21")

                                Dim lAcumuladoPrimaVacacional As Double

                                ' At the start of the year the full cap is available, whatever was
                                ' accumulated before. Otherwise the remaining cap is the yearly
                                ' cap minus the annual accumulated EX21; the two are compared as
                                ' text, and equal values give zero.
                                If mPERIODO.IsAnioInicio Then
                                    lAcumuladoPrimaVacacional = lUMA
                                Else
                                    If lUMA.ToString = .AcumuladoAnual.ToString Then
                                        lAcumuladoPrimaVacacional = 0
                                    Else
                                        lAcumuladoPrimaVacacional = lUMA - .AcumuladoAnual
                                    End If
                                End If

                                ' An accumulation above the cap is clamped to zero remaining.
                                If lAcumuladoPrimaVacacional < 0 Then lAcumuladoPrimaVacacional = 0

                                ' Example: cap 1500 and accumulated 1200 leave 300. A total of 750
                                ' then gives 300 exempt and 450 taxable, while a total of 200 is
                                ' fully exempt. With nothing remaining, the whole total is
                                ' taxable.
                                If lAcumuladoPrimaVacacional > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total

                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                ElseIf (lAcumuladoPrimaVacacional > 0) Then
                                    mCONCEPTOS.Item("EX21").Total = lAcumuladoPrimaVacacional

                                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - lAcumuladoPrimaVacacional

                                    mCONCEPTOS.Item("21").Exento = lAcumuladoPrimaVacacional

                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If

                            End With


                        Else

                            ' Without annual totals, the cap applies to this period alone, as in
                            ' the captured path of p_21_PRIMA_VACACIONAL_.
                            If lUMA > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total

                                .Item("PGR1").Total += .Item("21").Total - lUMA

                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = lUMA

                                .Item("21").Exento = lUMA
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If


                        ' The period's exemption is added to the running EXEN total.
                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary variant: pays the premium only in the period, or the month, depending on
    ''' Frecuencia_PrimaVac, that contains the worker's hiring anniversary in the period's year. The
    ''' days and percentage come from the integration table row that matches the worker type and
    ''' years of service. The exempt part follows the same remaining-yearly-cap rule as the
    ''' proportional variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim lrows() As DataRow

        ' Both start at zero, so when no table row matches, the premium computes to zero.
        Dim lNumDiasVac As Integer = 0
        Dim lPorcentajePrima As Integer = 0
        Dim lUMA As Double


        Try
            With mTRABAJADOR

                With mPERIODO

                    With mCONCEPTOS

                        ' Holds the years-of-service count used as the table key, despite its
                        ' name.
                        Dim lFechaAniversario As Double

                        '-----------------------------
                        Dim lFechaAltaTrabajador As Date

                        Dim lFechaComparacion As String
                        Dim lFechaPago As Date
                        Dim lFechaCorte As Date
                        Dim lImprimir As Boolean = False

                        lUMA = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        ' FechaIngreso is used unless it holds the default Date value, in which
                        ' case FechaAlta is used.
                        lFechaAltaTrabajador = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                        ' In a non-leap period year, a 29 February hire date moves back one day,
                        ' so the anniversary text below names a day that exists.
                        If Not mPERIODO.IsBisiesto Then
                            If lFechaAltaTrabajador.Day.ToString = "29" And lFechaAltaTrabajador.Month.ToString = "2" Then
                                lFechaAltaTrabajador = lFechaAltaTrabajador.AddDays(-1)
                            End If
                        End If

                        ' The anniversary as day/month/year text. It is converted to a Date in the
                        ' comparisons below, so the day-first order depends on the current culture
                        ' reading it that way.
                        lFechaComparacion = lFechaAltaTrabajador.Day.ToString & "/" & lFechaAltaTrabajador.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim


                        '=================================================================================================
                        'PRIMA_VACACIONAL_ANIVERSARIO  PA=Periodo Anterior  IM=Inicio Mes FM=Fin de mes
                        '=================================================================================================

                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                            ' PA: the window is the period itself, and payment is always allowed.
                            lFechaPago = mPERIODO.FechaInicial
                            lFechaCorte = mPERIODO.FechaFinal
                            lImprimir = True
                        End If

                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            ' IM and FM: the window is the whole accumulation month, from day 1 to
                            ' Dias_Mes. Payment is allowed only in the first period of the month
                            ' for IM, or the last for FM. With any other frequency lImprimir stays
                            ' False and nothing is computed, though EXEN still receives EX21's
                            ' current total at the end.
                            lFechaPago = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                            lFechaCorte = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                            If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then lImprimir = True
                            If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then lImprimir = True
                        End If
                        '-----------------------------

                        If lImprimir And lFechaAltaTrabajador < lFechaPago And lFechaPago <= lFechaComparacion And lFechaCorte >= lFechaComparacion Then

                            ' Counts the days from hire to two months before the period start,
                            ' divides by 365, truncates and adds one. Example: 1000 days gives
                            ' 2.74, truncated to 2, so the table is looked up for seniority 3.
                            lFechaAniversario = DateDiff(DateInterval.Day, lFechaAltaTrabajador, mPERIODO.FechaInicial.AddMonths(-2)) / 365

                            lFechaAniversario = Decimal.Truncate(lFechaAniversario)
                            lFechaAniversario += 1

                            ' The seniority goes into the filter as text, so a whole-number Double
                            ' such as 3 becomes '3'.
                            lrows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lFechaAniversario & "'")

                            If lrows.Length > 0 Then
                                lNumDiasVac = lrows(0)("dias_vacaciones")
                                lPorcentajePrima = lrows(0)("porcentaje_prima")
                            End If

                            ' Example: 12 days, salary 500 and 25 percent give 12 * 500 * 0.25 =
                            ' 1500. Cap1 records the day count.
                            .Item("21").Total = (lNumDiasVac) * mTRABAJADOR.SueldoDiario * (lPorcentajePrima / 100)
                            .Item("21").Cap1 = lNumDiasVac

                            If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                .Item("21").Cap3 = .Item("21").Total / 365

                                Dim lAniversario As Date = New Date(mPERIODO.Ejercicio, lFechaAltaTrabajador.Month, lFechaAltaTrabajador.Day)
                                Dim lDias As Integer = Math.Min(DateDiff(DateInterval.Day, New Date(2014, 1, 16), lAniversario), 365) And (mPERIODO.FechaFinal >= lAniversario)
                                .Item("21").Total = .Item("21").Cap3 * lDias

                            End If

                            '=================================================================================================

                            If Not mCONCEPTOSANUALES Is Nothing Then


                                ' Same remaining-cap logic as the proportional variant. After
                                ' clamping, a zero remainder leaves nothing exempt, and this
                                ' branch adds nothing to PGR1.
                                With mCONCEPTOSANUALES.Item("EX21")

                                    Dim lAcumuladoPrimaVacacional As Double

                                    If mPERIODO.IsAnioInicio Then
                                        lAcumuladoPrimaVacacional = lUMA
                                    Else
                                        If lUMA.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                            lAcumuladoPrimaVacacional = 0
                                        Else
                                            lAcumuladoPrimaVacacional = lUMA - .AcumuladoAnual
                                        End If
                                    End If

                                    If lAcumuladoPrimaVacacional < 0 Then lAcumuladoPrimaVacacional = 0

                                    If lAcumuladoPrimaVacacional > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total

                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    ElseIf (lAcumuladoPrimaVacacional > 0) Then
                                        mCONCEPTOS.Item("EX21").Total = lAcumuladoPrimaVacacional

                                        mCONCEPTOS.Item("21").Exento = lAcumuladoPrimaVacacional

                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    ElseIf (lAcumuladoPrimaVacacional = 0) Then
                                        mCONCEPTOS.Item("EX21").Total = 0
                                        mCONCEPTOS.Item("21").Exento = 0

                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If

                                End With

                            Else

                                ' Without annual totals, an amount below the cap is fully exempt.
                                ' Otherwise lUMA is exempt and the excess is also added to PGR1:
                                ' 2000 against a cap of 1500 adds 500.
                                If lUMA > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total

                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = lUMA

                                    .Item("PGR1").Total += .Item("21").Total - lUMA

                                    .Item("21").Exento = lUMA
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                            '--------------------------------------------------------

                        End If

                        ' Runs even when no anniversary fell in the window; EX21 then keeps
                        ' whatever total it already had.
                        .Item("EXEN").Total += .Item("EX21").Total

                    End With

                End With


            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured variant. Concept 21 is computed when Capturado is set or Cap3 holds an amount: days
    ''' times salary times percentage when both Cap1 and Cap2 are given, otherwise Cap3 as a direct
    ''' amount. When neither condition holds, Total keeps its previous value. The exemption follows
    ''' the remaining-yearly-cap rule of the other variants.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR

                With mPERIODO
                    With mCONCEPTOS

                        Dim lUMA As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then

                            If (.Item("21").Cap1 <> 0) AndAlso (.Item("21").Cap2 <> 0) Then
                                ' Example: Cap1 = 6 days, Cap2 = 25 percent and salary 500 give
                                ' 750.
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            Else
                                '---> Importe
                                .Item("21").Total = .Item("21").Cap3
                            End If

                        End If

                        If Not mCONCEPTOSANUALES Is Nothing Then

                            With mCONCEPTOSANUALES.Item("EX21")

                                Dim lAcumuladoPrimaVacacional As Double

                                If mPERIODO.IsAnioInicio Then
                                    lAcumuladoPrimaVacacional = lUMA
                                Else
                                    ' This variant subtracts the accumulation directly, with no
                                    ' text comparison.
                                    lAcumuladoPrimaVacacional = lUMA - .AcumuladoAnual
                                End If

                                If lAcumuladoPrimaVacacional < 0 Then lAcumuladoPrimaVacacional = 0

                                ' When the remaining cap does not exceed the total, the remaining
                                ' amount is exempt, and the excess becomes Gravado and is also
                                ' added to PGR1. Example: 300 remaining against 750 gives 300
                                ' exempt and 450 taxable, and adds 450 to PGR1. With nothing
                                ' remaining, the whole total is taxable and added to PGR1.
                                If lAcumuladoPrimaVacacional > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total

                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = lAcumuladoPrimaVacacional

                                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - lAcumuladoPrimaVacacional

                                    mCONCEPTOS.Item("21").Exento = lAcumuladoPrimaVacacional

                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If

                            End With

                        Else

                            If lUMA > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total

                                .Item("PGR1").Total += .Item("21").Total - lUMA

                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = lUMA

                                .Item("21").Exento = lUMA
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 22 from the first nonzero of Cap1, Cap2 and Cap3, each taken as an amount.
    ''' When all three are zero, Total keeps its prior value. The amount goes fully into PGR1 and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                '------------------------------------
                .Item("PGR1").Total += .Item("22").Total
                '------------------------------------

                .Item("22").Exento = 0

                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region


End Class
