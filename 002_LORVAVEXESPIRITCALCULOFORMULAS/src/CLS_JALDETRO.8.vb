' Calculates one worker's payroll tax concepts for a period. Each method reads totals of named
' concepts from the period's concept collection, and in some cases their monthly accumulations or
' the worker's balances, then writes results back by setting Total on the same collection. The
' three d_51_ISPT_ methods are alternative ways to fill IMP1, SUBS and CRED and to split the net
' into 51 when positive or 51A when negative. The other methods fill the adjustment concepts 51B,
' 51C, 51D and 51E. Throughout, the first nonzero of Cap1, Cap2 and Cap3 on a concept replaces its
' computed Total, so each override has to run after the value it replaces.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_DATABASE


Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO


#Region "ISR"

    ''' <summary>
    ''' Scales the period's PGR1 up to a DiasProyecta-day base using the fixed days paid, applies
    ''' the tax tables to that base, and scales the tax and credit back down to the days paid. The
    ''' function declares no return type and returns nothing; its results exist only as Totals
    ''' written into mCONCEPTOS.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try so the Catch can still put the worker's Clave in its message.
        Dim Trabajadorsss As CLS_TRABAJADORc = mTRABAJADOR
        Try
            Dim LQ_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim LQ_PERIODO As CLS_PERIODO = mPERIODO
            Dim LQ_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' The global parameter gives the length of the projected period. The period amount is
            ' divided by the fixed days and multiplied by this value, and the tax found is later
            ' divided by it again.
            Dim DiasProyecta As Double

            ''Dias a Proyectar
            DiasProyecta = gPARAMS02.DiasProyecta

            ''Calculo de Dias del Concepto de la Proyeccion de Dias Fijos ISPT
            Dim DiasFijos As Double
            ' The fixed days are DVIG, DPEND, DVAC, DIASC, SEPD and DFXV added together, minus
            ' DAUS. For example, 15 DVIG days with 2 DAUS days give 13.
            DiasFijos = LQ_CONCEPTOS("DVIG").Total + LQ_CONCEPTOS("DPEND").Total + LQ_CONCEPTOS("DVAC").Total() + LQ_CONCEPTOS("DIASC").Total
            DiasFijos += LQ_CONCEPTOS("SEPD").Total
            DiasFijos += LQ_CONCEPTOS("DFXV").Total
            DiasFijos -= LQ_CONCEPTOS("DAUS").Total


            ' If PGR1 is zero or negative, the Else branch clears IMP1, SUBS and CRED, so the net
            ' computed below is zero.
            If LQ_CONCEPTOS("PGR1").Total > 0 Then
                '''Calculo de lo Proyectado
                Dim BaseIsrProyectada As Double
                Dim BaseIsr As Double
                ' Example: PGR1 5000 over 15 fixed days, with DiasProyecta 30, gives a base of
                ' 10000. IIf evaluates both arguments, so the division runs even when DiasFijos is
                ' 0. With Doubles that produces infinity or NaN rather than an exception, and the
                ' 0 branch is the value kept.
                BaseIsrProyectada = IIf(DiasFijos > 0, (LQ_CONCEPTOS("PGR1").Total / DiasFijos) * DiasProyecta, 0)

                ' A nonzero capture on PGR1 replaces both PGR1's Total and the base. The captured
                ' amount is used as the full projected base with no day scaling. This check does
                ' not look at Capturado.
                If LQ_CONCEPTOS("PGR1").Cap1 <> 0 Then
                    LQ_CONCEPTOS("PGR1").Total = LQ_CONCEPTOS("PGR1").Cap1
                    BaseIsrProyectada = LQ_CONCEPTOS("PGR1").Total
                ElseIf LQ_CONCEPTOS("PGR1").Cap2 <> 0 Then
                    LQ_CONCEPTOS("PGR1").Total = LQ_CONCEPTOS("PGR1").Cap2
                    BaseIsrProyectada = LQ_CONCEPTOS("PGR1").Total
                ElseIf LQ_CONCEPTOS("PGR1").Cap3 <> 0 Then
                    LQ_CONCEPTOS("PGR1").Total = LQ_CONCEPTOS("PGR1").Cap3
                    BaseIsrProyectada = LQ_CONCEPTOS("PGR1").Total
                End If


                Dim T113 As CLS_TABLAS_IMPUESTOS
                Dim T114 As CLS_TABLAS_IMPUESTOS
                Dim T115 As CLS_TABLAS_IMPUESTOS
                ' Each table lookup is keyed by the projected base. T113 supplies the lower limit,
                ' fixed fee and percentage for the tax. T115 supplies the fixed amount used for
                ' CRED.
                T113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseIsrProyectada)
                T114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseIsrProyectada)
                T115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseIsrProyectada)

                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim Porcentaje As Double
                Dim ISRProyectado As Double
                LimiteInferior = T113.LimiteInferior
                CuotaFija = T113.CuotaFija
                Porcentaje = T113.Excedente / 100
                ' Example: base 10000, LimiteInferior 8000, Excedente 20 and CuotaFija 500 give
                ' (2000 × 0.20) + 500 = 900.
                ISRProyectado = ((BaseIsrProyectada - LimiteInferior) * Porcentaje) + CuotaFija
                ' This converts the tax on the projected base back to the days actually paid. With
                ' the numbers above, 900 / 30 × 15 = 450.
                ISRProyectado = (ISRProyectado / DiasProyecta) * DiasFijos
                LQ_CONCEPTOS("IMP1").Total = ISRProyectado

                ' The IMP1 override applies only when IMP1 is flagged Capturado. If all three
                ' captures are zero, the computed tax stays.
                If LQ_CONCEPTOS("IMP1").Capturado Then
                    If LQ_CONCEPTOS("IMP1").Cap1 <> 0 Then
                        LQ_CONCEPTOS("IMP1").Total = LQ_CONCEPTOS("IMP1").Cap1
                    ElseIf LQ_CONCEPTOS("IMP1").Cap2 <> 0 Then
                        LQ_CONCEPTOS("IMP1").Total = LQ_CONCEPTOS("IMP1").Cap2
                    ElseIf LQ_CONCEPTOS("IMP1").Cap3 <> 0 Then
                        LQ_CONCEPTOS("IMP1").Total = LQ_CONCEPTOS("IMP1").Cap3
                    End If
                End If
                ' SUBS is always zero in this method, so the net below is effectively IMP1 minus
                ' CRED.
                LQ_CONCEPTOS("SUBS").Total = 0

                Dim CREDITOProyectado As Double
                Dim CuotaFijaCredito As Double
                CuotaFijaCredito = T115.CuotaFija
                ' The credit is the T115 fixed amount scaled by the same ratio as the tax. For
                ' example, 400 / 30 × 15 = 200.
                CREDITOProyectado = (CuotaFijaCredito / DiasProyecta) * DiasFijos
                LQ_CONCEPTOS("CRED").Total = CREDITOProyectado

                ' The CRED captures override without checking Capturado.
                If LQ_CONCEPTOS("CRED").Cap1 <> 0 Then
                    LQ_CONCEPTOS("CRED").Total = LQ_CONCEPTOS("CRED").Cap1
                ElseIf LQ_CONCEPTOS("CRED").Cap2 <> 0 Then
                    LQ_CONCEPTOS("CRED").Total = LQ_CONCEPTOS("CRED").Cap2
                ElseIf LQ_CONCEPTOS("CRED").Cap3 <> 0 Then
                    LQ_CONCEPTOS("CRED").Total = LQ_CONCEPTOS("CRED").Cap3
                End If
            Else
                LQ_CONCEPTOS("IMP1").Total = 0
                LQ_CONCEPTOS("SUBS").Total = 0
                LQ_CONCEPTOS("CRED").Total = 0
            End If

            Dim IsPTOPagar As Double
            ' Example: IMP1 450 minus CRED 200 gives 250 to withhold.
            IsPTOPagar = LQ_CONCEPTOS("IMP1").Total - (LQ_CONCEPTOS("SUBS").Total + LQ_CONCEPTOS("CRED").Total)

            ' A positive net goes to 51 and a negative net goes to 51A, keeping its sign. When the
            ' net is exactly zero, neither branch runs, and 51 and 51A keep whatever Totals they
            ' already had.
            If IsPTOPagar > 0 Then
                LQ_CONCEPTOS("51").Total = IsPTOPagar
                LQ_CONCEPTOS("51A").Total = 0
            ElseIf IsPTOPagar < 0 Then
                LQ_CONCEPTOS("51").Total = 0
                LQ_CONCEPTOS("51A").Total = IsPTOPagar
            End If


            ' A captured 51 clears 51A. A captured 51A is checked afterwards and clears 51, so
            ' when both are captured, 51A wins.
            If LQ_CONCEPTOS("51").Capturado Then
                LQ_CONCEPTOS("51A").Total = 0

                If LQ_CONCEPTOS("51").Cap1 <> 0 Then
                    LQ_CONCEPTOS("51").Total = LQ_CONCEPTOS("51").Cap1
                ElseIf LQ_CONCEPTOS("51").Cap2 <> 0 Then
                    LQ_CONCEPTOS("51").Total = LQ_CONCEPTOS("51").Cap2
                ElseIf LQ_CONCEPTOS("51").Cap3 <> 0 Then
                    LQ_CONCEPTOS("51").Total = LQ_CONCEPTOS("51").Cap3
                End If
            End If

            If LQ_CONCEPTOS("51A").Capturado Then
                LQ_CONCEPTOS("51").Total = 0

                If LQ_CONCEPTOS("51A").Cap1 <> 0 Then
                    LQ_CONCEPTOS("51A").Total = LQ_CONCEPTOS("51A").Cap1
                ElseIf LQ_CONCEPTOS("51A").Cap2 <> 0 Then
                    LQ_CONCEPTOS("51A").Total = LQ_CONCEPTOS("51A").Cap2
                ElseIf LQ_CONCEPTOS("51A").Cap3 <> 0 Then
                    LQ_CONCEPTOS("51A").Total = LQ_CONCEPTOS("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' Exceptions are shown to the user and swallowed. The run continues with whatever
            ' Totals were written before the failure.
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & Trabajadorsss.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Spreads the month's tax across the payroll sequences of the month. It computes the tax on
    ''' the month's pay including projected future days, then subtracts either the tax on the pay so
    ''' far (mid-month) or the tax already withheld this month (month end). The net goes to 51 or
    ''' 51A, with special handling at month end that depends on TipoNomina and the signs seen.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProporcionInversa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajadorsss As CLS_TRABAJADORc = mTRABAJADOR
        Try

            Dim LQ_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim LQ_PERIODO As CLS_PERIODO = mPERIODO
            Dim LQ_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' This is set True when the tax on the projected monthly base exceeds its T115 credit.
            ' It only affects the negative-net case at month end.
            Dim DerivaRestaImpCred As Boolean = False

            Dim SecuenciasRestantes As Integer
            ' Example: with 2 sequences in the month and the current one being the first, 2 - 1 +
            ' 1 = 2 remain, counting this one.
            SecuenciasRestantes = LQ_PERIODO.SecuenciasMes - LQ_PERIODO.SecuenciaActual + 1


            ''Asigna Dias Vigentes Pendientes del Mes

            Dim DiasAPagarActual As Integer
            Dim DiasPagadosAcumulados As Integer
            Dim DiasQuincenales As Integer

            Dim DiasPagadossinmaterno As Integer

            ' DiasMesLaborados is the number of sequences in the month times 7 or 15, for example
            ' 2 × 15 = 30 or 4 × 7 = 28. It is the divisor whenever a monthly amount is prorated
            ' to the days paid now.
            Dim DiasMesLaborados As Integer
            Dim DiasMesProyectados As Integer

            ' Concept totals are Doubles. Storing them in these Integers rounds to the nearest
            ' whole number, with halves going to even, so 7.5 days become 8 and 6.5 become 6.
            DiasAPagarActual = LQ_CONCEPTOS("DVIG").Total + LQ_CONCEPTOS("SEPD").Total + LQ_CONCEPTOS("DVAC").Total

            DiasPagadosAcumulados = DiasAPagarActual + LQ_ANUALES("DVIG").AcumuladoMensual + LQ_ANUALES("SEPD").AcumuladoMensual + LQ_ANUALES("DVAC").AcumuladoMensual

            ' This counts only days paid earlier in the month. Zero marks the first paid sequence,
            ' which triggers the proration further down.
            DiasPagadossinmaterno = LQ_ANUALES("DVIG").AcumuladoMensual + LQ_ANUALES("SEPD").AcumuladoMensual + LQ_ANUALES("DVAC").AcumuladoMensual

            ' The floor of 1 keeps a sequence number past the month's count from giving a negative
            ' number of projected days.
            If SecuenciasRestantes <= 0 Then SecuenciasRestantes = 1
            ' Only the exact Categoria text "SEMANAL" selects 7 days; every other category uses
            ' 15.
            DiasQuincenales = IIf(LQ_PERIODO.Categoria = "SEMANAL", 7, 15)
            ' Remaining days after this sequence are projected at 7 per weekly sequence and 15
            ' otherwise, e.g. 2 remaining fortnights, this one included, give 15 days. At month
            ' end nothing is projected.
            DiasMesProyectados = IIf(LQ_PERIODO.IsMesFin = True, 0, (SecuenciasRestantes - 1) * DiasQuincenales)

            ''Dias Definidos globalmente
            DiasMesLaborados = LQ_PERIODO.SecuenciasMes * DiasQuincenales

            '''Calculo de lo Proyectado

            Dim BaseIsrActual As Double ''Proyeccion
            Dim BaseIsrAcumulado As Double ''Proyeccion + Acumulado

            ' Example: PGR1 3000 now, 3000 accumulated this month, and SueldoDiario 200 for 15
            ' projected days give 3000 + 3000 + 3000 = 9000. At month end no days are projected,
            ' so this equals BaseIsrAcumulado.
            BaseIsrActual = LQ_CONCEPTOS("PGR1").Total + LQ_ANUALES("PGR1").AcumuladoMensual + (Trabajadorsss.SueldoDiario * DiasMesProyectados)

            BaseIsrAcumulado = LQ_CONCEPTOS("PGR1").Total + LQ_ANUALES("PGR1").AcumuladoMensual


            ''Mod del 20131022 Bug ISR negativo

            Dim FlagSallo As Integer = 0

            ''Proporcionalidad Inversa

            Dim ImpuestoProyectado As Double
            Dim VsCreditoReal As Double
            Dim CreditoReal As Double


            ' With no PGR1 in this sequence, IMP1, CRED and SUBS are cleared, regardless of what
            ' has accumulated.
            If LQ_CONCEPTOS("PGR1").Total > 0 Then

                Dim T113 As CLS_TABLAS_IMPUESTOS
                Dim T114 As CLS_TABLAS_IMPUESTOS
                Dim T115 As CLS_TABLAS_IMPUESTOS

                Dim LimiteInfTemp As Double
                Dim CuotaFijaTemp As Double
                Dim PorcenTemp As Double

                Dim CurpImpuestoTemp As Double
                Dim CurpCreditoTemp As Double


                Dim ImpuestoActual As Double
                Dim ImpuestoActualMas1 As Double
                Dim ImpuestoAcumulado As Double

                Dim CreditoActual As Double
                Dim CreditoActualMas1 As Double


                ''Impuesto Actual
                T113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseIsrActual)
                T114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseIsrActual)
                T115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseIsrActual)

                LimiteInfTemp = T113.LimiteInferior
                CuotaFijaTemp = T113.CuotaFija
                PorcenTemp = T113.Excedente / 100
                ' Despite its name, this variable holds the tax on the projected monthly base,
                ' BaseIsrActual.
                ImpuestoActualMas1 = ((BaseIsrActual - LimiteInfTemp) * PorcenTemp) + CuotaFijaTemp

                CreditoActual = T115.CuotaFija

                ' If the tax on the projected base exceeds its credit, DerivaRestaImpCred is set.
                ' For example, a tax of 900 against a credit of 300 gives 600 and sets it.
                VsCreditoReal = ImpuestoActualMas1 - CreditoActual

                ImpuestoAcumulado = LQ_ANUALES("IMP1").AcumuladoMensual - LQ_ANUALES("CRED").AcumuladoMensual


                If VsCreditoReal > 0 Then
                    ''Si es positivo no se le suma el Impuesto Acumulado real
                    DerivaRestaImpCred = True
                End If


                ' Mid-month, this sequence is charged the tax and credit difference between the
                ' projected base and the pay to date. At month end, it is charged the tax and
                ' credit on the full month minus the IMP1 and CRED already accumulated.
                If LQ_PERIODO.IsMesFin = False Then ''Es Mensual o Futuras
                    ''Impuesto Actual mas 1
                    T113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseIsrAcumulado)
                    T114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseIsrAcumulado)
                    T115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseIsrAcumulado)

                    LimiteInfTemp = T113.LimiteInferior
                    CuotaFijaTemp = T113.CuotaFija
                    PorcenTemp = T113.Excedente / 100
                    ImpuestoActual = ((BaseIsrAcumulado - LimiteInfTemp) * PorcenTemp) + CuotaFijaTemp

                    CreditoActualMas1 = T115.CuotaFija

                    ' Example: a tax of 900 on 9000 projected, minus a tax of 550 on the 6000 paid
                    ' to date, leaves 350 for this sequence.
                    ImpuestoProyectado = ImpuestoActualMas1 - ImpuestoActual

                    CreditoReal = CreditoActual - CreditoActualMas1
                Else ''Es mesfin
                    ' At month end, no days were projected, so this subtracts the IMP1 actually
                    ' withheld in earlier sequences from the tax on the real month total.
                    ImpuestoProyectado = ImpuestoActualMas1 - LQ_ANUALES("IMP1").AcumuladoMensual

                    CreditoReal = CreditoActual - LQ_ANUALES("CRED").AcumuladoMensual
                End If

                LQ_CONCEPTOS("IMP1").Total = ImpuestoProyectado
                ' CRED can come out negative here when the accumulated credit exceeds the current
                ' one. The CRED captures further down override it without checking Capturado.
                LQ_CONCEPTOS("CRED").Total = CreditoReal

                LQ_CONCEPTOS("SUBS").Total = 0

                ' This IMP1 override uses the first nonzero capture. The end of the method applies
                ' Cap1 again for captured IMP1.
                If LQ_CONCEPTOS("IMP1").Capturado Then
                    If LQ_CONCEPTOS("IMP1").Cap1 <> 0 Then
                        LQ_CONCEPTOS("IMP1").Total = LQ_CONCEPTOS("IMP1").Cap1
                    ElseIf LQ_CONCEPTOS("IMP1").Cap2 <> 0 Then
                        LQ_CONCEPTOS("IMP1").Total = LQ_CONCEPTOS("IMP1").Cap2
                    ElseIf LQ_CONCEPTOS("IMP1").Cap3 <> 0 Then
                        LQ_CONCEPTOS("IMP1").Total = LQ_CONCEPTOS("IMP1").Cap3
                    End If
                End If

                ''Credito asignado sin proporcionalidad
                If LQ_CONCEPTOS("CRED").Cap1 <> 0 Then
                    LQ_CONCEPTOS("CRED").Total = LQ_CONCEPTOS("CRED").Cap1
                ElseIf LQ_CONCEPTOS("CRED").Cap2 <> 0 Then
                    LQ_CONCEPTOS("CRED").Total = LQ_CONCEPTOS("CRED").Cap2
                ElseIf LQ_CONCEPTOS("CRED").Cap3 <> 0 Then
                    LQ_CONCEPTOS("CRED").Total = LQ_CONCEPTOS("CRED").Cap3
                End If
            Else
                LQ_CONCEPTOS("IMP1").Total = 0
                LQ_CONCEPTOS("CRED").Total = 0
                LQ_CONCEPTOS("SUBS").Total = 0
            End If


            ''Si la primera secuencia con sueldo no son negativos mandar a pagar lo que se calcule

            If DiasPagadossinmaterno = 0 Then
                ' On the first paid sequence of the month, IMP1 and CRED are prorated to the days
                ' paid now. For example, an IMP1 of 600 with 15 of 30 days becomes 600 / 30 × 15 =
                ' 300.
                LQ_CONCEPTOS("IMP1").Total = (LQ_CONCEPTOS("IMP1").Total / DiasMesLaborados) * DiasAPagarActual
                LQ_CONCEPTOS("CRED").Total = (LQ_CONCEPTOS("CRED").Total / DiasMesLaborados) * DiasAPagarActual
            End If


            Dim IsPTOPagarTemp As Double
            ' SUBS is left out because this method always sets it to zero.
            IsPTOPagarTemp = LQ_CONCEPTOS("IMP1").Total - LQ_CONCEPTOS("CRED").Total


            ''Aplica A Pago
            If IsPTOPagarTemp > 0 Then

                ''Resolver caso Especial 20131113

                If (LQ_PERIODO.IsMesFin) Then
                    ''Primer Caso
                    If LQ_PERIODO.TipoNomina.ToString().Trim() <> "6" Then
                        ' At month end, for TipoNomina other than "6": if both 51 and 51A have
                        ' monthly accumulations, the whole net goes to 51. Otherwise, 51A's
                        ' accumulated amount is subtracted from the net first.
                        If LQ_ANUALES("51").AcumuladoMensual <> 0.0 And LQ_ANUALES("51A").AcumuladoMensual <> 0.0 Then
                            ''Mandar toda la proporcionalidad a pago
                            IsPTOPagarTemp = IsPTOPagarTemp
                        Else
                            IsPTOPagarTemp -= LQ_ANUALES("51A").AcumuladoMensual
                        End If
                    Else ''Caso hay acumuladores de aguinaldo
                        ' For TipoNomina "6", the net is prorated to this sequence's days. For
                        ' example, 400 / 30 × 15 = 200.
                        IsPTOPagarTemp = (IsPTOPagarTemp / DiasMesLaborados) * DiasAPagarActual
                    End If
                End If

                ' Outside month end, a positive net reaches 51 unchanged, and 51A is cleared.
                LQ_CONCEPTOS("51").Total = IsPTOPagarTemp
                LQ_CONCEPTOS("51A").Total = 0

            Else

                ' A net of exactly zero matches neither branch, so 51 and 51A keep their previous
                ' Totals.
                If IsPTOPagarTemp < 0 Then

                    ''Si es mes fin y no hay sueldos suficientees, puede mandar los acumulados o la proporcionalidad

                    If LQ_PERIODO.IsMesFin Then

                        ' When the monthly tax exceeded its credit, the negative net is kept as is
                        ' for TipoNomina other than "6", and prorated to this sequence's days for
                        ' "6".
                        If DerivaRestaImpCred Then ''Deriva proporcionalidad del credito

                            ''''Hace una proporcionalidad del credito y mando a pagar solamente credito proporcional

                            If LQ_PERIODO.TipoNomina.ToString().Trim() <> "6" Then
                                IsPTOPagarTemp = IsPTOPagarTemp
                            Else
                                IsPTOPagarTemp = (IsPTOPagarTemp / DiasMesLaborados) * DiasAPagarActual
                            End If

                        Else

                            ''El caso un solo mes con proporcional negativo sin sueldos y un acumulado de pago anterior igual al calculado
                            ''se envia todo el saldo a 0
                            ''La opcion es poner una cantidad menor en pago y uq ese aplique al acumulado
                            If LQ_PERIODO.TipoNomina.ToString().Trim() <> "6" Then

                                ' The rule for both accumulations being nonzero mirrors the
                                ' positive case. Otherwise, 51's accumulated amount is subtracted,
                                ' which makes the negative figure larger by what was already
                                ' withheld.
                                If LQ_ANUALES("51").AcumuladoMensual <> 0.0 And LQ_ANUALES("51A").AcumuladoMensual <> 0.0 Then
                                    ''Mandar toda la proporcionalidad a pago
                                    IsPTOPagarTemp = IsPTOPagarTemp
                                Else
                                    IsPTOPagarTemp -= LQ_ANUALES("51").AcumuladoMensual
                                End If

                            Else ''Caso 6 
                                ''Regresar todo en negativo, omitiendo pagos anteriores
                                IsPTOPagarTemp -= LQ_ANUALES("51").AcumuladoMensual

                                ' For TipoNomina "6", the accumulated 51 is subtracted first and
                                ' then prorated. For example, (-100 - 200) / 30 × 15 = -150.
                                IsPTOPagarTemp = IsPTOPagarTemp / DiasMesLaborados * DiasAPagarActual

                            End If
                        End If

                    End If

                    ' The negative result is stored in 51A with its sign. Outside month end, it is
                    ' the unadjusted net.
                    LQ_CONCEPTOS("51").Total = 0
                    LQ_CONCEPTOS("51A").Total = IsPTOPagarTemp
                End If
            End If


            ' The captured-51 override runs before the captured-51A override. When both are
            ' captured, 51A wins and 51 ends at zero.
            If LQ_CONCEPTOS("51").Capturado Then

                If LQ_CONCEPTOS("51").Cap1 <> 0 Then
                    LQ_CONCEPTOS("51").Total = LQ_CONCEPTOS("51").Cap1
                ElseIf LQ_CONCEPTOS("51").Cap2 <> 0 Then
                    LQ_CONCEPTOS("51").Total = LQ_CONCEPTOS("51").Cap2
                ElseIf LQ_CONCEPTOS("51").Cap3 <> 0 Then
                    LQ_CONCEPTOS("51").Total = LQ_CONCEPTOS("51").Cap3
                End If

                LQ_CONCEPTOS("51A").Total = 0
            End If


            If LQ_CONCEPTOS("51A").Capturado Then
                If LQ_CONCEPTOS("51A").Cap1 <> 0 Then
                    LQ_CONCEPTOS("51A").Total = LQ_CONCEPTOS("51A").Cap1
                ElseIf LQ_CONCEPTOS("51A").Cap2 <> 0 Then
                    LQ_CONCEPTOS("51A").Total = LQ_CONCEPTOS("51A").Cap2
                ElseIf LQ_CONCEPTOS("51A").Cap3 <> 0 Then
                    LQ_CONCEPTOS("51A").Total = LQ_CONCEPTOS("51A").Cap3
                End If
                LQ_CONCEPTOS("51").Total = 0
            End If


            ' These last overrides copy Cap1 even when it is zero. Because they run after 51 and
            ' 51A have been derived, they change the reported IMP1 and CRED but not the net
            ' already stored.
            If LQ_CONCEPTOS("IMP1").Capturado Then
                LQ_CONCEPTOS("IMP1").Total = LQ_CONCEPTOS("IMP1").Cap1
            End If

            If LQ_CONCEPTOS("CRED").Capturado Then
                LQ_CONCEPTOS("CRED").Total = LQ_CONCEPTOS("CRED").Cap1
            End If

        Catch ex As Exception
            ' Errors are reported with the worker's Clave and swallowed, so any Totals already
            ' written stay in place.
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" & Trabajadorsss.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the period pay to a 30.4166-day month using days worked, computes tax, subsidy and
    ''' credit on that base, and scales each back to the days worked. The net, after subsidy and
    ''' credit, is split into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajadorsss As CLS_TRABAJADORc = mTRABAJADOR
        Try
            Dim LQ_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim LQ_PERIODO As CLS_PERIODO = mPERIODO

            Dim DiasProyecta As Double

            ''Dias a Proyectar
            DiasProyecta = gPARAMS02.DiasProyecta

            ' This constant replaces the parameter read just above, so gPARAMS02.DiasProyecta has
            ' no effect on this method.
            DiasProyecta = 30.4166

            Dim DiasTrabajados As Double
            ' Days worked are DNOM plus DPEND, and every proration in this method divides or
            ' multiplies by this sum.
            DiasTrabajados = LQ_CONCEPTOS("DNOM").Total + LQ_CONCEPTOS("DPEND").Total

            ''ASIGNA ISR A PARTE PROPORCIONAL
            'Proporcional PGR1
            Dim IsrProyectado As Double
            Dim BaseIsrProyectado As Double
            ' Example: PGR1 3000 over 15 days gives 3000 / 15 × 30.4166 = 6083.32.
            BaseIsrProyectado = LQ_CONCEPTOS("PGR1").Total / DiasTrabajados * DiasProyecta


            ' Unlike the fixed-days method, a captured PGR1 is still projected over the days
            ' worked here.
            If LQ_CONCEPTOS("PGR1").Cap1 <> 0 Then
                LQ_CONCEPTOS("PGR1").Total = LQ_CONCEPTOS("PGR1").Cap1
                BaseIsrProyectado = LQ_CONCEPTOS("PGR1").Total / DiasTrabajados * DiasProyecta
            ElseIf LQ_CONCEPTOS("PGR1").Cap2 <> 0 Then
                LQ_CONCEPTOS("PGR1").Total = LQ_CONCEPTOS("PGR1").Cap2
                BaseIsrProyectado = LQ_CONCEPTOS("PGR1").Total / DiasTrabajados * DiasProyecta
            ElseIf LQ_CONCEPTOS("PGR1").Cap3 <> 0 Then
                LQ_CONCEPTOS("PGR1").Total = LQ_CONCEPTOS("PGR1").Cap3
                BaseIsrProyectado = LQ_CONCEPTOS("PGR1").Total / DiasTrabajados * DiasProyecta
            End If


            Dim T113 As CLS_TABLAS_IMPUESTOS
            Dim T114 As CLS_TABLAS_IMPUESTOS
            Dim T115 As CLS_TABLAS_IMPUESTOS

            ' All three tables are looked up by the same projected base. T114 is used for the
            ' subsidy and T115 for the credit.
            T113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseIsrProyectado)
            T114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseIsrProyectado)
            T115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseIsrProyectado)

            Dim LimiteInfTemp As Double
            Dim CuotaFijaTemp As Double
            Dim PorcenTemp As Double
            Dim ImpuestoTemp As Double
            LimiteInfTemp = T113.LimiteInferior
            CuotaFijaTemp = T113.CuotaFija
            PorcenTemp = T113.Excedente / 100
            ImpuestoTemp = ((BaseIsrProyectado - LimiteInfTemp) * PorcenTemp) + CuotaFijaTemp

            IsrProyectado = ImpuestoTemp

            ' The tax on the projected month is reduced to the days worked. For example, 900 /
            ' 30.4166 × 15 ≈ 443.84.
            LQ_CONCEPTOS("IMP1").Total = (IsrProyectado / DiasProyecta) * DiasTrabajados

            If LQ_CONCEPTOS("IMP1").Capturado Then
                If LQ_CONCEPTOS("IMP1").Cap1 <> 0 Then
                    LQ_CONCEPTOS("IMP1").Total = LQ_CONCEPTOS("IMP1").Cap1
                ElseIf LQ_CONCEPTOS("IMP1").Cap2 <> 0 Then
                    LQ_CONCEPTOS("IMP1").Total = LQ_CONCEPTOS("IMP1").Cap2
                ElseIf LQ_CONCEPTOS("IMP1").Cap3 <> 0 Then
                    LQ_CONCEPTOS("IMP1").Total = LQ_CONCEPTOS("IMP1").Cap3
                End If
            End If

            'ASIGNA SUBSIDIO
            ''Proporcional PGR1
            Dim SubsidioProyectado As Double
            Dim LimiteInferior As Double
            Dim ExcedenteEntreLimite As Double
            Dim CuotaFijaSubsidio As Double
            ' The subsidy is (base - T114.LimiteInferior) × the T113 rate × the T114 percentage +
            ' T114.CuotaFija, all times FactorSubcidio.
            LimiteInferior = T114.LimiteInferior
            ExcedenteEntreLimite = T114.Excedente / 100
            CuotaFijaSubsidio = T114.CuotaFija
            ''Treinta por ciento de la cuota fija
            SubsidioProyectado = (((BaseIsrProyectado - LimiteInferior) * PorcenTemp * ExcedenteEntreLimite) + CuotaFijaSubsidio) * gPARAMS02.FactorSubcidio
            ' SUBS receives only the factored subsidy, prorated to the days worked.
            LQ_CONCEPTOS("SUBS").Total = (SubsidioProyectado / DiasProyecta) * DiasTrabajados
            ' SUBN receives the rest of the unfactored subsidy, meaning the amount before
            ' FactorSubcidio minus SUBS's projected value, prorated the same way.
            LQ_CONCEPTOS("SUBN").Total = (((BaseIsrProyectado - LimiteInferior) * PorcenTemp * ExcedenteEntreLimite) + CuotaFijaSubsidio - SubsidioProyectado) / DiasProyecta * DiasTrabajados

            'ASIGNA CREDITO AL EMPLEO (TOMA LA PARTE FIJA DE LA PROPORCIONALIDAD)
            ''Credito NO se proyecta
            Dim CuotaCreditoTemp As Double
            Dim CreditoDiario As Double
            CuotaCreditoTemp = T115.CuotaFija
            ' The credit is the T115 fixed amount prorated to the days worked. The captures below
            ' override it without checking Capturado.
            LQ_CONCEPTOS("CRED").Total = (CuotaCreditoTemp / DiasProyecta) * DiasTrabajados

            If LQ_CONCEPTOS("CRED").Cap1 <> 0 Then
                LQ_CONCEPTOS("CRED").Total = LQ_CONCEPTOS("CRED").Cap1
            ElseIf LQ_CONCEPTOS("CRED").Cap2 <> 0 Then
                LQ_CONCEPTOS("CRED").Total = LQ_CONCEPTOS("CRED").Cap2
            ElseIf LQ_CONCEPTOS("CRED").Cap3 <> 0 Then
                LQ_CONCEPTOS("CRED").Total = LQ_CONCEPTOS("CRED").Cap3
            End If

            Dim IsPTOPagarTemp As Double
            ' Here the subsidy is deducted along with the credit.
            IsPTOPagarTemp = LQ_CONCEPTOS("IMP1").Total - (LQ_CONCEPTOS("SUBS").Total + LQ_CONCEPTOS("CRED").Total)

            ' A zero net falls into the Else branch, so 51 and 51A are both set to zero, unlike
            ' the other two methods.
            If IsPTOPagarTemp > 0 Then
                LQ_CONCEPTOS("51").Total = IsPTOPagarTemp
                LQ_CONCEPTOS("51A").Total = 0
            Else
                LQ_CONCEPTOS("51").Total = 0
                LQ_CONCEPTOS("51A").Total = IsPTOPagarTemp
            End If

            ' A captured 51 overrides its Total but leaves 51A as computed.
            If LQ_CONCEPTOS("51").Capturado Then
                If LQ_CONCEPTOS("51").Cap1 <> 0 Then
                    LQ_CONCEPTOS("51").Total = LQ_CONCEPTOS("51").Cap1
                ElseIf LQ_CONCEPTOS("51").Cap2 <> 0 Then
                    LQ_CONCEPTOS("51").Total = LQ_CONCEPTOS("51").Cap2
                ElseIf LQ_CONCEPTOS("51").Cap3 <> 0 Then
                    LQ_CONCEPTOS("51").Total = LQ_CONCEPTOS("51").Cap3
                End If
            End If

            ' The 51A captures apply without checking Capturado and do not clear 51.
            If LQ_CONCEPTOS("51A").Cap1 <> 0 Then
                LQ_CONCEPTOS("51A").Total = LQ_CONCEPTOS("51A").Cap1
            ElseIf LQ_CONCEPTOS("51A").Cap2 <> 0 Then
                LQ_CONCEPTOS("51A").Total = LQ_CONCEPTOS("51A").Cap2
            ElseIf LQ_CONCEPTOS("51A").Cap3 <> 0 Then
                LQ_CONCEPTOS("51A").Total = LQ_CONCEPTOS("51A").Cap3
            End If

        Catch ex As Exception
            ' Exceptions are shown with the worker's Clave and swallowed.
            MessageBox.Show("d_51_ISPT_SA_ (" & Trabajadorsss.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes into 51B the tax attributable to the concepts "30" and "21" when their Reglamento
    ''' is 86. Each amount is prorated to a month and added to a base month of daily salary, and the
    ''' extra tax per unit of prorated amount is charged against the full taxable amount. In special
    ''' periods that are not Especial2, the regular tax concepts are also cleared.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ImpuestoBase As New CLS_IMPUESTOS
        Dim ImpuestoAguinaldo As New CLS_IMPUESTOS
        Dim ImpuestoPrima As New CLS_IMPUESTOS
        Try

            Dim LC_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DiasProyecta As Double
            DiasProyecta = gPARAMS02.DiasProyecta

            Dim BaseImpuesto As Double
            ' The base month is daily salary times the projected days, for example 300 × 30 =
            ' 9000. Its ISPT is the reference the extra tax is measured against.
            BaseImpuesto = mTRABAJADOR.SueldoDiario * DiasProyecta

            ImpuestoBase.CalculoReglamento113_(BaseImpuesto)

            'DETERMINA EL IMPUESTO ACTUAL Y EL IMPUESTO INCLUYENDO AGUINALDO, PRIMA VACACIONAL Y PRIMA DOMINICAL
            'PARA POSTERIORMENTE INTEGRAR SU DIFERENCIA A PAGAR EN EL RENGLON DE AJUSTE DE IMPUESTOS (RENGLON 51).
            Dim ImpuestoAguinaldoPagado As Double
            ' The local defaults to 0, so any path below that does not assign it leaves no
            ' contribution from "30".
            If LC_CONCEPTOS("30").Reglamento = 86 Then
                ' A captured 51B takes its Cap1 directly. Otherwise, a captured 51D supplies its
                ' Cap1 only when its Cap3 is 1, which is the value d_51D_AjusteAnualIspt turns
                ' into a Total of 0.01.
                If LC_CONCEPTOS("51B").Capturado Then
                    ImpuestoAguinaldoPagado = LC_CONCEPTOS("51B").Cap1
                Else
                    If LC_CONCEPTOS("51D").Capturado Then
                        If LC_CONCEPTOS("51D").Cap3 = 1 Then
                            ImpuestoAguinaldoPagado = LC_CONCEPTOS("51D").Cap1
                        End If
                    Else
                        Dim BaseAguinaldo As Double
                        ' The taxable part of "30" is its Total less EX30.
                        BaseAguinaldo = LC_CONCEPTOS("30").Total - LC_CONCEPTOS("EX30").Total
                        Dim BaseProporcional As Double
                        ' Example: a taxable 36500 / 365 × 30 gives 3000 prorated. If the tax on
                        ' 12000 exceeds the tax on 9000 by 300, the rate is 0.1, and the full
                        ' 36500 is charged 3650.
                        BaseProporcional = BaseAguinaldo / 365 * DiasProyecta
                        Dim BaseFuturaAguinaldo As Double
                        BaseFuturaAguinaldo = BaseImpuesto + BaseProporcional
                        ImpuestoAguinaldo.CalculoReglamento113_(BaseFuturaAguinaldo)
                        Dim DifImpuestoAguinaldo As Double
                        DifImpuestoAguinaldo = ImpuestoAguinaldo.ISPT - ImpuestoBase.ISPT
                        Dim ImpuestoAguinaldoDiario As Double
                        If BaseProporcional <> 0 Then
                            ImpuestoAguinaldoDiario = DifImpuestoAguinaldo / BaseProporcional
                            ImpuestoAguinaldoPagado = BaseAguinaldo * ImpuestoAguinaldoDiario
                        Else
                            ImpuestoAguinaldoPagado = 0
                        End If
                    End If
                End If
            Else
                ImpuestoAguinaldoPagado = 0
            End If

            Dim BaseDevueltaPrima As Double
            Dim BaseProporcionalPrima As Double
            Dim BaseFuturaPrima As Double
            Dim DifImpuestoPrima As Double
            Dim ImpuestoPrimaDiario As Double
            Dim ImpuestoPrimaPagado As Double
            ' Concept "21" follows the same steps with EX21 as the exempt part, but always
            ' prorates over 30.4 days rather than DiasProyecta.
            If LC_CONCEPTOS("21").Reglamento = 86 Then
                BaseDevueltaPrima = LC_CONCEPTOS("21").Total - LC_CONCEPTOS("EX21").Total
                BaseProporcionalPrima = BaseDevueltaPrima / 365 * 30.4
                BaseFuturaPrima = BaseImpuesto + BaseProporcionalPrima
                ImpuestoPrima.CalculoReglamento113_(BaseFuturaPrima)
                DifImpuestoPrima = ImpuestoPrima.ISPT - ImpuestoBase.ISPT
                If BaseProporcionalPrima <> 0 Then
                    ImpuestoPrimaDiario = DifImpuestoPrima / BaseProporcionalPrima
                    ImpuestoPrimaPagado = BaseDevueltaPrima * ImpuestoPrimaDiario
                Else
                    ImpuestoPrimaPagado = 0
                End If
            Else
                ImpuestoPrimaPagado = 0
            End If

            ' This overwrites 51B's Total with the sum, even when both parts are zero.
            LC_CONCEPTOS("51B").Total = ImpuestoAguinaldoPagado + ImpuestoPrimaPagado

            ' In a special period that is not Especial2, only 51B keeps a value. 51, 51A, IMP1 and
            ' CRED are cleared.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                LC_CONCEPTOS("51A").Total = 0
                LC_CONCEPTOS("51").Total = 0
                LC_CONCEPTOS("IMP1").Total = 0
                LC_CONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills 51C either from its captures or by applying the effective tax rate of a full calendar
    ''' month's salary to PGR3.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim TasaImpuesto79 As Double = 0
        Dim ImpuestoBase As New CLS_IMPUESTOS
        Try

            Dim LD_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51C")
            ' The captures take the first nonzero of Cap1, Cap2 and Cap3. If all three are zero,
            ' Total is set to 0.
            If LD_CONCEPTO.Capturado Then
                If LD_CONCEPTO.Cap1 <> 0 Then
                    LD_CONCEPTO.Total = LD_CONCEPTO.Cap1
                ElseIf LD_CONCEPTO.Cap2 <> 0 Then
                    LD_CONCEPTO.Total = LD_CONCEPTO.Cap2
                ElseIf LD_CONCEPTO.Cap3 <> 0 Then
                    LD_CONCEPTO.Total = LD_CONCEPTO.Cap3
                Else
                    LD_CONCEPTO.Total = 0
                End If
            Else
                'Calcula dias de mes completo incluye meses de diferente número, TipoNomina HONORARIOS
                Dim NumeroDiasMes As Integer
                ' The number of days comes from the month of the period's start date, so a 31-day
                ' month gives SueldoDiario × 31.
                NumeroDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                'Calcula la base para impuestos
                Dim BaseImpuesto As Double
                BaseImpuesto = mTRABAJADOR.SueldoDiario * NumeroDiasMes

                ImpuestoBase.CalculoReglamento113_(BaseImpuesto)
                ' A zero base yields a rate of zero, which avoids dividing by zero.
                If BaseImpuesto = 0 Then
                    TasaImpuesto79 = 0
                Else
                    TasaImpuesto79 = ImpuestoBase.ISPT / BaseImpuesto
                End If

                ''Base Impuesto Paga Semanas
                ''PGR3 = Primas Dominicales por NumeroDiasMes, Fondos, Pensiones, FONACOT, Riesgos de Trabajo
                Dim BaseCalculada As Double
                BaseCalculada = mCONCEPTOS("PGR3").Total

                ''Impuesto Sobre Renta, Formula 
                Dim DDT As Double
                ' Example: SueldoDiario 300 over 30 days gives 9000. An ISPT of 900 gives a rate
                ' of 0.1, so a PGR3 of 2000 yields 200.
                DDT = BaseCalculada * TasaImpuesto79
                LD_CONCEPTO.Total = DDT

            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51D gets Cap1 when Cap3 is 0, and 0.01 for any other Cap3. An uncaptured 51D
    ''' keeps its Total. d_51x_REGLAMENTO_86_ reads Cap3 = 1 on this concept.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim LD_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51D")
            If LD_CONCEPTO.Capturado Then
                If LD_CONCEPTO.Cap3 = 0 Then
                    LD_CONCEPTO.Total = LD_CONCEPTO.Cap1
                Else
                    LD_CONCEPTO.Total = 0.01
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51B from the first nonzero capture without checking Capturado. If all three are zero,
    ''' Total keeps what was stored earlier, for example by d_51x_REGLAMENTO_86_.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim LQ_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If LQ_CONCEPTOS("51B").Cap1 <> 0 Then
                LQ_CONCEPTOS("51B").Total = LQ_CONCEPTOS("51B").Cap1
            ElseIf LQ_CONCEPTOS("51B").Cap2 <> 0 Then
                LQ_CONCEPTOS("51B").Total = LQ_CONCEPTOS("51B").Cap2
            ElseIf LQ_CONCEPTOS("51B").Cap3 <> 0 Then
                LQ_CONCEPTOS("51B").Total = LQ_CONCEPTOS("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51C takes Cap1, or 0. Otherwise, each worker balance with ClaveConcepto "51C"
    ''' adds one installment to 51C's current Total, so the Total must be cleared beforehand if it
    ''' should not accumulate.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' If no balances collection is passed, the uncaptured 51C is left untouched.
                If mSALDOS IsNot Nothing Then
                    For Each LD_SALDOS As CLS_SALDOS In mSALDOS
                        If LD_SALDOS.ClaveConcepto = "51C" Then
                            Dim ImporteAplicado As Double
                            ' Example: a Saldo of 500 with a Descuento of 200 adds 200 and leaves
                            ' 300. A Saldo of 150 with a Descuento of 200 adds only the 150 and
                            ' leaves 0.
                            ImporteAplicado = LD_SALDOS.Saldo - LD_SALDOS.Descuento

                            With mCONCEPTOS("51C")
                                .Total += IIf(ImporteAplicado > 0, LD_SALDOS.Descuento, LD_SALDOS.Saldo)
                            End With
                            ' With several matching balances, each adds to Total, but the
                            ' remaining Saldo is overwritten by the last match.
                            mCONCEPTOS("51C").Saldo = IIf(ImporteAplicado > 0, ImporteAplicado, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51E from the first nonzero capture without checking Capturado. If all three are zero,
    ''' its Total is not changed.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function
#End Region

End Class
