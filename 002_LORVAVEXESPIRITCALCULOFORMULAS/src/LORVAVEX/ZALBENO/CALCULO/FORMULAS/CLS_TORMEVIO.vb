' Computes individual payroll concept amounts by reading and writing entries of a concept
' collection keyed by code strings. Each method fills Total, and often Exento and Gravado, for one
' code or a small group of codes. Capture fields either feed or override the computed values;
' where more than one is read, the first non-zero in Cap1, Cap2, Cap3 order wins. p_50 and p_56B
' add into PGR1, which the 51 methods read as their base, so those two must run first for their
' amounts to be included. The 51 methods combine day counts, month-to-date AcumuladoMensual values
' and CLS_TABLAS_IMPUESTOS rows to produce IMP1, CRED and the split between 51 and 51A, with
' shared settings taken from gPARAMS02. Each method catches its own exceptions and shows them in a
' message box instead of propagating them.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports ConsoftLogic


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_TORMEVIO
        Implements I_FORMULARIO

        ''' <summary>
        ''' Computes concept 45A from the days counted in the current concept collection. A captured
        ''' 45A is treated as a 30-day amount and prorated by those days. Otherwise only workers
        ''' whose trimmed TipoTrabajador is "CER" get the daily cap times the days, less concept 45,
        ''' and every other uncaptured worker ends with 45A at zero. Exento is always zero, so
        ''' Gravado equals Total.
        ''' </summary>
        Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    With mTRABAJADOR
                        With mANUALES
                            With mPERIODO
                                ' Resetting Total before the branches is what leaves 45A at zero
                                ' when it is neither captured nor for a "CER" worker; otherwise
                                ' whatever Total already held would carry into Gravado.
                                mCONCEPTOS.Item("45A").Total = 0
                                mTRABAJADOR.LoadKardexBasico()
                                Dim DIAS_MES As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                Dim DIAS_LAB As Double
                                Dim DIAS_ANU As Double
                                Dim DIAS_LABO As Double
                                '/*  CALCULO DE DIAS LABORADOS EN EL MES POR QUINCENA
                                DIAS_LAB = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                                ' The days are the current period's DVIG, DVAC, SEPD and DPEND,
                                ' less DAUS, plus DIASO. Example: DVIG 15, DAUS 1 and the rest
                                ' zero give 14.
                                DIAS_LAB = DIAS_LAB - mCONCEPTOS.Item("DAUS").Total
                                DIAS_LAB = DIAS_LAB + mCONCEPTOS.Item("DIASO").Total

                                ' The same day formula applied to the month-to-date
                                ' AcumuladoMensual values of the annual collection.
                                DIAS_ANU = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                                DIAS_ANU = DIAS_ANU - mANUALES.Item("DAUS").AcumuladoMensual
                                DIAS_ANU = DIAS_ANU + mANUALES.Item("DIASO").AcumuladoMensual

                                DIAS_LABO = DIAS_ANU + DIAS_LAB
                                ' The comparison is exact, so any value other than "SI" falls to
                                ' SalarioMinimoDf. IIf evaluates both parameter reads before
                                ' choosing, and CDbl converts its Object result.
                                Dim topeSM2 As Double = CDbl(IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                Dim SAL_MIN_LAB As Double = topeSM2 * DIAS_LAB
                                '/*  Sueldo complementario
                                If mCONCEPTOS.Item("45A").Capturado Then
                                    ' Cap1 is taken as a 30-day amount: Cap1 3000 over 14 days
                                    ' gives 1400.
                                    mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * DIAS_LAB
                                Else
                                    ' Trim drops padding before the comparison; any other type
                                    ' leaves Total at the zero set above.
                                    If mTRABAJADOR.TipoTrabajador.Trim = "CER" Then
                                        ' (topeSM2 * 30) / 30 equals topeSM2. Example: a cap of
                                        ' 200 over 14 days is 2800; minus 2500 in 45 this gives
                                        ' 300. The result is floored at zero when 45 exceeds the
                                        ' cap.
                                        mCONCEPTOS.Item("45A").Total = Math.Max(0, ((topeSM2 * 30) / 30) * DIAS_LAB - mCONCEPTOS.Item("45").Total)
                                    End If
                                End If
                                ' With Exento fixed at zero, the whole Total, captured or
                                ' computed, is reported as Gravado.
                                mCONCEPTOS.Item("45A").Exento = 0
                                mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento
                            End With
                        End With ' MANUALES
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Computes concept 46 only when gPARAMS02.Subsidio_Incap is non-zero, then splits it by
        ''' that same setting: 1 makes it fully Gravado and 2 fully Exento. Other non-zero settings
        ''' compute Total but leave Exento and Gravado as they were. A setting of zero skips both
        ''' steps and leaves Total untouched.
        ''' </summary>
        Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    With mTRABAJADOR
                        If gPARAMS02.Subsidio_Incap <> 0 Then
                            ' Select Case True takes the first capture field that is non-zero, so
                            ' Cap1 wins over Cap2 and Cap3. Cap1 multiplies 40% of SueldoDiario:
                            ' 500 × 0.4 × 3 is 600. Cap2 multiplies the full SueldoDiario, and
                            ' Cap3 is used as a fixed amount. With all three at zero, Total keeps
                            ' its previous value.
                            Select Case True
                                Case CBool(Not (mCONCEPTOS.Item("46").Cap1 = 0)) : mCONCEPTOS.Item("46").Total = (.SueldoDiario * 0.4) * mCONCEPTOS.Item("46").Cap1
                                Case CBool(Not (mCONCEPTOS.Item("46").Cap2 = 0)) : mCONCEPTOS.Item("46").Total = (.SueldoDiario * mCONCEPTOS.Item("46").Cap2)
                                Case CBool(Not (mCONCEPTOS.Item("46").Cap3 = 0)) : mCONCEPTOS.Item("46").Total = (mCONCEPTOS.Item("46").Cap3)
                            End Select
                        End If
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            mCONCEPTOS.Item("46").Exento = 0
                            mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            mCONCEPTOS.Item("46").Exento = mCONCEPTOS.Item("46").Total
                            mCONCEPTOS.Item("46").Gravado = 0
                        End If
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
            End Try
        End Function

        '======================================================================================
        Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Sets concept 50 from the first non-zero capture field in Cap1, Cap2, Cap3 order and
            ' marks the whole amount Gravado. When all three are zero, Total is left as it was and
            ' is still added to PGR1.
            Try
                With mCONCEPTOS
                    Select Case True
                        Case CBool(Not (.Item("50").Cap1 = 0)) : .Item("50").Total = .Item("50").Cap1
                        Case CBool(Not (.Item("50").Cap2 = 0)) : .Item("50").Total = .Item("50").Cap2
                        Case CBool(Not (.Item("50").Cap3 = 0)) : .Item("50").Total = .Item("50").Cap3
                    End Select
                    ' Adding into PGR1 is what makes this amount part of the base read by the 51
                    ' calculations, so this must run before them. Calling it twice in a period
                    ' adds the amount twice.
                    .Item("PGR1").Total += .Item("50").Total
                    .Item("50").Exento = 0
                    .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Follows the same pattern as concept 50, written with If/ElseIf: the first non-zero
        ''' capture wins, and Total is unchanged when all three are zero.
        ''' </summary>
        Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    If .Item("56B").Cap1 <> 0 Then
                        .Item("56B").Total = .Item("56B").Cap1
                    ElseIf .Item("56B").Cap2 <> 0 Then
                        .Item("56B").Total = .Item("56B").Cap2
                    ElseIf .Item("56B").Cap3 <> 0 Then
                        .Item("56B").Total = .Item("56B").Cap3
                    End If
                    ' As with concept 50, PGR1 accumulates this Total and must be complete before
                    ' the 51 methods read it. Exento is zero, so all of the amount is Gravado.
                    .Item("PGR1").Total += .Item("56B").Total
                    .Item("56B").Exento = 0
                    .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Changes 890Z only when it is captured, and only from Cap1. Cap2 and Cap3 are not read,
        ''' and Exento and Gravado are not set. When 890Z is not captured, Total keeps whatever it
        ''' already held.
        ''' </summary>
        Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("890Z").Capturado Then
                            .Item("890Z").Total = .Item("890Z").Cap1
                        End If
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Mirrors the 890Z adjustment for concept 590Z: Cap1 replaces Total only when Capturado is
        ''' set.
        ''' </summary>
        Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("590Z").Capturado Then
                            .Item("590Z").Total = .Item("590Z").Cap1
                        End If
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Computes 51B as the extra amount caused by items 08A, 08B, 31 and 31A whose Reglamento
        ''' is 86. For each item, a monthly share is added to a 30-day salary base, and
        ''' CalculoReglamento113SinSubsEmp_ is run with and without that share. The ISPT difference
        ''' per unit of share becomes a factor applied to the item's full amount. The results are
        ''' summed and floored at zero; a captured 51B takes Cap1 instead and skips the floor.
        ''' </summary>
        Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    Dim Dias_Mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim gravable_arts As Double
                    Dim imp_quincena1 As Double
                    Dim ptu_año_anterior As Double
                    Dim gratificacion_año_anterior As Double
                    Dim proy_quincena1 As Double
                    Dim gravable_impuesto As Double
                    Dim ipmp_ptu_grati As Double
                    Dim factor As Double
                    Dim imp_ptu As Double
                    Dim imp_grati As Double
                    Dim ptu_imp As Double
                    Dim grati_imp As Double

                    Dim CalculoImpuestoMensual As New CLS_IMPUESTOS
                    Dim CalculoProyectadoPTU As New CLS_IMPUESTOS
                    Dim CalculoProyectadoGRATI As New CLS_IMPUESTOS
                    ' The baseline is 30 days of SueldoDiario, regardless of the period's length.
                    gravable_arts = mTRABAJADOR.SueldoDiario * 30
                    imp_ptu = 0
                    ptu_imp = 0
                    ' Run once on the baseline; each item below compares its own projected ISPT
                    ' against this one.
                    CalculoImpuestoMensual.CalculoReglamento113SinSubsEmp_(gravable_arts)
                    If .Item("51B").Capturado Then ' CALCULO CAPTURADO
                        .Item("51B").Total = .Item("51B").Cap1
                    Else
                        ' Items whose Reglamento is not 86 contribute zero.
                        If .Item("08A").Reglamento = 86 Then
                            ptu_año_anterior = .Item("08A").Total
                            ' Example: 36500 / 365 × 30.4 gives a share of 3040, which is added to
                            ' the baseline.
                            proy_quincena1 = (ptu_año_anterior / 365) * 30.4
                            gravable_impuesto = gravable_arts + proy_quincena1
                            CalculoProyectadoPTU.CalculoReglamento113SinSubsEmp_(gravable_impuesto)
                            ' This is the increase in ISPT caused only by the added share.
                            ipmp_ptu_grati = CalculoProyectadoPTU.ISPT - CalculoImpuestoMensual.ISPT
                            ' Guards the division, so a zero amount contributes nothing. Example:
                            ' an increase of 608 on a 3040 share gives a factor of 0.2, so 36500
                            ' contributes 7300.
                            If proy_quincena1 <> 0 Then
                                factor = ipmp_ptu_grati / proy_quincena1
                                ptu_imp = ptu_año_anterior * factor
                            Else
                                ptu_imp = 0
                            End If
                        Else
                            ptu_imp = 0
                        End If
                        If .Item("08B").Reglamento = 86 Then
                            gratificacion_año_anterior = .Item("08B").Total
                            proy_quincena1 = (gratificacion_año_anterior / 365) * 30.4
                            gravable_impuesto = gravable_arts + proy_quincena1
                            ' Reuses the CalculoProyectadoPTU instance for 08B. Its ISPT is read
                            ' right after this call, before the next item runs the calculation
                            ' again.
                            CalculoProyectadoPTU.CalculoReglamento113SinSubsEmp_(gravable_impuesto)
                            ipmp_ptu_grati = CalculoProyectadoPTU.ISPT - CalculoImpuestoMensual.ISPT
                            If proy_quincena1 <> 0 Then
                                factor = ipmp_ptu_grati / proy_quincena1
                                grati_imp = gratificacion_año_anterior * factor
                            Else
                                grati_imp = 0
                            End If
                        Else
                            grati_imp = 0
                        End If

                        If .Item("31").Reglamento = 86 Then
                            ' For 31, only the part above EX31 enters the calculation. 31 and 31A
                            ' accumulate into imp_ptu, while 08A and 08B each have their own
                            ' variable.
                            ptu_año_anterior = .Item("31").Total - .Item("EX31").Total
                            proy_quincena1 = (ptu_año_anterior / 365) * 30.4
                            gravable_impuesto = gravable_arts + proy_quincena1
                            CalculoProyectadoPTU.CalculoReglamento113SinSubsEmp_(gravable_impuesto)
                            ipmp_ptu_grati = CalculoProyectadoPTU.ISPT - CalculoImpuestoMensual.ISPT
                            If proy_quincena1 <> 0 Then
                                factor = ipmp_ptu_grati / proy_quincena1
                                imp_ptu = imp_ptu + (ptu_año_anterior * factor)
                            Else
                                imp_ptu = imp_ptu + 0
                            End If
                        Else
                            imp_ptu = imp_ptu + 0
                        End If

                        If .Item("31A").Reglamento = 86 Then
                            ptu_año_anterior = .Item("31A").Total
                            proy_quincena1 = (ptu_año_anterior / 365) * 30.4
                            gravable_impuesto = gravable_arts + proy_quincena1
                            CalculoProyectadoPTU.CalculoReglamento113SinSubsEmp_(gravable_impuesto)
                            ipmp_ptu_grati = CalculoProyectadoPTU.ISPT - CalculoImpuestoMensual.ISPT
                            If proy_quincena1 <> 0 Then
                                factor = ipmp_ptu_grati / proy_quincena1
                                imp_ptu = imp_ptu + (ptu_año_anterior * factor)
                            Else
                                imp_ptu = imp_ptu + 0
                            End If
                        Else
                            imp_ptu = imp_ptu + 0
                        End If
                        ' Sum of the four contributions; the check below keeps 51B from going
                        ' under zero when they add up to a negative amount.
                        .Item("51B").Total = imp_ptu + ptu_imp + grati_imp
                        If .Item("51B").Total < 0 Then
                            .Item("51B").Total = 0
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Delegates to CalculaISRNominaSegunTabla with the same arguments. Because it is
        ''' Overridable, a derived class can replace it, and any exception is shown in a message box
        ''' instead of propagating.
        ''' </summary>
        Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Computes IMP1, CRED and the 51/51A split by projecting the period's amount to a full
        ''' month, applying the table rows, then scaling back to the days worked. At month end it
        ''' instead uses real month-to-date totals and subtracts what earlier periods already took.
        ''' A final month-end step handles a negative IMP1 according to Aplica_Dev_ISR, and captured
        ''' values override each result.
        ''' </summary>
        Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mPERIODO
                            With mANUALES
                                Dim limite_inferior As Double
                                Dim cuota_fija As Double
                                Dim excedente As Double
                                Dim imp_excedente As Double
                                Dim subsidio As Double
                                Dim ipsp As Double
                                Dim cred As Double
                                Dim TOPE_CREDITO As Double

                                TOPE_CREDITO = CLS_TABLAS_IMPUESTOS.GetTopeCRED()
                                ' DiasProy comes from the shared gPARAMS02 and is the divisor in
                                ' every non-month-end projection below. With Double arithmetic, a
                                ' zero there would give Infinity or NaN rather than throw.
                                Dim DiasProy As Double = gPARAMS02.DiasProyecta

                                Dim DIAS_LABOR As Double
                                Dim DIAS_ACUMUL As Double
                                Dim DIAS_ACUMUL_TOTAL As Double

                                Dim gravado_quincena As Double
                                Dim AC_gravado_quincena As Double
                                Dim tablaimp As CLS_TABLAS_IMPUESTOS
                                Dim tablaemp As CLS_TABLAS_IMPUESTOS
                                Dim tablacred113 As CLS_TABLAS_IMPUESTOS
                                '/*  CALCULO DE DIAS LABORADOS EN EL MES POR QUINCENA
                                DIAS_LABOR = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total
                                ' The current days are DVIG, SEPD, DPEND, DVAC and DIASC, less
                                ' DAUS; unlike p_45A, this count uses DIASC and not DIASO.
                                ' Example: DVIG 15 and DAUS 0 give 15.
                                DIAS_LABOR = DIAS_LABOR - mCONCEPTOS.Item("DAUS").Total
                                ' Inside the innermost With mANUALES, .Item reads the annual
                                ' collection, so these are month-to-date values. The same holds
                                ' for the bare .Item calls in the gravado sums below.
                                DIAS_ACUMUL = .Item("DVIG").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("DIASC").AcumuladoMensual
                                DIAS_ACUMUL = DIAS_ACUMUL - .Item("DAUS").AcumuladoMensual
                                DIAS_ACUMUL_TOTAL = DIAS_LABOR + DIAS_ACUMUL

                                '/*  CALCULO DE GRAVADO PARA EFECTOS FISCALES POR QUINCENA
                                If mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("PSGR").Total > 0 Then
                                    ' Only a positive combined PGR1 and PSGR reaches the tables.
                                    ' At month end the amount is the month-to-date plus current
                                    ' PGR1 and PSGR, unscaled. In other periods that sum is
                                    ' divided by DIAS_LABOR and multiplied by DiasProy: 7500 over
                                    ' 15 days with DiasProy 30.4 gives 15200. IIf evaluates the
                                    ' division even when DIAS_LABOR is zero, but that result is
                                    ' discarded for 0.
                                    If mPERIODO.IsMesFin Then
                                        AC_gravado_quincena = IIf(DIAS_LABOR > 0, .Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total +
                                                                .Item("PSGR").AcumuladoMensual + mCONCEPTOS.Item("PSGR").Total, 0)
                                    Else
                                        AC_gravado_quincena = IIf(DIAS_LABOR > 0, (.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total +
                                                                .Item("PSGR").AcumuladoMensual + mCONCEPTOS.Item("PSGR").Total) / DIAS_LABOR * DiasProy, 0)
                                    End If

                                    ' A capture replaces both PGR1 and the projected amount with
                                    ' the raw value, so a captured amount is looked up without any
                                    ' day scaling.
                                    If mCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                                        AC_gravado_quincena = mCONCEPTOS.Item("PGR1").Total
                                    ElseIf mCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                                        AC_gravado_quincena = mCONCEPTOS.Item("PGR1").Total
                                    ElseIf mCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                                        AC_gravado_quincena = mCONCEPTOS.Item("PGR1").Total
                                    End If

                                    ' Each lookup returns the row matching the projected amount.
                                    ' Here only the 113 row and the fee of the 115 row are used.
                                    tablaimp = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(AC_gravado_quincena)
                                    tablaemp = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(AC_gravado_quincena)
                                    tablacred113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(AC_gravado_quincena)

                                    limite_inferior = tablaimp.LimiteInferior
                                    cuota_fija = tablaimp.CuotaFija
                                    excedente = tablaimp.Excedente / 100
                                    ' The amount above the lower limit is multiplied by the row's
                                    ' percentage and the fixed fee is added. Example: 15200 with a
                                    ' limit of 10000, a percentage of 20 and a fee of 1000 gives
                                    ' 2040.
                                    imp_excedente = (AC_gravado_quincena - limite_inferior) * excedente + cuota_fija

                                    '/*  CALCULO DE IMPUESTO SEGUN TABLA APLICABLE AL PERIODO
                                    If mPERIODO.IsMesFin Then
                                        ' At month end the IMP1 already accumulated this month is
                                        ' subtracted, leaving the remainder for this period.
                                        ' Otherwise the monthly figure is scaled back to the days
                                        ' worked: 2040 / 30.4 × 15 is about 1006.6.
                                        imp_excedente -= mANUALES.Item("IMP1").AcumuladoMensual
                                    Else
                                        imp_excedente = (imp_excedente / DiasProy) * DIAS_LABOR
                                    End If
                                    mCONCEPTOS.Item("IMP1").Total = imp_excedente

                                    ' A capture replaces the computed IMP1 with Cap1, even when
                                    ' Cap1 is zero.
                                    If mCONCEPTOS.Item("IMP1").Capturado Then
                                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                                    End If

                                    mCONCEPTOS.Item("SUBS").Total = 0

                                    cred = tablacred113.CuotaFija             ' EL CREDITO SUBSIDIO PARA EMPLEO
                                    ' At month end the accumulated credit is subtracted and the
                                    ' remainder is prorated by mPERIODO.Dias, whereas IMP1 is not
                                    ' prorated at month end. In other periods the credit is scaled
                                    ' like IMP1: a fee of 400 / 30.4 × 15 is about 197.4.
                                    If mPERIODO.IsMesFin Then
                                        cred -= mANUALES.Item("CRED").AcumuladoMensual
                                        cred = (cred / mPERIODO.Dias) * DIAS_LABOR
                                    Else
                                        cred = (cred / DiasProy) * DIAS_LABOR
                                    End If

                                    mCONCEPTOS.Item("CRED").Total = cred

                                    If mCONCEPTOS.Item("CRED").Capturado Then
                                        mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                                    End If
                                Else
                                    ' Without a positive PGR1 plus PSGR all three amounts are
                                    ' zeroed, so the net below is zero.
                                    mCONCEPTOS.Item("IMP1").Total = 0
                                    mCONCEPTOS.Item("SUBS").Total = 0
                                    mCONCEPTOS.Item("CRED").Total = 0
                                End If
                                ' A positive net goes to 51 and a negative net goes to 51A as a
                                ' negative number. A net of exactly zero leaves 51 and 51A holding
                                ' whatever they had before this call.
                                ipsp = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
                                If ipsp > 0 Then
                                    mCONCEPTOS.Item("51").Total = ipsp
                                    mCONCEPTOS.Item("51A").Total = 0
                                ElseIf ipsp < 0 Then
                                    mCONCEPTOS.Item("51").Total = 0
                                    mCONCEPTOS.Item("51A").Total = ipsp
                                End If
                                '/*  CALCULO PROPORCIONAL DE ISPT
                                If mPERIODO.IsMesFin And mCONCEPTOS.Item("PERC").Total > 0 Then
                                    ' This month-end adjustment runs only when PERC is positive.
                                    ' DIAS_ISPT counts current and month-to-date days less DAUS
                                    ' and DINCAP, where IIf turns DINCAP into its absolute value
                                    ' whatever its stored sign.
                                    Dim DIAS_MES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                    Dim DIAS_ISPT As Double = 0
                                    DIAS_ISPT += mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total
                                    DIAS_ISPT -= mCONCEPTOS.Item("DAUS").Total + IIf(mCONCEPTOS.Item("DINCAP").Total < 0, mCONCEPTOS.Item("DINCAP").Total * -1, mCONCEPTOS.Item("DINCAP").Total)
                                    DIAS_ISPT += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                                    DIAS_ISPT -= mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)
                                    ' With Aplica_Dev_ISR set, a negative IMP1 moves to 800 as a
                                    ' positive amount, 51 is cleared, and 51A becomes the credit
                                    ' prorated by DIAS_ISPT over the calendar days of the month,
                                    ' negated. Example: CRED 400 with 30 of 30 days gives -400.
                                    If mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS.Item("IMP1").Total < 0 Then
                                        mCONCEPTOS.Item("800").Total = (mCONCEPTOS.Item("IMP1").Total * -1)
                                        mCONCEPTOS.Item("51").Total = 0
                                        mCONCEPTOS.Item("51A").Total = ((mCONCEPTOS.Item("CRED").Total / DIAS_MES) * DIAS_ISPT) * -1
                                        If mCONCEPTOS.Item("PERC").Total <= 0 Then
                                            mCONCEPTOS.Item("IMP1").Total = 0
                                            mCONCEPTOS.Item("CRED").Total = 0
                                            mCONCEPTOS.Item("800").Total = 0
                                        End If
                                    ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS.Item("IMP1").Total < 0 Then
                                        mCONCEPTOS.Item("IMP1").Total = 0
                                        mCONCEPTOS.Item("CRED").Total = 0
                                        mCONCEPTOS.Item("51").Total = 0
                                        mCONCEPTOS.Item("51A").Total = 0
                                    End If
                                End If
                                ' Captures are applied last, so they override every branch above.
                                ' 51A is checked after 51, so when both are captured 51A wins and
                                ' 51 ends at zero.
                                If mCONCEPTOS.Item("51").Capturado Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                                    mCONCEPTOS.Item("51A").Total = 0
                                End If

                                If mCONCEPTOS.Item("51A").Capturado Then
                                    mCONCEPTOS.Item("51").Total = 0
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                                End If
                            End With
                        End With
                    End With ' MCONCEPTOS

                End With ' TRABAJADOR
            Catch ex As Exception
                ' Errors are reported with the worker's trimmed Clave and then swallowed, leaving
                ' any concepts already written in place.
                MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Projects the current PGR1 over the periods left in the month, adds the month-to-date
        ''' PGR1, and applies the table rows to that month total. It subtracts what earlier periods
        ''' already took and divides the remainder evenly over the remaining periods. It then nets
        ''' IMP1 against CRED into 51 or 51A, with captures overriding.
        ''' </summary>
        Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                 ByVal mPERIODO As CLS_PERIODO,
                                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mPERIODO
                            With mANUALES
                                Dim limite_inferior As Double
                                Dim cuota_fija As Double
                                Dim excedente As Double
                                Dim imp_excedente As Double
                                Dim ipsp As Double
                                Dim cred As Double
                                Dim gravable As Double
                                Dim tablaimp As CLS_TABLAS_IMPUESTOS
                                Dim tablaemp As CLS_TABLAS_IMPUESTOS
                                Dim tablacred113 As CLS_TABLAS_IMPUESTOS
                                ' Counts the remaining periods, including this one. Example:
                                ' SecuenciasMes 2 and SecuenciaActual 1 give 2. A count of zero or
                                ' less is clamped to 1, so the divisions below never use zero.
                                Dim NumMeses As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                                If NumMeses <= 0 Then
                                    NumMeses = 1
                                End If
                                If mCONCEPTOS.Item("PGR1").Capturado Then
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                                    gravable = mCONCEPTOS.Item("PGR1").Total
                                Else
                                    ' Example: PGR1 7500 with 2 periods left and nothing
                                    ' accumulated gives 15000. In the second period, 7500 × 1 +
                                    ' 7500 also gives 15000, so both periods see the same monthly
                                    ' amount. A captured PGR1 is used as the whole amount, without
                                    ' projection or accumulation.
                                    gravable = (mCONCEPTOS.Item("PGR1").Total * NumMeses) + mANUALES.Item("PGR1").AcumuladoMensual
                                End If
                                ' The test runs after any capture, so a captured PGR1 of zero or
                                ' less zeroes IMP1, CRED and SUBS.
                                If mCONCEPTOS.Item("PGR1").Total > 0 Then
                                    tablaimp = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(gravable)
                                    tablaemp = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(gravable)
                                    tablacred113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(gravable)
                                    If mCONCEPTOS.Item("IMP1").Capturado Then
                                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                                    Else
                                        limite_inferior = tablaimp.LimiteInferior
                                        cuota_fija = tablaimp.CuotaFija
                                        excedente = tablaimp.Excedente / 100
                                        ' Applies the row to the whole projected month; the next
                                        ' step subtracts IMP1 already accumulated this month.
                                        imp_excedente = (gravable - limite_inferior) * excedente + cuota_fija
                                        '/* EXCEDENTE DEL SUELDO
                                        mCONCEPTOS.Item("IMP1").Total = imp_excedente - mANUALES.Item("IMP1").AcumuladoMensual
                                    End If

                                    If mCONCEPTOS.Item("CRED").Capturado Then
                                        mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                                    Else
                                        cred = tablacred113.CuotaFija             ' EL CREDITO SUBSIDIO PARA EMPLEO
                                        ' The credit is the month's fixed fee less the credit
                                        ' already accumulated this month.
                                        mCONCEPTOS.Item("CRED").Total = cred - mANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                    ' Both results, including captured ones, are divided by
                                    ' NumMeses. Example: 2040 remaining with 2 periods left gives
                                    ' 1020 now.
                                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Total / NumMeses
                                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Total / NumMeses
                                Else
                                    mCONCEPTOS.Item("IMP1").Total = 0
                                    mCONCEPTOS.Item("CRED").Total = 0
                                    mCONCEPTOS.Item("SUBS").Total = 0
                                End If

                                ' A net of exactly zero leaves 51 and 51A unchanged from before
                                ' this call.
                                ipsp = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
                                If ipsp > 0 Then
                                    mCONCEPTOS.Item("51").Total = ipsp
                                    mCONCEPTOS.Item("51A").Total = 0
                                ElseIf ipsp < 0 Then
                                    mCONCEPTOS.Item("51").Total = 0
                                    mCONCEPTOS.Item("51A").Total = ipsp
                                End If

                                If mCONCEPTOS.Item("51").Capturado Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                                    mCONCEPTOS.Item("51A").Total = 0
                                End If

                                ' This runs after the 51 capture, so when both are captured 51A
                                ' wins and 51 is zero.
                                If mCONCEPTOS.Item("51A").Capturado Then
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                                    mCONCEPTOS.Item("51").Total = 0
                                End If
                            End With
                        End With
                    End With ' MCONCEPTOS
                End With ' TRABAJADOR
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Passes Operacion through to CalculaISRNominaIncisoCMixto along with the other arguments;
        ''' any exception is shown in a message box and not rethrown.
        ''' </summary>
        Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                            ByVal mPERIODO As CLS_PERIODO,
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)
            Try
                Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Computes IMP1, SUBS, SUBN, CRED and the 51/51A split from PGR1, projected from the
        ''' period's DNOM plus DPEND days to a fixed DiasProy, with each result prorated back to
        ''' those days. Unlike the other 51 methods, it uses no month-to-date values and subtracts
        ''' SUBS as well as CRED. Several of its overrides apply a non-zero capture field without
        ''' checking Capturado.
        ''' </summary>
        Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mPERIODO
                            Dim DiasProy As Double = gPARAMS02.DiasProyecta
                            ' Overwriting the value read from gPARAMS02 means this method always
                            ' projects with 30.4166, whatever DiasProyecta holds.
                            DiasProy = 30.4166
                            Dim LimiteInferior As Double
                            Dim CuotaFija As Double
                            Dim ExcedenteLimiteInf As Double
                            Dim ImpuestoExcedente As Double
                            Dim LimiteInferiorEmp As Double
                            Dim CuotaFijaEmp As Double
                            Dim ExcedenteEmp As Double
                            Dim Subsidio As Double

                            Dim DIAS_LABOR As Double
                            Dim DIAS_ACUMUL As Double
                            Dim DIAS_ACUMUL_TOTAL As Double

                            Dim cred As Double
                            Dim gravado_quincena As Double
                            Dim gravado As Double
                            Dim ipsp As Double
                            Dim base_quincena As Double
                            ' These are the base days for the period; the projection and every
                            ' proration below use this same count.
                            base_quincena = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total
                            ' Monthly projection from the period's base days. Example: 7500 / 15 *
                            ' 30.4166 is about 15208.3. If DNOM + DPEND is zero, the division
                            ' yields Infinity or NaN instead of throwing, so gravado is then
                            ' set to zero before the table lookup.
                            gravado = mCONCEPTOS.Item("PGR1").Total / base_quincena * DiasProy

                            ' The first non-zero capture replaces PGR1, and the projection is
                            ' recomputed from it.
                            If mCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                                gravado = mCONCEPTOS.Item("PGR1").Total / base_quincena * DiasProy
                            ElseIf mCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                                gravado = mCONCEPTOS.Item("PGR1").Total / base_quincena * DiasProy
                            ElseIf mCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                                gravado = mCONCEPTOS.Item("PGR1").Total / base_quincena * DiasProy
                            End If

                            If base_quincena = 0 Then
                                gravado = 0
                            End If
                            ' Rows for the projected amount from three tables: 113 feeds IMP1, 114
                            ' feeds SUBS and SUBN, and 115 feeds CRED.
                            Dim tablaimp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(gravado)
                            Dim tablaemp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(gravado)
                            Dim tablacred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(gravado)

                            LimiteInferior = tablaimp.LimiteInferior
                            CuotaFija = tablaimp.CuotaFija
                            ExcedenteLimiteInf = tablaimp.Excedente / 100
                            ImpuestoExcedente = (gravado - LimiteInferior) * ExcedenteLimiteInf + CuotaFija
                            ' Example: 2040 from the row with 15 base days gives 2040 / 30.4166 ×
                            ' 15, about 1006.0.
                            mCONCEPTOS.Item("IMP1").Total = (ImpuestoExcedente / DiasProy) * base_quincena
                            ' Capture fields are applied only when Capturado is set; if all three
                            ' are zero, the computed IMP1 stays.
                            If mCONCEPTOS.Item("IMP1").Capturado Then
                                If mCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                                ElseIf mCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap2
                                ElseIf mCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap3
                                End If
                            End If

                            LimiteInferiorEmp = tablaemp.LimiteInferior
                            CuotaFijaEmp = tablaemp.CuotaFija
                            ExcedenteEmp = tablaemp.Excedente / 100
                            ' The excess over the 114 limit is multiplied by both the 113
                            ' percentage and the 114 percentage before the 114 fee is added.
                            ' gPARAMS02.FactorSubcidio then takes the share that becomes SUBS.
                            ' Example: a full value of 300 with a factor of 0.8 gives Subsidio
                            ' 240, leaving 60 for SUBN before both are prorated by base days.
                            Subsidio = ((gravado - LimiteInferiorEmp) * ExcedenteLimiteInf * ExcedenteEmp + CuotaFijaEmp) * gPARAMS02.FactorSubcidio
                            mCONCEPTOS.Item("SUBS").Total = (Subsidio / DiasProy) * base_quincena
                            mCONCEPTOS.Item("SUBN").Total = ((gravado - LimiteInferiorEmp) * ExcedenteLimiteInf * ExcedenteEmp + CuotaFijaEmp - Subsidio) / DiasProy * base_quincena
                            ' The credit is the 115 row's fee prorated by base days; a non-zero
                            ' capture field replaces it even when Capturado is not set.
                            cred = tablacred.CuotaFija
                            mCONCEPTOS.Item("CRED").Total = (cred / DiasProy) * base_quincena
                            If mCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                            ElseIf mCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap2
                            ElseIf mCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap3
                            End If

                            ' Here the net subtracts both SUBS and CRED. A zero net goes to the
                            ' Else branch, so 51 and 51A are always both assigned.
                            ipsp = mCONCEPTOS.Item("IMP1").Total - (mCONCEPTOS.Item("SUBS").Total + mCONCEPTOS.Item("CRED").Total)
                            If ipsp > 0 Then
                                mCONCEPTOS.Item("51").Total = ipsp
                                mCONCEPTOS.Item("51A").Total = 0
                            Else
                                mCONCEPTOS.Item("51").Total = 0
                                mCONCEPTOS.Item("51A").Total = ipsp
                            End If
                            ' A 51 override needs Capturado plus a non-zero field. The 51A
                            ' override below needs only a non-zero field and does not clear 51, so
                            ' both can end up non-zero.
                            If mCONCEPTOS.Item("51").Capturado Then
                                If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                                ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                                ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                                End If
                            End If
                            If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                            ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                            ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                            End If

                        End With
                    End With ' MCONCEPTOS
                End With ' TRABAJADOR
            Catch ex As Exception
                ' Errors are reported with the worker's trimmed Clave; concepts already written
                ' before the failure keep their new values.
                MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function
    End Class
End Namespace
