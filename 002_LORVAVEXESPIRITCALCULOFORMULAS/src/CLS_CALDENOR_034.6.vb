' Computes payroll amounts for attendance and productivity premiums, the savings fund and its
' interest, gasoline vouchers, and savings fund returns and liquidations. Each function reads and
' writes entries of the shared mCONCEPTOS collection, keyed by concept code, and most also set
' that entry's Exento and Gravado split. A captured entry (Capturado with Cap1 to Cap3) overrides
' the computed amount. Several functions read totals other entries already hold (DNOM, DVIG, DAUS,
' DIASO, 40B, 54, 71), so those must be filled first, and several add into the running PGR1 total.
' Any exception is shown in a message box and ends the function, leaving partly written entries as
' they are.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports ConsoftLogic

Partial Public Class CLS_CALDENOR_034
    Implements I_FORMULARIO

    '41 - PREMIO DE ASISTENCIA
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim PTADIARIA As Double
            With mTRABAJADOR
                ' The daily base is the UMA when the concept's AplicaUma text is exactly "SI" and
                ' the minimum wage otherwise, so any other spelling falls back to the minimum
                ' wage.
                PTADIARIA = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim SueldoDiario As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DiasTrabajados As Double = mCONCEPTOS.Item("DNOM").Total
                Dim ExentoTotal As Double

                ' The ceiling is the daily base times the paid days in DNOM, for example 100 × 15
                ' = 1500. It is applied only to computed premiums, never to captured ones.
                ExentoTotal = PTADIARIA * DiasTrabajados

                With mCONCEPTOS.Item("41")
                    ' A captured premium takes the first non-zero of Cap1, Cap2 and Cap3 in that
                    ' order, and 0 when all three are zero.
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
                        ' Category "C" prefers the Cp rate, which multiplies the daily base by
                        ' days present (DVIG minus DAUS): 100 × 0.1 × (15 − 1) = 140. If Cp is not
                        ' positive, the fixed Cc amount is used. If neither is positive, Total
                        ' keeps whatever it held before.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = PTADIARIA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                ' Sc is an amount per 15 days, prorated by days present: 300 / 15
                                ' × 14 = 280. Sp is used only when Sc is not positive, and it
                                ' works like Cp.
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = PTADIARIA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        ' Caps the computed premium at the DNOM-based ceiling, so a 2000 premium
                        ' with a 1500 ceiling becomes 1500.
                        If .Total >= ExentoTotal Then
                            .Total = ExentoTotal
                        End If
                    End If
                    ' Exento is forced to zero, so the whole total goes to Gravado whether the
                    ' premium was captured or computed.
                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Unlike the other concepts, a captured 41A prefers Cap2 and falls back to Cap1
                ' even when Cap1 is zero, and Cap3 is ignored. A concept that is not captured
                ' keeps its prior Total.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' At month end for company "012", characters 5 to 7 of the trimmed position code
                ' select a bonus; for example "ABCD605X" gives "605", which adds 100. The three
                ' code sets do not overlap, so at most one bonus applies, and it is added on top
                ' of any captured amount.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then _
                    .Item("41A").Total += 100
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then _
                    .Item("41A").Total += 150
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then _
                    .Item("41A").Total += 80
                End If
                ' Concept 53E mirrors the final 41A total, bonus included, so 53E must not be
                ' computed independently after this call.
                .Item("53E").Total = .Item("41A").Total

                ' Adds into the shared PGR1 accumulator, which the 41C, 41D, 41E and gasoline
                ' voucher functions also add to.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured 41B uses Cap1 only. Otherwise only company "005" with branch "005"
                ' gets a value, copied from 40B's captured Cap1 rather than its Total. Anyone else
                ' keeps the prior Total.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured Cap1 is a number of days paid at the daily salary, for example 2 ×
                ' 400 = 800. The result is also written to 40B, with 40B fully taxable.
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    Dim faltas As Double
                    ' This compares CategoriaFactor untrimmed, unlike the other fields here, so "S
                    ' " with a trailing space would not match.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        ' Absences count DAUS minus justified DIASO days, so DAUS 2 with DIASO 2
                        ' gives 0 and keeps the one-day premium. Any remaining absence, or any
                        ' DIASR days, cancels it.
                        faltas = .Item("DAUS").Total - .Item("DIASO").Total
                        If faltas <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        ' 40B mirrors 41C only inside these two branches, so other workers leave
                        ' 40B untouched.
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If

                ' PGR1 is increased even when neither branch set 41C, using whatever Total the
                ' entry already held.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' 41D has no computed path: only a captured Cap1 sets the Total, and otherwise the
                ' prior Total flows into PGR1 and Gravado.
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
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same pattern as 41D: Cap1 when captured, otherwise the existing Total is added
                ' to PGR1 and taxed in full.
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


    '42 - FONDO DE AHORRO
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim ptaDiaria As Double
        Dim Exento As Double
        Dim Cpactual As Double
        Dim Cpgenerado As Double
        Dim dias As Integer
        Dim DiasPagados_42 As Double
        Dim DiasAdicionales As Double = 0
        Dim Faltas As Double = 0

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' The prorated ceiling base uses the AplicaUma text flag, while the next
                        ' line uses the separate Exento_UMA boolean flag, so the two ceilings can
                        ' use different bases.
                        ptaDiaria = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim UMA_Diario As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim DVAC As Double = .Item("DVAC").Total
                        ' In calculation mode "F", vacation days are left out of both the exempt
                        ' day count and the paid days.
                        If MOD_CALCULO = "F" Then DVAC = 0

                        ' The monthly ceiling is base × 30 × 10 × 0.13, then prorated per day over
                        ' the counted days. A base of 100 gives 3900 per month, or 130 per day, so
                        ' 15 days give 1950.
                        Exento = ptaDiaria * 30 * 10 * 0.13
                        Exento = (Exento / 30) * (.Item("DNOM").Total + DVAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        ' The second ceiling is the same monthly figure minus what EX42 has
                        ' already accumulated this month, floored at zero: 3900 − 3000 leaves 900.
                        Dim Exento_UMA As Double = UMA_Diario * 30 * 10 * 0.13
                        Exento_UMA = Exento_UMA - mANUALES.Item("EX42").AcumuladoMensual
                        Exento_UMA = IIf(Exento_UMA <= 0, 0, Exento_UMA)

                        dias = mPERIODO.Dias

                        ' A captured fund amount is taken from Cap1 only. The whole of it is
                        ' marked exempt without either ceiling.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If Not mCONCEPTOS.Item("42").Cap1 = 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                Cpgenerado = mCONCEPTOS.Item("42").Total
                            Else
                                Cpgenerado = 0
                                mCONCEPTOS.Item("42").Total = Cpgenerado
                            End If
                            ' In calculation mode "F", a concept not flagged for settlement is
                            ' zeroed and uncaptured, so its captured values do not carry into the
                            ' settlement.
                            If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                                Cpgenerado = 0
                                mCONCEPTOS.Item("42").Cap1 = Cpgenerado
                                mCONCEPTOS.Item("42").Cap2 = Cpgenerado
                                mCONCEPTOS.Item("42").Cap3 = Cpgenerado
                                mCONCEPTOS.Item("42").Total = Cpgenerado
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            .Item("42").Exento = Cpgenerado
                        Else
                            ' The exclusion lists are searched for ",code,", so they need leading
                            ' and trailing commas: ",304,1022," matches "304" but not "30".
                            ' Leaving here skips every later step, including PSGR and the
                            ' executive adjustment.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                            DiasPagados_42 = .Item("DVIG").Total + DVAC + .Item("SEPD").Total + .Item("DPEND").Total

                            '/////ESTRATEGIAS GENERALES///////////////////////////////////////////////////////////////////////////////////
                            DiasAdicionales = DVAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            ' Absences are DAUS minus DIASO. Paid days are DVIG plus vacation,
                            ' DIASC, DPEND and SEPD days minus absences, floored at zero: 15 + 0 −
                            ' (2 − 1) = 14.
                            Faltas = .Item("DAUS").Total - .Item("DIASO").Total
                            DiasPagados_42 = .Item("DVIG").Total + DiasAdicionales - Faltas
                            If DiasPagados_42 <= 0 Then DiasPagados_42 = 0


                            ' Worker types beginning with "S" use the Sp rate, and all others use
                            ' the Cp rate.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                Cpactual = gPARAMS02.FondoAhorroSp
                            Else
                                Cpactual = gPARAMS02.FondoAhorroCp
                            End If

                            ' The contribution is daily salary × paid days × rate, for example 400
                            ' × 14 × 0.13 = 728. Cap1 records the days used.
                            Cpgenerado = mTRABAJADOR.SueldoDiario * DiasPagados_42 * Cpactual

                            .Item("42").Cap1 = DiasPagados_42
                            .Item("42").Total = Cpgenerado

                            If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                                Cpgenerado = 0
                                mCONCEPTOS.Item("42").Cap1 = Cpgenerado
                                mCONCEPTOS.Item("42").Cap2 = Cpgenerado
                                mCONCEPTOS.Item("42").Cap3 = Cpgenerado
                                mCONCEPTOS.Item("42").Total = Cpgenerado
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' Clamping Cpgenerado also caps the Total written back below, not only
                            ' the exempt part. The exempt amount is then the smaller of that value
                            ' and the remaining monthly UMA room.
                            If Cpgenerado > Exento Then Cpgenerado = Exento

                            If Cpgenerado > Exento_UMA Then
                                .Item("42").Exento = Exento_UMA
                            Else
                                .Item("42").Exento = Cpgenerado

                            End If

                        End If
                    End With

                    With mCONCEPTOS
                        ' Cpgenerado here is either the captured amount or the clamped computed
                        ' one, and it replaces the Total set earlier.
                        .Item("42").Total = Cpgenerado
                        .Item("EX42").Total = .Item("42").Exento


                        .Item("PSGR").Total = 0
                        ' PSGR is the taxable remainder of the contribution. It is computed before
                        ' the payroll type 6 reset, so it keeps its value when 42 is zeroed.
                        .Item("PSGR").Total = .Item("42").Total - .Item("EX42").Total

                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            Dim dt_EXTRAS() As DataRow
                            Dim COMP_EJECUTIVA As Boolean
                            ' Single quotes in the worker key are doubled so the DataTable.Select
                            ' filter stays a valid string literal.
                            dt_EXTRAS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            COMP_EJECUTIVA = False
                            If dt_EXTRAS.Length > 0 Then
                                ' Only the first matching row is read, and a DBNull flag counts as
                                ' not executive.
                                COMP_EJECUTIVA = IIf(IsDBNull(dt_EXTRAS(0).Item("COMP_EJECUTIVA")) = False, dt_EXTRAS(0).Item("COMP_EJECUTIVA"), False)
                            End If


                            If COMP_EJECUTIVA Then
                                ' For executive workers in company "001" with a positive concept
                                ' 13, the fund amount is taken out of 13, and 13 becomes fully
                                ' taxable.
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
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
                ' Captured interest takes the first non-zero Cap value. Whatever the Total is,
                ' Exento and Gravado are both set to zero.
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

    '43' -Vales de Gasolina
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' This takes three parameters, unlike the other formulas. Only a captured Cap1
                ' sets the Total, which is added to PGR1 and taxed in full.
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

    '44 Devolución de fondo de ahorro Trabajador
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mTRABAJADOR
                    With mCONCEPTOS.Item("44")
                        ' A captured return takes the first non-zero Cap value but does not touch
                        ' Exento, Gravado or EX44. Only the computed path sets those.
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
                            ' The computed return is the whole balance of saved item "54", treated
                            ' as fully exempt and added into EX44. With no such balance, the entry
                            ' is left unchanged.
                            If mSALDOS.Item("54") IsNot Nothing Then
                                .Total = mSALDOS.Item("54").Saldo
                                .Exento = .Total
                                .Gravado = 0
                                mCONCEPTOS.Item("EX44").Total += .Total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    '44A Devolución de fondo de ahorro Empresa
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mTRABAJADOR
                    With mCONCEPTOS.Item("44A")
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
                            ' Same as the worker return but from balance "54A". It also adds into
                            ' EX44, so EX44 ends up holding the sum of both returns when both run.
                            If mSALDOS.Item("54A") IsNot Nothing Then
                                .Total = mSALDOS.Item("54A").Saldo
                                .Exento = .Total
                                .Gravado = 0
                                mCONCEPTOS.Item("EX44").Total += .Total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    '43 Liquidacion Fondo de Ahorro Trabajador
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' This writes concept "43", the same entry the gasoline voucher function uses, so
            ' whichever runs last decides its Total.
            With mCONCEPTOS.Item("43")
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
                    ' The computed liquidation is the annual accumulation of 54 minus half of 71's
                    ' total, for example 10000 − 2000 / 2 = 9000. Exento and Gravado are not set
                    ' here.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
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
                    ' Uses exactly the same formula as the worker liquidation, reading 54 and 71,
                    ' so both concepts get equal computed totals.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


End Class
