' Computes a set of payroll concepts for one worker and period by reading and writing entries in a
' shared concept collection keyed by code strings such as "31", "42" or "DNOM". Most functions use
' a captured override (Capturado with Cap1 to Cap3) when present. Otherwise they derive a Total
' from day counters already in the collection, global parameters in gPARAMS02 and annual
' accumulations, then split it into Exento and Gravado against a cap. Order matters: p_44Z
' consumes the totals of 44, 44A and 28, and d_53 reads the total of 45. Taxable excess is added
' with += into shared accumulators PGR2 and PSGR, so running a function twice for the same worker
' adds twice. Each function catches its own exceptions and shows a message box, which can leave
' the collection partly updated.
Partial Public Class CLS_CRYSTAL_SYTEFEN
    Implements I_FORMULARIO

    Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPRD As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                ' When captured, the first nonzero of Cap1, Cap2, Cap3 wins, and all three at zero
                ' forces Total to 0. When not captured, Total keeps whatever value it already had.
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If
                ' The exempt cap is 15 days of either the daily UMA or the daily minimum wage,
                ' chosen by Exento_UMA. For example, a daily value of 100 gives a cap of 1500.
                Dim gTOP_EX31 As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Over the cap, for example a Total of 2000 against 1500: EX31 becomes 1500,
                ' Gravado becomes 500, and PGR2 grows by 500.
                If .Item("31").Total > gTOP_EX31 Then
                    .Item("EX31").Total = gTOP_EX31
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = gTOP_EX31
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    ' In this branch EX31 equals Total, so PGR2 grows by zero and Gravado is 0.
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                ' The cap base is the UMA when AplicaUma is "SI" and the minimum wage otherwise.
                ' gTope_EX multiplies it by the payroll days in DNOM, so 100 × 15 days gives a cap
                ' of 1500.
                Dim gUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim gVSM_PP_Diario As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim vDIASNOM As Double = mCONCEPTOS.Item("DNOM").Total
                Dim gTope_EX As Double = gUMA * vDIASNOM
                Dim oCONC As CLS_CONCEPTO = mCONCEPTOS.Item("40")
                With oCONC
                    ' A captured value takes Cap1 only. It skips the exclusion list, the day
                    ' calculation and the cap below.
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        ' Keys are wrapped in commas so that "12" cannot match inside "123". This
                        ' means the parameter list must itself begin and end with a comma for its
                        ' first and last keys to match. An excluded worker exits before Exento and
                        ' Gravado are set.
                        If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") Then Exit Function
                        Dim vDIAS_CONSIDERADOS As Double
                        ' Absence days in DAUS are subtracted only when PagoVigencia is "NO". With
                        ' DVIG 15, SEPD 0, DPEND 1 and DAUS 2, that gives 14 days instead of 16.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            vDIAS_CONSIDERADOS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        Else
                            vDIAS_CONSIDERADOS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        End If
                        ' Only types listed in ",CAR,CES,CJM," get 10% of a daily
                        ' minimum wage per day, so 200 × 0.1 × 15 gives 300. Other types keep
                        ' whatever Total already held.
                        If InStr(",CAR,CES,CJM,", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                            .Total = gPARAMS02.SalarioMinimoDf * 0.1 * vDIAS_CONSIDERADOS
                        End If
                        ' Only computed amounts are capped. At or above the cap, Total becomes
                        ' exactly gTope_EX.
                        If .Total >= gTope_EX Then .Total = gTope_EX
                    End If
                End With
                ' The whole premium is treated as taxable.
                oCONC.Exento = 0
                oCONC.Gravado = oCONC.Total - oCONC.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                ' Follows the same flow as p_40, but for concept 41 and the Trab_p_asis exclusion
                ' list.
                Dim gUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim gVSM_PP_Diario As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim vPorQuincena As Double ' quincena 15 dias semana 7 dias 
                Dim vDIASNOM As Double = mCONCEPTOS.Item("DNOM").Total
                Dim gTope_EX As Double = gUMA * vDIASNOM
                Dim oCONC As CLS_CONCEPTO = mCONCEPTOS.Item("41")
                With oCONC
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") Then Exit Function
                        Dim vDIAS_CONSIDERADOS As Double
                        If gPARAMS02.PagoVigencia = "NO" Then
                            vDIAS_CONSIDERADOS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        Else
                            vDIAS_CONSIDERADOS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        End If
                        ' The first letter of the period category sets 15 for "Q" and 7 for "S".
                        ' Any other letter leaves the value at 0.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                            vPorQuincena = 15
                        ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            vPorQuincena = 7
                        End If
                        If InStr(",CAR,CES,CJM,", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                            .Total = gPARAMS02.SalarioMinimoDf * 0.1 * vDIAS_CONSIDERADOS
                        End If
                        If .Total >= gTope_EX Then .Total = gTope_EX
                    End If
                End With
                ' As in p_40, nothing here is exempt, and an early exit for an excluded worker
                ' skips these two lines.
                oCONC.Exento = 0
                oCONC.Gravado = oCONC.Total - oCONC.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim vDIAS_ADICIONALES As Double = 0
        Dim vAUSENTISMO As Double = 0
        Try
            With mPERIODO
                Dim oTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim oCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim gUMA As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim dRows As DataRow()
                Dim vCOMP_EJECUTIVA As Boolean
                Dim gVSM As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim vGRAVADO, vEXENTO As Double
                Dim vDIASXMES As Int32
                Dim vDIASBASE As Double
                Dim vPORCENTAJE_FA As Double
                Dim vFA As Double
                ' Vacation days from DVAC count toward the base, except in calculation mode "F",
                ' where they are zeroed.
                Dim vDiasFinDeAno As Double = oCON.Item("DVAC").Total
                If MOD_CALCULO = "F" Then vDiasFinDeAno = 0
                ' The taxable ceiling starts as a monthly figure, 30 × 10 × 13% of the daily
                ' value, and is then prorated over the period's days. With a value of 100, the
                ' monthly 3900 becomes 1950 over 15 days.
                vGRAVADO = gUMA * 30 * 10 * 0.13            ' TOPE DE GRAVADO (VALOR IMSS)
                vGRAVADO = vGRAVADO / 30 * (oCON.Item("DNOM").Total + vDiasFinDeAno + oCON.Item("SEPD").Total + oCON.Item("DPEND").Total + oCON.Item("DIASO").Total)
                ' The exempt ceiling is monthly and is not prorated by days. It is reduced by EX42
                ' already accumulated this year and floored at 0. For example, 3900 − 1000 gives
                ' 2900, and 3900 − 5000 gives 0.
                vEXENTO = gVSM * 30 * 10 * 0.13    ' 42 OBTENER FONDO DE AHORRO ( 13% APLICADO A 10 VSM )
                vEXENTO -= oANUAL.Item("EX42").AcumuladoMensual
                vEXENTO = IIf(vEXENTO <= 0, 0, vEXENTO)
                vDIASXMES = .Dias
                ' A captured amount comes from Cap1, or is zero when Cap1 is 0. The whole captured
                ' amount is recorded as exempt, with neither ceiling applied.
                If mCONCEPTOS.Item("42").Capturado Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        vFA = mCONCEPTOS.Item("42").Total
                    Else
                        vFA = 0
                        mCONCEPTOS.Item("42").Total = vFA
                    End If
                    ' In mode "F", a concept not flagged IsFiniquito is wiped, including its
                    ' captures and the Capturado flag, so it pays nothing.
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        vFA = 0
                        mCONCEPTOS.Item("42").Cap1 = vFA
                        mCONCEPTOS.Item("42").Cap2 = vFA
                        mCONCEPTOS.Item("42").Cap3 = vFA
                        mCONCEPTOS.Item("42").Total = vFA
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    oCON.Item("42").Exento = vFA
                Else
                    ' NO PAGAR FONDO DE AHORRO PARA DEPARTAMENTOS 
                    ' DEFINIDOS EN EL ARCHIVO DE VARIABLES GLOBALES
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & oTRAB.ClaveDepartamento.Trim & ",") Then Exit Function
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & oTRAB.ClavePuesto.Trim & ",") Then Exit Function
                    vDIASBASE = oCON.Item("DVIG").Total + vDiasFinDeAno + oCON.Item("SEPD").Total + oCON.Item("DPEND").Total
                    ' Base days are DVIG plus added days (vacation, DIASC, DPEND, SEPD) minus net
                    ' absence (DAUS − DIASO). DVIG 15, DPEND 1, DAUS 2 and DIASO 1 gives 15 + 1 −
                    ' 1 = 15.
                    vDIAS_ADICIONALES = vDiasFinDeAno + oCON.Item("DIASC").Total + oCON.Item("DPEND").Total + oCON.Item("SEPD").Total
                    vAUSENTISMO = oCON.Item("DAUS").Total - oCON.Item("DIASO").Total
                    vDIASBASE = oCON.Item("DVIG").Total + vDIAS_ADICIONALES - vAUSENTISMO
                    If vDIASBASE <= 0 Then vDIASBASE = 0
                    ' A worker type whose first letter is "S" uses FondoAhorroSp, and every other
                    ' type uses FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        vPORCENTAJE_FA = gPARAMS02.FondoAhorroSp
                    Else
                        vPORCENTAJE_FA = gPARAMS02.FondoAhorroCp
                    End If
                    ' Salary 500 × 15 days × 0.13 gives 975. Cap1 then stores the day count, not
                    ' money, for display.
                    vFA = oTRAB.SueldoDiario * vDIASBASE * vPORCENTAJE_FA
                    oCON.Item("42").Cap1 = vDIASBASE
                    oCON.Item("42").Total = vFA
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        vFA = 0
                        mCONCEPTOS.Item("42").Cap1 = vFA
                        mCONCEPTOS.Item("42").Cap2 = vFA
                        mCONCEPTOS.Item("42").Cap3 = vFA
                        mCONCEPTOS.Item("42").Total = vFA
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    ' The prorated taxable ceiling lowers the amount itself, and Total is
                    ' overwritten with it below. The exempt part is then the smaller of the amount
                    ' and the remaining exempt ceiling.
                    If vFA > vGRAVADO Then vFA = vGRAVADO
                    If vFA > vEXENTO Then
                        oCON.Item("42").Exento = vEXENTO
                    Else
                        oCON.Item("42").Exento = vFA
                    End If
                End If
                ' EX42 mirrors the exempt part of 42, in both the captured and the computed path.
                oCON.Item("42").Total = vFA
                oCON.Item("EX42").Total = oCON.Item("42").Exento
                ' For payroll type 6 the concept and its exempt mirror are zeroed, and nothing is
                ' added to PSGR.
                If .TipoNomina = 6 Then
                    oCON.Item("42").Total = 0
                    oCON.Item("EX42").Total = 0
                    oCON.Item("42").Exento = 0
                    oCON.Item("42").Gravado = 0
                Else
                    ' Only the taxable remainder (Total − EX42) accumulates into PSGR.
                    oCON.Item("PSGR").Total += (oCON.Item("42").Total - oCON.Item("EX42").Total)
                End If
                If oTRAB.ClaveCompania.Trim = "001" Then
                    ' Apostrophes in the worker key are doubled so the key stays a valid
                    ' DataTable.Select string literal.
                    dRows = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & oTRAB.Clave.Trim.Replace("'", "''") & "'")
                    vCOMP_EJECUTIVA = False
                    ' A missing row or a DBNull flag both leave vCOMP_EJECUTIVA False.
                    If dRows.Length > 0 Then vCOMP_EJECUTIVA = IIf(Not IsDBNull(dRows(0)("COMP_EJECUTIVA")), dRows(0)("COMP_EJECUTIVA"), False)
                    If vCOMP_EJECUTIVA Then
                        ' For flagged workers with a positive concept 13, the savings amount is
                        ' deducted from 13. The remaining amount is then made fully taxable.
                        If oCON.Item("13").Total > 0 Then
                            oCON.Item("13").Total -= oCON.Item("42").Total
                            oCON.Item("13").Exento = 0
                            oCON.Item("13").Gravado = oCON.Item("13").Total - oCON.Item("13").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mCONCEPTOS.Item("44")
                    ' Captured values use the first nonzero Cap, or 0 if none is set.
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
                        ' Otherwise Total takes the worker's balance "54". If that balance is
                        ' absent, Total keeps its previous value. The refund is recorded with both
                        ' Exento and Gravado at 0.
                        If Not mSALDOS.Item("54") Is Nothing Then .Total = mSALDOS.Item("54").Saldo
                    End If
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                          mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mCONCEPTOS.Item("44A")
                    ' Follows the same logic as p_44, but for concept 44A and balance "54A".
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
                        If Not mSALDOS.Item("54A") Is Nothing Then .Total = mSALDOS.Item("54A").Saldo
                    End If
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If every Cap is zero, no branch matches, so the captured 44Z keeps its previous
                ' Total.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' The combined amount is the sum of 44, 44A and 28, so p_44 and p_44A must run
                    ' first.
                    .Item("44Z").Total = (.Item("44").Total + .Item("44A").Total + .Item("28").Total)
                End If
                ' The component totals are cleared after being combined, so that the liquidation
                ' amount is carried only by 44Z.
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

    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oTRAB As CLS_TRABAJADORc
        Try
            With mPERIODO
                oTRAB = mTRABAJADOR
                Dim oCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oANU As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim vDIASBASE, vDIASANUALES As Double
                Dim gVD_Diario As Double
                Dim vVALES_DESPENSAAX As Double
                Dim vTopeExento As Double
                ' Base days are DVIG + DVAC + SEPD + DPEND minus net absence (DAUS − DIASO).
                vDIASBASE = mCONCEPTOS.Item("DVIG").Total + _
                            mCONCEPTOS.Item("DVAC").Total + _
                            mCONCEPTOS.Item("SEPD").Total + _
                            mCONCEPTOS.Item("DPEND").Total
                vDIASBASE = vDIASBASE - (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total)
                ' A worker hired inside the period is paid from the hire date through the period
                ' end, both inclusive. Hired on the 10th with the period ending on the 15th gives
                ' 6 days.
                If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And _
                   mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                    vDIASBASE = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                End If
                vDIASANUALES = oANU.Item("DVIG").AcumuladoMensual + _
                               oANU.Item("DVAC").AcumuladoMensual + _
                               oANU.Item("SEPD").AcumuladoMensual + _
                               oANU.Item("DPEND").AcumuladoMensual
                vDIASANUALES = vDIASANUALES - (oANU.Item("DAUS").AcumuladoMensual - oANU.Item("DIASO").AcumuladoMensual)
                Dim vBASE_CALCULO As Double = vDIASBASE + vDIASANUALES
                Dim vVD As Double
                Dim vDIASXMES As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim gVSM_VD As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim gVSM_VD_Exento As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Computed vouchers are capped at 30.4 times the daily value chosen by AplicaUma.
                gVD_Diario = gVSM_VD * 30.4
                ' The exempt ceiling is 30 days of the value chosen by Exento_UMA, minus EX49
                ' already accumulated, floored at 0.
                vTopeExento = gVSM_VD_Exento * 30
                vTopeExento -= oANU.Item("EX49").AcumuladoMensual
                vTopeExento = IIf(vTopeExento <= 0, 0, vTopeExento)

                vVD = 0
                If mCONCEPTOS.Item("45").Capturado Then
                    ' A captured Cap1 is used as is, without the 30.4-day cap. Only its exempt
                    ' share is limited.
                    vVD = mCONCEPTOS.Item("45").Cap1
                    If vVD > vTopeExento Then
                        vVALES_DESPENSAAX = vTopeExento
                    Else
                        vVALES_DESPENSAAX = vVD
                    End If
                Else
                    Dim vPORCENTAJE As Double
                    ' S: SINDICALIZADO C: CONFIANZA
                    vPORCENTAJE = IIf(oTRAB.CategoriaFactor.Trim = "C", _
                                      gPARAMS02.ValesDespensaCp, _
                                      gPARAMS02.ValesDespensaSp)
                    ' Salary 500 × 15 days × 0.1 gives 750, below a cap of 100 × 30.4 = 3040. With
                    ' an exempt ceiling of 3000 − 2500 = 500, the exempt part is 500 and the
                    ' taxable part is 250.
                    vVD = oTRAB.SueldoDiario * vDIASBASE * vPORCENTAJE
                    If vVD > gVD_Diario Then
                        vVD = gVD_Diario
                    End If
                    If vVD > vTopeExento Then
                        vVALES_DESPENSAAX = vTopeExento
                    Else
                        vVALES_DESPENSAAX = vVD
                    End If
                End If

                ' A zero or negative amount leaves concepts 45, 49 and EX49 and PSGR untouched.
                If vVD > 0 Then
                    oCON.Item("45").Total = vVD
                    oCON.Item("45").Exento = vVALES_DESPENSAAX
                    ' Concepts 49 and EX49 both receive the exempt amount, and EX49 feeds the
                    ' annual accumulation read above.
                    oCON.Item("49").Total = vVALES_DESPENSAAX
                    oCON.Item("EX49").Total = vVALES_DESPENSAAX
                    oCON.Item("PSGR").Total += oCON.Item("45").Total - oCON.Item("45").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & oTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRAB As CLS_TRABAJADORc = mTRABAJADOR
                ' Without a capture, Total keeps its existing value. The whole amount is taxable.
                If .Item("46").Capturado Then .Item("46").Total = .Item("46").Cap1
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPRD As CLS_PERIODO = mPERIODO
                ' A captured Cap1 overwrites both 53 and 45 totals. The exempt part of 45 and its
                ' PSGR contribution are not recomputed here.
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    ' Without a capture, the deduction mirrors the voucher total, so p_45 must run
                    ' before this.
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Follows the same pattern as p_46: captured Cap1 or the existing Total, all of it
                ' taxable.
                If .Item("50").Capturado Then .Item("50").Total = .Item("50").Cap1
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function

    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Only the captured Cap1 is copied. Exento and Gravado are left as they are.
                    If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Like p_890Z, this only copies the captured Cap1 into Total and leaves the
                    ' exempt and taxable split alone.
                    If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

End Class
