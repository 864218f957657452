' Computes a block of payroll concepts for one worker and one period by reading and writing
' concept entries in mCONCEPTOS, keyed by code strings such as "41", "42", "45" and "51". mANUALES
' supplies month-to-date accumulations and gPARAMS02 supplies global rates, limits and exclusion
' lists. Most routines follow one pattern: a captured entry (Capturado with Cap1 to Cap3)
' overrides the formula, Total is set, and Total is then split into Exento and Gravado. Several
' routines read totals that others write, so the call order matters, for example 44Z after 44 and
' 44A, and 53 after 45. Errors are shown in a message box and not rethrown.
Imports System.Data.SqlClient
Imports Consoft.AppManager

Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept "41" from the period's counted days and a per-category rate, capped at the
    ''' general minimum wage times the "DNOM" total. Workers listed in Trab_p_asis get nothing, and
    ''' their concept is left as it was.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mFactorDiario As Double
            With mTRABAJADOR
                Dim mSalMinGral As Double = gPARAMS02.SalarioMinimoDf
                Dim mSalMinZona As Double = gPARAMS02.SalarioMinimoZona
                ' This is the cap used at the end. For example, a minimum wage of 200 and a "DNOM"
                ' of 15 gives a cap of 3000.
                Dim mSalDiarioInt As Double = mSalMinGral * mCONCEPTOS("DNOM").Total
                Dim ValorVariable As Double
                With mCONCEPTOS("41")

                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        ' Trab_p_asis is matched as ",clave," so the list must start and end with
                        ' a comma for the first and last codes to match. On a match the function
                        ' exits before Exento and Gravado are set.
                        If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then
                            Exit Function
                        End If

                        ' Absences ("DAUS") reduce the counted days only when PagoVigencia is
                        ' exactly "NO". Any other value pays on the full valid, separated and
                        ' pending days.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ValorVariable = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                        Else
                            ValorVariable = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                        End If

                        ' Only the first letter of Categoria is tested: "Q" divides by 15, "S" by
                        ' 7, and any other category uses the inclusive day span of the period. For
                        ' example, a period from the 1st to the 10th gives 10.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                            mFactorDiario = 15
                        ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            mFactorDiario = 7
                        Else
                            mFactorDiario = DateDiff(DateInterval.Day, mPERIODO.FechaInicial, mPERIODO.FechaFinal) + 1
                        End If

                        ' For category "C" the Cp rate, multiplied by the minimum wage, wins over
                        ' the fixed Cc amount. For other categories the fixed Sc amount wins over
                        ' the Sp rate. If neither rate is above zero, Total keeps whatever value
                        ' it already held.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = mSalMinGral * gPARAMS02.PremioAsistenciaCp * ValorVariable
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                ' The fixed amount is spread over the period's days. For example,
                                ' Cc = 300 in a "Q" period with ValorVariable = 15 gives 300 / 15
                                ' * 15 = 300.
                                .Total = gPARAMS02.PremioAsistenciaCc / mFactorDiario * ValorVariable
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / mFactorDiario * ValorVariable
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = mSalMinGral * gPARAMS02.PremioAsistenciaSp * ValorVariable
                            End If
                        End If


                        ' The cap applies only to the computed amount. A captured Cap1 is used as
                        ' is.
                        If .Total >= mSalDiarioInt Then
                            .Total = mSalDiarioInt
                        End If
                    End If

                    ' The whole amount is taxable.
                    .Exento = 0
                    .Gravado = .Total - .Exento


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept "42" as daily salary × counted days × a percentage chosen by worker type,
    ''' capped by a limit derived from the zone minimum wage. The exempt total "EXEN" is increased
    ''' on every successful run.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim SumaSueldoPagoDias As Double = 0
        Dim DiasBajas As Double = 0

        Try
            With mPERIODO
                With mTRABAJADOR

                    With mCONCEPTOS
                        'Buscamos Salario Minimo en Zona Economica
                        Dim SalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona
                        ' Vacation days count toward the fund except when MOD_CALCULO is "F". In
                        ' that mode they are dropped from both the limit and the day count.
                        Dim DiasFondoAhorro As Double = .Item("DVAC").Total

                        If MOD_CALCULO = "F" Then
                            DiasFondoAhorro = 0
                        End If

                        ' Limit = zone minimum × 30.4 × 10 × 0.13, turned into a daily amount and
                        ' multiplied by the days. For example, a zone minimum of 100 gives 3952,
                        ' and 3952 / 30 × 15 days ≈ 1976.
                        Dim LimiteFondoAhorro As Double = SalarioMinimoZona * 30.4 * 10 * 0.13
                        LimiteFondoAhorro = LimiteFondoAhorro / 30 * (.Item("DNOM").Total + DiasFondoAhorro + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        Dim DiasDelMes As Integer = mPERIODO.Dias

                        Dim PorcFondoAhorro As Double

                        Dim ImporteFondoAhorro As Double
                        ' A captured amount is taken as is and is not capped by LimiteFondoAhorro.
                        If mCONCEPTOS("42").Capturado Then
                            mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                            ImporteFondoAhorro = mCONCEPTOS("42").Total
                            ' In mode "F" the concept is zeroed and uncaptured unless it is
                            ' flagged IsFiniquito. The amount and the captured slots are cleared,
                            ' so later steps also see zero.
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                ImporteFondoAhorro = 0
                                mCONCEPTOS("42").Cap1 = 0
                                mCONCEPTOS("42").Cap2 = 0
                                mCONCEPTOS("42").Cap3 = 0
                                mCONCEPTOS("42").Total = 0
                                mCONCEPTOS("42").Capturado = False
                            End If
                            mCONCEPTOS("42").Exento = ImporteFondoAhorro
                            mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento
                        ElseIf InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            Exit Function
                        ElseIf InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            Exit Function
                        Else

                            Dim MontoNomina As Double = mCONCEPTOS("DVIG").Total + DiasFondoAhorro + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total

                            ' Paid days are vacation plus "DIASC", "DPEND" and "SEPD". The days
                            ' removed are absences net of "DIASO".
                            SumaSueldoPagoDias = DiasFondoAhorro + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            DiasBajas = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total

                            ' For example, DVIG 15, no extra paid days, DAUS 2 and DIASO 0 give 13
                            ' days. Negative results are clamped to zero just below.
                            MontoNomina = mCONCEPTOS("DVIG").Total + SumaSueldoPagoDias - DiasBajas

                            If MontoNomina <= 0 Then
                                MontoNomina = 0
                            End If

                            ' Only the first letter of TipoTrabajador is tested: "S" takes the Sp
                            ' percentage and anything else the Cp percentage.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PorcFondoAhorro = gPARAMS02.FondoAhorroSp
                            Else
                                PorcFondoAhorro = gPARAMS02.FondoAhorroCp
                            End If

                            ' For example, a daily salary of 500 × 13 days × 0.05 gives 325. Cap1
                            ' keeps the day count so the basis remains visible on the concept.
                            ImporteFondoAhorro = mTRABAJADOR.SueldoDiario * MontoNomina * PorcFondoAhorro
                            mCONCEPTOS("42").Cap1 = MontoNomina
                            mCONCEPTOS("42").Total = ImporteFondoAhorro

                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                ImporteFondoAhorro = 0
                                mCONCEPTOS("42").Cap1 = 0
                                mCONCEPTOS("42").Cap2 = 0
                                mCONCEPTOS("42").Cap3 = 0
                                mCONCEPTOS("42").Total = 0
                                mCONCEPTOS("42").Capturado = False
                            End If

                            ' This cap is applied after the "F" zeroing, so a zeroed amount stays
                            ' zero.
                            If ImporteFondoAhorro > LimiteFondoAhorro Then
                                ImporteFondoAhorro = LimiteFondoAhorro
                            End If
                        End If

                        ' Every path that reaches this point makes the amount fully exempt: "EX42"
                        ' mirrors it, Gravado becomes zero, and it is added to "EXEN". Running
                        ' this twice in one calculation would add it to "EXEN" twice.
                        mCONCEPTOS("42").Total = ImporteFondoAhorro
                        mCONCEPTOS("EX42").Total = ImporteFondoAhorro
                        mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX42").Total
                        mCONCEPTOS("42").Exento = ImporteFondoAhorro
                        mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento

                    End With

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept "44" from the first non-zero captured slot in order Cap1, Cap2, Cap3. When
    ''' nothing is captured it takes the balance of saldo "54". If that balance is absent, Total is
    ''' left unchanged.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mANUALES
                Dim P44 As CLS_CONCEPTO = mCONCEPTOS("44")
                With P44
                    ' A captured concept whose three slots are all zero yields a total of zero,
                    ' not the balance.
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
                    ' Both Exento and Gravado are zeroed, so neither part of the split carries
                    ' this amount.
                    .Exento = 0
                    .Gravado = 0
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same rule as concept "44", applied to concept "44A" and the balance of saldo "54A".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mANUALES

                Dim P44A As CLS_CONCEPTO = mCONCEPTOS("44A")
                With P44A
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Combines "44", "44A" and "28I" into "44Z" and then clears the three sources, so only "44Z"
    ''' carries the amount. It must run after those three are computed, and running it again would
    ''' find them at zero.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Devolucion de Fondo de Ahorro del Trabajador mas la Devolucion de Fondo de Ahorro de la Empresa
            With mCONCEPTOS
                ' If the concept is captured but every slot is zero, no branch assigns it, so
                ' Total keeps its prior value.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28I").Total
                End If

                ' The sources are cleared on both paths, including when a captured value replaced
                ' the sum.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28I").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "45" from month-to-date days and caps it with a monthly limit based on the
    ''' UMA or the minimum wage. It splits the result into exempt and taxable parts and mirrors the
    ''' exempt part into "49".
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            Dim mDVIGEN As Double = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            ' The current period's days are valid, vacation, separated and pending
                            ' days less absences net of "DIASO".
                            mDVIGEN = mDVIGEN - (mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total)

                            'Si es el primer Prenomina
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                mDVIGEN = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If

                            ' The same day formula is applied to the month's earlier
                            ' accumulations, so mDV is the month-to-date day count including this
                            ' period.
                            Dim mDVIAcuMes As Double = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                            mDVIAcuMes = mDVIAcuMes - (mANUALES("DAUS").AcumuladoMensual - mANUALES("DIASO").AcumuladoMensual)

                            Dim mDV As Double = mDVIGEN + mDVIAcuMes

                            Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            Dim mImporteMensual As Double

                            Dim mSueldoDiario As Double
                            ' The cap's daily base is the UMA when Aplica_Uma is "SI" and the
                            ' minimum wage otherwise. For example, 100 × 30.4 / 30 × 30 days =
                            ' 3040.
                            mSueldoDiario = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mImporteMensual = mSueldoDiario * 30.4
                            mImporteMensual = mImporteMensual / 30 * mDV

                            Dim mBonoFactor As Double
                            Dim mBono As Double = 0
                            If mCONCEPTOS("45").Capturado Then
                                mBono = mCONCEPTOS("45").Cap1
                            Else
                                ' Without a capture, the amount is computed only in the period
                                ' flagged IsMesFin. Earlier periods of the month get zero.
                                If mPERIODO.IsMesFin Then
                                    mBonoFactor = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", gPARAMS02.ValesDespensaCp, gPARAMS02.ValesDespensaSp)
                                    mBono = mTRABAJADOR.SueldoDiario * mDV * mBonoFactor
                                End If
                            End If

                            ' The cap also applies to a captured Cap1.
                            If mBono > mImporteMensual Then
                                mBono = mImporteMensual
                            End If
                            ' Rounding to whole units, with midpoints away from zero, can lift a
                            ' value slightly above the cap. In that case Exento is held at the cap
                            ' and the excess becomes taxable.
                            mCONCEPTOS("45").Total = Math.Round(mBono, 0, MidpointRounding.AwayFromZero)
                            mCONCEPTOS("45").Exento = IIf(mCONCEPTOS("45").Total <= mImporteMensual, mCONCEPTOS("45").Total, mImporteMensual)
                            mCONCEPTOS("45").Gravado = mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento

                            ' "49" receives only the exempt part, as both its total and its exempt
                            ' amount.
                            mCONCEPTOS("49").Total = mCONCEPTOS("45").Exento
                            mCONCEPTOS("49").Exento = mCONCEPTOS("45").Exento

                        End With

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "46" takes its captured Cap1. Otherwise it keeps its existing total, and the whole
    ''' amount is taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("46").Capturado Then
                        .Item("46").Total = .Item("46").Cap1
                    End If
                    .Item("46").Exento = 0
                    .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "48" takes its captured Cap1. Otherwise it keeps its existing total, and the whole
    ''' amount is taxable.
    ''' </summary>
    Public Function p_48_INDEM_POR_RIESGO_ENFERMEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("48").Capturado Then
                        .Item("48").Total = .Item("48").Cap1
                    End If
                    .Item("48").Exento = 0
                    .Item("48").Gravado = .Item("48").Total - .Item("48").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_48_INDEM_POR_RIESGO_ENFERMEDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "50" takes its captured Cap1. Otherwise it keeps its existing total, and the whole
    ''' amount is taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Capturado Then
                    .Item("50").Total = .Item("50").Cap1
                End If
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Links concept "53" to "45". A captured "53" overwrites the total of "45" as well, and
    ''' otherwise "53" copies "45". It must therefore run after p_45_ValesDespensa.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' Only Total of "45" is overwritten here. Its Exento, Gravado and the "49"
                        ' mirror keep the values set earlier.
                        If .Item("53").Capturado Then
                            .Item("53").Total = .Item("53").Cap1
                            .Item("45").Total = .Item("53").Cap1
                        Else
                            .Item("53").Total = .Item("45").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes the withholding as tax on an income annualised to DiasProyecta days, then scales it
    ''' back to the days counted so far and subtracts what was already withheld this month. A
    ''' positive net goes to "51" and a negative net goes to "51A".
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
                    ' Days counted this period: valid, separated, pending, vacation and "DIASC"
                    ' days, less absences. The next line applies the same formula to this month's
                    ' accumulations.
                    Dim DvigenAmes As Double = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                    DvigenAmes = DvigenAmes - .Item("DAUS").Total
                    Dim DvigenAcumuladoMes As Double = mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DIASC").AcumuladoMensual
                    DvigenAcumuladoMes = DvigenAcumuladoMes - mANUALES("DAUS").AcumuladoMensual

                    Dim Dvigen As Double = DvigenAmes + DvigenAcumuladoMes

                    Dim mBase As Double
                    ' The tax is computed only when this period's "PGR1" is positive. Otherwise
                    ' "IMP1", "SUBS" and "CRED" are all zeroed.
                    If .Item("PGR1").Total > 0 Then
                        mBase = mANUALES("PGR1").AcumuladoMensual + .Item("PGR1").Total
                        ' For example, 6000 of month-to-date income over 15 days, with
                        ' DiasProyecta 30, projects to a base of 12000.
                        mBase = mBase / Dvigen * DiasProyecta
                        ' A captured "PGR1" replaces the projected base directly, with no
                        ' projection applied.
                        If .Item("PGR1").Capturado Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            mBase = .Item("PGR1").Total
                        End If
                        Dim mTablaImpuestos As CLS_TABLAS_IMPUESTOS, mTablaSubsidios As CLS_TABLAS_IMPUESTOS, mTablaCreditos As CLS_TABLAS_IMPUESTOS
                        ' The subsidy table is looked up but not used further in this method.
                        mTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBase)
                        mTablaSubsidios = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBase)
                        mTablaCreditos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBase)

                        Dim mLimiteInf As Double = mTablaImpuestos.LimiteInferior
                        Dim mCuotaFija As Double = mTablaImpuestos.CuotaFija
                        Dim mLimiteExce As Double = mTablaImpuestos.Excedente / 100
                        ' Tax = (base − lower limit) × excess percentage / 100 + fixed quota,
                        ' taken from the bracket row that the table lookup returned for the base.
                        Dim mImporte As Double = (mBase - mLimiteInf) * mLimiteExce + mCuotaFija
                        ' The tax is prorated to the days counted so far this month, and the tax
                        ' already withheld this month is then subtracted, so the month's withholding
                        ' adds up to the tax on the projected base.
                        mImporte = mImporte / DiasProyecta * Dvigen
                        mImporte = mImporte - mANUALES("IMP1").AcumuladoMensual
                        .Item("IMP1").Total = mImporte
                        ' A captured "IMP1" replaces the computed tax after the proration.
                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        End If
                        .Item("SUBS").Total = 0
                        ' The credit is the table's fixed amount only. It is prorated like the tax
                        ' and then reduced by the credit already applied this month.
                        Dim mCredito As Double = mTablaCreditos.CuotaFija
                        mCredito = mCredito / DiasProyecta * Dvigen
                        mCredito = mCredito - mANUALES("CRED").AcumuladoMensual
                        .Item("CRED").Total = mCredito
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        End If
                    Else
                        .Item("IMP1").Total = 0
                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0
                    End If
                    ' When the tax exactly equals the credit, neither branch runs, so "51" and
                    ' "51A" keep their previous totals.
                    Dim mResult As Double = .Item("IMP1").Total - .Item("CRED").Total
                    If mResult > 0 Then
                        .Item("51").Total = mResult
                        .Item("51A").Total = 0
                    ElseIf mResult < 0 Then
                        .Item("51").Total = 0
                        ' "51A" holds the negative difference as a negative number.
                        .Item("51A").Total = mResult
                    End If

                    ' The captures of "51" and "51A" are checked in this order. If both are
                    ' captured, "51A" wins and "51" is zeroed.
                    If .Item("51").Capturado Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If

                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("51A").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the withholding by projecting this period's income over the periods left in the
    ''' month, taking the tax and credit on that monthly base less what was already applied, and
    ''' spreading the result evenly over those remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Counts the periods left including the current one. For example,
                        ' SecuenciasMes 4 and SecuenciaActual 2 give 3, and the value is clamped
                        ' to at least 1.
                        Dim DiasMes As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                        If DiasMes <= 0 Then DiasMes = 1

                        Dim mBase As Double
                        If .Item("PGR1").Capturado Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            mBase = .Item("PGR1").Total
                        Else
                            ' For example, 1000 this period × 3 remaining + 1000 already
                            ' accumulated gives a monthly base of 4000.
                            mBase = (.Item("PGR1").Total * DiasMes) + mANUALES("PGR1").AcumuladoMensual

                        End If

                        ' The positive check uses "PGR1" after any capture, so a captured Cap1 of
                        ' zero or less zeroes the tax and credit.
                        If .Item("PGR1").Total > 0 Then
                            Dim mTablaImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBase)
                            Dim mTablaSubsidios As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBase)
                            Dim mTablaCreditos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBase)

                            If .Item("IMP1").Capturado Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            Else
                                Dim mLimiteInf As Double = mTablaImpuestos.LimiteInferior
                                Dim mCuotaFija As Double = mTablaImpuestos.CuotaFija
                                Dim mLimiteExce As Double = mTablaImpuestos.Excedente / 100
                                Dim mImporte As Double = (mBase - mLimiteInf) * mLimiteExce + mCuotaFija
                                ' Tax already withheld this month is subtracted before dividing by
                                ' the remaining periods.
                                .Item("IMP1").Total = mImporte - mANUALES("IMP1").AcumuladoMensual

                            End If

                            If .Item("CRED").Capturado Then
                                .Item("CRED").Total = .Item("CRED").Cap1
                            Else
                                Dim mCuotaFija As Double = mTablaCreditos.CuotaFija
                                .Item("CRED").Total = mCuotaFija - mANUALES("CRED").AcumuladoMensual

                            End If
                            ' The division applies to captured values too, so a captured "IMP1" or
                            ' "CRED" is treated as a remaining monthly amount and split across the
                            ' periods left.
                            .Item("IMP1").Total = .Item("IMP1").Total / DiasMes
                            .Item("CRED").Total = .Item("CRED").Total / DiasMes
                        Else
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("SUBS").Total = 0
                        End If

                        Dim mResult As Double = .Item("IMP1").Total - .Item("CRED").Total

                        ' A zero difference leaves "51" and "51A" untouched. A negative difference
                        ' is stored as a negative "51A".
                        If mResult > 0 Then
                            .Item("51").Total = mResult
                            .Item("51A").Total = 0
                        ElseIf mResult < 0 Then
                            .Item("51").Total = 0
                            .Item("51A").Total = mResult
                        End If

                        If .Item("51").Capturado Then
                            .Item("51").Total = .Item("51").Cap1
                            .Item("51A").Total = 0
                        End If
                        ' If both are captured, "51A" is checked last and wins, which zeroes "51".
                        If .Item("51A").Capturado Then
                            .Item("51A").Total = .Item("51A").Cap1
                            .Item("51").Total = 0
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


End Class
