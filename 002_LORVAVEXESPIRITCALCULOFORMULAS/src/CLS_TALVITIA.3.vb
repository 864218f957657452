' Implements the payroll formulas for the Sunday premium, vacation pay, vacation premium,
' productivity award, other earnings and the year-end bonus, each keyed by a concept code in a
' shared concept collection. Every method reads captured amounts (Capturado, Cap1, Cap2, Cap3) and
' worker data, writes Total, Exento and Gravado back into the same collection, and assigns no
' return value. Several methods also add to running totals such as EXEN, PGR1 and PGR2, so each
' must run once per calculation. The vacation premium in p_21_PRIMA_VACACIONAL_PROPORCIONAL_ reads
' the results of concepts 20 and 20A, so those must be computed before it.
Imports ESPIRIT

Partial Public Class CLS_TALVITIA : Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 19 from days in Cap2 or Cap1, preferring Cap2, and splits the result into
    ''' an exempt part, mirrored into EX19, and a taxed part. If the entry has no Cap1, no Cap2 and
    ''' is not flagged captured, nothing is written.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'secuencia de llamadas y datos
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

           
            'determinar si es trabajador eventual, lo hará en el motor de calculo, aqui no

            If oCONCEPTOS("19").Cap1 <> 0 Or oCONCEPTOS("19").Cap2 <> 0 Or oCONCEPTOS("19").Capturado Then
                ' The Cap2 path skips all the exclusions checked further down (worker type,
                ' department, position, Sunday rest day), so a Cap2 entry is always paid.
                If oCONCEPTOS("19").Cap2 <> 0 Then
                    ' For example, Cap2 = 2, SueldoDiario = 500 and PrimaDominical = 0.25 give
                    ' Total = 2 * 500 * 0.25 = 250.
                    oCONCEPTOS("19").Total = oCONCEPTOS("19").Cap2 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    ' The daily exempt amount comes from UMA_Diario or SalarioMinimoDf, depending
                    ' on the concept's Exento_UMA flag, and is capped per day entered.
                    Dim Exento As Double = IIf(oCONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' With a daily exempt amount of 100 and Cap2 = 2 the cap is 200, so a Total of
                    ' 250 gives Exento 200 and Gravado 50. A Total at or under the cap is fully
                    ' exempt and Gravado becomes 0.
                    If oCONCEPTOS("19").Total > (Exento * oCONCEPTOS("19").Cap2) Then
                        oCONCEPTOS("EX19").Total = (Exento * oCONCEPTOS("19").Cap2)
                        oCONCEPTOS("19").Exento = (Exento * oCONCEPTOS("19").Cap2)
                        oCONCEPTOS("19").Gravado = oCONCEPTOS("19").Total - oCONCEPTOS("19").Exento
                    Else
                        oCONCEPTOS("EX19").Total = oCONCEPTOS("19").Total
                        oCONCEPTOS("19").Exento = oCONCEPTOS("19").Total
                        oCONCEPTOS("19").Gravado = oCONCEPTOS("19").Total - oCONCEPTOS("19").Exento
                    End If
                ElseIf oCONCEPTOS("19").Cap1 <> 0 Then
                    ' The excluded keys are found by searching for the trimmed key wrapped in
                    ' commas, so "1" does not match inside "10". The parameter list must begin and
                    ' end with a comma for its first and last keys to match.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & oTRABAJADOR.TipoTrabajador.Trim & ",") Then
                        ' Clearing Capturado and leaving early keeps whatever Total, Exento and
                        ' Gravado the concept already held.
                        oCONCEPTOS("19").Capturado = 0
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & oTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                        oCONCEPTOS("19").Capturado = 0
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & oTRABAJADOR.ClavePuesto.Trim & ",") Then
                        oCONCEPTOS("19").Capturado = 0
                        Exit Function
                    End If
                    ' A worker whose first or second rest day is exactly "DOMINGO" (after
                    ' trimming) receives no Sunday premium through Cap1.
                    If oTRABAJADOR.Descanso1.Trim = "DOMINGO" Or oTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        oCONCEPTOS("19").Capturado = 0
                        Exit Function
                    End If
                    oCONCEPTOS("19").Total = oCONCEPTOS("19").Cap1 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim Exento As Double = IIf(oCONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If oCONCEPTOS("19").Total > (Exento * oCONCEPTOS("19").Cap1) Then
                        oCONCEPTOS("EX19").Total = (Exento * oCONCEPTOS("19").Cap1)
                        oCONCEPTOS("19").Exento = (Exento * oCONCEPTOS("19").Cap1)
                        oCONCEPTOS("19").Gravado = oCONCEPTOS("19").Total - oCONCEPTOS("19").Exento
                    Else
                        oCONCEPTOS("EX19").Total = oCONCEPTOS("19").Total
                        oCONCEPTOS("19").Exento = oCONCEPTOS("19").Total
                        oCONCEPTOS("19").Gravado = oCONCEPTOS("19").Total - oCONCEPTOS("19").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            ' The exception is shown and swallowed, so any values written before the failure stay
            ' in the collection and the calculation goes on.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes vacation pay (concept 20) from captured days or amount, or else from the days in
    ''' DVAC, and marks it as fully taxed.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            'secuencia de llamadas y datos
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oTRABAJADOR = mTRABAJADOR

            oCONCEPTOS = mCONCEPTOS


            'PAGO VACACIONES POR COBRAR
            'TOTALES POR CANTIDAD
            'TOTALES POR MONTO

            If oCONCEPTOS("20").Capturado Then
                If oCONCEPTOS("20").Cap1 <> 0 Then
                    ' Cap1 is read as days and copied to DVAC.Cap1. When Cap1 is 0, Cap2 is taken
                    ' as the amount itself.
                    oCONCEPTOS("20").Total = oCONCEPTOS("20").Cap1 * oTRABAJADOR.SueldoDiario
                    oCONCEPTOS("DVAC").Cap1 = oCONCEPTOS("20").Cap1
                Else
                    oCONCEPTOS("20").Total = oCONCEPTOS("20").Cap2
                End If
            Else
                ' When nothing is captured, DVAC.Total holds the days. For example, 6 days at
                ' SueldoDiario 400 give Total 2400 and Cap1 6. With no positive DVAC total,
                ' concept 20 keeps its previous Total.
                If oCONCEPTOS("DVAC").Total > 0 Then
                    oCONCEPTOS("20").Total = oTRABAJADOR.SueldoDiario * oCONCEPTOS("DVAC").Total
                    oCONCEPTOS("20").Cap1 = oCONCEPTOS("DVAC").Total
                End If
            End If
            ' No exemption applies, so Gravado always equals Total, including when Total was left
            ' untouched.
            oCONCEPTOS("20").Exento = 0
            oCONCEPTOS("20").Gravado = oCONCEPTOS("20").Total - oCONCEPTOS("20").Exento


        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same logic as p_20_VACACIONES_, applied to concept 20F with DVAA in place of DVAC as the
    ''' source and target of days.
    ''' </summary>
    Public Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'secuencia de llamadas y datos
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'PAGO VACACIONES ANTICIPADAS POR COBRAR
            'TOTALES POR CANTIDAD
            'TOTALES POR MONTO

            If oCONCEPTOS("20F").Capturado Then
                If oCONCEPTOS("20F").Cap1 <> 0 Then
                    oCONCEPTOS("20F").Total = oCONCEPTOS("20F").Cap1 * oTRABAJADOR.SueldoDiario
                    oCONCEPTOS("DVAA").Cap1 = oCONCEPTOS("20F").Cap1
                Else
                    oCONCEPTOS("20F").Total = oCONCEPTOS("20F").Cap2
                End If
            Else
                ' When nothing is captured, only a positive DVAA.Total triggers the calculation.
                ' Otherwise 20F keeps its existing Total.
                If oCONCEPTOS("DVAA").Total > 0 Then
                    oCONCEPTOS("20F").Total = oTRABAJADOR.SueldoDiario * oCONCEPTOS("DVAA").Total

                    oCONCEPTOS("20F").Cap1 = oCONCEPTOS("DVAA").Total
                End If
            End If
            oCONCEPTOS("20F").Exento = 0
            oCONCEPTOS("20F").Gravado = oCONCEPTOS("20F").Total - oCONCEPTOS("20F").Exento


        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 20C, either as a captured amount or as the days in SEPVA times the daily
    ''' wage, and marks it as fully taxed.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'secuencia de llamadas y datos
            'PAGO VACACIONES POR COBRAR
            'TOTALES POR CANTIDAD
            'TOTALES POR MONTO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            If oCONCEPTOS("20C").Capturado Then
                ' On a captured entry, Cap1 is taken directly as the amount, not as days, unlike
                ' concepts 20 and 20F.
                oCONCEPTOS("20C").Total = oCONCEPTOS("20C").Cap1
            Else
                ' SEPVA.Total is read as days. For example, 4 days at SueldoDiario 300 give Cap1 4
                ' and Total 1200.
                Dim DIAS_ANIO As Double = oCONCEPTOS("SEPVA").Total
                oCONCEPTOS("20C").Cap1 = DIAS_ANIO
                oCONCEPTOS("20C").Total = DIAS_ANIO * oTRABAJADOR.SueldoDiario
            End If
            oCONCEPTOS("20C").Exento = 0
            oCONCEPTOS("20C").Gravado = oCONCEPTOS("20C").Total - oCONCEPTOS("20C").Exento
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for the vacation premium (concept 21). A captured entry is calculated and split
    ''' here. Otherwise control passes to the variant selected by TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            'secuencia de llamadas y datos
            'PAGO VACACIONES POR COBRAR
            'TOTALES POR CANTIDAD
            'TOTALES POR MONTO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCNANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' The yearly exempt threshold is 15 times the daily UMA or the daily minimum wage. For
            ' example, UMA_Diario 100 gives 1500.
            Dim umbralEXENTO As Double = IIf(oCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            'checar si capturado
            If oCONCEPTOS("21").Capturado Then
                If oCONCEPTOS("21").Cap1 <> 0 Then
                    oCONCEPTOS("21").Total = oCONCEPTOS("21").Cap1 * oTRABAJADOR.SueldoDiario * (oTRABAJADOR.f_pvaca / 100)
                ElseIf oCONCEPTOS("21").Cap2 <> 0 Then
                    oCONCEPTOS("21").Total = oCONCEPTOS("21").Cap2
                Else
                    oCONCEPTOS("21").Total = 0
                End If
                ' Only the part of the yearly threshold not yet used this year is available.
                If oCNANUALES IsNot Nothing AndAlso Not oPERIODO.IsAnioInicio Then
                    ' Exemption already used this year, held in the annual EX21 accumulation,
                    ' reduces the threshold except in the year's first period. For example, 1500 -
                    ' 1200 leaves 300, and a negative result is clamped to 0.
                    umbralEXENTO = Math.Max(umbralEXENTO - oCNANUALES("EX21").AcumuladoAnual, 0)
                End If
                oCONCEPTOS("EX21").Total = 0 'siempre comienza en EXCENTO = 0, ya que se va toda a gravado NO EXENTO
                If oCONCEPTOS("21").Total <> 0 Then
                    ' A Total equal to the threshold takes the else branch, which yields the same
                    ' split: everything exempt and Gravado 0.
                    If umbralEXENTO > oCONCEPTOS("21").Total Then 'si el exento es mayor que la prima, toda entra a exento
                        oCONCEPTOS("EX21").Total = oCONCEPTOS("21").Total
                        oCONCEPTOS("21").Exento = oCONCEPTOS("21").Total
                        oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                    Else 'si el exento es menor que la prima
                        oCONCEPTOS("EX21").Total = umbralEXENTO
                        oCONCEPTOS("21").Exento = umbralEXENTO
                        oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                    End If
                End If
                ' Leaving here means none of the variant methods run for a captured entry.
                Exit Function

            End If
            ' Only "P", "A" and "C" are recognised. Any other value leaves concept 21
            ' uncalculated.
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oCNANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oCNANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oCNANUALES)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional vacation premium: a percentage of the vacation pay already computed in concepts
    ''' 20 and 20A, or a captured value, split against what remains of the yearly exempt threshold.
    ''' It adds the exempt part to EXEN and, when annual totals are given, the taxed part to PGR1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            'secuencia de llamadas y datos
            'PAGO VACACIONES POR COBRAR
            'TOTALES POR CANTIDAD
            'TOTALES POR MONTO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCNANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim umbralEXENTO As Double = IIf(oCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            'checar si capturado
            If oCONCEPTOS("21").Capturado Then
                If oCONCEPTOS("21").Cap1 <> 0 Then
                    oCONCEPTOS("21").Total = oCONCEPTOS("21").Cap1 * oTRABAJADOR.SueldoDiario * (oTRABAJADOR.f_pvaca / 100)
                ElseIf oCONCEPTOS("21").Cap2 <> 0 Then
                    oCONCEPTOS("21").Total = oCONCEPTOS("21").Cap2
                ElseIf oCONCEPTOS("21").Cap3 <> 0 Then
                    ' Cap3 is a percentage applied to the vacation pay of concepts 20 and 20A,
                    ' used only when Cap1 and Cap2 are both 0.
                    oCONCEPTOS("21").Total = (oCONCEPTOS("20").Total + oCONCEPTOS("20A").Total) * (oCONCEPTOS("21").Cap3 / 100)
                Else
                    oCONCEPTOS("21").Total = 0
                End If
            Else
                ' For example, 20.Total = 2400, 20A.Total = 0 and f_pvaca = 25 give Total 600.
                ' Cap1 records the combined vacation days from both concepts.
                oCONCEPTOS("21").Total = (oCONCEPTOS("20").Total + oCONCEPTOS("20A").Total) * (oTRABAJADOR.f_pvaca / 100)
                oCONCEPTOS("21").Cap1 = oCONCEPTOS("20").Cap1 + oCONCEPTOS("20A").Cap1
            End If
            'prima acumulada

            Dim oCONCEPTO As CLS_CONCEPTO
            If mCONCEPTOSANUALES IsNot Nothing Then
                oCONCEPTO = mCONCEPTOSANUALES("EX21")
                'ahora obtiene el exento restante
                Dim exentoRESTANTE As Double
                If oPERIODO.IsAnioInicio Then
                    exentoRESTANTE = umbralEXENTO
                Else
                    ' Comparing the string forms treats values that print identically as equal, so
                    ' a tiny floating-point difference yields exactly 0 instead of a small
                    ' residue.
                    If umbralEXENTO.ToString = oCONCEPTO.AcumuladoAnual.ToString Then
                        exentoRESTANTE = 0
                    Else
                        exentoRESTANTE = umbralEXENTO - oCONCEPTO.AcumuladoAnual
                    End If
                End If
                ' The clamp keeps an exhausted threshold from producing a negative exemption.
                If exentoRESTANTE < 0 Then
                    exentoRESTANTE = 0
                End If
                ' Equality falls to the else branch, which gives the same all-exempt result
                ' because exentoRESTANTE equals Total.
                If exentoRESTANTE > oCONCEPTOS("21").Total Then
                    'exento=all
                    oCONCEPTOS("EX21").Total = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Exento = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                Else
                    If exentoRESTANTE > 0 Then
                        oCONCEPTOS("EX21").Total = exentoRESTANTE
                        ' For example, with 300 remaining and Total 600, EX21 and Exento become
                        ' 300, Gravado becomes 300, and 300 is added to PGR1.
                        oCONCEPTOS("PGR1").Total += oCONCEPTOS("21").Total - exentoRESTANTE
                        oCONCEPTOS("21").Exento = exentoRESTANTE
                        oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                    Else
                        'exento=0
                        oCONCEPTOS("EX21").Total = 0
                        oCONCEPTOS("PGR1").Total += oCONCEPTOS("21").Total
                        oCONCEPTOS("21").Exento = 0
                        oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                    End If

                End If
            Else
                'si no hay acumulados, exento el mas barato
                If umbralEXENTO > oCONCEPTOS("21").Total And oCONCEPTOS("21").Total >= 0 Then
                    ' Without an annual collection the full threshold is used. When Total is
                    ' non-negative and below it, everything is exempt and the PGR1 addition is 0.
                    oCONCEPTOS("EX21").Total = oCONCEPTOS("21").Total
                    oCONCEPTOS("PGR1").Total += oCONCEPTOS("21").Total - oCONCEPTOS("EX21").Total
                    oCONCEPTOS("21").Exento = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                Else
                    ' Otherwise the whole threshold is recorded as exempt.
                    oCONCEPTOS("EX21").Total = umbralEXENTO
                    oCONCEPTOS("21").Exento = umbralEXENTO
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                End If
            End If
            ' EXEN accumulates across concepts, so running this method twice in one calculation
            ' would count the exemption twice.
            oCONCEPTOS("EXEN").Total += oCONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Anniversary vacation premium: pays the premium only in the period or month that contains the
    ''' worker's anniversary. Days and percentage are looked up by worker type and seniority in
    ''' dbTIPOSINTEGRACION, and the result is split against the remaining yearly exemption.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            'secuencia de llamadas y datos
            'PAGO VACACIONES POR COBRAR
            'TOTALES POR CANTIDAD
            'TOTALES POR MONTO           
            Dim oANTIGUEDAD As Double
            Dim oDIASVAC As Integer = 0
            Dim oPvaca As Integer = 0

            Dim exentoRESTANTE As Double
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCNANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim umbralEXENTO As Double = IIf(oCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' A FechaIngreso equal to the default Date value counts as unset, and FechaAlta is
            ' used instead.
            Dim fechaANIVERSARIO As Date = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

            'si el anio actual no es bisiesto y las fechas del periodo ingreso son del 02 de marzo al 29 = del 1 al 28
            'checar los días en 29 y mes en 2 y se lo resta

            If Not oPERIODO.IsBisiesto And fechaANIVERSARIO.Day.ToString = "29" And fechaANIVERSARIO.Month.ToString = "2" Then
                ' In a non-leap period year, a 29 February start date moves to 28 February so that
                ' a valid anniversary date can be built in that year.
                fechaANIVERSARIO = fechaANIVERSARIO.AddDays(-1)
            End If

            'convertir a fecha valida
            Dim fe As String = fechaANIVERSARIO.Day.ToString & "/" & fechaANIVERSARIO.Month.ToString & "/" + oPERIODO.Ejercicio.ToString.Trim
            Dim fecha As Date
            Dim fechaINICIAL As Date
            Dim fechaFINAL As Date
            Dim muestra_prima = False
            ' With "PA" the window is the pay period itself and the premium can be paid in any
            ' period.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                fechaINICIAL = oPERIODO.FechaInicial
                fechaFINAL = oPERIODO.FechaFinal
                muestra_prima = True
            End If
            ' With "IM" or "FM" the window is the whole accumulation month, but the premium is
            ' paid only in that month's first period ("IM") or last period ("FM").
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                fechaINICIAL = "1/" & oPERIODO.MesAcumula & "/" & oPERIODO.Ejercicio
                fechaFINAL = oPERIODO.Dias_Mes & "/" & oPERIODO.MesAcumula & "/" & oPERIODO.Ejercicio
                If oPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then muestra_prima = True
                If oPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then muestra_prima = True
            End If

            ' fe is the anniversary in the period's year, built as day/month/year and converted
            ' implicitly when compared, so it relies on a culture that reads the day first. The
            ' start date must also fall before the window, which rules out someone who started
            ' within it.
            If muestra_prima And fechaANIVERSARIO < fechaINICIAL And fechaINICIAL <= fe And fechaFINAL >= fe Then
                ' Subtracting two months from the period start keeps the current anniversary out
                ' of the count. For example, a start of 15/3/2018 and a period beginning 1/3/2024
                ' give 2118 days to 1/1/2024, 2118 / 365 = 5.80, truncated to 5, plus 1 = 6.
                oANTIGUEDAD = DateDiff(DateInterval.Day, fechaANIVERSARIO, oPERIODO.FechaInicial.AddMonths(-2)) / 365 'para que no tome esta vacaciones  en este periodo
                oANTIGUEDAD = Decimal.Truncate(oANTIGUEDAD)
                oANTIGUEDAD += 1
                Dim DIAS As DataRow()
                ' Single quotes in the worker type are doubled so the Select filter expression
                ' stays valid.
                DIAS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & oANTIGUEDAD & "'")

                ' With no matching row, days and percentage stay 0, so Total becomes 0. The
                ' percentage is held as an Integer, so a fractional value is rounded.
                If DIAS.Length > 0 Then
                    oDIASVAC = DIAS(0)("dias_vacaciones")
                    oPvaca = DIAS(0)("porcentaje_prima")
                End If
                ' For example, 12 days at SueldoDiario 500 with a 25 percent premium give 1500.
                oCONCEPTOS("21").Total = oDIASVAC * oTRABAJADOR.SueldoDiario * (oPvaca / 100)
                oCONCEPTOS("21").Cap1 = oDIASVAC

                'prima acumulada

                Dim oCONCEPTO As CLS_CONCEPTO
                If mCONCEPTOSANUALES IsNot Nothing Then
                    oCONCEPTO = mCONCEPTOSANUALES("EX21")
                    'ahora obtiene el exento restante
                    If oPERIODO.IsAnioInicio Then
                        exentoRESTANTE = umbralEXENTO
                    Else
                        ' The trimmed string forms are compared so that values that print alike
                        ' exhaust the threshold exactly.
                        If umbralEXENTO.ToString.Trim = oCONCEPTO.AcumuladoAnual.ToString.Trim Then
                            exentoRESTANTE = 0
                        Else
                            exentoRESTANTE = umbralEXENTO - oCONCEPTO.AcumuladoAnual
                        End If
                    End If
                    If exentoRESTANTE < 0 Then
                        exentoRESTANTE = 0
                    End If
                    If exentoRESTANTE > oCONCEPTOS("21").Total Then
                        'exento=all
                        oCONCEPTOS("EX21").Total = oCONCEPTOS("21").Total
                        oCONCEPTOS("21").Exento = oCONCEPTOS("21").Total
                        oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                    ElseIf exentoRESTANTE > 0 Then
                        ' Part exempt, part taxed. Unlike the proportional variant, this path with
                        ' annual totals does not add to PGR1.
                        oCONCEPTOS("EX21").Total = exentoRESTANTE
                        oCONCEPTOS("21").Exento = exentoRESTANTE
                        oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                    ElseIf exentoRESTANTE = 0 Then
                        'exento=0
                        oCONCEPTOS("EX21").Total = 0
                        oCONCEPTOS("21").Exento = 0
                        oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                    End If
                Else
                    'si no hay acumulados, exento el mas barato
                    If oCONCEPTOS("21").Total >= umbralEXENTO Then
                        ' Without annual totals, only the excess over the full threshold is added
                        ' to PGR1.
                        oCONCEPTOS("EX21").Total = umbralEXENTO
                        oCONCEPTOS("PGR1").Total += oCONCEPTOS("21").Total - umbralEXENTO
                        oCONCEPTOS("21").Exento = umbralEXENTO
                        oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                    Else
                        oCONCEPTOS("EX21").Total = oCONCEPTOS("21").Total
                        oCONCEPTOS("21").Exento = oCONCEPTOS("21").Total
                        oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                    End If
                End If
            End If
            ' This also runs when no premium is due in the current window, adding whatever
            ' EX21.Total already holds.
            oCONCEPTOS("EXEN").Total += oCONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured vacation premium: Total comes from Cap1 days times the wage times Cap2 percent, or
    ''' from Cap3 as an amount. It is split against the remaining yearly exemption, and the exempt
    ''' part is added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            'secuencia de llamadas y datos
            'PAGO VACACIONES POR COBRAR
            'TOTALES POR CANTIDAD
            'TOTALES POR MONTO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCNANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim umbralEXENTO As Double = IIf(oCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            'checar si capturado
            If oCONCEPTOS("21").Capturado Or oCONCEPTOS("21").Cap3 <> 0 Then
                ' Both Cap1 and Cap2 must be non-zero. For example, 10 days at 400 with 25 percent
                ' give 1000. If neither the flag nor Cap3 is set, Total keeps its prior value.
                If oCONCEPTOS("21").Cap1 <> 0 AndAlso oCONCEPTOS("21").Cap2 <> 0 Then 'si tiene cantidades 
                    oCONCEPTOS("21").Total = oCONCEPTOS("21").Cap1 * oTRABAJADOR.SueldoDiario * (oCONCEPTOS("21").Cap2 / 100)
                Else
                    oCONCEPTOS("21").Total = oCONCEPTOS("21").Cap3  '' <- se corrige pues a veces se capturaba como Total con el importe y se capturaba a cap3
                End If
            End If

            Dim exentoRESTANTE As Double

            If mCONCEPTOSANUALES IsNot Nothing Then
                oCONCEPTO = mCONCEPTOSANUALES("EX21")
                'ahora obtiene el exento restante
                If oPERIODO.IsAnioInicio() Then
                    exentoRESTANTE = umbralEXENTO
                Else
                    ' No string-equality check here: the threshold minus the annual EX21
                    ' accumulation is used directly and clamped to 0 below.
                    exentoRESTANTE = umbralEXENTO - oCONCEPTO.AcumuladoAnual
                End If
                If exentoRESTANTE < 0 Then
                    exentoRESTANTE = 0
                End If
                ' When the remaining exemption does not exceed Total, the remaining amount becomes
                ' the exempt part, which may be 0.
                If exentoRESTANTE > oCONCEPTOS("21").Total Then
                    'exento=all
                    oCONCEPTOS("EX21").Total = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Exento = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                Else
                    oCONCEPTOS("EX21").Total = exentoRESTANTE
                    oCONCEPTOS("21").Exento = exentoRESTANTE
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                End If
            Else
                'si no hay acumulados, exento el mas barato
                If umbralEXENTO > oCONCEPTOS("21").Total And oCONCEPTOS("21").Total >= 0 Then
                    ' Same rule as the proportional variant without annual totals: all exempt when
                    ' Total is non-negative and under the threshold, otherwise the whole
                    ' threshold.
                    oCONCEPTOS("EX21").Total = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Exento = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                Else
                    oCONCEPTOS("EX21").Total = umbralEXENTO
                    oCONCEPTOS("21").Exento = umbralEXENTO
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                End If
            End If
            ' The exempt part is added to the EXEN running total.
            oCONCEPTOS("EXEN").Total += oCONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Productivity award (concept 22): a captured Cap1 is taken as the amount, and the whole
    ''' amount is taxed.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'secuencia de llamadas y datos
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'TOTALES POR CANTIDAD
            'TOTALES POR MONTO
            If oCONCEPTOS("22").Capturado Then
                ' When not captured, the existing Total is kept and only Exento and Gravado are
                ' reset from it.
                oCONCEPTOS("22").Total = oCONCEPTOS("22").Cap1
            End If
            oCONCEPTOS("22").Exento = 0
            oCONCEPTOS("22").Gravado = oCONCEPTOS("22").Total - oCONCEPTOS("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Other earnings (concept 29): a captured Cap1 is the amount, the whole amount is taxed, and a
    ''' non-captured entry keeps its existing Total.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'secuencia de llamadas y datos
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'OTRAS PERCEPCIONES
            'TOTALES POR CANTIDAD
            'TOTALES POR MONTO
            If oCONCEPTOS("29").Capturado Then
                oCONCEPTOS("29").Total = oCONCEPTOS("29").Cap1
            End If
            oCONCEPTOS("29").Exento = 0
            oCONCEPTOS("29").Gravado = oCONCEPTOS("29").Total - oCONCEPTOS("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Year-end bonus (concept 30): computes Total from days or an amount and splits it against a
    ''' yearly exemption of 30 days of UMA or minimum wage less what EX30 has already accumulated
    ''' this year, adding the taxed part to PGR2. It is Overridable, so a derived class can replace
    ''' this rule.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'secuencia de llamadas y datos

            'TOTALES POR CANTIDAD
            'TOTALES POR MONTO
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still read as days, so Total is 0 unless Cap1 was
                ' filled before this call.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' For example, UMA_Diario 100 gives a yearly exemption of 3000.
            Dim t_exento As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' mANUALES is read without a Nothing check and without a start-of-year check, so the
            ' annual EX30 accumulation always reduces the exemption. A Nothing collection raises
            ' an exception that the handler below reports.
            If CStr(t_exento) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                t_exento = 0
            Else
                t_exento = t_exento - mANUALES("EX30").AcumuladoAnual
            End If
            ' A used-up or exceeded exemption becomes 0.
            t_exento = IIf(t_exento <= 0, 0, t_exento)
            ' For example, 15 days at 500 give Total 7500. With 3000 - 1000 = 2000 remaining, EX30
            ' and Exento are 2000, Gravado is 5500, and PGR2 grows by 5500. In the else branch
            ' PGR2 grows by 0.
            If mCONCEPTOS("30").Total > t_exento Then
                mCONCEPTOS("EX30").Total = t_exento
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = t_exento
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


End Class
