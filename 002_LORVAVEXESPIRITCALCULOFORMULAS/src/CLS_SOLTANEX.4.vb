' Calculates single payroll concepts for one worker and one period, each method working on the
' items of one CLS_COLLECTION_CONCEPTOS. A method reads the captured inputs of its concept (Cap1,
' Cap2, Capturado), sets its Total, and then splits Total into Exento and Gravado so that Gravado
' always equals Total minus Exento. Several methods also add to shared items in the same
' collection: PGR1 collects the totals of some concepts, and EXEN and EX17 collect exempt parts,
' so running a method twice on one collection adds twice. Day counters such as DVIG, DVAC and
' DIASF are read as they stand, so whatever fills them has to run before concepts 13 and 16.
' Exemption caps come from the global gPARAMS02, using either UMA_Diario or SalarioMinimoDf.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Cap1 is a day count paid at SueldoDiario and Cap2 a fixed amount added on top. For example,
    ''' Cap1 = 3, SueldoDiario = 400 and Cap2 = 50 give 3 × 400 + 50 = 1250. The whole amount is
    ''' taxable and is added to PGR1.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When Cap1 is 0, Total is not reset here, so it keeps whatever value it
                    ' already held before Cap2 is added.
                    If .Item("12").Cap1 <> 0 Then .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("12").Total += .Item("12").Cap2
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            ' An exception ends the method here and leaves behind any updates already made, such
            ' as a PGR1 increase.
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 replaces Total; otherwise the existing Total is used as it is. That
    ''' amount is added to PGR1 and counted as fully taxable.
    ''' </summary>
    Public Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    End Function
    ''' <summary>
    ''' A captured Cap1 is used directly as the amount. Otherwise a prorated amount is derived from
    ''' the period days and the worker's position key, and any day of absence or incapacity sets it
    ''' to 0. The amount is fully taxable and is not added to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vIMPORTE As Double
                        ' Days used for proration are the sum of the DVIG, DVAC, DPEND and DIASC
                        ' totals.
                        Dim mDIAS_SUMA_PROPORCIONAR As Double = mCONCEPTOS.Item("DVIG").Total + _
                                                                    mCONCEPTOS.Item("DVAC").Total + _
                                                                    mCONCEPTOS.Item("DPEND").Total + _
                                                                    mCONCEPTOS.Item("DIASC").Total

                        ' Nine counters are summed into one figure. Any positive sum later cancels
                        ' the amount on the position key "XXXXX" path.
                        Dim mDIAS_NO_TRABAJADOS As Double = mCONCEPTOS.Item("DINCAP").Total
                        mDIAS_NO_TRABAJADOS += mCONCEPTOS.Item("DIASF").Total
                        mDIAS_NO_TRABAJADOS += mCONCEPTOS.Item("DIASJ").Total
                        mDIAS_NO_TRABAJADOS += mCONCEPTOS.Item("DIASM").Total
                        mDIAS_NO_TRABAJADOS += mCONCEPTOS.Item("DIAST").Total
                        mDIAS_NO_TRABAJADOS += mCONCEPTOS.Item("DIASP").Total
                        mDIAS_NO_TRABAJADOS += mCONCEPTOS.Item("DIASR").Total
                        mDIAS_NO_TRABAJADOS += mCONCEPTOS.Item("DIASS").Total
                        mDIAS_NO_TRABAJADOS += mCONCEPTOS.Item("DIASX").Total

                        ' The captured value jumps past the whole calculation to the
                        ' Exento/Gravado split, so the position rules below never apply to it.
                        If mCONCEPTOS.Item("13").Capturado Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            GoTo CONCEPTUALIZAR
                        End If

                        If mTRABAJADOR.ClavePuesto.Trim = "XXXXX" Then
                            ' 16 is spread over the period days. With Dias = 15 and 15 days to
                            ' prorate, the result is 16 / 15 × 15 = 16. If Dias is 0, VB's
                            ' floating division gives Infinity or NaN instead of throwing.
                            vIMPORTE = (16 / .Dias)
                            ' IIf evaluates both arguments, which is harmless here because neither
                            ' has side effects.
                            vIMPORTE = IIf(mDIAS_NO_TRABAJADOS > 0, 0, vIMPORTE * mDIAS_SUMA_PROPORCIONAR)
                        Else
                            If mTRABAJADOR.TipoFactor.Trim = "SA" Then
                                ' The code is searched with a comma on both sides, so only a whole
                                ' listed code matches. If the code is not found, or TipoFactor is
                                ' not "SA", vIMPORTE stays 0.
                                If InStr(",00203,00204,00205,00402,00403,00404,00405,00406,00410,01306,01307,01308,02812,02813,02814,03101,03102,03103,04510,04511,04512,06002,06003,06004,06301,06302,06303,06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14204,14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    ' Example: with Dias = 15 and 10 prorated days, 148.5 / 15 =
                                    ' 9.9, and 9.9 × 10 = 99.
                                    vIMPORTE = (148.5 / .Dias)
                                    vIMPORTE = vIMPORTE * mDIAS_SUMA_PROPORCIONAR
                                End If
                            End If
                        End If

                        ' This runs only on the non-captured path and replaces any earlier Total.
                        ' When no rule matched, vIMPORTE is still 0, so Total becomes 0.
                        mCONCEPTOS.Item("13").Total = vIMPORTE

                    End With

' Both the captured path and the calculated path arrive here, so every result is fully taxable.
CONCEPTUALIZAR:
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is treated as the taxable part and Cap2 as the exempt part. For example, Cap1 = 1000
    ''' and Cap2 = 200 give Total 1200, with 1000 added to PGR1 and 200 added to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vGRAVADO As Double
                Dim vEXENTO As Double
                ' Both locals start at 0, so a zero capture adds nothing to Total, PGR1 or EXEN.
                If .Item("14").Cap1 <> 0 Then vGRAVADO = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then vEXENTO = .Item("14").Cap2

                .Item("14").Total = vGRAVADO + vEXENTO
                .Item("PGR1").Total += vGRAVADO
                .Item("EXEN").Total += vEXENTO

                .Item("14").Exento = vEXENTO
                .Item("14").Gravado = vGRAVADO
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 days are paid at twice SueldoDiario, and Cap2 is added as a fixed amount. For example,
    ''' Cap1 = 2, SueldoDiario = 300 and Cap2 = 0 give 1200. The result is fully taxable and is not
    ''' added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    ' Both branches give Cap1 × 2 × SueldoDiario, which is 0 when Cap1 is 0, so
                    ' Capturado does not change the result.
                    If .Item("15").Cap1 <> 0 Then .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2) Else .Item("15").Total = 0
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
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
    ''' Follows the same pattern as concept 12A: a captured Cap1 replaces Total, the amount is added
    ''' to PGR1, and all of it is taxable.
    ''' </summary>
    Public Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    End Function
    ''' <summary>
    ''' A captured value is used when present. Otherwise a monthly amount chosen by position key is
    ''' prorated by days actually covered. The result is fully taxable and is not added to PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vIMPORTE As Double

                        If mCONCEPTOS.Item("16").Capturado Then
                            ' On the captured path, Cap2 is checked second, so a nonzero Cap2
                            ' amount replaces the Cap1 × SueldoDiario result. If both are 0, Total
                            ' becomes 0.
                            If mCONCEPTOS.Item("16").Cap1 <> 0 Then
                                vIMPORTE = mCONCEPTOS.Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                            End If
                            If mCONCEPTOS.Item("16").Cap2 <> 0 Then
                                vIMPORTE = mCONCEPTOS.Item("16").Cap2
                            End If
                        Else
                            ' Working, vacation and DIASC days are capped at the period length,
                            ' then DPEND is added on top and can push the count past Dias. For
                            ' example, Dias = 15, DVIG = 14, DVAC = 2 and DPEND = 1 give min(16,
                            ' 15) + 1 = 16.
                            Dim vDIAS As Double = mPERIODO.Dias
                            Dim vDIASV As Double
                            vDIASV = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total
                            vDIASV = IIf(vDIASV > vDIAS, vDIAS, vDIASV)
                            vDIASV = vDIASV + mCONCEPTOS.Item("DPEND").Total
                            ' A negative day count is floored to 0, which makes the prorated
                            ' amount 0.
                            vDIASV = IIf(vDIASV < 0, 0, vDIASV)

                            ' The code is searched with a comma on both sides, so only a whole
                            ' listed code matches. The five checks run in order and each match
                            ' overwrites vIMPORTE, so a code found in several lists gets the last
                            ' matching amount: 250, then 500, then 750.
                            If InStr(",00205,20207,00602,04509,00207,01308,01403,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                vIMPORTE = (250 / mPERIODO.Dias)
                                vIMPORTE = vIMPORTE * vDIASV
                            End If
                            If InStr(",01308,02814,06907,07609,07708,00205,00404,03103,04512,06004,06303,14203,14208,14803,01866,018611,2012,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                vIMPORTE = (250 / mPERIODO.Dias)
                                vIMPORTE = vIMPORTE * vDIASV
                            End If
                            If InStr(",00204,20206,00604,02211,10101,01307,01402,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                vIMPORTE = (500 / mPERIODO.Dias)
                                vIMPORTE = vIMPORTE * vDIASV
                            End If
                            If InStr(",01307,02813,02212,06906,07608,07707,00204,00403,03102,04511,06003,06302,14202,14207,14802,01867,018610,10105,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                vIMPORTE = (500 / mPERIODO.Dias)
                                vIMPORTE = vIMPORTE * vDIASV
                            End If
                            If InStr(",2005,00213,20203,00206,00203,14314,01306,02812,06905,07607,07706,00203,00402,00406,00411,03101,04510,06002,06301,14201,14801,14204,01868,01869,06641,2010,01501,01502,01503,04701,19803,06701,06702,018614,018615,018616,018617,01501,01502,01503,01505,01506,01306,01401,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                ' Example: with Dias = 15 and 15 days, 750 / 15 × 15 = 750. A key
                                ' found in none of the five lists leaves vIMPORTE at 0.
                                vIMPORTE = (750 / mPERIODO.Dias)
                                vIMPORTE = vIMPORTE * vDIASV
                            End If

                            ' Any nonzero combined DIASF plus DIASS cancels the whole amount,
                            ' whichever list matched.
                            If mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASS").Total <> 0 Then vIMPORTE = 0

                        End If

                        mCONCEPTOS.Item("16").Total = vIMPORTE

                    End With

                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise Total is kept. All of it is taxable, and PGR1 is
    ''' not touched.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Total is taken from Cap1 without checking Capturado, so a Cap1 of 0 resets the concept to 0.
    ''' The amount is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Follows the same pattern as 12A and 15A: a captured Cap1 replaces Total, Total is added to
    ''' PGR1, and all of it is taxable.
    ''' </summary>
    Public Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("16C").Capturado = True Then .Item("16C").Total = .Item("16C").Cap1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16C").Total
                .Item("16C").Exento = 0
                .Item("16C").Gravado = .Item("16C").Total - .Item("16C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as 16C, for concept 16D.
    ''' </summary>
    Public Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("16D").Capturado = True Then .Item("16D").Total = .Item("16D").Cap1
                .Item("PGR1").Total += .Item("16D").Total
                .Item("16D").Exento = 0
                .Item("16D").Gravado = .Item("16D").Total - .Item("16D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays Cap1 days at double SueldoDiario plus Cap2, and adds the whole Total to PGR1. Half the
    ''' Total is exempt, up to 5 times the base when Cap1 is below 2 and 10 times the base
    ''' otherwise. Unlike 17A, 17B and 18, there is no full exemption for a salary at or below the
    ''' base.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' The base is UMA_Diario only when AplicaUma is exactly "SI"; any other
                        ' value selects SalarioMinimoDf.
                        Dim vSUMADO_UMA As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", _
                                                gPARAMS02.UMA_Diario, _
                                                gPARAMS02.SalarioMinimoDf)
                        mCONCEPTOS.Item("17").Total = (mCONCEPTOS.Item("17").Cap1 * mTRABAJADOR.SueldoDiario) * 2 + mCONCEPTOS.Item("17").Cap2
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("17").Total
                        mCONCEPTOS.Item("17").Exento = 0

                        ' EXENTO 
                        If mCONCEPTOS.Item("17").Cap1 < 2 Then 'LOGICAAAAAA Y LUEGO NO SE PAGA !!!
                            ' Example: with Cap1 = 1, SueldoDiario = 500 and a base of 80, Total
                            ' is 1000 and half is 500. That exceeds the cap of 5 × 80 = 400, so
                            ' Exento = 400 and Gravado = 600. Because the test is strictly greater
                            ' than, a half equal to the cap takes the Else branch and gives the
                            ' same value.
                            If ((mCONCEPTOS.Item("17").Total / 2) > (vSUMADO_UMA * 5)) Then
                                mCONCEPTOS.Item("17").Exento = vSUMADO_UMA * 5
                            Else
                                mCONCEPTOS.Item("17").Exento = (mCONCEPTOS.Item("17").Total / 2)
                            End If
                        Else
                            If ((mCONCEPTOS.Item("17").Total / 2) > (vSUMADO_UMA * 10)) Then
                                mCONCEPTOS.Item("17").Exento = vSUMADO_UMA * 10
                            Else
                                mCONCEPTOS.Item("17").Exento = (mCONCEPTOS.Item("17").Total / 2)
                            End If
                        End If

                        ' EX17 is shared with 17A and 17B and is added to, not assigned, so it
                        ' holds the sum of all three exempt parts.
                        mCONCEPTOS.Item("EX17").Total += mCONCEPTOS.Item("17").Exento
                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento

                    End With

                End With
            End With
        Catch ex As Exception
            ' The message text reads p_17_DESCANSO_, so that text, not the method name, identifies
            ' errors from this method.
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 days are paid at single SueldoDiario and DFXV is set to the same day
    ''' count. A worker earning at or below the base is fully exempt. Otherwise the half-Total rule
    ''' with the 5× or 10× cap applies. The amount is not added to PGR1.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim vSUMADO_UMA As Double = IIf(mCONCEPTOS.Item("17A").AplicaUma = "SI", _
                                                gPARAMS02.UMA_Diario, _
                                                gPARAMS02.SalarioMinimoDf)

                        If mCONCEPTOS.Item("17A").Capturado Then
                            mCONCEPTOS.Item("17A").Total = mCONCEPTOS.Item("17A").Cap1 * mTRABAJADOR.SueldoDiario
                            mCONCEPTOS.Item("DFXV").Total = mCONCEPTOS.Item("17A").Cap1
                        End If

                        ' Exento and Gravado are cleared first so that the early exit below leaves
                        ' them at 0, with EX17 unchanged.
                        mCONCEPTOS.Item("17A").Exento = 0
                        mCONCEPTOS.Item("17A").Gravado = 0

                        If mCONCEPTOS.Item("17A").Total = 0 Then Exit Function

                        ' Example: with SueldoDiario = 90 and a base of 100, the whole Total is
                        ' exempt, whatever Cap1 is.
                        If mTRABAJADOR.SueldoDiario <= vSUMADO_UMA Then
                            mCONCEPTOS.Item("17A").Exento = mCONCEPTOS.Item("17A").Total
                            mCONCEPTOS.Item("17A").Gravado = 0
                        Else
                            If mCONCEPTOS.Item("17A").Cap1 < 2 Then 'LOGICAAAAAA Y LUEGO NO SE PAGA !!!
                                If ((mCONCEPTOS.Item("17A").Total / 2) > (vSUMADO_UMA * 5)) Then
                                    mCONCEPTOS.Item("17A").Exento = vSUMADO_UMA * 5
                                Else
                                    mCONCEPTOS.Item("17A").Exento = (mCONCEPTOS.Item("17A").Total / 2)
                                End If
                            Else
                                If ((mCONCEPTOS.Item("17A").Total / 2) > (vSUMADO_UMA * 10)) Then
                                    mCONCEPTOS.Item("17A").Exento = vSUMADO_UMA * 10
                                Else
                                    mCONCEPTOS.Item("17A").Exento = (mCONCEPTOS.Item("17A").Total / 2)
                                End If
                            End If

                            mCONCEPTOS.Item("17A").Gravado = mCONCEPTOS.Item("17A").Total - mCONCEPTOS.Item("17A").Exento
                        End If

                        mCONCEPTOS.Item("EX17").Total += mCONCEPTOS.Item("17A").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is taken as the Total amount, and the same Cap1 is then compared with 2 to
    ''' pick the 5× or 10× cap. Exemption otherwise works as in 17A, and the amount is not added to
    ''' PGR1.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vSUMADO_UMA As Double = IIf(mCONCEPTOS.Item("17B").AplicaUma = "SI", _
                                                gPARAMS02.UMA_Diario, _
                                                gPARAMS02.SalarioMinimoDf)
                        If mCONCEPTOS.Item("17B").Capturado Then mCONCEPTOS.Item("17B").Total = mCONCEPTOS.Item("17B").Cap1
                        mCONCEPTOS.Item("17B").Exento = 0
                        mCONCEPTOS.Item("17B").Gravado = 0

                        ' A zero Total leaves Exento and Gravado at 0 and adds nothing to EX17.
                        If mCONCEPTOS.Item("17B").Total = 0 Then Exit Function

                        If mTRABAJADOR.SueldoDiario <= vSUMADO_UMA Then
                            mCONCEPTOS.Item("17B").Exento = mCONCEPTOS.Item("17B").Total
                            mCONCEPTOS.Item("17B").Gravado = 0
                        Else
                            If mCONCEPTOS.Item("17B").Cap1 < 2 Then 'LOGICAAAAAA Y LUEGO NO SE PAGA !!!
                                If ((mCONCEPTOS.Item("17B").Total / 2) > (vSUMADO_UMA * 5)) Then
                                    mCONCEPTOS.Item("17B").Exento = vSUMADO_UMA * 5
                                Else
                                    mCONCEPTOS.Item("17B").Exento = (mCONCEPTOS.Item("17B").Total / 2)
                                End If
                            Else
                                If ((mCONCEPTOS.Item("17B").Total / 2) > (vSUMADO_UMA * 10)) Then
                                    mCONCEPTOS.Item("17B").Exento = vSUMADO_UMA * 10
                                Else
                                    mCONCEPTOS.Item("17B").Exento = (mCONCEPTOS.Item("17B").Total / 2)
                                End If
                            End If

                            mCONCEPTOS.Item("17B").Gravado = mCONCEPTOS.Item("17B").Total - mCONCEPTOS.Item("17B").Exento
                        End If

                        mCONCEPTOS.Item("EX17").Total += mCONCEPTOS.Item("17B").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is always Cap1 days at double SueldoDiario plus Cap2, captured or not. Exemption
    ''' follows the same rules as 17A. The result is not added to PGR1.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vSUMADO_UMA As Double = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", _
                                                gPARAMS02.UMA_Diario, _
                                                gPARAMS02.SalarioMinimoDf)

                        ' There is no early exit on a zero Total. With Total 0, both exemption
                        ' branches still give Exento 0 and Gravado 0.
                        mCONCEPTOS.Item("18").Total = (mCONCEPTOS.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + mCONCEPTOS.Item("18").Cap2
                        mCONCEPTOS.Item("18").Exento = 0

                        If mTRABAJADOR.SueldoDiario <= vSUMADO_UMA Then
                            mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Total
                            mCONCEPTOS.Item("18").Gravado = 0
                        Else
                            If mCONCEPTOS.Item("18").Cap1 < 2 Then 'LOGICAAAAAA Y LUEGO NO SE PAGA !!!
                                If ((mCONCEPTOS.Item("18").Total / 2) > (vSUMADO_UMA * 5)) Then
                                    mCONCEPTOS.Item("18").Exento = vSUMADO_UMA * 5
                                Else
                                    mCONCEPTOS.Item("18").Exento = (mCONCEPTOS.Item("18").Total / 2)
                                End If
                            Else
                                If ((mCONCEPTOS.Item("18").Total / 2) > (vSUMADO_UMA * 10)) Then
                                    mCONCEPTOS.Item("18").Exento = vSUMADO_UMA * 10
                                Else
                                    mCONCEPTOS.Item("18").Exento = (mCONCEPTOS.Item("18").Total / 2)
                                End If
                            End If

                            mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                        End If
                        ' EX18 is assigned, not added to, so it holds only the exempt part
                        ' computed by the latest call.
                        mCONCEPTOS.Item("EX18").Total = mCONCEPTOS.Item("18").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only when something was entered for concept 19. A Cap2 day count takes precedence and
    ''' is paid directly. The Cap1 path first applies exclusion lists and a Sunday rest-day rule. On
    ''' either path, the exempt part is one base per day, capped at the Total, and EX19 is assigned
    ''' that value.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' When Capturado is True but both Cap1 and Cap2 are 0, the block is
                        ' entered but neither branch computes anything, so the concept keeps its
                        ' prior values.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                            If .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                                ' The base here is chosen by the Exento_UMA flag, not by the
                                ' AplicaUma text used for concepts 17 and 18.
                                Dim vSUMADO_UMA As Double = IIf(.Item("19").Exento_UMA, _
                                                 gPARAMS02.UMA_Diario, _
                                                 gPARAMS02.SalarioMinimoDf)
                                ' Example: Cap2 = 2, SueldoDiario = 400 and PrimaDominical = 0.25
                                ' give a Total of 200. With a base of 80, the cap is 160, so
                                ' Exento = 160 and Gravado = 40. With a base of 100, the cap is
                                ' 200, so all of it is exempt.
                                If .Item("19").Total > (vSUMADO_UMA * .Item("19").Cap2) Then
                                    .Item("EX19").Total = (vSUMADO_UMA * .Item("19").Cap2)
                                    .Item("19").Exento = (vSUMADO_UMA * .Item("19").Cap2)
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If

                            Else
                                If .Item("19").Cap1 <> 0 Then
                                    ' The keys are searched inside the gPARAMS02 settings with a
                                    ' comma on both sides. A setting must therefore start and end
                                    ' with a comma for its first and last keys to match.
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                                    ' Each exclusion clears Capturado and exits without touching
                                    ' Total, Exento, Gravado or EX19, so those keep whatever
                                    ' values they held before.
                                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function
                                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                                    Dim vSUMADO_UMA As Double = IIf(.Item("19").Exento_UMA, _
                                                    gPARAMS02.UMA_Diario, _
                                                gPARAMS02.SalarioMinimoDf)

                                    ' This uses the same cap as the Cap2 path, one base per Cap1
                                    ' day. For example, with Cap1 = 1, a Total of 120 and a base
                                    ' of 100, Exento = 100 and Gravado = 20.
                                    If .Item("19").Total > (vSUMADO_UMA * .Item("19").Cap1) Then
                                        .Item("EX19").Total = (vSUMADO_UMA * .Item("19").Cap1)
                                        .Item("19").Exento = (vSUMADO_UMA * .Item("19").Cap1)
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
End Class
