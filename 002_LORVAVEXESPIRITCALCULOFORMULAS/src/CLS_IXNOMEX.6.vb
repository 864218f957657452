' Computes a series of payroll concepts on one worker's concept collection: attendance and
' productivity premiums, fuel vouchers, the savings fund contribution and its interest, fund
' refunds and liquidations, and a transfer that merges the refunds. Each method either reads a
' concept's captured values (Capturado, Cap1 to Cap3) or derives an amount from day counters,
' company keys and global parameters. It then writes Total, Exento and Gravado back into the same
' collection, so methods share results only through that collection and the global parameters and
' tables. Several methods feed running sums such as PGR1 and EXEN with +=, so each should run once
' per calculation, and p_44Z_LIQFAEMPTRAB_ must run after the concepts it sums. No method returns
' a value; any exception is shown in a message box and swallowed, and earlier writes stay in
' place.
Imports LORVAVEX.ESPIRIT.PROCESOS
Imports LORVAVEX.ESPIRIT.QUERYS
Imports LORVAVEX.ESPIRIT.PAGOS
Imports LORVAVEX.ESPIRIT.SQL
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_IXNOMEX
    Implements I_FORMULARIO

#Region "PAGAR 41A PREMIO DE ASISTENCIA A"
    ''' <summary>
    ''' Sets concept 41A from its capture, adds fixed month-end amounts by position key for one
    ''' company, then copies the result to 53E and adds it to PGR1; Exento is zero, so the whole
    ''' amount is taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        '***************************************************************************
                        '41A PREMIO DE ASISTENCIA A
                        '***************************************************************************

                        If mCONCEPTOS.Item("41A").Capturado Then
                            ' Cap2 takes precedence over Cap1 whenever it is nonzero; for example
                            ' Cap1 200 and Cap2 0 give 200. If 41A is not captured, Total keeps
                            ' whatever value it already held.
                            If mCONCEPTOS.Item("41A").Cap2 <> 0 Then
                                mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2
                            Else
                                mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap1
                            End If

                        End If
                        ' The bonus is added on top of the captured or prior Total, and only in
                        ' month-end periods. Positions are matched by characters 5 to 7 of the
                        ' trimmed position key, so a key "ABCD605X" yields "605" and adds 100,
                        ' turning a Total of 200 into 300. A key shorter than five characters
                        ' gives an empty Mid result and matches no group.
                        If mTRABAJADOR.ClaveCompania.Trim = "012" And .IsMesFin Then
                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                                mCONCEPTOS.Item("41A").Total += 100
                            End If
                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                                mCONCEPTOS.Item("41A").Total += 150
                            End If
                            ' The three code groups share no code, so at most one amount (100, 150
                            ' or 80) is added per call.
                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" _
                              Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                                mCONCEPTOS.Item("41A").Total += 80
                            End If
                        End If


                        ' 53E is overwritten, not accumulated, so it mirrors the final 41A amount,
                        ' while PGR1 accumulates across every premium method.
                        mCONCEPTOS.Item("53E").Total = mCONCEPTOS.Item("41A").Total
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41A").Total

                        mCONCEPTOS.Item("41A").Exento = 0
                        mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are only reported; the caller continues with whatever totals were written
            ' before the failure.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "PAGAR 41B ASISTENCIA PERFECTA"
    ''' <summary>
    ''' Concept 41B takes Cap1 when captured. Otherwise, only for company key "005" with branch key
    ''' "005", it copies Cap1 of concept 40B, not 40B's Total. Other workers keep 41B's prior Total.
    ''' The result is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    '***************************************************************************
                    '41B ASISTENCIA PERFECTA
                    '***************************************************************************

                    If mCONCEPTOS.Item("41B").Capturado Then
                        mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("41B").Cap1
                    Else
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                            mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                        End If
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41B").Total

                    mCONCEPTOS.Item("41B").Exento = 0
                    mCONCEPTOS.Item("41B").Gravado = mCONCEPTOS.Item("41B").Total - mCONCEPTOS.Item("41B").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PAGAR 41C PREMIO DE ASISTENCIA C.C"
    ''' <summary>
    ''' Computes 41C and mirrors it into 40B, whose Total is replaced to match 41C in both branches
    ''' that set it; workers outside both branches leave 40B untouched. The 41C amount is then added
    ''' to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    '***************************************************************************
                    '41C PREMIO DE ASISTENCIA C.C
                    '***************************************************************************

                    If mCONCEPTOS.Item("41C").Capturado Then
                        ' The capture is read as a number of days: Cap1 2 with SueldoDiario 300
                        ' gives 600.
                        mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

                    Else

                        ' Automatic eligibility needs all four conditions: company "002",
                        ' CategoriaFactor "S", worker type SNA or SPA, and department 304 or 1022.
                        ' An eligible worker gets one day's wage as the premium.
                        If .ClaveCompania.Trim = "002" And .CategoriaFactor = "S" _
                            And (.TipoTrabajador.Trim = "SNA" Or .TipoTrabajador.Trim = "SPA") _
                            And (.ClaveDepartamento.Trim = "304" Or .ClaveDepartamento.Trim = "1022") Then
                            mCONCEPTOS.Item("41C").Total = mTRABAJADOR.SueldoDiario

                            Dim xFaltas As Double
                            ' Absences are DAUS minus DIASO. Any nonzero difference, positive or
                            ' negative, or any DIASR days cancels the premium. For example DAUS 3
                            ' and DIASO 1 give 2 and a zero premium, while DAUS 1 and DIASO 1 keep
                            ' the full day's wage.
                            xFaltas = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total

                            If xFaltas <> 0 Or mCONCEPTOS.Item("DIASR").Total <> 0 Then
                                mCONCEPTOS.Item("41C").Total = 0
                            End If
                            mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                            mCONCEPTOS.Item("40B").Exento = 0
                            mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                        End If
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41C").Total

                    mCONCEPTOS.Item("41C").Exento = 0
                    mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "PAGAR 41D PREMIO DE PRODUCTIVIDAD"
    ''' <summary>
    ''' Concept 41D is taken from Cap1 when captured, else it keeps its prior Total; either way it
    ''' is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                '***************************************************************************
                '41D PREMIO DE PRODUCTIVIDAD
                '***************************************************************************

                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total

                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PAGAR 41E Productividad ventas"
    ''' <summary>
    ''' Concept 41E follows the same rule as 41D: the captured Cap1 or the prior Total is added to
    ''' PGR1, and all of it is taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                '***************************************************************************
                '41E Productividad ventas
                '***************************************************************************

                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total

                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PAGAR 42 FONDO DE AHORRO"
    ''' <summary>
    ''' Computes the savings fund contribution 42. It is either a captured amount, or daily wage
    ''' times effective days times a rate chosen by worker type, capped by a limit built from
    ''' SalarioMinimoZona. The final amount is fully exempt, mirrored in EX42 and added to EXEN.
    ''' MOD_CALCULO "F" drops vacation days and, unless the concept is flagged IsFiniquito, clears
    ''' it. For company "001" workers flagged in gdtDATOsEXTRAS, the amount is then taken out of
    ''' concept 13.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        '***************************************************************************
                        '42 FONDO DE AHORRO
                        '***************************************************************************

                        Dim VidaMensual As Double
                        Dim AntiguedadMensual As Double = 0
                        Dim FaltasMensual As Double = 0

                        Dim ImpuestoSM As Double = gPARAMS02.SalarioMinimoZona
                        Dim xDVAC As Double = .Item("DVAC").Total 'PARA ANTIGUEDAD


                        ' In mode "F", vacation days count neither toward the cap nor toward the
                        ' days the contribution is paid on.
                        If MOD_CALCULO = "F" Then xDVAC = 0

                        ' The product reduces to SalarioMinimoZona times 39 per 30 days, which is
                        ' 1.3 times SalarioMinimoZona per day. With SalarioMinimoZona 100 the base
                        ' is 3900. With 15 counted days (DNOM plus vacation, SEPD, DPEND and
                        ' DIASO) the cap becomes 3900 / 30 * 15 = 1950.
                        Dim xTopeFA As Double = ImpuestoSM * 30 * 10 * 0.13

                        xTopeFA = (xTopeFA / 30) * (.Item("DNOM").Total + xDVAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        Dim Dias As Integer
                        Dim MontoF As Double
                        Dim FAPOR As Double

                        Dias = mPERIODO.Dias

                        ' A capture with Cap1 zero yields zero instead of falling back to a
                        ' calculated amount. The captured path is not capped by xTopeFA, and its
                        ' whole amount is exempt.
                        If mCONCEPTOS("42").Capturado Then
                            If mCONCEPTOS("42").Cap1 <> 0 Then
                                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                                MontoF = mCONCEPTOS("42").Total
                            Else
                                MontoF = 0
                                mCONCEPTOS("42").Total = MontoF
                            End If

                            ' In mode "F", a concept not flagged IsFiniquito is wiped, including
                            ' its three captures, and its Capturado flag is set to False.
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                                MontoF = 0
                                mCONCEPTOS("42").Cap1 = MontoF
                                mCONCEPTOS("42").Cap2 = MontoF
                                mCONCEPTOS("42").Cap3 = MontoF
                                mCONCEPTOS("42").Total = MontoF
                                mCONCEPTOS("42").Capturado = False

                            End If
                            .Item("42").Exento = MontoF
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                        ElseIf InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then

                            ' Leaving here skips every later step, so 42, EX42, EXEN and the
                            ' concept 13 adjustment keep their earlier values for excluded
                            ' departments and positions.
                            Exit Function

                        ElseIf InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then

                            Exit Function

                        Else

                            VidaMensual = .Item("DVIG").Total + xDVAC + .Item("SEPD").Total + .Item("DPEND").Total
                            ' Effective days are DVIG plus seniority days (vacation, DIASC, DPEND
                            ' and SEPD) minus absences (DAUS minus DIASO). For example DVIG 15, no
                            ' vacation, DIASC 0, DPEND 0, SEPD 0, DAUS 2 and DIASO 0 give 13 days.
                            AntiguedadMensual = xDVAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            FaltasMensual = .Item("DAUS").Total - .Item("DIASO").Total

                            VidaMensual = .Item("DVIG").Total + AntiguedadMensual - FaltasMensual

                            ' Negative day counts are floored at zero so the contribution never
                            ' turns into a deduction.
                            If VidaMensual <= 0 Then

                                VidaMensual = 0

                            End If

                            ' Only the first letter of the trimmed worker type selects the rate.
                            ' "S" uses FondoAhorroSp; anything else, including an empty type, uses
                            ' FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                FAPOR = gPARAMS02.FondoAhorroSp
                            Else
                                FAPOR = gPARAMS02.FondoAhorroCp
                            End If

                            ' For example SueldoDiario 200, 13 days and a rate of 0.13 give 338.
                            ' Cap1 keeps the day count used, so a calculated concept stores days
                            ' in Cap1 where a captured one stores an amount.
                            MontoF = mTRABAJADOR.SueldoDiario * VidaMensual * FAPOR

                            .Item("42").Cap1 = VidaMensual
                            .Item("42").Total = MontoF

                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                                MontoF = 0
                                mCONCEPTOS("42").Cap1 = MontoF
                                mCONCEPTOS("42").Cap2 = MontoF
                                mCONCEPTOS("42").Cap3 = MontoF
                                mCONCEPTOS("42").Total = MontoF
                                mCONCEPTOS("42").Capturado = False
                            End If

                            ' The cap is applied after the finiquito check, so a cleared amount
                            ' stays zero. With the figures above, a contribution of 338 is under a
                            ' cap of 1950 and is paid as is.
                            If MontoF > xTopeFA Then

                                MontoF = xTopeFA

                            End If


                        End If

                        ' From here both paths share the result: Total, EX42 and Exento all equal
                        ' MontoF, and Gravado is zero.
                        .Item("42").Total = MontoF
                        .Item("EX42").Total = MontoF
                        .Item("EXEN").Total += .Item("EX42").Total

                        .Item("42").Exento = MontoF
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                        ' Payroll type 6 clears 42, EX42 and their exempt and taxable parts after
                        ' they were written.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If
                        'FA PComp
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then

                            Dim xDATOS() As System.Data.DataRow

                            ' Apostrophes in the worker key are doubled so the DataTable.Select
                            ' filter expression stays valid; only the first matching row is read.
                            xDATOS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                            Dim xFA_LIMITADO As Boolean = False

                            If xDATOS.Length > 0 Then
                                ' A null COMP_EJECUTIVA or a missing row leaves the flag False.
                                xFA_LIMITADO = IIf(Not IsDBNull(xDATOS(0).Item("COMP_EJECUTIVA")), xDATOS(0).Item("COMP_EJECUTIVA"), False)
                            End If

                            ' For flagged workers, the fund amount is subtracted from concept 13
                            ' only when 13 is positive, and 13 then becomes fully taxable.
                            If xFA_LIMITADO Then
                                If .Item("13").Total > 0 Then
                                    .Item("13").Total -= .Item("42").Total
                                    .Item("13").Exento = 0
                                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PAGAR 42Int Intereses Pagados por F.A. a Trab PApeleria"
    ''' <summary>
    ''' Concept 42A takes the first nonzero capture among Cap1, Cap2 and Cap3, or zero if all three
    ''' are zero; if not captured it keeps its prior Total. Exento and Gravado are both set to zero,
    ''' and the amount is added to neither PGR1 nor EXEN.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If

                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PAGAR 43 VALES DE GASOLINA"
    ''' <summary>
    ''' Concept 43 takes Cap1 when captured, else its prior Total; it is added to PGR1 and is fully
    ''' taxable. p_43_LiquidacionFondoAhorroTrabajador also writes the Total of concept 43, so
    ''' whichever of the two runs last decides it.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PAGAR 44 DEVOLUCION DE FONDO DE AHORRO TRABAJADOR"
    ''' <summary>
    ''' Refund 44 uses the first nonzero capture, or zero if all are zero. When not captured it
    ''' takes the balance of saldo 54 if that entry exists, and otherwise keeps its prior Total.
    ''' Exento and Gravado are both zero.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mANUALES
                With mCONCEPTOS("44")

                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        If Not mSALDOS("54") Is Nothing Then .Total = mSALDOS("54").Saldo
                    End If

                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
#End Region

#Region "PAGAR 44A DEVOLUCION DE FONDO DE AHORRO EMPRESA"
    ''' <summary>
    ''' Refund 44A follows the same rule as 44, but draws on saldo 54A instead of 54.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mANUALES
                With mCONCEPTOS("44A")

                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        If Not mSALDOS("54A") Is Nothing Then .Total = mSALDOS("54A").Saldo
                    End If
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function
#End Region

#Region "PAGAR F42L LIQUIDACION FONDO AHORRO TRABAJADOR"
    ''' <summary>
    ''' Writes concept 43 from the first nonzero capture. When not captured, it uses the annual
    ''' accumulation of concept 54 less half of concept 71's Total, so 5000 and 400 give 4800.
    ''' Exento and Gravado are left unchanged.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'Saldo Anual de Fondo Ahorro a la fecha de liquidacion
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PAGAR F43L LIQUIDACION FONDO AHORRO EMPRESA"
    ''' <summary>
    ''' Uses the same rule as the worker liquidation but writes concept 43A. It also reads 54 and
    ''' 71, so both liquidations get the same amount when neither is captured.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'Saldo Anual de Fondo Ahorro a la fecha de liquidacion
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PAGAR 44Z TRANSFERENCIA LIQUIDACION FONDO AHORRO TRABAJADOR Y EMPRESA"
    ''' <summary>
    ''' Moves refunds 44, 44A and 28 into 44Z and then zeroes all three, so it must run after they
    ''' are computed and only once. A second call would find them zero and, when 44Z is not
    ''' captured, set it to zero. For example 44 1000, 44A 1000 and 28 50 give 44Z 2050.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    ' Unlike the other captured concepts here, 44Z keeps its prior Total when all
                    ' three captures are zero instead of becoming zero.
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The source totals are zeroed even when 44Z was captured, so the captured figure
                ' replaces them instead of adding to them.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
#End Region


End Class
