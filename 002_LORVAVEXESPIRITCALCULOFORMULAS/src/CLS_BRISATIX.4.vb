' Computes payroll concept amounts for one worker in one period. Each method reads the captured
' inputs Cap1, Cap2 and Capturado from the concept collection and writes Total, Exento and Gravado
' back into that same collection. Several methods also add their result into shared accumulator
' concepts such as PGR1, EXEN, EX17 and EX19, so running one twice in a calculation counts it
' twice there. The gratification and compensation methods read day-count concepts like DVIG, DVAC
' and DPEND, so those totals must be filled first. Exempt portions are capped by a daily reference
' value taken from gPARAMS02.
Imports Procnasa.NOMINA
Imports Procnasa.NOMINA.TESORERIA
Imports Procnasa.NOMINA.CONTABILIDAD
Imports Procnasa.MyClass.MyUtil
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraCore.MyUtil

Partial Public Class CLS_BRISATIX
#Region "CONCEPTOS "

    ''' <summary>
    ''' Cap1 is read as a number of days and Cap2 as a flat amount. For example, Cap1 = 2,
    ''' SueldoDiario = 300 and Cap2 = 50 give a Total of 650, all of it taxable.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When Cap1 is zero, Total keeps whatever it already held, and Cap2 is then
                    ' added on top of that value.
                    If .Item("12").Cap1 <> 0 Then .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("12").Total += .Item("12").Cap2
                    ' PGR1 is a running sum shared by several concepts in this class. It is
                    ' incremented, not assigned, so it depends on being reset before each worker's
                    ' run.
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            ' After an exception the method just shows the message and returns, and any fields
            ' already written stay in the collection.
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only the concept collection is read here. When the concept is captured, Total becomes the
    ''' Cap1 amount; otherwise the existing Total is kept and still added to PGR1.
    ''' </summary>
    Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("12A").Capturado Then .Item("12A").Total = .Item("12A").Cap1
                .Item("PGR1").Total += .Item("12A").Total
                .Item("12A").Exento = 0
                .Item("12A").Gravado = .Item("12A").Total - .Item("12A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Works out the gratification either from a captured amount or from a daily rate times paid
    ''' days. The daily rate is chosen by the worker's position key and factor type.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim XDIAS As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DIAS_PAGO As Double
                        Dim DIAS_NO_PAGO As Double
                        ' Paid days are the sum of the DVIG, DVAC, DPEND and DIASC totals. Unlike
                        ' the compensation method, this sum is not capped at the period length.
                        DIAS_PAGO = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total
                        ' Non-paid days add up every absence-type counter. In the first branch
                        ' below, any value above zero wipes out the whole amount.
                        DIAS_NO_PAGO = mCONCEPTOS.Item("DINCAP").Total
                        DIAS_NO_PAGO += mCONCEPTOS.Item("DIASF").Total
                        DIAS_NO_PAGO += mCONCEPTOS.Item("DIASJ").Total
                        DIAS_NO_PAGO += mCONCEPTOS.Item("DIASM").Total
                        DIAS_NO_PAGO += mCONCEPTOS.Item("DIAST").Total
                        DIAS_NO_PAGO += mCONCEPTOS.Item("DIASP").Total
                        DIAS_NO_PAGO += mCONCEPTOS.Item("DIASR").Total
                        DIAS_NO_PAGO += mCONCEPTOS.Item("DIASS").Total
                        DIAS_NO_PAGO += mCONCEPTOS.Item("DIASX").Total
                        ' A captured concept takes Cap1 as the final amount and skips the computed
                        ' path entirely.
                        If mCONCEPTOS("13").Capturado Then
                            mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                        Else
                            ' For this position key the rate is 16 split over the period days.
                            ' With Dias = 15 and 15 paid days, the result is 16/15 × 15 = 16.
                            If mTRABAJADOR.ClavePuesto.Trim = "XXXXX" Then
                                XDIAS = (16 / .Dias)
                                ' Any non-paid day at all sets the amount to zero rather than
                                ' reducing it proportionally.
                                XDIAS = IIf(DIAS_NO_PAGO > 0, 0, XDIAS * DIAS_PAGO)
                            Else
                                ' Only workers with factor type SA whose position key appears in
                                ' the list get an amount here. Otherwise XDIAS keeps its default
                                ' of zero.
                                If mTRABAJADOR.TipoFactor.Trim = "SA" Then
                                    ' InStr returns the match position, and a non-zero position
                                    ' counts as True. Wrapping the key in commas makes it match
                                    ' whole entries only.
                                    If InStr(",00203,00204,00205,00402,00403,00404,00405,00406,00410,01306,01307,01308,02812,02813,02814,03101,03102,03103,04510,04511,04512,06002,06003,06004,06301,06302,06303,06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14204,14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                        XDIAS = (148.5 / mPERIODO.Dias)
                                        XDIAS *= DIAS_PAGO
                                    End If
                                End If
                            End If
                            ' Reached in every non-captured case, so Total is overwritten even
                            ' when no rule matched and XDIAS is zero.
                            mCONCEPTOS("13").Total = XDIAS
                        End If
                        ' The whole amount is treated as taxable.
                        mCONCEPTOS.Item("13").Exento = 0
                        mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is the taxable part and Cap2 the exempt part. With Cap1 = 1000 and Cap2 = 200, Total is
    ''' 1200, PGR1 rises by 1000 and EXEN by 200.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim EG As Double
        Dim EP As Double
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then EP = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then EG = .Item("14").Cap2
                .Item("14").Total = EP + EG
                ' Only the taxable part goes into PGR1; the exempt part goes into the EXEN
                ' accumulator instead.
                .Item("PGR1").Total += EP
                .Item("EXEN").Total += EG
                .Item("14").Exento = EG
                .Item("14").Gravado = EP
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays each shift at twice the daily wage. With Cap1 = 1 and SueldoDiario = 300, the result is
    ''' 600 plus Cap2. This concept is not added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    ' In both branches, a zero Cap1 leads to a Total of zero before Cap2 is added.
                    If .Item("15").Cap1 <> 0 Then mCONCEPTOS("15").Total = mCONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2) Else mCONCEPTOS("15").Total = 0
                Else
                    mCONCEPTOS("15").Total = mCONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as the 12A method: a captured Cap1 becomes Total, and the result is
    ''' added to PGR1 and fully taxed.
    ''' </summary>
    Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("15A").Capturado Then .Item("15A").Total = .Item("15A").Cap1
                .Item("PGR1").Total += .Item("15A").Total
                .Item("15A").Exento = 0
                .Item("15A").Gravado = .Item("15A").Total - .Item("15A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Computes a compensation either from captured values or from a fixed amount per position key,
    ''' prorated by paid days. Unlike several neighbouring methods, the result is not added to PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim INGRESOS_PROMEDIO_TOTALES As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("16").Capturado Then
                            ' Cap1 is a number of days priced at the daily wage. A non-zero Cap2
                            ' then replaces that value as a direct amount.
                            If mCONCEPTOS.Item("16").Cap1 <> 0 Then INGRESOS_PROMEDIO_TOTALES = mCONCEPTOS("16").Cap1 * mTRABAJADOR.SueldoDiario
                            If mCONCEPTOS.Item("16").Cap2 <> 0 Then INGRESOS_PROMEDIO_TOTALES = mCONCEPTOS.Item("16").Cap2
                        Else
                            Dim DIAS_PAGO As Double
                            Dim DIAS_PERIODO As Double
                            Dim DIAS_NO_PAGO As Double
                            DIAS_PERIODO = mPERIODO.Dias
                            ' Paid days are capped at the period length before DPEND is added, so
                            ' pending days can push the count above Dias. For example, with Dias =
                            ' 15, DVIG = 14, DVAC = 2 and DPEND = 1, the count is 16 capped to 15,
                            ' then 16.
                            DIAS_PAGO = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total
                            DIAS_PAGO = IIf(DIAS_PAGO > DIAS_PERIODO, DIAS_PERIODO, DIAS_PAGO)
                            DIAS_PAGO += mCONCEPTOS.Item("DPEND").Total
                            ' A negative result, such as one caused by a negative DPEND, is
                            ' floored at zero.
                            DIAS_PAGO = IIf(DIAS_PAGO < 0, 0, DIAS_PAGO)
                            ' The position key is wrapped in commas so that it matches a whole
                            ' entry in lists where every entry begins and ends with a comma.
                            Dim PF = "," & mTRABAJADOR.ClavePuesto.Trim & ","
                            ' The lists are checked one after another, and each match overwrites
                            ' the last. A key that appears in several lists ends up with the
                            ' amount of the last list that matches.
                            If InStr(",00205,20207,00602,04509,00207,01308,01403,", PF.Trim) > 0 Then
                                INGRESOS_PROMEDIO_TOTALES = (250 / mPERIODO.Dias)
                                INGRESOS_PROMEDIO_TOTALES *= DIAS_PAGO
                            End If
                            If InStr(",01308,02814,06907,07609,07708,00205,00404,03103,04512,06004,06303,14203,14208,14803,01866,018611,2012,", PF.Trim) > 0 Then
                                INGRESOS_PROMEDIO_TOTALES = (250 / mPERIODO.Dias)
                                INGRESOS_PROMEDIO_TOTALES *= DIAS_PAGO
                            End If
                            If InStr(",00204,20206,00604,02211,10101,01307,01402,", PF.Trim) > 0 Then
                                INGRESOS_PROMEDIO_TOTALES = (500 / mPERIODO.Dias)
                                INGRESOS_PROMEDIO_TOTALES *= DIAS_PAGO
                            End If
                            If InStr(",01307,02813,02212,06906,07608,07707,00204,00403,03102,04511,06003,06302,14202,14207,14802,01867,018610,10105,", PF.Trim) > 0 Then
                                INGRESOS_PROMEDIO_TOTALES = (500 / mPERIODO.Dias)
                                INGRESOS_PROMEDIO_TOTALES *= DIAS_PAGO
                            End If
                            ' The amount is prorated by paid days. With Dias = 15 and 12 paid
                            ' days, 750 / 15 × 12 = 600.
                            If InStr(",20203,00206,00203,14314,01306,02812,06905,07607,07706,00203,00402,00406,00411,03101,04510,06002,06301,14201,14801,14204,01868,01869,06641,2010,01501,01502,01503,04701,19803,06701,06702,018614,018615,018616,018617,01501,01502,01503,01505,01506,01306,01401,", PF.Trim) > 0 Then
                                INGRESOS_PROMEDIO_TOTALES = (750 / mPERIODO.Dias)
                                INGRESOS_PROMEDIO_TOTALES *= DIAS_PAGO
                            End If
                            If InStr(",14218,", PF.Trim) > 0 Then
                                INGRESOS_PROMEDIO_TOTALES = (1000 / mPERIODO.Dias)
                                INGRESOS_PROMEDIO_TOTALES *= DIAS_PAGO
                            End If
                            ' Any F, S or P absence day cancels the whole computed compensation.
                            ' Other absence counters do not affect it.
                            DIAS_NO_PAGO = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASS").Total + mCONCEPTOS.Item("DIASP").Total
                            If DIAS_NO_PAGO <> 0 Then INGRESOS_PROMEDIO_TOTALES = 0
                        End If
                        ' If no list matched, Total becomes zero.
                        mCONCEPTOS("16").Total = INGRESOS_PROMEDIO_TOTALES
                        mCONCEPTOS.Item("16").Exento = 0
                        mCONCEPTOS.Item("16").Gravado = mCONCEPTOS.Item("16").Total - mCONCEPTOS.Item("16").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total changes only when the concept is captured. The amount is fully taxed and is not added
    ''' to PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is taken from Cap1 every time, without checking Capturado, so an uncaptured concept
    ''' gets whatever Cap1 holds, normally zero.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("16B").Total = .Item("16B").Cap1
                    .Item("PGR1").Total += .Item("16B").Total
                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the captured-amount pattern: Cap1 becomes Total when captured, the result is added
    ''' to PGR1, and it is fully taxed.
    ''' </summary>
    Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("16C").Capturado Then .Item("16C").Total = .Item("16C").Cap1
                .Item("PGR1").Total += .Item("16C").Total
                .Item("16C").Exento = 0
                .Item("16C").Gravado = .Item("16C").Total - .Item("16C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Same pattern as the previous method, applied to the 16D concept.
    ''' </summary>
    Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("16D").Capturado Then .Item("16D").Total = .Item("16D").Cap1
                .Item("PGR1").Total += .Item("16D").Total
                .Item("16D").Exento = 0
                .Item("16D").Gravado = .Item("16D").Total - .Item("16D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Pays worked holiday days at twice the daily wage plus Cap2. Half of the total is exempt, up
    ''' to 5 or 10 reference days. There is no full exemption for low wages here.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim SF As Double
                        ' AplicaUma is compared as the text "SI". Any other value falls back to
                        ' the minimum-wage reference.
                        SF = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        mCONCEPTOS.Item("17").Total = (mCONCEPTOS.Item("17").Cap1 * mTRABAJADOR.SueldoDiario) * 2 + mCONCEPTOS.Item("17").Cap2
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("17").Total
                        mCONCEPTOS.Item("17").Exento = 0
                        ' Fewer than 2 days caps the exemption at 5 reference days; otherwise the
                        ' cap is 10. With SF = 100, Cap1 = 1 and SueldoDiario = 600, Total is 1200
                        ' and half is 600, so the exemption is capped at 500 and 700 is taxed.
                        If mCONCEPTOS.Item("17").Cap1 < 2 Then
                            If ((mCONCEPTOS.Item("17").Total / 2) > (SF * 5)) Then mCONCEPTOS.Item("17").Exento = (SF * 5) Else mCONCEPTOS.Item("17").Exento = (mCONCEPTOS.Item("17").Total / 2)
                        Else
                            If ((mCONCEPTOS.Item("17").Total / 2) > (SF * 10)) Then mCONCEPTOS.Item("17").Exento = (SF * 10) Else mCONCEPTOS.Item("17").Exento = (mCONCEPTOS.Item("17").Total / 2)
                        End If
                        ' EX17 collects the exempt parts from this concept and the 17A and 17B
                        ' concepts, so it adds instead of replacing.
                        mCONCEPTOS.Item("EX17").Total += mCONCEPTOS.Item("17").Exento
                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices rest-day-for-holiday days at the single daily wage, with no doubling. DFXV receives
    ''' the captured day count.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim SF As Double
                        SF = IIf(mCONCEPTOS.Item("17A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' When not captured, Total keeps its previous value, and that value still
                        ' goes through the exemption logic below.
                        If mCONCEPTOS.Item("17A").Capturado Then
                            mCONCEPTOS.Item("17A").Total = mCONCEPTOS.Item("17A").Cap1 * mTRABAJADOR.SueldoDiario
                            mCONCEPTOS.Item("DFXV").Total = mCONCEPTOS.Item("17A").Cap1
                        End If
                        mCONCEPTOS.Item("17A").Exento = 0
                        mCONCEPTOS.Item("17A").Gravado = 0
                        ' A zero Total leaves both Exento and Gravado at zero and does not touch
                        ' EX17.
                        If mCONCEPTOS.Item("17A").Total <> 0 Then
                            ' A worker whose daily wage is at or below the reference value gets
                            ' the whole amount exempt.
                            If mTRABAJADOR.SueldoDiario <= SF Then
                                mCONCEPTOS.Item("17A").Exento = mCONCEPTOS.Item("17A").Total
                                mCONCEPTOS.Item("17A").Gravado = 0
                            Else
                                ' Above the reference wage, the same half-capped rule as the 17
                                ' concept applies. Cap1 selects between the 5-day and 10-day cap.
                                If mCONCEPTOS.Item("17A").Cap1 < 2 Then
                                    If ((mCONCEPTOS.Item("17A").Total / 2) > (SF * 5)) Then mCONCEPTOS.Item("17A").Exento = (SF * 5) Else mCONCEPTOS.Item("17A").Exento = (mCONCEPTOS.Item("17A").Total / 2)
                                Else
                                    If ((mCONCEPTOS.Item("17A").Total / 2) > (SF * 10)) Then mCONCEPTOS.Item("17A").Exento = (SF * 10) Else mCONCEPTOS.Item("17A").Exento = (mCONCEPTOS.Item("17A").Total / 2)
                                End If
                                mCONCEPTOS.Item("17A").Gravado = mCONCEPTOS.Item("17A").Total - mCONCEPTOS.Item("17A").Exento
                            End If
                            mCONCEPTOS.Item("EX17").Total += mCONCEPTOS.Item("17A").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is taken directly as the amount when captured. The exemption rules then match those of
    ''' the 17A concept, including the full exemption at low wages.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim SF As Double
                        SF = IIf(mCONCEPTOS.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If mCONCEPTOS.Item("17B").Capturado Then mCONCEPTOS.Item("17B").Total = mCONCEPTOS.Item("17B").Cap1
                        mCONCEPTOS.Item("17B").Exento = 0
                        mCONCEPTOS.Item("17B").Gravado = 0
                        If mCONCEPTOS.Item("17B").Total <> 0 Then
                            If mTRABAJADOR.SueldoDiario <= SF Then
                                mCONCEPTOS.Item("17B").Exento = mCONCEPTOS.Item("17B").Total
                                mCONCEPTOS.Item("17B").Gravado = 0
                            Else
                                If mCONCEPTOS.Item("17B").Cap1 < 2 Then
                                    If ((mCONCEPTOS.Item("17B").Total / 2) > (SF * 5)) Then mCONCEPTOS.Item("17B").Exento = (SF * 5) Else mCONCEPTOS.Item("17B").Exento = (mCONCEPTOS.Item("17B").Total / 2)
                                Else
                                    If ((mCONCEPTOS.Item("17B").Total / 2) > (SF * 10)) Then mCONCEPTOS.Item("17B").Exento = (SF * 10) Else mCONCEPTOS.Item("17B").Exento = (mCONCEPTOS.Item("17B").Total / 2)
                                End If
                                mCONCEPTOS.Item("17B").Gravado = mCONCEPTOS.Item("17B").Total - mCONCEPTOS.Item("17B").Exento
                            End If
                            mCONCEPTOS.Item("EX17").Total += mCONCEPTOS.Item("17B").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays worked rest days at twice the daily wage plus Cap2. Half is exempt, capped by days, and
    ''' the whole amount is exempt when the wage is at or below the reference. The result is not
    ''' added to PGR1.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim SF As Double
                        SF = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' With Cap1 = 1, SueldoDiario = 400 and Cap2 = 0, Total is 800. With SF =
                        ' 100, half is 400, which is under 500, so 400 is exempt.
                        mCONCEPTOS.Item("18").Total = (mCONCEPTOS.Item("18").Cap1 * mTRABAJADOR.SueldoDiario) * 2 + mCONCEPTOS.Item("18").Cap2
                        mCONCEPTOS.Item("18").Exento = 0
                        If mTRABAJADOR.SueldoDiario <= SF Then
                            mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Total
                            mCONCEPTOS.Item("18").Gravado = 0
                        Else
                            If mCONCEPTOS.Item("18").Cap1 < 2 Then
                                If ((mCONCEPTOS.Item("18").Total / 2) > (SF * 5)) Then mCONCEPTOS.Item("18").Exento = (SF * 5) Else mCONCEPTOS.Item("18").Exento = (mCONCEPTOS.Item("18").Total / 2)
                            Else
                                If ((mCONCEPTOS.Item("18").Total / 2) > (SF * 10)) Then mCONCEPTOS.Item("18").Exento = (SF * 10) Else mCONCEPTOS.Item("18").Exento = (mCONCEPTOS.Item("18").Total / 2)
                            End If
                            mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                        End If
                        ' EX18 is assigned rather than incremented, so it holds only this
                        ' concept's exempt amount.
                        mCONCEPTOS.Item("EX18").Total = mCONCEPTOS.Item("18").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the Sunday premium as Sundays × daily wage × gPARAMS02.PrimaDominical. Up to one
    ''' reference day per Sunday is exempt. EX19 is set to the same exempt amount.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim SF As Double
                        ' Nothing is recalculated unless a day count was entered or the concept is
                        ' captured. Otherwise every field keeps its prior value.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                            ' Cap2 takes precedence over Cap1 and bypasses the exclusion checks
                            ' that apply to Cap1 below.
                            If .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                                ' The reference is chosen by the Exento_UMA flag here, not by the
                                ' AplicaUma text used in the other methods.
                                SF = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The exemption is capped at one reference day per Sunday. With
                                ' PrimaDominical at 0.25, SueldoDiario = 600, 2 Sundays and SF =
                                ' 100, Total is 300, 200 is exempt and 100 is taxed.
                                If .Item("19").Total > (SF * .Item("19").Cap2) Then
                                    .Item("EX19").Total = (SF * .Item("19").Cap2)
                                    .Item("19").Exento = (SF * .Item("19").Cap2)
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            Else
                                If .Item("19").Cap1 <> 0 Then
                                    ' The parameter lists are matched as comma-wrapped whole
                                    ' entries. An excluded worker type, department or position
                                    ' clears Capturado and leaves the method, so Total and the
                                    ' other fields stay as they were.
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then mCONCEPTOS("19").Capturado = False : Exit Function
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then mCONCEPTOS("19").Capturado = False : Exit Function
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then mCONCEPTOS("19").Capturado = False : Exit Function
                                    ' A worker whose rest day is Sunday in either rest-day field
                                    ' gets no premium through the Cap1 path.
                                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then mCONCEPTOS("19").Capturado = False : Exit Function
                                    ' This uses the same formula and per-Sunday cap as the Cap2
                                    ' branch, with Cap1 as the number of Sundays.
                                    .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                                    SF = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    If .Item("19").Total > (SF * .Item("19").Cap1) Then
                                        .Item("EX19").Total = (SF * .Item("19").Cap1)
                                        .Item("19").Exento = (SF * .Item("19").Cap1)
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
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
#End Region

End Class
