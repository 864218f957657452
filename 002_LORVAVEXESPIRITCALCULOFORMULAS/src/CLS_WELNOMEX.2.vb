' Computes one worker's earnings concepts for a pay period. Each method reads the captured inputs
' (Cap1, Cap2, Cap3 and the Capturado flag) of its concept in the shared CLS_COLLECTION_CONCEPTOS
' and writes that concept's Total, Exento and Gravado. Methods also add to the running totals
' "PGR1" and, where part of the amount is capped, "EXEN", so these totals build up across the
' calls. Some concepts feed others: "20" and "20A" pass day counts through "DVAC", and the
' proportional "21" reads the results of "20" and "20A", so those must run first. Each method
' catches its own exceptions and shows them in a message box, so an error leaves the totals partly
' updated.
Partial Public Class CLS_WELNOMEX
    Implements I_FORMULARIO

#Region "PERCEPCIONES"


    ''' <summary>
    ''' Cap1 is the taxable amount and Cap2 the exempt one. For example, Cap1 300 and Cap2 200 give
    ''' Total 500, PGR1 +300, EXEN +200, Gravado 300 and Exento 200. The nonzero checks only skip
    ''' zeros, so the result equals a direct copy.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS

        Dim ldExcede As Double
        Dim ldExento As Double

        Try
            c = mCONCEPTOS
            If c("14").Cap1 <> 0 Then ldExcede = c("14").Cap1
            If c("14").Cap2 <> 0 Then ldExento = c("14").Cap2
            c("14").Total = ldExcede + ldExento
            c("PGR1").Total += ldExcede
            c("EXEN").Total += ldExento
            c("14").Exento = ldExento
            c("14").Gravado = ldExcede

        Catch ex As Exception
            ' Like the other handlers here, this only reports the error. Totals already added to
            ' PGR1 or EXEN before the failure stay added.
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 days at twice SueldoDiario, so 3 days at 400 gives 2400. When Capturado is set
    ''' and Cap1 is zero, the explicit zero matches what the formula would give. The whole amount is
    ''' taxable and goes to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS

        Try
            c = mCONCEPTOS
            If c("15").Capturado Then
                If c("15").Cap1 <> 0 Then
                    c("15").Total = c("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    c("15").Total = 0

                End If
            Else
                c("15").Total = c("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            c("PGR1").Total += c("15").Total
            c("15").Exento = 0
            c("15").Gravado = c("15").Total - c("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 days at SueldoDiario plus the fixed amount Cap2. For example, 2 days at 400 plus 150
    ''' gives 950. All of it is taxable.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim oTrab As CLS_TRABAJADORc
        Try
            oTrab = mTRABAJADOR
            c = mCONCEPTOS
            c("16").Total = c("16").Cap1 * oTrab.SueldoDiario + c("16").Cap2
            c("PGR1").Total += c("16").Total
            c("16").Exento = 0
            c("16").Gravado = c("16").Total - c("16").Exento
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The captured amount Cap1 becomes Total unchanged and is fully taxable.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim oTrab As CLS_TRABAJADORc
        Try

            oTrab = mTRABAJADOR
            c = mCONCEPTOS

            c("16A").Total = c("16A").Cap1
            c("PGR1").Total += c("16A").Total
            c("16A").Exento = 0
            c("16A").Gravado = c("16A").Total - c("16A").Exento
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as p_16A_EVENTOS_: Cap1 is the Total, all of it goes to PGR1, and Exento is zero.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim oTrab As CLS_TRABAJADORc
        Try

            oTrab = mTRABAJADOR
            c = mCONCEPTOS
            c("16B").Total = c("16B").Cap1
            c("PGR1").Total += c("16B").Total
            c("16B").Exento = 0
            c("16B").Gravado = c("16B").Total - c("16B").Exento
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1 days at double SueldoDiario plus Cap2. PGR1 receives the full Total, and
    ''' nothing is added to EXEN.
    ''' </summary>
    Public Function p_17_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim dSM As Double
        Dim oPer As CLS_PERIODO
        Dim oTrab As CLS_TRABAJADORc

        Try
            oTrab = mTRABAJADOR
            c = mCONCEPTOS
            oPer = mPERIODO
            dSM = GetSalarioMinimo_(oTrab, oPer)

            c("17").Total = c("17").Cap1 * oTrab.SueldoDiario * 2 + c("17").Cap2
            c("PGR1").Total += c("17").Total
            c("17").Exento = 0
            ' The threshold depends on the day count: below 2 days it is 5 times dSM, otherwise 10
            ' times. Exento takes the threshold only when half the Total exceeds it and otherwise
            ' stays 0. For example, with dSM 100 and Cap1 1, a Total of 1200 gives Exento 500,
            ' while a Total of 1000 (half is 500, not above 500) gives 0.
            If c("17").Cap1 < 2 Then
                If c("17").Total / 2 > dSM * 5 Then
                    c("17").Exento = dSM * 5
                End If
            Else
                If c("17").Total / 2 > dSM * 10 Then
                    c("17").Exento = dSM * 10
                End If
            End If
            c("17").Gravado = c("17").Total - c("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap2 days take priority over Cap1 days. Total is days × SueldoDiario ×
    ''' gPARAMS02.PrimaDominical, and the exempt part is capped at dSM per day. For example, 2 days
    ''' at 400 with factor 0.25 give 200; with dSM 80 the cap is 160, so EX19 and Exento are 160,
    ''' and PGR1 and Gravado get 40.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim dSM As Double
        Dim oPer As CLS_PERIODO
        Dim oTrab As CLS_TRABAJADORc

        Try
            oTrab = mTRABAJADOR
            oPer = mPERIODO
            c = mCONCEPTOS
            If c("19").Cap1 <> 0 Or c("19").Cap2 <> 0 Or c("19").Capturado Then
                If c("19").Cap2 <> 0 Then
                    c("19").Total = c("19").Cap2 * oTrab.SueldoDiario * gPARAMS02.PrimaDominical
                    dSM = GetSalarioMinimo_(oTrab, oPer)
                    If c("19").Total > dSM * c("19").Cap2 Then
                        c("EX19").Total = dSM * c("19").Cap2
                        c("PGR1").Total += (c("19").Total - (dSM * c("19").Cap2))
                        c("19").Exento = dSM * c("19").Cap2
                        c("19").Gravado = c("19").Total - (c("19").Exento)
                    Else
                        c("EX19").Total = c("19").Total
                        c("19").Exento = c("19").Total
                        c("19").Gravado = c("19").Total - c("19").Exento
                    End If
                Else
                    If c("19").Cap1 <> 0 Then
                        ' InStr tests whether the worker's type, department or post appears
                        ' anywhere inside the configured string, so a key that is part of a longer
                        ' listed key also excludes the worker. An exclusion leaves the method
                        ' before the EXEN step, and these lists apply only on the Cap1 path.
                        If (InStr(gPARAMS02.NoPagaPrimaDominicalTT, oTrab.TipoTrabajador.Trim) <> 0) Then Exit Function
                        If (InStr(gPARAMS02.NoPagaPrimaDominicalDepto, oTrab.ClaveDepartamento.Trim) <> 0) Then Exit Function
                        If (InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, oTrab.ClavePuesto.Trim) <> 0) Then Exit Function
                        c("19").Total = c("19").Cap1 * oTrab.SueldoDiario * gPARAMS02.PrimaDominical
                        dSM = GetSalarioMinimo_(oTrab, oPer)
                        If c("19").Total > dSM * c("19").Cap1 Then
                            c("EX19").Total = dSM * c("19").Cap1
                            c("PGR1").Total += (c("19").Total - (dSM * c("19").Cap1))
                            c("19").Exento = dSM * c("19").Cap1
                            c("19").Gravado = c("19").Total - (c("19").Exento)
                        Else
                            c("EX19").Total = c("19").Total
                            c("19").Exento = c("19").Total
                            c("19").Gravado = c("19").Total - c("19").Exento
                        End If
                    End If
                End If
            End If
            ' EX19 is added even when no branch above ran, so whatever EX19 already held reaches
            ' EXEN.
            c("EXEN").Total += c("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Same computation as the Cap1 path of p_19_PRIMA_DOMINICAL_, but without the Cap2 path and
    ''' without the exclusion lists. If only Capturado is set and Cap1 is zero, nothing is computed.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_NORMAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim dSM As Double
        Dim oPer As CLS_PERIODO
        Dim oTrab As CLS_TRABAJADORc

        Try
            oTrab = mTRABAJADOR
            oPer = mPERIODO
            c = mCONCEPTOS
            If c("19").Cap1 <> 0 Or c("19").Capturado Then
                If c("19").Cap1 <> 0 Then

                    c("19").Total = c("19").Cap1 * oTrab.SueldoDiario * gPARAMS02.PrimaDominical
                    dSM = GetSalarioMinimo_(oTrab, oPer)
                    If c("19").Total > dSM * c("19").Cap1 Then
                        c("EX19").Total = dSM * c("19").Cap1
                        c("PGR1").Total += (c("19").Total - (dSM * c("19").Cap1))
                        c("19").Exento = dSM * c("19").Cap1
                        c("19").Gravado = c("19").Total - (c("19").Exento)
                    Else
                        c("EX19").Total = c("19").Total
                        c("19").Exento = c("19").Total
                        c("19").Gravado = c("19").Total - c("19").Exento
                    End If

                End If
            End If
            c("EXEN").Total += c("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_NORMAL_: " & ex.Message)
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Day sources are tried in order Cap1, Cap2, Cap3, then DVAC.Total, and the first nonzero one
    ''' wins. For example, with no captures and DVAC.Total 6 at SueldoDiario 400, Total is 2400 and
    ''' Cap1 becomes 6. Writing Cap1 there lets the proportional premium sum the days.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim oTrab As CLS_TRABAJADORc
        Try

            oTrab = mTRABAJADOR
            c = mCONCEPTOS
            If c("20").Cap1 <> 0 Then
                c("20").Total = c("20").Cap1 * oTrab.SueldoDiario
                ' Only the Cap1 path sends the days back to DVAC.Cap1.
                c("DVAC").Cap1 = c("20").Cap1
            ElseIf c("20").Cap2 <> 0 Then
                c("20").Total = c("20").Cap2 * mTRABAJADOR.SueldoDiario
            ElseIf c("20").Cap3 <> 0 Then
                c("20").Total = c("20").Cap3 * mTRABAJADOR.SueldoDiario
            ElseIf c("DVAC").Total > 0 Then
                c("20").Total = oTrab.SueldoDiario * c("DVAC").Total
                c("20").Cap1 = c("DVAC").Total
            End If

            c("PGR1").Total += c("20").Total
            c("20").Exento = 0
            c("20").Gravado = c("20").Total - c("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When Capturado is set, Cap1 days are paid, or zero when Cap1 is empty, and copied to
    ''' DVAC.Cap1. Otherwise DVAC.Total days are paid and stored in Cap1. This method and
    ''' p_20_VACACIONES_ both write DVAC.Cap1, so the later call wins.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim oTrab As CLS_TRABAJADORc

        Try

            c = mCONCEPTOS
            If c("20A").Capturado Then

                If c("20A").Cap1 <> 0 Then
                    c("20A").Total = c("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    c("DVAC").Cap1 = c("20A").Cap1
                Else
                    c("20A").Total = 0
                    c("DVAC").Cap1 = c("20A").Cap1
                End If
            Else
                c("20A").Total = mTRABAJADOR.SueldoDiario * c("DVAC").Total
                c("20A").Cap1 = c("DVAC").Total
            End If
            c("PGR1").Total += c("20A").Total
            c("20A").Exento = 0
            c("20A").Gravado = (c("20A").Total) - c("20A").Exento
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Dispatches on gPARAMS02.TipoPrimaVacacional: "P" selects the proportional method and "A" the
    ''' anniversary method. Any other value leaves concept 21 untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim c, cAnual As CLS_COLLECTION_CONCEPTOS, ltotalExento As Double
        Dim oanual As CLS_CONCEPTO
        Dim oTrab As CLS_TRABAJADORc
        Dim oPer As CLS_PERIODO

        Try
            c = mCONCEPTOS
            oTrab = mTRABAJADOR
            oPer = mPERIODO
            cAnual = mCONCEPTOSANUALES
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTrab, oPer, c, cAnual)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oTrab, oPer, c, cAnual)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try


    End Function

    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim c, cAnual As CLS_COLLECTION_CONCEPTOS, ltotalExento As Double
        Dim oanual As CLS_CONCEPTO
        Dim oTrab As CLS_TRABAJADORc
        Dim oPer As CLS_PERIODO
        Dim lTotalExento2 As Double
        Dim ldSM As Double

        Try
            c = mCONCEPTOS
            oTrab = mTRABAJADOR
            oPer = mPERIODO
            cAnual = mCONCEPTOSANUALES
            ' The exemption ceiling is 15 times the GetSalarioMinimo_ value, and it is compared
            ' against the yearly accumulation of EX21.
            ldSM = GetSalarioMinimo_(oTrab, oPer) * 15
            ' Captured input is used in this order: Cap1 days at 25% of SueldoDiario, then a fixed
            ' Cap2 amount, then Cap3 as a percentage of the "20" plus "20A" totals. Without a
            ' capture, 25% of those totals is used and their day counts are summed into Cap1, so
            ' "20" and "20A" must already be computed.
            If c("21").Capturado Then
                If c("21").Cap1 <> 0 Then
                    c("21").Total = c("21").Cap1 * oTrab.SueldoDiario * 0.25
                ElseIf c("21").Cap2 <> 0 Then
                    c("21").Total = c("21").Cap2
                ElseIf c("21").Cap3 <> 0 Then
                    c("21").Total = (c("20").Total + c("20A").Total) * (c("21").Cap3 / 100)
                Else
                    c("21").Total = 0
                End If

            Else
                c("21").Total = (c("20").Total + c("20A").Total) * 0.25
                c("21").Cap1 = c("20").Cap1 + c("20A").Cap1
            End If
            ' With yearly data, the remaining exemption is the ceiling minus EX21's
            ' AcumuladoAnual. At the start of the year the whole ceiling is used instead.
            If Not cAnual Is Nothing Then

                oanual = cAnual("EX21")
                If oPer.IsAnioInicio Then
                    lTotalExento2 = ldSM
                Else
                    ' Values whose string forms match exactly count as fully used. Any other value
                    ' is subtracted, and a negative result is clamped to 0 below.
                    If ldSM.ToString = oanual.AcumuladoAnual.ToString Then
                        lTotalExento2 = 0
                    Else
                        lTotalExento2 = ldSM - oanual.AcumuladoAnual
                    End If

                End If
                If lTotalExento2 < 0 Then lTotalExento2 = 0
                ' For example, a ceiling of 1500 with 1200 accumulated leaves 300. A Total of 500
                ' then gives EX21 300, PGR1 +200 and Gravado 200. With nothing left, EX21 and
                ' Exento become 0.01, Gravado is the full Total, and this branch adds nothing to
                ' PGR1.
                If lTotalExento2 > c("21").Total Then
                    c("EX21").Total = c("21").Total
                    c("21").Exento = c("21").Total
                    c("21").Gravado = c("21").Total - c("21").Exento
                ElseIf lTotalExento2 > 0 Then
                    c("EX21").Total = lTotalExento2
                    c("PGR1").Total += (c("21").Total - lTotalExento2)
                    c("21").Exento = lTotalExento2
                    c("21").Gravado = c("21").Total - c("21").Exento
                Else
                    c("EX21").Total = 0.01
                    c("21").Exento = 0.01
                    c("21").Gravado = c("21").Total

                End If
            Else
                ' Without yearly data, the full ceiling applies to this period alone.
                If c("21").Total > ldSM And c("21").Total > 0 Then
                    c("EX21").Total = ldSM
                    c("PGR1").Total += (c("21").Total - ldSM)
                    c("21").Exento = ldSM
                    c("21").Gravado = c("21").Total - c("21").Exento
                Else
                    c("EX21").Total = c("21").Total
                    c("21").Exento = c("21").Total
                    c("21").Gravado = c("21").Total - c("21").Exento
                End If
            End If
            c("EXEN").Total += c("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try


    End Function

    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim c, cAnual As CLS_COLLECTION_CONCEPTOS, ltotalExento As Double
        Dim oanual As CLS_CONCEPTO
        Dim oTrab As CLS_TRABAJADORc
        Dim oPer As CLS_PERIODO
        Dim lTotalExento2 As Double
        Dim ldSM As Double
        Dim dt As DataTable, row As DataRow()
        Dim antig As Double
        Dim dtFechaBase As Date
        Dim sDias As Integer = 0
        Dim lporc As Integer = 0

        Try
            c = mCONCEPTOS
            oTrab = mTRABAJADOR
            oPer = mPERIODO
            cAnual = mCONCEPTOSANUALES
            ldSM = GetSalarioMinimo_(oTrab, oPer) * 15
            ' A FechaIngreso equal to the default midnight date falls back to FechaAlta. A
            ' February 29 base date in a non-leap Ejercicio makes the anniversary constructor
            ' below throw, which lands in the catch.
            dtFechaBase = IIf(oTrab.FechaIngreso = #12:00:00 AM#, oTrab.FechaAlta, oTrab.FechaIngreso)
            ' This runs only when the hire date precedes the period and its anniversary in the
            ' period's year falls inside the period. The anniversary is built as a date from
            ' the period's year and the hire month and day, whatever the culture. Outside this
            ' window no premium is computed.
            Dim dtAniversario As Date = New Date(oPer.Ejercicio, dtFechaBase.Month, dtFechaBase.Day)
            If dtFechaBase < oPer.FechaInicial And oPer.FechaInicial <= dtAniversario And oPer.FechaFinal >= dtAniversario Then
                ' Seniority is counted from the base date to two months before the period start,
                ' in whole 365-day years, plus one. For example, hired 2015-03-10 with a period
                ' starting 2024-03-04 gives 3222 days, which is 8.83, truncated to 8, so 9.
                antig = DateDiff(DateInterval.Day, dtFechaBase, oPer.FechaInicial.AddMonths(-2)) / 365
                antig = Decimal.Truncate(antig)
                antig = antig + 1

                dt = dbTIPOSINTEGRACION
                ' Single quotes in the worker type are doubled for the Select filter, and
                ' antiguedad is compared as a quoted value. Without a matching row, sDias and
                ' lporc stay 0, so Total becomes 0.
                row = dt.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antig & "'")
                If row.Length > 0 Then
                    sDias = row(0)("dias_vacaciones")
                    lporc = row(0)("porcentaje_prima")
                End If

                ' For example, 12 days at 400 with 25 percent gives 1200. Cap1 records the table's
                ' days.
                c("21").Total = (sDias * mTRABAJADOR.SueldoDiario) * (lporc / 100)
                c("21").Cap1 = sDias

                ' Same remaining-exemption logic as the proportional method. Here, though, the
                ' partial and 0.01 branches do not add the taxable remainder to PGR1; only the
                ' branch without yearly data does.
                If Not cAnual Is Nothing Then
                    oanual = cAnual("EX21")
                    If oPer.IsAnioInicio Then
                        lTotalExento2 = ldSM
                    Else
                        ' The comparison uses trimmed string forms, so only identical printed
                        ' values give zero remaining.
                        If ldSM.ToString.Trim = oanual.AcumuladoAnual.ToString.Trim Then
                            lTotalExento2 = 0

                        Else

                            lTotalExento2 = ldSM - oanual.AcumuladoAnual
                        End If

                    End If
                    If lTotalExento2 < 0 Then lTotalExento2 = 0
                    If lTotalExento2 > c("21").Total Then
                        c("EX21").Total = c("21").Total
                        c("21").Exento = c("21").Total
                        c("21").Gravado = c("21").Total - c("21").Exento
                    ElseIf lTotalExento2 > 0 Then
                        c("EX21").Total = lTotalExento2
                        c("21").Exento = lTotalExento2
                        c("21").Gravado = c("21").Total - c("21").Exento
                    ElseIf lTotalExento2 = 0 Then
                        c("EX21").Total = 0.01
                        c("21").Exento = 0.01
                        c("21").Gravado = c("21").Total - c("21").Exento
                    End If
                Else
                    If c("21").Total > ldSM And c("21").Total > 0 Then
                        c("EX21").Total = ldSM
                        c("PGR1").Total += (c("21").Total - ldSM)
                        c("21").Exento = ldSM
                        c("21").Gravado = c("21").Total - c("21").Exento
                    Else
                        c("EX21").Total = c("21").Total
                        c("21").Exento = c("21").Total
                        c("21").Gravado = c("21").Total - c("21").Exento
                    End If
                End If
            End If
            ' This runs even outside the anniversary window, so EX21's existing Total is added to
            ' EXEN.
            c("EXEN").Total += c("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

#End Region

End Class
