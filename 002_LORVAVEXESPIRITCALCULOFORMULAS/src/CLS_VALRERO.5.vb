' Computes one payroll period's amount for a set of earning and savings-fund concepts for one
' worker. It writes the Total, Exento and Gravado of entries in the concept collection, looked up
' by code. Most methods take a captured value first, using the first non-zero of Cap1, Cap2 and
' Cap3, and otherwise apply a formula built from day-count entries, the worker's daily salary and
' rates in gPARAMS02. Several methods add into shared entries (PGR1, EXEN, EX42, EX49), and p_44Z
' reads and then zeroes the totals left by p_44 and p_44A, so call order and running each method
' once per pass both matter. Every method catches its own exceptions and shows them in a message
' box, so any assignments made before the failure stay in place.
Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Tips: a captured Cap1 replaces the total, the result is added into PGR1, and the whole
    ''' amount is taxable.
    ''' </summary>
    Public Function p_35_PROPINAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' When the concept is not captured, Total keeps whatever value it already held,
                ' and that value is what goes into PGR1.
                If mCONCEPTOS("35").Capturado Then mCONCEPTOS("35").Total = mCONCEPTOS("35").Cap1


                ' PGR1 is increased, not set, so calling this twice in one pass adds the tip
                ' amount twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("35").Total


                ' Nothing is exempt here, so Gravado always ends up equal to Total.
                mCONCEPTOS("35").Exento = 0
                mCONCEPTOS("35").Gravado = mCONCEPTOS("35").Total - mCONCEPTOS("35").Exento


            End With

        Catch ex As Exception

            MessageBox.Show("p_35_PROPINAS_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Punctuality bonus: either the first non-zero captured value, or daily salary times attended
    ''' days times a rate chosen by category. Any DIASF or DIASS days cancel the computed bonus
    ''' entirely.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim UMAXDIA As Double

        Dim PORCENTAJE As Double

        Dim DAUS_ASIS As Double
        Dim CUANTOS As Double

        Dim ContSindical As Double

        Try

            With Me
                ContSindical = 1.16
            End With

            UMAXDIA = gPARAMS02.UMA_Diario

            With mCONCEPTOS


                ' Only a trimmed category of exactly "C" gets PremioPuntualidadCp; every other
                ' category gets PremioPuntualidadSp.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    PORCENTAJE = gPARAMS02.PremioPuntualidadCp
                Else
                    PORCENTAJE = gPARAMS02.PremioPuntualidadSp
                End If


                pre40:

                ' Captured values are tried in the order Cap1, Cap2, Cap3, and the first non-zero
                ' one wins; if all three are zero the total is forced to 0 rather than left
                ' unchanged.
                If .Item("40").Capturado Then
                    If .Item("40").Cap1 <> 0 Then
                        .Item("40").Total = .Item("40").Cap1
                    ElseIf .Item("40").Cap2 <> 0 Then
                        .Item("40").Total = .Item("40").Cap2
                    ElseIf .Item("40").Cap3 <> 0 Then
                        .Item("40").Total = .Item("40").Cap3
                    Else
                        .Item("40").Total = 0
                    End If

                Else

                    ' Paid days come from the current, vacation, pending and DIASC day entries;
                    ' each absence or incapacity count listed next is then subtracted one by one.
                    DAUS_ASIS = .Item("DVIG").Total _
                        + .Item("DVAC").Total _
                        + .Item("DPEND").Total _
                        + .Item("DIASC").Total

                    DAUS_ASIS = DAUS_ASIS - .Item("DINCAP").Total
                    DAUS_ASIS = DAUS_ASIS - .Item("DIASF").Total
                    DAUS_ASIS = DAUS_ASIS - .Item("DIASJ").Total
                    DAUS_ASIS = DAUS_ASIS - .Item("DIASM").Total
                    DAUS_ASIS = DAUS_ASIS - .Item("DIAST").Total
                    DAUS_ASIS = DAUS_ASIS - .Item("DIASP").Total
                    DAUS_ASIS = DAUS_ASIS - .Item("DIASR").Total
                    DAUS_ASIS = DAUS_ASIS - .Item("DIASS").Total
                    DAUS_ASIS = DAUS_ASIS - .Item("DIASX").Total

                    ' Example: SueldoDiario 200, DVIG 15, DIASJ 1 and all other day entries 0 give
                    ' 14 days, so CUANTOS is 2800, and a rate of 0.1 makes the bonus 280.
                    CUANTOS = mTRABAJADOR.SueldoDiario * DAUS_ASIS

                    .Item("40").Total = CUANTOS * PORCENTAJE

                    ' Forfeiture rule: a single DIASF or DIASS day zeroes the bonus even after it
                    ' has been computed. This applies only to the computed branch, never to a
                    ' captured amount.
                    If .Item("DIASF").Total + .Item("DIASS").Total > 0 Then
                        .Item("40").Total = 0
                    End If

                End If

                ' The bonus is treated as fully taxable.
                .Item("40").Exento = 0
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Captured Cap1 becomes the total, the total is added into PGR1, and all of it is taxable.
    ''' With no capture, the existing Total is used unchanged.
    ''' </summary>
    Public Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("40A").Capturado Then .Item("40A").Total = .Item("40A").Cap1


                ' This accumulates into PGR1 in the same way as p_35 and p_43_ValesGasolina_, so
                ' each of these must run only once per pass.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40A").Total

                .Item("40A").Exento = 0
                .Item("40A").Gravado = .Item("40A").Total - .Item("40A").Exento


            End With

        Catch ex As Exception

            MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Attendance bonus: either captured, or the daily UMA times attended days times a category
    ''' rate. The rate is applied after the day calculation.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim DAUS_ASIS As Double
        Dim UMAXDIA As Double
        Dim PORCENTAJE As Double
        Dim IMPORTE As Double

        Try

            UMAXDIA = gPARAMS02.UMA_Diario

            With mCONCEPTOS


                pre41:

                If .Item("41").Capturado Then

                    If .Item("41").Cap1 <> 0 Then
                        .Item("41").Total = .Item("41").Cap1
                    ElseIf .Item("41").Cap2 <> 0 Then
                        .Item("41").Total = .Item("41").Cap2
                    ElseIf .Item("41").Cap3 <> 0 Then
                        .Item("41").Total = .Item("41").Cap3
                    Else
                        .Item("41").Total = 0
                    End If

                Else

                    ' Unlike p_40, vacation days (DVAC) are not counted, and the captured Cap1 of
                    ' concept 20 is added as days rather than that concept's Total.
                    DAUS_ASIS = .Item("DVIG").Total _
                        + .Item("DPEND").Total _
                        + .Item("DIASC").Total _
                        + .Item("20").Cap1

                    ' All absence kinds, including DIASO and incapacity, are subtracted in one
                    ' sum. The result is not floored at zero before it is used.
                    DAUS_ASIS = DAUS_ASIS - (.Item("DIASF").Total _
                        + .Item("DIASJ").Total _
                        + .Item("DIASM").Total _
                        + .Item("DIAST").Total _
                        + .Item("DIASP").Total _
                        + .Item("DIASR").Total _
                        + .Item("DIASS").Total _
                        + .Item("DIASX").Total _
                        + .Item("DIASO").Total _
                        + .Item("DINCAP").Total)

                    ' The base is the daily UMA from gPARAMS02, not the worker's salary. For
                    ' example, a UMA of 100 with 14 days gives 1400 before the rate.
                    IMPORTE = UMAXDIA * DAUS_ASIS


                    ' Same category rule as p_40: a trimmed "C" uses PremioAsistenciaCp, and
                    ' anything else uses PremioAsistenciaSp.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("41").Total = IMPORTE * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Item("41").Total = IMPORTE * gPARAMS02.PremioAsistenciaSp
                    End If


                End If


                ' The whole bonus is taxable.
                .Item("41").Exento = 0
                .Item("41").Gravado = .Item("41").Total - .Item("41").Exento


            End With

        Catch ex As Exception

            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Savings-fund contribution: captured or computed, zeroed in mode "F" unless the concept is
    ''' flagged IsFiniquito, and then capped at ImporteTope. The capped amount is fully exempt and
    ''' is also added into EXEN through EX42.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal MOD_CALCULO As String)

        Dim DiasV As Double
        Dim DiasPagadosReales As Double
        Dim DiasFondoAhorro As Double

        Dim DiasV_ASIS As Double
        Dim DiasVac As Double
        Dim DiasPend As Double = 0
        Dim DiasNomina As Double
        Dim DiasFxv As Double
        Dim DiasAus As Double = 0

        Dim Campo As String
        Dim Campo_Exe As String
        Dim DiasTotalMes As Integer

        Dim UMAxDia As Double

        Dim ImporteTope As Double
        Dim ImporteBase As Double
        Dim Importe As Double

        Dim PORCENTAJE As Double
        Dim MONTO As Double

        Try

            With mPERIODO

                With mTRABAJADOR

                    With mCONCEPTOS

                        UMAxDia = gPARAMS02.UMA_Diario

                        ' The cap is UMA_Diario × 30.4166 × 10 × 0.13, then halved. For example, a
                        ' UMA of 100 gives 3041.66 × 10 × 0.13 = 3954.158, halved to 1977.079.
                        ImporteTope = UMAxDia * 30.4166 * 10 * 0.13
                        ImporteTope = ImporteTope / 2

                        DiasTotalMes = mPERIODO.Dias


                        ' With a capture, only Cap1 is used: a non-zero Cap1 becomes the amount,
                        ' and otherwise the amount is 0.
                        If mCONCEPTOS("42").Capturado Then

                            If mCONCEPTOS("42").Cap1 <> 0 Then
                                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                                Importe = mCONCEPTOS("42").Total
                            Else
                                Importe = 0
                                mCONCEPTOS("42").Total = Importe
                            End If

                            ' In mode "F", a concept not marked IsFiniquito is wiped: every Cap
                            ' and the Total become 0, and Capturado is cleared, so a later pass
                            ' goes down the computed branch.
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                Importe = 0
                                mCONCEPTOS("42").Cap1 = Importe
                                mCONCEPTOS("42").Cap2 = Importe
                                mCONCEPTOS("42").Cap3 = Importe
                                mCONCEPTOS("42").Total = Importe
                                mCONCEPTOS("42").Capturado = False
                            End If

                            .Item("42").Exento = Importe
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                        Else

                            DiasV_ASIS = .Item("DVIG").Total _
                                + .Item("DVAC").Total _
                                + .Item("SEPD").Total _
                                + .Item("DFXV").Total

                            ' Pending days are vacation, DIASC, pending, rest and SEPD days. They
                            ' are added on top of the DNOM payroll days.
                            DiasPend = .Item("DVAC").Total _
                               + .Item("DIASC").Total _
                               + .Item("DPEND").Total _
                               + .Item("DDESC").Total _
                               + .Item("SEPD").Total

                            DiasAus = .Item("DAUS").Total

                            ' Days used are DNOM + DiasPend − DAUS. For example, 15 + 0 − 1 gives
                            ' 14 days.
                            DiasV_ASIS = .Item("DNOM").Total _
                                      + DiasPend _
                                      - DiasAus

                            ' Negative day counts are floored at zero, so heavy absences produce a
                            ' zero contribution instead of a negative one.
                            If DiasV_ASIS <= 0 Then DiasV_ASIS = 0

                            ' The rate depends on the first character of the worker type: "S"
                            ' selects FondoAhorroSp, and anything else selects FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PORCENTAJE = gPARAMS02.FondoAhorroSp
                            Else
                                PORCENTAJE = gPARAMS02.FondoAhorroCp
                            End If

                            ' Concept 14's Total is added to the salary base before the rate is
                            ' applied. Example: SueldoDiario 300, 14 days and 14.Total 0 give
                            ' 4200, and at a rate of 0.13 that is 546, which is below the 1977.079
                            ' cap from the UMA-100 example.
                            Importe = (mTRABAJADOR.SueldoDiario * DiasV_ASIS + .Item("14").Total) * PORCENTAJE
                            ' In the computed branch, Cap1 holds the number of days used, not an
                            ' amount.
                            .Item("42").Cap1 = DiasV_ASIS

                            .Item("42").Total = Importe

                            ' The same mode "F" rule is repeated here so that a computed amount is
                            ' also zeroed for concepts not marked IsFiniquito.
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                Importe = 0
                                mCONCEPTOS("42").Cap1 = Importe
                                mCONCEPTOS("42").Cap2 = Importe
                                mCONCEPTOS("42").Cap3 = Importe
                                mCONCEPTOS("42").Total = Importe
                                mCONCEPTOS("42").Capturado = False
                            End If

                        End If

                        ' The cap applies to both captured and computed amounts. A captured 2500
                        ' against a cap of 1977.079 is cut to 1977.079.
                        If Importe > ImporteTope Then Importe = ImporteTope

                        .Item("42").Total = Importe
                        ' EX42 mirrors the capped amount, and EXEN accumulates it, so repeating
                        ' this method adds to EXEN again.
                        .Item("EX42").Total = Importe

                        .Item("EXEN").Total += .Item("EX42").Total

                        ' Because the amount is already capped, it is entirely exempt and Gravado
                        ' is 0.
                        .Item("42").Exento = Importe
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                    End With

                End With

            End With

        Catch ex As Exception

            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Savings-fund interest: a captured value is chosen by the Cap1, Cap2, Cap3 precedence, and
    ''' otherwise Total is left unchanged. No exempt or taxable split is recorded.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

                ' Exento and Gravado are both set to 0 whatever the Total, so this amount does not
                ' feed either side of the split.
                .Exento = 0
                .Gravado = 0


            End With

        Catch ex As Exception

            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Gas vouchers: the first non-zero Cap becomes the total, which is then added into PGR1 and
    ''' treated as fully taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Capturado is not checked here. If all three Caps are zero, Total keeps its
                ' previous value and that value still goes into PGR1.
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If


                ' PGR1 is accumulated, not set, so this must run once per pass.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Return of the worker's savings fund: a captured value, or else the Saldo of balance "54"
    ''' from mSALDOS. Exento and Gravado are left at 0.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim SALDO As Double

        Try

            With mANUALES
            End With

            With mCONCEPTOS.Item("44")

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

                    ' When the balance collection yields Nothing for "54", Total is left as it
                    ' was.
                    If Not mSALDOS.Item("54") Is Nothing Then

                        .Total = mSALDOS.Item("54").Saldo

                    End If

                End If

                ' No exempt or taxable split is recorded for the returned amount.
                .Exento = 0
                .Gravado = 0

            End With


        Catch ex As Exception

            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Return of the employer's savings fund: same logic as p_44, but it reads balance "54A" and
    ''' writes concept "44A".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim SALDO As Double

        Try

            With mANUALES
            End With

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

                    ' When "54A" has no balance, the concept total is not changed.
                    If Not mSALDOS.Item("54A") Is Nothing Then

                        .Total = mSALDOS.Item("54A").Saldo

                    End If

                End If

                .Exento = 0
                .Gravado = 0


            End With


        Catch ex As Exception

            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Liquidation of the worker's savings fund into concept "43", which p_43_ValesGasolina_ also
    ''' writes, so whichever of the two runs later decides that total.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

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

                    ' The computed amount is concept 54's annual accumulation minus half of
                    ' concept 71's Total. For example, 6000 − 1000/2 = 5500. Exento and Gravado
                    ' are not touched here.
                    .Total = (mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2))

                End If

            End With


        Catch ex As Exception

            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Liquidation of the employer's savings fund into concept "43A", with the same capture
    ''' precedence as p_43_LiquidacionFondoAhorroTrabajador.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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

                    ' The amount is concept 54's annual accumulation minus half of concept 71's
                    ' Total. Exento and Gravado are not set here.
                    .Total = (mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2))

                End If

            End With


        Catch ex As Exception

            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Merges the two savings-fund returns and concept 28 into 44Z, then clears the three sources.
    ''' It must run after p_44, p_44A and whatever sets concept 28 in the same pass.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' There is no final Else, so a captured concept whose three Caps are all zero
                ' keeps its previous Total.
                If .Item("44Z").Capturado Then

                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If

                Else

                    ' Example: 44 = 3000, 44A = 3000 and 28 = 150 give a 44Z total of 6150.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total


                End If

                ' The source totals are zeroed in both branches, so the same money is reported
                ' only once, under 44Z. Running this a second time would then sum zeros.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' The combined amount carries no exempt or taxable split.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With

        Catch ex As Exception

            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Grocery vouchers: the cap comes from UMA or the minimum wage, prorated by paid days. A
    ''' computed amount is clipped to that cap, and the exempt part, also copied into EX49, never
    ''' exceeds it.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim FACTOR_UMA As Double

        Dim DiasTotalMes As Integer

        Dim Campo As String
        Dim Campo_Exe As String

        Dim DiasV As Double
        Dim DiasPagadosReales As Double
        Dim DiasAguinaldo As Double
        Dim DiasGratificacion As Double
        Dim DiasReparto As Double

        Dim DAUS_ASIS As Double
        Dim DiasFxV As Double
        Dim DiasVac As Double

        Dim int_Dias As Integer
        Dim str_Dias As String

        Dim ValesDespensa As Double
        Dim ValesDespensaDecimales As Double

        Dim Sp As Double
        Dim Cp As Double

        Dim Importe As Double
        Dim Monto As Double

        Dim TopeVd As Double
        Dim TopeVdDecimales As Double

        Dim Exento As Double

        Dim DtsDiasFxv As DataTable
        Dim DtsHorasTipo As DataTable

        Dim DiaI As Integer
        Dim DiaF As Integer

        Dim FechaI As DateTime
        Dim FechaF As DateTime

        Dim iDay As Integer
        Dim fDay As Integer

        Dim pDias As Integer

        Dim DrsHr() As DataRow
        Dim DrsFxv() As DataRow
        Dim Sql As String


        Try

            With mPERIODO

                With mTRABAJADOR

                    With mCONCEPTOS

                        FACTOR_UMA = 1.16

                        ' The proration divisor is the real number of days in the month of the
                        ' period's start date (28 to 31), not the period length.
                        DiasTotalMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        ' Paid days add the current, vacation, DFXV, pending and DIASC entries,
                        ' and the absence counts are then subtracted.
                        DiasV = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DFXV").Total + .Item("DPEND").Total + .Item("DIASC").Total


                        ' Only workers whose type does not start with "S" also lose incapacity,
                        ' DIASM and DIAST days.
                        If Not Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            DiasV = DiasV - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                        End If

                        DiasV = DiasV - .Item("DIASF").Total
                        DiasV = DiasV - .Item("DIASJ").Total
                        DiasV = DiasV - .Item("DIASP").Total
                        DiasV = DiasV - .Item("DIASR").Total
                        DiasV = DiasV - .Item("DIASS").Total
                        DiasV = DiasV - .Item("DIASX").Total


                        '----------------------------------------------------------

                        ValesDespensaDecimales = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The monthly cap is the daily base times 30.4. The base is the UMA when
                        ' Aplica_Uma is exactly "SI" and the DF minimum wage otherwise.
                        ValesDespensaDecimales = (ValesDespensaDecimales * 30.4)

                        ' The rounding rule rounds up only when the fraction is strictly above
                        ' 0.5, so 2.5 becomes 2 and 2.6 becomes 3.
                        If (ValesDespensaDecimales - Decimal.Truncate(ValesDespensaDecimales)) > 0.5 Then
                            ValesDespensaDecimales = Decimal.Add(Decimal.Truncate(ValesDespensaDecimales), 1)
                        Else
                            ValesDespensaDecimales = Decimal.Truncate(ValesDespensaDecimales)
                        End If

                        ' Example: a base of 100 gives 3040. With a 31-day month and 15 paid days,
                        ' 3040 / 31 × 15 = 1470.97, which rounds to 1471 as the prorated cap.
                        ValesDespensaDecimales = ValesDespensaDecimales / DiasTotalMes * DiasV

                        If (ValesDespensaDecimales - Decimal.Truncate(ValesDespensaDecimales)) > 0.5 Then
                            ValesDespensaDecimales = Decimal.Add(Decimal.Truncate(ValesDespensaDecimales), 1)
                        Else
                            ValesDespensaDecimales = Decimal.Truncate(ValesDespensaDecimales)
                        End If
                        '----------------------------------------------------------
                        If mCONCEPTOS("45").Capturado Then


                            ' A captured amount is taken as Cap1 without the cap. Its exempt
                            ' part is limited to the prorated cap and the rest is taxable.
                            mCONCEPTOS("45").Total = mCONCEPTOS("45").Cap1
                            Exento = IIf(mCONCEPTOS("45").Total <= ValesDespensaDecimales, mCONCEPTOS("45").Total, ValesDespensaDecimales)
                            mCONCEPTOS("45").Exento = Exento
                            mCONCEPTOS("45").Gravado = mCONCEPTOS("45").Total - Exento

                            ' EX49 is set, not accumulated, so it holds only this concept's exempt
                            ' amount.
                            mCONCEPTOS("EX49").Total = Exento

                        Else

                            ' The computed branch resets Total to 0 first, so no earlier value
                            ' survives.
                            Importe = 0
                            mCONCEPTOS("45").Total = 0

                            ValesDespensa = 0
                            ' "S" workers get the fixed ValesDespensaSc prorated by days. Others
                            ' get SueldoDiario × days × ValesDespensaCp, used as a rate.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                ValesDespensa = gPARAMS02.ValesDespensaSc
                                Importe = (ValesDespensa / DiasTotalMes) * DiasV
                            Else
                                ValesDespensa = gPARAMS02.ValesDespensaCp
                                Importe = mTRABAJADOR.SueldoDiario * DiasV * ValesDespensa
                            End If

                            ' Example: an Sc of 1000 with 15 of 31 days gives 483.87, which rounds
                            ' to 484.
                            If (Importe - Decimal.Truncate(Importe)) > 0.5 Then
                                Importe = Decimal.Add(Decimal.Truncate(Importe), 1)
                            Else
                                Importe = Decimal.Truncate(Importe)
                            End If

                            ' After clipping to the prorated cap, the computed amount is always
                            ' fully exempt and Gravado is 0.
                            If Importe > ValesDespensaDecimales Then Importe = ValesDespensaDecimales

                            mCONCEPTOS("45").Total = Importe

                            Exento = IIf(mCONCEPTOS("45").Total <= ValesDespensaDecimales, mCONCEPTOS("45").Total, ValesDespensaDecimales)

                            mCONCEPTOS("45").Exento = Exento
                            mCONCEPTOS("45").Gravado = mCONCEPTOS("45").Total - Exento

                            mCONCEPTOS("EX49").Total = Exento

                        End If

                    End With

                End With

            End With

        Catch ex As Exception

            ' The message includes the worker's key so the failing worker can be identified.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Incapacity subsidy, driven by gPARAMS02.Subsidio_Incap. A value of 0 disables it, 1 makes it
    ''' fully taxable, and any other value makes it fully exempt.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                With mTRABAJADOR
                End With

                ' With the switch at 0, the method returns before touching concept 46, so its
                ' previous values stay.
                If gPARAMS02.Subsidio_Incap = 0 Then Exit Function

                ' Cap1 is days paid at 40% of the daily salary, Cap2 is days at the full salary,
                ' and Cap3 is a direct amount. For example, SueldoDiario 250 with Cap1 3 gives
                ' 300. If all three are zero, Total is unchanged.
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1


                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2

                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3

                End If

                ' Exento and Gravado always split the whole Total to one side: all taxable when
                ' the switch is 1, all exempt for any other non-zero value.
                .Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, .Item("46").Total)
                .Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, .Item("46").Total, 0)

            End With

        Catch ex As Exception

            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)

        End Try

    End Function


End Class
