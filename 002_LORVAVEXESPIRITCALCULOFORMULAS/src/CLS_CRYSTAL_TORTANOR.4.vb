' Payroll formulas for one worker and one period, each reading and writing entries in a shared
' concepts collection keyed by code strings such as "31", "42" or "PSGR". When an entry is
' captured, each method mostly takes its Total from the captured values. Otherwise it derives the
' Total from day counters (DVIG, DVAC, SEPD, DPEND, DAUS, DIASO, DNOM) and the global parameters
' in gPARAMS02, then splits it into Exento and Gravado. The methods depend on each other's order:
' d_53 reads the Total of 45, p_44Z sums 44, 44A and 28 and then zeroes them, and p_31, p_42 and
' p_45 add taxable amounts into PGR2 or PSGR with +=. Each method catches its own exceptions and
' shows a message box, so a failure leaves the collection partly updated.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MODELO
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Collection
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_SDI.CLS_SDI_NEW_COLLECTION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 when the entry is captured; otherwise Total
    ''' keeps whatever it already held. It then caps the exempt share at 15 daily rates, puts the
    ''' excess into PGR2, and mirrors the exempt amount in EX31.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
            End With

            With mPERIODO
            End With

            With mCONCEPTOS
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


                ' Exento_UMA picks the daily UMA or the minimum wage. Example: with a rate of 100
                ' the limit is 1500, so a Total of 2000 gives EX31 = 1500, Gravado = 500, and PGR2
                ' grows by 500.
                Dim lLimInf As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > lLimInf Then
                    .Item("EX31").Total = lLimInf
                    ' PGR2 is increased, not assigned, so running this formula twice in one
                    ' calculation counts the taxable part twice.
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = lLimInf
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' At or under the limit the whole Total is exempt, so PGR2 grows by zero and
                    ' Gravado ends at zero.
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If


            End With
        Catch EX As Exception
            ' A missing concept key or any other exception only produces this message; entries
            ' written before the failure stay as they are.
            MessageBox.Show("p_31_PTU_PAGO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality bonus. A captured entry takes Cap1. Otherwise, worker types CAR, CES and CJM
    ''' earn 10% of the minimum wage per attended day. In both cases the bonus is capped at the
    ''' chosen daily rate times the DNOM days and is then made fully taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR

                ' AplicaUma is compared with the exact text "SI"; any other value, including
                ' lowercase, selects the minimum wage.
                Dim UMA_C As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SM_Gral As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DiasNom As Double = mCONCEPTOS.Item("DNOM").Total
                ' Cap for the bonus. Example: a rate of 100 and DNOM of 15 give 1500.
                Dim Importe_SAL As Double = UMA_C * DiasNom

                With mCONCEPTOS.Item("40")
                    If .Capturado Then
                        .Total = .Cap1
                    Else

                        ' The list is searched for the key wrapped in commas, so Trab_p_punt must
                        ' hold keys like ",123,456,". A listed worker leaves here with Total
                        ' unchanged and skips the Exento and Gravado update at the end.
                        If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function

                        Dim lDiasAsist As Double
                        ' Only the exact value "NO" subtracts absence days (DAUS); any other value
                        ' counts vigent, separation and pending days without deducting absences.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            lDiasAsist = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        Else
                            lDiasAsist = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        End If

                        ' InStr returns a position, and a nonzero position converts to True. For
                        ' worker types outside the list, Total is not assigned here and keeps its
                        ' earlier value before the cap is applied.
                        If InStr(",CAR,CES,CJM,", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                            ' Example: a minimum wage of 200 and 12 attended days give 200 * 0.1 *
                            ' 12 = 240.
                            .Total = gPARAMS02.SalarioMinimoDf * 0.1 * lDiasAsist
                        End If

                        ' The cap is applied only on the computed path; a captured Cap1 is taken
                        ' as is.
                        If .Total >= Importe_SAL Then .Total = Importe_SAL
                    End If

                End With

            End With

            ' Runs for captured and computed totals alike, making the whole bonus taxable.
            With mCONCEPTOS.Item("40")
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & EX.Message)

        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus, computed the same way as the punctuality bonus but for concept 41, with
    ''' exclusions taken from Trab_p_asis.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR

                Dim UMA_C As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SM_Gral As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DiasNom As Double = mCONCEPTOS.Item("DNOM").Total
                Dim Importe_SAL As Double = UMA_C * DiasNom
                With mCONCEPTOS.Item("41")
                    If .Capturado Then
                        .Total = .Cap1
                    Else

                        If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function

                        Dim lDiasASIS As Double = 0
                        ' This is a single-line If with Else. PagoVigencia "NO" deducts DAUS, and
                        ' any other value does not.
                        If gPARAMS02.PagoVigencia = "NO" Then lDiasASIS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total Else lDiasASIS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

                        Dim nDIAS As Double = 0
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                            nDIAS = 15
                        ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            nDIAS = 7
                        End If

                        If InStr(",CAR,CES,CJM,", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                            .Total = gPARAMS02.SalarioMinimoDf * 0.1 * lDiasASIS
                        End If

                        ' Caps the computed bonus at UMA_C * DNOM, as in the punctuality bonus.
                        If .Total >= Importe_SAL Then .Total = Importe_SAL
                    End If

                End With

            End With

            ' The attendance bonus has no exempt part: Gravado always equals Total here.
            With mCONCEPTOS.Item("41")
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & EX.Message)

        End Try
    End Function
    ''' <summary>
    ''' Savings fund. A captured entry takes Cap1. Otherwise the amount is daily salary times
    ''' counted days times a fund fraction, capped by a prorated salary ceiling. The exempt part is
    ''' limited by a monthly ceiling, reduced by what EX42 already holds this month.
    ''' </summary>
    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  mSALDOS As CLS_SALDOS_COLLECTION,
                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                  MOD_CALCULO As String)

        Dim dias As Integer
        Dim lDiasVacacionesCOBRADAS As Double = 0

        Dim lDiasPeriodoCompleto As Double
        Dim lDIASV As Double
        Dim lDIASAUS As Double
        Dim lTopeSueldo30 As Double
        Dim lLimInfUMA As Double

        Try


            Dim mMPGO As Double

            With mPERIODO

                With mTRABAJADOR

                    With mCONCEPTOS
                        With mANUALES
                            ' Two different flags select the rates: AplicaUma sets the rate for
                            ' the salary ceiling, and Exento_UMA sets the rate for the exempt
                            ' limit.
                            Dim SalarioMinimo As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim UMAC As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            lDIASV = mCONCEPTOS.Item("DVAC").Total
                            ' In mode "F", vacation days are left out of both the ceiling and the
                            ' day count.
                            If MOD_CALCULO = "F" Then
                                lDIASV = 0
                            End If
                            ' Example: a rate of 100 gives 100 * 30 * 10 * 0.13 = 3900, and
                            ' prorated over 15 days it becomes 3900 / 30 * 15 = 1950.
                            lTopeSueldo30 = SalarioMinimo * 30 * 10 * 0.13
                            lTopeSueldo30 = lTopeSueldo30 / 30 * (mCONCEPTOS.Item("DNOM").Total + lDIASV + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total)

                            ' Monthly exempt limit before prior exemptions. Example: a rate of 100
                            ' gives 3900; with 3000 already exempted in EX42 this month, 900
                            ' remains, and any negative result is floored to 0.
                            lLimInfUMA = UMAC * 30 * 10 * 0.13


                            lLimInfUMA -= .Item("EX42").AcumuladoMensual

                            lLimInfUMA = IIf(lLimInfUMA <= 0, 0, lLimInfUMA)

                            dias = mPERIODO.Dias
                            ' Only Cap1 is read on the captured path; Cap2 and Cap3 are ignored.
                            If mCONCEPTOS.Item("42").Capturado Then
                                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                    mMPGO = mCONCEPTOS.Item("42").Total
                                Else
                                    mMPGO = 0
                                    mCONCEPTOS.Item("42").Total = mMPGO
                                End If
                                ' In mode "F", unless the entry is flagged IsFiniquito, the
                                ' captured values are wiped and Capturado is cleared, so a later
                                ' run treats the entry as not captured.
                                If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                                    mMPGO = 0
                                    mCONCEPTOS.Item("42").Cap1 = mMPGO
                                    mCONCEPTOS.Item("42").Cap2 = mMPGO
                                    mCONCEPTOS.Item("42").Cap3 = mMPGO
                                    mCONCEPTOS.Item("42").Total = mMPGO
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If
                                ' A captured amount is not limited by lTopeSueldo30, only its
                                ' exempt share is limited.
                                If mMPGO > lLimInfUMA Then
                                    mCONCEPTOS.Item("42").Exento = lLimInfUMA
                                Else
                                    mCONCEPTOS.Item("42").Exento = mMPGO
                                End If

                            Else
                                ' A worker whose department or position is listed leaves here.
                                ' Entry 42 is untouched, and EX42, PSGR and the concept 13
                                ' adjustment are all skipped.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                                lDiasPeriodoCompleto = mCONCEPTOS.Item("DVIG").Total + lDIASV + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

                                lDiasVacacionesCOBRADAS = lDIASV + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                lDIASAUS = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total
                                ' Absences are counted net of DIASO. Example: DVIG 15, no
                                ' vacation, collected, pending or separation days, DAUS 2 and
                                ' DIASO 1 give 15 + 0 - 1 = 14 days.
                                lDiasPeriodoCompleto = mCONCEPTOS.Item("DVIG").Total + lDiasVacacionesCOBRADAS - lDIASAUS

                                If lDiasPeriodoCompleto <= 0 Then lDiasPeriodoCompleto = 0

                                Dim Porcentaje_FA As Double
                                ' Worker types starting with "S" use FondoAhorroSp; all others use
                                ' FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    Porcentaje_FA = gPARAMS02.FondoAhorroSp
                                Else
                                    Porcentaje_FA = gPARAMS02.FondoAhorroCp
                                End If

                                ' Example: a daily salary of 500, 14 days and a fraction of 0.1
                                ' give 700.
                                mMPGO = mTRABAJADOR.SueldoDiario * lDiasPeriodoCompleto * Porcentaje_FA
                                ' On the computed path Cap1 stores the day count, not an amount.
                                mCONCEPTOS.Item("42").Cap1 = lDiasPeriodoCompleto
                                mCONCEPTOS.Item("42").Total = mMPGO
                                If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                                    mMPGO = 0
                                    mCONCEPTOS.Item("42").Cap1 = mMPGO
                                    mCONCEPTOS.Item("42").Cap2 = mMPGO
                                    mCONCEPTOS.Item("42").Cap3 = mMPGO
                                    mCONCEPTOS.Item("42").Total = mMPGO
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If
                                ' The ceiling is applied after Total was stored, but Total is
                                ' overwritten with the capped mMPGO right after this If block.
                                If mMPGO > lTopeSueldo30 Then mMPGO = lTopeSueldo30
                                If mMPGO > lLimInfUMA Then
                                    mCONCEPTOS.Item("42").Exento = lLimInfUMA
                                Else
                                    mCONCEPTOS.Item("42").Exento = mMPGO
                                End If
                            End If

                            ' The final Total is the possibly capped mMPGO, and EX42 copies its
                            ' exempt part so the monthly accumulation of EX42 can reduce later
                            ' limits.
                            mCONCEPTOS.Item("42").Total = mMPGO
                            mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento
                            ' PSGR is added to, not assigned, so it must start the run already
                            ' holding any earlier taxable amounts, and this formula must run only
                            ' once per calculation or the taxable part is counted twice.
                            ' For payroll type 6 the concept and its exempt mirror end at zero and
                            ' PSGR is not increased.
                            If mPERIODO.TipoNomina = 6 Then
                                mCONCEPTOS.Item("42").Total = 0
                                mCONCEPTOS.Item("EX42").Total = 0
                                mCONCEPTOS.Item("42").Exento = 0
                                mCONCEPTOS.Item("42").Gravado = 0
                            Else
                                mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)
                            End If

                            ' For company key "001" only, a worker flagged COMP_EJECUTIVA in the
                            ' extra-data table has the fund amount subtracted from concept 13.
                            If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                                ' Single quotes in the key are doubled so they stay literal inside
                                ' the DataTable.Select filter.
                                Dim datos_extras = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                                Dim AHOROCOMEJ As Boolean = False
                                ' No matching row, or a DBNull column, leaves the flag False.
                                If datos_extras.Length > 0 Then AHOROCOMEJ = IIf(Not IsDBNull(datos_extras(0)("COMP_EJECUTIVA")), datos_extras(0)("COMP_EJECUTIVA"), False)
                                If AHOROCOMEJ = True Then
                                    ' Example: 13 at 5000 and 42 at 700 give 4300, all taxable.
                                    ' The subtraction is not floored, so a fund larger than 13
                                    ' makes it negative.
                                    If mCONCEPTOS.Item("13").Total > 0 Then
                                        mCONCEPTOS.Item("13").Total -= mCONCEPTOS.Item("42").Total
                                        mCONCEPTOS.Item("13").Exento = 0
                                        mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                                    End If
                                End If
                            End If
                        End With

                    End With

                End With

            End With
        Catch EX As Exception
            ' The message names the method differently from its declaration, which helps when
            ' searching the code for the text.
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & EX.Message)

        End Try
    End Function


    ''' <summary>
    ''' Returns the worker's savings fund. A captured entry takes the first nonzero Cap value, or 0
    ''' if all are zero. Otherwise it takes the Saldo of balance "54". The amount is neither exempt
    ''' nor taxable here.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                                         mPERIODO As CLS_PERIODO,
                                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    With mANUALES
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
                                ' When there is no "54" balance, Total keeps its prior value
                                ' instead of being set to zero.
                                If mSALDOS.Item("54") IsNot Nothing Then
                                    .Total = mSALDOS.Item("54").Saldo
                                End If
                            End If
                            .Exento = 0
                            .Gravado = 0
                        End With
                    End With
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the company's savings fund contribution, with the same captured-value rule as
    ''' concept 44 and balance "54A" as the source; exempt and taxable parts are both zero.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
                                                       mPERIODO As CLS_PERIODO,
                                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With MANUALES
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
                                ' When there is no "54A" balance, Total keeps its prior value.
                                If mSALDOS.Item("54A") IsNot Nothing Then
                                    .Total = mSALDOS.Item("54A").Saldo
                                End If
                            End If
                            .Exento = 0
                            .Gravado = 0
                        End With
                    End With
                End With

            End With
        Catch EX As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settles the fund by moving 44, 44A and 28 into 44Z and then zeroing all three. It must run
    ''' after the formulas that fill them. A second run without captured values yields 0.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With .Item("44Z")
                        ' When captured but all three Cap values are zero, no branch assigns
                        ' Total, so the prior 44Z value stays.
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3

                            End If

                        Else
                            ' Example: 44 at 1000, 44A at 1000 and 28 at 50 give 2050.
                            .Total = mCONCEPTOS.Item("44").Total + mCONCEPTOS.Item("44A").Total + mCONCEPTOS.Item("28").Total
                        End If
                        ' The sources are zeroed even on the captured path, so their amounts are
                        ' not paid a second time alongside 44Z.
                        mCONCEPTOS.Item("44").Total = 0
                        mCONCEPTOS.Item("44A").Total = 0
                        mCONCEPTOS.Item("28").Total = 0

                        .Exento = 0
                        .Gravado = 0
                    End With
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & EX.Message)

        End Try
    End Function
    ''' <summary>
    ''' Grocery vouchers: a salary-based amount capped at TOPE_30, with an exempt share limited by
    ''' the monthly ceiling left after EX49. Concepts 49 and EX49 record the exempt share, and the
    ''' taxable rest goes to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            Dim lDiasASIS As Double = 0
                            ' Attended days are vigent, vacation, separation and pending days,
                            ' minus absences net of DIASO.
                            lDiasASIS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            lDiasASIS = lDiasASIS - (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total)
                            ' A worker hired inside the period is counted from the hire date to
                            ' the period end, inclusive. Example: hired on the 10th with a period
                            ' ending on the 15th gives 6 days.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                lDiasASIS = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If
                            Dim LASIS As Double = 0
                            LASIS = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                            LASIS = LASIS - (.Item("DAUS").AcumuladoMensual - .Item("DIASO").AcumuladoMensual)
                            Dim DiasAsistencia As Double = (lDiasASIS + LASIS)
                            Dim lMPGO As Double
                            Dim lFAC As Double
                            Dim lMPGO_P As Double
                            Dim dIAS As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim SalarioMinimo As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim UMA_Exento As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Example: a rate of 100 gives TOPE_30 = 3040 and an exempt ceiling of
                            ' 3000, reduced by EX49 already accumulated this month and floored at
                            ' 0.
                            Dim TOPE_30 As Double = SalarioMinimo * 30.4
                            Dim TOPE_Exento As Double = UMA_Exento * 30
                            TOPE_Exento -= .Item("EX49").AcumuladoMensual
                            TOPE_Exento = IIf(TOPE_Exento <= 0, 0, TOPE_Exento)
                            lMPGO = 0
                            ' A captured Cap1 is not limited by TOPE_30; only its exempt share is
                            ' capped.
                            If mCONCEPTOS.Item("45").Capturado Then
                                lMPGO = mCONCEPTOS.Item("45").Cap1
                                If lMPGO > TOPE_Exento Then
                                    lMPGO_P = TOPE_Exento
                                Else
                                    lMPGO_P = lMPGO
                                End If
                            Else
                                ' A CategoriaFactor of "C" uses ValesDespensaCp; any other value
                                ' uses ValesDespensaSp.
                                lFAC = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", gPARAMS02.ValesDespensaCp, gPARAMS02.ValesDespensaSp)
                                ' Example: 500 * 15 days * 0.1 = 750, which is under 3040. With
                                ' 2500 already in EX49, the exempt share is 500 and PSGR grows by
                                ' 250.
                                lMPGO = mTRABAJADOR.SueldoDiario * lDiasASIS * lFAC
                                If lMPGO > TOPE_30 Then lMPGO = TOPE_30
                                If lMPGO > TOPE_Exento Then
                                    lMPGO_P = TOPE_Exento
                                Else
                                    lMPGO_P = lMPGO
                                End If
                            End If

                            ' A zero or negative amount writes nothing, so 45, 49 and EX49 keep
                            ' their earlier values.
                            If lMPGO > 0 Then
                                mCONCEPTOS.Item("45").Total = lMPGO
                                mCONCEPTOS.Item("45").Exento = lMPGO_P
                                ' Concepts 49 and EX49 both receive the exempt share, and the
                                ' monthly accumulation of EX49 lowers TOPE_Exento in later
                                ' periods.
                                mCONCEPTOS.Item("49").Total = lMPGO_P
                                mCONCEPTOS.Item("EX49").Total = lMPGO_P
                                mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento)
                            End If
                        End With
                    End With

                End With
            End With
        Catch EX As Exception
            ' The worker key is included in the message to identify which record failed.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Incapacity subsidy: a captured entry takes Cap1, otherwise Total keeps its prior value. The
    ''' whole amount is taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                End With

                If .Item("46").Capturado Then
                    .Item("46").Total = .Item("46").Cap1
                End If
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento

            End With
        Catch EX As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & EX.Message)
        End Try


    End Function

    ''' <summary>
    ''' Adjustment 890Z copies Cap1 only when captured; Exento and Gravado are not touched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
            End With

            With mCONCEPTOS
                If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1
            End With

        Catch EX As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & EX.Message)
        End Try

    End Function
    ''' <summary>
    ''' Deduction adjustment 590Z follows the same rule: it copies Cap1 when captured and leaves
    ''' everything else alone.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
            End With

            With mCONCEPTOS
                If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1
            End With
        Catch EX As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & EX.Message)

        End Try
    End Function
    ''' <summary>
    ''' Net salary adjustment: a captured entry takes Cap1, and the whole Total is taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("50").Capturado Then .Item("50").Total = .Item("50").Cap1
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & EX.Message)
        End Try

    End Function
    ''' <summary>
    ''' Voucher deduction 53 mirrors perception 45, so it must run after p_45. A captured Cap1
    ''' overwrites both 53 and the Total of 45 but leaves the Exento of 45, the 49 entries and PSGR
    ''' as p_45 set them.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                    End With
                End With

                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & EX.Message)
        End Try
    End Function

End Class
