' Payroll formulas for attendance and productivity bonuses, fuel vouchers and the savings fund
' with its interest, refunds and settlements, each working on one worker's concept collection for
' one period. Each method reads its concept's captured values (Capturado, Cap1 to Cap3) or derives
' a total from other concepts, saldos and global parameters, then writes Total, Exento and Gravado
' back into the same shared collection. Several methods also add to the accumulators PGR1 or PSGR,
' or read and overwrite other concepts such as 40B, 13, 44, 44A and 28. The caller must therefore
' run them in an order where those inputs are already computed. Errors are shown in a message box
' rather than rethrown, so any writes made before the failure stay in the collection.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO


    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41A_PREMIO_ASISTENCIA_A_
        Try

            With mCONCEPTOS
                ' A captured amount takes Cap2 when it is nonzero and otherwise Cap1. If the
                ' concept is not captured, Total keeps whatever it already held before the
                ' position bonus below is added.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = CDbl(.Item("41A").Cap2)
                    Else
                        .Item("41A").Total = CDbl(.Item("41A").Cap1)
                    End If
                End If
                ' The extra amount depends on characters 5 to 7 of the trimmed position key, since
                ' Mid is 1-based. For example, a key "ABCD610X" gives "610": in company "012" at
                ' month end, a captured Cap1 of 500 with Cap2 0 becomes 650. The three position
                ' groups do not overlap, so at most one bonus is added.
                If (mTRABAJADOR.ClaveCompania.Trim() = "012" And mPERIODO.IsMesFin) Then
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If
                ' 53E mirrors the final 41A amount, bonus included. The same amount is then added
                ' to the PGR1 accumulator.
                .Item("53E").Total = .Item("41A").Total

                .Item("PGR1").Total += .Item("41A").Total
                ' The bonus is fully taxable: Exento is forced to 0, so Gravado equals Total.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " + ex.Message)
        End Try
    End Function

    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41B_ASISTENCIA_PERFECTA_
        Try

            With mCONCEPTOS
                ' A captured value wins. Otherwise only company "005" with branch "005" copies the
                ' captured Cap1 of 40B. Any other worker keeps the existing 41B Total.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If


                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " + ex.Message)
        End Try
    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41C_PREMIO_ASISTENCIA_CC_

        Try

            With mCONCEPTOS
                ' For captured entries, Cap1 is taken as a count of days and multiplied by
                ' SueldoDiario, for example 2 days at 300 gives 600. The result is mirrored into
                ' 40B as a fully taxable amount.
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' Automatic eligibility requires company "002", CategoriaFactor "S", worker
                    ' type SNA or SPA and department 304 or 1022. An eligible worker starts with
                    ' one daily wage.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        ' Any gap between DAUS and DIASO, or any DIASR value, cancels the bonus.
                        ' For example, DAUS 1 and DIASO 0 gives difeDias 1, so 41C and 40B become
                        ' 0.
                        Dim difeDias As Double = .Item("DAUS").Total - .Item("DIASO").Total
                        If difeDias <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If
                ' Whichever branch ran, 41C is added to PGR1 and treated as fully taxable. A
                ' worker who is neither captured nor eligible adds the previous 41C Total.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " + ex.Message)
        End Try
    End Function

    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41D_PREMIO_PRODUCTIVIDAD_
        Try

            With mCONCEPTOS

                ' Only a captured Cap1 sets the total. Otherwise the prior Total is still added to
                ' PGR1 and marked fully taxable.
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " + ex.Message)
        End Try
    End Function

    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41E_PRODUCTIVIDAD_VENTAS_
        Try

            With mCONCEPTOS

                ' Same pattern as 41D: a captured Cap1 or the existing Total goes to PGR1 as fully
                ' taxable.
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund contribution (concept 42) and its exempt share, feeds the taxable
    ''' remainder into PSGR, and may deduct the contribution from concept 13. MOD_CALCULO "F"
    ''' ignores vacation days and zeroes the concept unless it is flagged IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) 'Implements I_FORMULARIO.p_42_FondoAhorro
        Dim lPeriodo As CLS_PERIODO
        Dim lTrabajador As CLS_TRABAJADORc
        Dim lConceptos As CLS_COLLECTION_CONCEPTOS
        Dim lAnuales As CLS_COLLECTION_CONCEPTOS
        Dim lTopeIPP As Double
        Dim lTopeIPP_Semanal As Double
        Dim lDiasSe As Integer
        Dim lDiasOs As Double
        Dim lPSem As Double
        Dim lDR As Double = 0
        Dim lDD As Double = 0


        Try

            lPeriodo = mPERIODO
            lTrabajador = mTRABAJADOR

            lConceptos = mCONCEPTOS
            lAnuales = mANUALES

            ' Both bases come from gPARAMS02. AplicaUma "SI" selects the daily UMA for the period
            ' cap, and the separate Exento_UMA flag selects the base for the exempt cap.
            Dim lSdoMin As Double = CDbl(IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim lSdoMinEx_1 As Double = CDbl(IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim lTopeVacAdic As Double = lConceptos.Item("DVAC").Total
            If MOD_CALCULO = "F" Then lTopeVacAdic = 0

            ' 30 * 10 * 0.13 multiplies the base by 39. This monthly figure is prorated per day
            ' over DNOM, vacation, SEPD, DPEND and DIASO days. For example, a base of 100 gives
            ' 3900, which is 130 a day, so 15 days give a cap of 1950.
            lTopeIPP = lSdoMin * 30 * 10 * 0.13

            lTopeIPP = lTopeIPP / 30 * (lConceptos.Item("DNOM").Total + lTopeVacAdic + lConceptos.Item("SEPD").Total + lConceptos.Item("DPEND").Total + lConceptos.Item("DIASO").Total)

            ' The exempt cap uses the same factor of 39, less what EX42 has already exempted this
            ' month, and is floored at zero. For example, a base of 100 with 3000 already exempt
            ' leaves 900.
            lTopeIPP_Semanal = lSdoMinEx_1 * 30 * 10 * 0.13
            lTopeIPP_Semanal -= lAnuales.Item("EX42").AcumuladoMensual
            lTopeIPP_Semanal = IIf(lTopeIPP_Semanal <= 0, 0, lTopeIPP_Semanal)
            lDiasSe = lPeriodo.Dias

            ' A captured contribution skips the formula entirely. Its whole amount becomes exempt,
            ' so it adds nothing taxable to PSGR at FINALIZA.
            If mCONCEPTOS.Item("42").Capturado Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    lPSem = mCONCEPTOS.Item("42").Total
                Else
                    lPSem = 0
                    mCONCEPTOS.Item("42").Total = lPSem
                End If

                ' In an "F" calculation a concept not flagged IsFiniquito is cleared and
                ' un-captured. Exento then also becomes 0.
                If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                    lPSem = 0
                    mCONCEPTOS.Item("42").Cap1 = lPSem
                    mCONCEPTOS.Item("42").Cap2 = lPSem
                    mCONCEPTOS.Item("42").Cap3 = lPSem
                    mCONCEPTOS.Item("42").Total = lPSem
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                lConceptos.Item("42").Exento = lPSem

                GoTo FINALIZA
            End If

            ' The trimmed department key is wrapped in commas so that, for example, "30" cannot
            ' match inside ",304,". The parameter list therefore needs leading and trailing commas
            ' for its first and last entries to match. GoTo FIN leaves every concept untouched.
            If InStr(gPARAMS02.NoPagaFondoDepto, "," & lTrabajador.ClaveDepartamento.Trim & ",") <> 0 Then GoTo FIN


            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & lTrabajador.ClavePuesto.Trim & ",") <> 0 Then GoTo FIN


            lDiasOs = lConceptos.Item("DVIG").Total + lTopeVacAdic + lConceptos.Item("SEPD").Total + lConceptos.Item("DPEND").Total
            lDR = lTopeVacAdic + lConceptos.Item("DIASC").Total + lConceptos.Item("DPEND").Total + lConceptos.Item("SEPD").Total
            lDD = lConceptos.Item("DAUS").Total - lConceptos.Item("DIASO").Total
            ' Paid days are the valid days plus vacation, DIASC, DPEND and SEPD days, less the
            ' DAUS-over-DIASO gap, floored at 0. For example, DVIG 15 with DAUS 2 and DIASO 0
            ' gives 13 days. The days are stored in Cap1.
            lDiasOs = (lConceptos.Item("DVIG").Total + lDR) - lDD

            If lDiasOs <= 0 Then lDiasOs = 0

            Dim lFactor As Double
            ' Worker types starting with "S" use FondoAhorroSp and all others use FondoAhorroCp.
            ' With a daily wage of 200, 13 days and a factor of 0.1, the contribution is 260.
            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                lFactor = gPARAMS02.FondoAhorroSp
            Else
                lFactor = gPARAMS02.FondoAhorroCp
            End If

            lPSem = lTrabajador.SueldoDiario * lDiasOs * lFactor
            lConceptos.Item("42").Cap1 = lDiasOs
            lConceptos.Item("42").Total = lPSem

            If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                lPSem = 0
                mCONCEPTOS.Item("42").Cap1 = lPSem
                mCONCEPTOS.Item("42").Cap2 = lPSem
                mCONCEPTOS.Item("42").Cap3 = lPSem
                mCONCEPTOS.Item("42").Total = lPSem
                mCONCEPTOS.Item("42").Capturado = False
            End If

            ' The contribution itself is capped at the prorated limit. Only then is the exempt
            ' part capped at the remaining monthly exempt room, so Exento never exceeds the
            ' contribution.
            If lPSem > lTopeIPP Then lPSem = lTopeIPP

            If lPSem > lTopeIPP_Semanal Then
                lConceptos.Item("42").Exento = lTopeIPP_Semanal
            Else
                lConceptos.Item("42").Exento = lPSem
            End If

FINALIZA:
            ' Both paths meet here: Total takes the capped amount, EX42 records the exempt part,
            ' and only the difference is added to PSGR.
            lConceptos.Item("42").Total = lPSem
            lConceptos.Item("EX42").Total = lConceptos.Item("42").Exento
            lConceptos.Item("PSGR").Total += lConceptos.Item("42").Total - lConceptos.Item("EX42").Total

            ' Payroll type 6 zeroes 42 and EX42 after PSGR has already been incremented above.
            If lPeriodo.TipoNomina = 6 Then
                lConceptos.Item("42").Total = 0
                lConceptos.Item("EX42").Total = 0
                lConceptos.Item("42").Exento = 0
                lConceptos.Item("42").Gravado = 0
            End If


            If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                ' For company "001" the worker's row is looked up in the extra-data table, with
                ' single quotes in the key doubled for the Select filter. A missing row or a
                ' DBNull flag counts as not executive.
                Dim row As DataRow() = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "'")
                Dim Ejecutiva As Boolean = False
                If row.Length > 0 Then
                    Ejecutiva = CBool(IIf(IsDBNull(row(0).Item("COMP_EJECUTIVA")) = False, row(0).Item("COMP_EJECUTIVA"), False))
                End If

                If Ejecutiva = True Then
                    ' For executive workers with a positive concept 13, the fund contribution is
                    ' deducted from 13. Concept 13 is then recomputed as fully taxable, and the
                    ' result can fall below zero.
                    If lConceptos.Item("13").Total > 0 Then
                        lConceptos.Item("13").Total -= lConceptos.Item("42").Total
                        lConceptos.Item("13").Exento = 0
                        lConceptos.Item("13").Gravado = lConceptos.Item("13").Total - lConceptos.Item("13").Exento
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try
FIN:
    End Function

    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_42A_InteresesFondoAhorro
        Try

            Dim lConcepto As CLS_CONCEPTO = mCONCEPTOS.Item("42A")

            ' A captured amount is the first nonzero of Cap1, Cap2 and Cap3, or 0 when all three
            ' are zero. Interest is neither added to PGR1 nor split into taxable and exempt parts,
            ' since both Exento and Gravado are 0.
            If lConcepto.Capturado Then
                If lConcepto.Cap1 <> 0 Then
                    lConcepto.Total = CDbl(lConcepto.Cap1)
                ElseIf lConcepto.Cap2 <> 0 Then
                    lConcepto.Total = CDbl(lConcepto.Cap2)
                ElseIf lConcepto.Cap3 <> 0 Then
                    lConcepto.Total = CDbl(lConcepto.Cap3)
                Else
                    lConcepto.Total = 0
                End If
            End If

            lConcepto.Exento = 0
            lConcepto.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
        End Try

    End Function

    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_43_ValesGasolina_

        Try

            With mCONCEPTOS

                ' Only a captured Cap1 sets the voucher amount, and the existing Total is
                ' otherwise kept. This writes the same concept "43" as
                ' p_43_LiquidacionFondoAhorroTrabajador.
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " + ex.Message)
        End Try
    End Function

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_44_DevolucionFondoAhorroTrabajador
        Try

            Dim lConcepto As CLS_CONCEPTO
            With mANUALES

                lConcepto = mCONCEPTOS.Item("44")
                ' A captured amount is the first nonzero of Cap1 to Cap3. Otherwise the worker's
                ' refund is the current saldo of "54"; when that saldo is absent, Total is left as
                ' it was.
                If lConcepto.Capturado Then
                    If lConcepto.Cap1 <> 0 Then
                        lConcepto.Total = CDbl(lConcepto.Cap1)
                    ElseIf lConcepto.Cap2 <> 0 Then
                        lConcepto.Total = CDbl(lConcepto.Cap2)
                    ElseIf lConcepto.Cap3 <> 0 Then
                        lConcepto.Total = CDbl(lConcepto.Cap3)
                    Else
                        lConcepto.Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        lConcepto.Total = mSALDOS.Item("54").Saldo
                    End If
                End If

                ' Refunds are neither added to PGR1 nor given taxable or exempt amounts.
                lConcepto.Exento = 0
                lConcepto.Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_44A_DevolucionFondoAhorroEmpresa
        Try

            Dim lConcepto As CLS_CONCEPTO
            With mANUALES

                lConcepto = mCONCEPTOS.Item("44A")
                ' Mirrors p_44_DevolucionFondoAhorroTrabajador, with the company's saldo "54A" as
                ' the fallback source.
                If lConcepto.Capturado Then
                    If lConcepto.Cap1 <> 0 Then
                        lConcepto.Total = CDbl(lConcepto.Cap1)
                    ElseIf lConcepto.Cap2 <> 0 Then
                        lConcepto.Total = CDbl(lConcepto.Cap2)
                    ElseIf lConcepto.Cap3 <> 0 Then
                        lConcepto.Total = CDbl(lConcepto.Cap3)
                    Else
                        lConcepto.Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        lConcepto.Total = mSALDOS.Item("54A").Saldo
                    End If
                End If

                lConcepto.Exento = 0
                lConcepto.Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_43_LiquidacionFondoAhorroTrabajador
        Try
            Dim lConcepto As CLS_CONCEPTO
            lConcepto = mCONCEPTOS.Item("43")
            ' A captured amount is the first nonzero of Cap1 to Cap3.
            If lConcepto.Capturado Then
                If lConcepto.Cap1 <> 0 Then
                    lConcepto.Total = CDbl(lConcepto.Cap1)
                ElseIf lConcepto.Cap2 <> 0 Then
                    lConcepto.Total = CDbl(lConcepto.Cap2)
                ElseIf lConcepto.Cap3 <> 0 Then
                    lConcepto.Total = CDbl(lConcepto.Cap3)
                Else
                    lConcepto.Total = 0
                End If
            Else
                ' Without capture, the settlement is the annual accumulation of 54 less half of
                ' concept 71's Total. For example, 10000 accumulated and 71 at 1000 gives 9500.
                ' Exento and Gravado are not touched.
                lConcepto.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_43A_LiquidacionFondoAhorroEmpresa
        Try
            Dim lConcepto As CLS_CONCEPTO
            lConcepto = mCONCEPTOS.Item("43A")
            ' Same capture order as the worker settlement: the first nonzero of Cap1, Cap2 and
            ' Cap3.
            If lConcepto.Capturado Then
                If lConcepto.Cap1 <> 0 Then
                    lConcepto.Total = CDbl(lConcepto.Cap1)
                ElseIf lConcepto.Cap2 <> 0 Then
                    lConcepto.Total = CDbl(lConcepto.Cap2)
                ElseIf lConcepto.Cap3 <> 0 Then
                    lConcepto.Total = CDbl(lConcepto.Cap3)
                Else
                    lConcepto.Total = 0
                End If
            Else
                ' Same formula as the worker settlement, based on concept 54A.
                lConcepto.Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_44Z_LIQFAEMPTRAB_

        Try

            With mCONCEPTOS
                ' Takes the first nonzero captured value. When the concept is captured but all
                ' three values are zero, Total keeps whatever it already held.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = CDbl(.Item("44Z").Cap1)
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = CDbl(.Item("44Z").Cap2)
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = CDbl(.Item("44Z").Cap3)
                    End If
                Else
                    ' Without capture, the combined settlement sums 44, 44A and 28. It must
                    ' therefore run after those concepts have been computed.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The three source concepts are zeroed even when 44Z was captured, so that their
                ' amounts are not paid a second time beside the combined total.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' The combined settlement is reported with no taxable or exempt split.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
        End Try
    End Function


End Class
