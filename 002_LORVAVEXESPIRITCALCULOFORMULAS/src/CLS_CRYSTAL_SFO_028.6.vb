' Payroll concept formulas for attendance and productivity premiums, gas vouchers, and the savings
' fund: contributions, interest, refunds and liquidation. Each method takes the worker, the period
' and the shared concept collection. It either takes the amount captured by hand (Capturado with
' Cap1..Cap3) or derives one from worker keys, day counters and global parameters, then writes
' Total, Exento and Gravado back into the collection in place. Several methods also add into the
' aggregate concepts PGR1 or PSGR, or read and overwrite other concepts (40B, 53E, 13, 44, 44A,
' 28), so the result depends on the order in which the caller runs them. Exceptions are caught and
' shown in a message box instead of being raised, so the caller carries on with whatever values
' were already written.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets the 41A total in three steps. First a captured value, where a nonzero Cap2 wins over
    ''' Cap1. Then a month-end bonus by position code for company "012". Then the whole amount is
    ''' treated as taxable. Example: captured Cap1 200, Cap2 0, and a position key whose characters
    ''' 5-7 are "610" give 200 + 150 = 350. The three code groups do not overlap, so at most one
    ''' bonus is added. When nothing is captured, the bonus is added to whatever Total already held.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' calcula el concepto: 41A Premio de Asistencia

        Try
            'Traducir conceptos para facilitar la manipulacion
            With mCONCEPTOS
                'Si hubo captura de concepto,  tomamos ese valor
                If .Item("41A").Capturado Then
                    ' A nonzero Cap2 takes precedence; otherwise Cap1 is used, even when it is
                    ' zero.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item(("41A")).Total = .Item("41A").Cap2
                    Else
                        .Item(("41A")).Total = .Item("41A").Cap1
                    End If
                End If

                ' Mid is 1-based, so it compares characters 5 to 7 of the trimmed position key. A
                ' key shorter than 5 characters yields a shorter string and matches no group.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin = True Then
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item(("41A")).Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item(("41A")).Total += 150
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item(("41A")).Total += 80
                    End If
                End If

                ' 53E is overwritten with the final 41A amount, bonus included, so it always
                ' mirrors 41A after this method runs.
                .Item("53E").Total = .Item("41A").Total

                'Sumar a Percepcion Gravable
                .Item("PGR1").Total += .Item("41A").Total

                ' Exento is forced to zero, so Gravado always equals Total. The same pattern
                ' recurs in the methods below.
                .Item(("41A")).Exento = 0
                .Item(("41A")).Gravado = .Item(("41A")).Total - .Item(("41A")).Exento

            End With

        Catch mEX As Exception
            ' Any exception raised inside, such as from an Item lookup, ends here. Assignments
            ' made before the failure stay in the collection.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & mEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 41B uses Cap1. Otherwise only workers with company "005" and branch "005" receive
    ''' a value, copied from 40B. All other uncaptured workers keep the existing Total, which is
    ''' still added to PGR1 in full.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' calcula el concepto: 41B PREMIO ASISTENCIA PERFECTA

        Try
            'Traducir conceptos para facilitar la manipulacion
            With mCONCEPTOS

                If .Item("41B").Capturado Then
                    .Item(("41B")).Total = .Item("41B").Cap1
                Else
                    ' This reads 40B's captured Cap1, not its Total. A 40B Total written by
                    ' p_41C_PREMIO_ASISTENCIA_CC_ does not affect this copy.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If

                'Sumar a Percepcion Gravable
                .Item("PGR1").Total += .Item("41B").Total

                .Item(("41B")).Exento = 0
                .Item(("41B")).Gravado = .Item(("41B")).Total - .Item(("41B")).Exento

            End With

        Catch mEX As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & mEX.Message)
        End Try

    End Function


    ''' <summary>
    ''' When 41C is captured, Cap1 is a number of days paid at the daily salary. Example: Cap1 2 and
    ''' SueldoDiario 300 give 600. When it is not captured, eligible workers get one day's salary,
    ''' which is cancelled by any absence-related mismatch. In both branches 40B receives the same
    ''' amount as a fully taxable concept. Ineligible uncaptured workers leave 40B and 41C
    ''' untouched.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' calcula el concepto: 41C PRIMA ASISTENCIA

        Try
            'Traducir conceptos para facilitar la manipulacion
            Dim mDIFNOMT As Double
            ' mDIFNOMT only holds the DAUS minus DIASO difference used to cancel the premium.
            With mCONCEPTOS
                'Si hubo captura de concepto,  tomamos ese valor
                If .Item("41C").Capturado Then
                    .Item(("41C")).Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' 40B mirrors 41C only in the captured branch and in the eligible branch
                    ' below.
                    .Item("40B").Total = .Item("41C").Total
                    .Item(("40B")).Exento = 0
                    .Item(("40B")).Gravado = .Item(("40B")).Total - .Item(("40B")).Exento

                Else
                    ' Eligibility needs all four conditions: company "002", CategoriaFactor "S",
                    ' worker type SNA or SPA, and department 304 or 1022.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And
                        (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And
                        (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        .Item(("41C")).Total = mTRABAJADOR.SueldoDiario
                        ' Example: SueldoDiario 250, DAUS 7, DIASO 7, DIASR 0 keeps 250. DAUS 8
                        ' gives a difference of 1 and the premium drops to 0. A nonzero DIASR
                        ' alone also drops it to 0.
                        mDIFNOMT = (.Item("DAUS").Total) - (.Item("DIASO").Total)
                        If mDIFNOMT <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item(("41C")).Total = 0
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item(("40B")).Exento = 0
                        .Item(("40B")).Gravado = .Item(("40B")).Total - .Item(("40B")).Exento
                    End If

                End If

                'Sumar a Percepcion Gravable
                .Item("PGR1").Total += .Item("41C").Total

                .Item(("41C")).Exento = 0
                .Item(("41C")).Gravado = .Item(("41C")).Total - .Item(("41C")).Exento


            End With

        Catch mEX As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & mEX.Message)
        End Try


    End Function


    ''' <summary>
    ''' 41D only takes a captured Cap1. Otherwise Total keeps its existing value, which is still
    ''' added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'calcula el concepto: 41D PREMIO PRODUCTIVIDAD

        Try

            With mCONCEPTOS

                If .Item("41D").Capturado Then
                    .Item(("41D")).Total = .Item("41D").Cap1
                End If

                'Sumar a Percepcion Gravable
                .Item("PGR1").Total += .Item("41D").Total

                .Item(("41D")).Exento = 0
                .Item(("41D")).Gravado = .Item(("41D")).Total - .Item(("41D")).Exento

            End With

        Catch mEX As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & mEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as 41D: a captured Cap1 replaces Total, and the full amount goes to PGR1 as
    ''' taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'calcula el concepto: 41E PRODUCTIVIDAD VENTAS

        Try

            With mCONCEPTOS

                If .Item("41E").Capturado Then
                    .Item(("41E")).Total = .Item("41E").Cap1
                End If

                'Sumar a Percepcion Gravable
                .Item("PGR1").Total += .Item("41E").Total

                .Item(("41E")).Exento = 0
                .Item(("41E")).Gravado = .Item(("41E")).Total - .Item(("41E")).Exento

            End With

        Catch mEX As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & mEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Savings fund contribution (42). The amount comes from a captured value or from daily salary
    ''' × eligible days × factor. A computed amount is capped by a prorated fund limit. The exempt
    ''' part is the smaller of the amount and the remaining monthly exempt tope. MOD_CALCULO "F"
    ''' ignores vacation days and zeroes the fund unless the concept is flagged IsFiniquito. Payroll
    ''' type 6 zeroes everything. Company "001" executives also have the fund deducted from concept
    ''' 13.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                        ByVal MOD_CALCULO As String)

        ' calcula el concepto:   42 FONDO DE AHORRO

        Dim mSALARIO_LIMITE As Double
        Dim mTOPE_ExcentoUma As Double
        Dim mLIMITE_FA As Double
        Dim mDIAS_MES As Integer
        Dim mDIAS_SEPD As Double
        Dim mDIAS_VAC As Double
        Dim mFA As Double
        Dim mFACTOR_FA As Double
        Dim mDIASperc As Double
        Dim mDIASderE As Double

        Try

            ' AplicaUma "SI" picks the UMA daily value for the limit; any other text picks the
            ' minimum wage. Exento_UMA makes the same choice for the exempt tope. IIf evaluates
            ' both parameter reads either way.
            mSALARIO_LIMITE = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mSALARIO_EXENTO As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS

                mDIAS_VAC = .Item("DVAC").Total
                ' In mode "F" vacation days are left out of both the limit proration and the
                ' computed day count.
                If MOD_CALCULO = "F" Then
                    mDIAS_VAC = 0
                End If

                ' Limite del fondo de ahorro
                mLIMITE_FA = mSALARIO_LIMITE * 30 * 10 * 0.13
                ' The monthly limit is salary × 30 × 10 × 0.13, prorated per day over the paid day
                ' counters. Example: salary 100 gives 3900 a month, which is 130 a day, so 15 days
                ' gives 1950.
                mLIMITE_FA = (mLIMITE_FA / 30) * (.Item("DNOM").Total + mDIAS_VAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                ' Tope exento
                mTOPE_ExcentoUma = mSALARIO_EXENTO * 30 * 10 * 0.13
                ' The tope is reduced by what was already exempted this month under EX42, the same
                ' key this method writes later. Example: 3900 - 3000 leaves 900; a negative result
                ' becomes 0.
                mTOPE_ExcentoUma -= mANUALES("EX42").AcumuladoMensual
                mTOPE_ExcentoUma = IIf(mTOPE_ExcentoUma <= 0, 0, mTOPE_ExcentoUma)

                mDIAS_MES = mPERIODO.Dias

                ' A captured amount, or 0 when Cap1 is zero, becomes both Total and the whole
                ' Exento. The limit and the tope are not applied in this branch.
                If mCONCEPTOS("42").Capturado Then
                    If mCONCEPTOS("42").Cap1 <> 0 Then
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                        mFA = mCONCEPTOS("42").Total
                    Else
                        mFA = 0
                        mCONCEPTOS("42").Total = mFA
                    End If

                    ' In mode "F" without the IsFiniquito flag, the captured values are wiped and
                    ' Capturado is cleared, so Exento below becomes 0 as well.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        mFA = 0
                        mCONCEPTOS("42").Cap1 = mFA
                        mCONCEPTOS("42").Cap2 = mFA
                        mCONCEPTOS("42").Cap3 = mFA
                        mCONCEPTOS("42").Total = mFA
                        mCONCEPTOS("42").Capturado = False
                    End If

                    .Item("42").Exento = mFA
                Else
                    ' departamento o puesto sin fondo de ahorro
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                        ' A department found in the comma-delimited exclusion list jumps to
                        ' Salida. That leaves 42, EX42, PSGR and 13 as they were. An entry matches
                        ' only when commas surround it in the parameter string, so the first and
                        ' last entries need leading and trailing commas.
                        GoTo Salida
                    End If
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                        GoTo Salida
                    End If

                    ' ¿Y SI HUBO VACACIONES?
                    mDIAS_SEPD = .Item("DVIG").Total + mDIAS_VAC + .Item("SEPD").Total + .Item("DPEND").Total
                    mDIASperc = mDIAS_VAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                    mDIASderE = .Item("DAUS").Total - .Item("DIASO").Total
                    ' Days = DVIG + (vacation + DIASC + DPEND + SEPD) − (DAUS − DIASO). Example:
                    ' DVIG 15, the others 0, DAUS 2, DIASO 1 give 14 days. Negative results are
                    ' floored at 0.
                    mDIAS_SEPD = .Item("DVIG").Total + mDIASperc - mDIASderE
                    If mDIAS_SEPD <= 0 Then
                        mDIAS_SEPD = 0
                    End If

                    ' Worker types starting with "S" use FondoAhorroSp; every other type uses
                    ' FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mFACTOR_FA = gPARAMS02.FondoAhorroSp
                    Else
                        mFACTOR_FA = gPARAMS02.FondoAhorroCp
                    End If

                    ' Obtener la cuota del fondo de ahorro
                    mFA = mTRABAJADOR.SueldoDiario * mDIAS_SEPD * mFACTOR_FA

                    ' Cap1 keeps the day count behind the amount. Total is set to the uncapped
                    ' amount here and replaced by the capped one at the end of the method.
                    .Item("42").Cap1 = mDIAS_SEPD
                    .Item("42").Total = mFA

                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        mFA = 0
                        mCONCEPTOS("42").Cap1 = mFA
                        mCONCEPTOS("42").Cap2 = mFA
                        mCONCEPTOS("42").Cap3 = mFA
                        mCONCEPTOS("42").Total = mFA
                        mCONCEPTOS("42").Capturado = False
                    End If

                    ' Example: SueldoDiario 200 × 14 days × a factor of 0.1 gives 280. If the
                    ' prorated limit is 1950, the amount stays 280. With a remaining tope of 900
                    ' the exempt part is 280; with a tope of 200 it is 200.
                    If mFA > mLIMITE_FA Then mFA = mLIMITE_FA

                    If mFA > mTOPE_ExcentoUma Then
                        .Item("42").Exento = mTOPE_ExcentoUma
                    Else
                        .Item("42").Exento = mFA
                    End If
                End If

                ' Total ends up with the captured amount or the capped computed amount. EX42
                ' copies the exempt part so it can be accumulated under the key read at the start.
                .Item("42").Total = mFA
                .Item("EX42").Total = .Item("42").Exento
                ' Payroll type 6 zeroes the fund and posts nothing to PSGR. Other types add only the
                ' taxable part (total minus exempt) to PSGR.
                If mPERIODO.TipoNomina = 6 Then
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0
                Else
                    .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)
                End If

                ' Only for company "001". The worker's extra-data row is selected with single
                ' quotes doubled so the key is a valid filter literal. A missing row or a DBNull
                ' flag counts as not executive.
                If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                    Dim mDATOSEXTRAS() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "'")
                    Dim mCOMP_EJECUTIVA As Boolean = False
                    If mDATOSEXTRAS.Length > 0 Then
                        mCOMP_EJECUTIVA = IIf(Not IsDBNull(mDATOSEXTRAS(0)("COMP_EJECUTIVA")), mDATOSEXTRAS(0)("COMP_EJECUTIVA"), False)
                    End If
                    If mCOMP_EJECUTIVA Then
                        ' For executives with a positive concept 13, the fund total is subtracted
                        ' from 13 and 13 becomes fully taxable. Example: 5000 - 280 leaves 4720.
                        ' Under payroll type 6 the fund total is 0, so 13 is left as it was.
                        If .Item("13").Total > 0 Then
                            .Item("13").Total -= .Item("42").Total
                            .Item("13").Exento = 0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                        End If
                    End If
                End If

            End With            'mCONCEPTOS

        Catch mEX As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & mEX.Message)
        End Try

' Reached both after normal completion and from the exclusion jumps.
Salida:
        Exit Function

    End Function

    ''' <summary>
    ''' Fund interest comes only from capture: the first nonzero of Cap1, Cap2, Cap3, or 0 when all
    ''' are zero. An uncaptured concept keeps its Total. Exento and Gravado are both zeroed, and
    ''' nothing is added to PGR1.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' estos se capturan manualmente
        'calcula el concepto:  42A   INTERES DE FONDO DE AHORRO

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

        Catch mEX As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & mEX.Message)
        End Try

    End Function


    ''' <summary>
    ''' A captured Cap1 replaces Total, and the full amount is added to PGR1 as taxable.
    ''' p_43_LiquidacionFondoAhorroTrabajador writes the same key "43", so whichever runs later sets
    ''' its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_43_ValesGasolina_


        'calcula el concepto: 43 Vales de Gasolina


        Try

            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item(("43")).Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total
                .Item(("43")).Exento = 0
                .Item(("43")).Gravado = .Item(("43")).Total - .Item(("43")).Exento

            End With

        Catch mEX As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & mEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' The worker refund takes the first nonzero captured value. Without a capture it takes the
    ''' balance of saldo "54" when the collection returns one; otherwise Total stays as it was. Both
    ''' exempt and taxable parts are zero.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        'calcula el concepto: 44 DEVOLUCION FONDO AHORRO TRABAJADOR


        Try

            With mANUALES
            End With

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
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch mEX As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & mEX.Message)
        End Try


    End Function
    ''' <summary>
    ''' Same rules as p_44_DevolucionFondoAhorroTrabajador, but it reads saldo "54A" for the company
    ''' refund.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        'calcula el concepto: 44A DEVOLUCION FONDO AHORRO EMPRESA

        Try

            With mANUALES


            End With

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
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With


        Catch mEX As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & mEX.Message)
        End Try


    End Function

    ''' <summary>
    ''' A capture uses the Cap1, Cap2, Cap3 cascade. Otherwise the amount is the annual accumulation
    ''' of 54 minus half of 71's Total. Example: 12000 - 3000 / 2 = 10500. Exento and Gravado are
    ''' not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        'calcula el concepto: 43 LIQUIDACION FACTOR DE AHORRO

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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)

                End If
            End With

        Catch mEX As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & mEX.Message)
        End Try


    End Function
    ''' <summary>
    ''' The same formula as p_43_LiquidacionFondoAhorroTrabajador, written without parentheses.
    ''' Division binds tighter than subtraction, so the result is identical, stored in 43A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        'calcula el concepto: 43A LIQUIDACION FACTOR DE AHORRO EMPRESA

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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2

                End If
            End With

        Catch mEX As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & mEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Combines the fund liquidation into 44Z: the first nonzero captured value, or 44 + 44A + 28.
    ''' Example: 1000 + 1000 + 200 = 2200. If 44Z is captured but all three Cap values are zero, its
    ''' Total keeps its prior value. This must run after 44, 44A and 28 are computed. A second run
    ''' without a capture yields 0, because the sources are already zeroed.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_44Z_LIQFAEMPTRAB_

        'calcula el concepto: 44Z ORD LIQUIDACION DE FONDO DE AHORRO


        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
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
                ' The source concepts are zeroed even when 44Z is captured, so the liquidation
                ' appears only under 44Z with no exempt or taxable part.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch mEX As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & mEX.Message)
        End Try

    End Function


End Class
