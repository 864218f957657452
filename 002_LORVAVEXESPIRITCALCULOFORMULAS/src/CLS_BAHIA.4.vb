' Computes tax-related payroll concept totals for one worker and period by reading and overwriting
' entries of a shared concept collection keyed by codes such as PGR1, IMP1, CRED, 51 and 51A. Most
' methods follow the same path: derive a taxable base from PGR1 (sometimes projected with monthly
' accumulations from mANUALES), look up bracket rows, write IMP1 and CRED, then put their
' difference into 51 when positive or 51A when negative. Captured values (Cap1, Cap2, Cap3 and the
' Capturado flag) are applied last so they override computed figures. Results travel only through
' the mutated collection, since no Function assigns a return value. Every method catches all
' exceptions and shows them in a message box, so a failure can leave some concepts updated and
' others not.
Imports Lorvavex
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_BAHIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets 56B's Total from the first nonzero of Cap1, Cap2, Cap3, checked in that order; when all
    ''' three are zero, Total keeps whatever it already held. Only mCONCEPTOS is read. For example
    ''' Cap1 0, Cap2 250, Cap3 90 gives Total 250.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'Se calcula Rembolso Infonavit si existe
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                Else
                    If .Item("56B").Cap2 <> 0 Then
                        .Item("56B").Total = .Item("56B").Cap2
                    Else
                        If .Item("56B").Cap3 <> 0 Then
                            .Item("56B").Total = .Item("56B").Cap3
                        End If
                    End If
                End If
                ' Exento is forced to zero before Gravado is derived, so the whole Total always
                ' ends up as Gravado.
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            ' Errors such as a missing 56B entry are reported only through this message box; the
            ' caller continues without knowing the concept was not set.
            System.Windows.Forms.MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51B with an effective-rate method: a base monthly salary of SueldoDiario times 30
    ''' is taxed, then each qualifying amount is spread to a monthly slice, added to that base and
    ''' taxed again; the extra tax divided by the slice is the rate applied to the full amount.
    ''' Concepts 31 and 31A each contribute only when their Reglamento is 86.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ld_Sueldo As Double
        Dim ld_Exento As Double
        Dim ld_Gravado As Double

        Dim lc_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim iDiasMes As Integer
        Dim lc_impuestos As New CLS_IMPUESTOS
        Dim lc_impuestos1 As New CLS_IMPUESTOS
        Dim lc_impuestos_PTU As New CLS_IMPUESTOS
        Dim ld_ISPT_PTU As Double
        Dim ld_ISPT As Double
        Dim ld_TasaEfectiva As Double
        Dim ld_Suma As Double
        Dim ld_Calculo As Double
        Dim ld_TotalMesCompleto As Double
        Dim ld_AumentoAnual As Double
        Dim ld_AumentoMensual As Double
        Dim ld_AumentoDiario As Double


        Try
            lc_Conceptos = mCONCEPTOS
            iDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ld_Sueldo = mTRABAJADOR.SueldoDiario * 30
            'Calculo ART 142 RACERI
            ld_ISPT = 0
            ' Tax on the unincreased salary is computed once and reused as the subtrahend for both
            ' 31 and 31A.
            lc_impuestos.CalculoReglamento113_(ld_Sueldo)
            If lc_Conceptos("31").Reglamento = 86 Then
                ' For 31 the amount used is its Total less the Total of EX31. Example:
                ' SueldoDiario 300 gives ld_Sueldo 9000; 31 Total 3650 with EX31 Total 0 gives
                ' 3650, a monthly slice of 3650 / 365 * 30.4 = 304 and an increased salary of
                ' 9304; if the tax on 9304 exceeds the tax on 9000 by 30.4, the rate is 0.1 and
                ' 365 is added to ld_ISPT.
                ld_Exento = lc_Conceptos("31").Total - lc_Conceptos("EX31").Total
                ld_AumentoAnual = ld_Exento / 365 * 30.4
                ld_AumentoMensual = ld_Sueldo + ld_AumentoAnual
                lc_impuestos1.CalculoReglamento113_(ld_AumentoMensual)
                ld_Suma = lc_impuestos1.ISPT - lc_impuestos.ISPT
                ' A zero slice would make the rate a division by zero, so a zero amount
                ' contributes nothing.
                If ld_AumentoAnual <> 0 Then
                    ld_TasaEfectiva = ld_Suma / ld_AumentoAnual
                    ld_ISPT += ld_Exento * ld_TasaEfectiva
                Else
                    ld_ISPT += 0
                End If
            Else
                ld_ISPT += 0
            End If
            ' 31A is handled the same way but uses its whole Total with no exempt deduction; its
            ' share is added to that of 31, so both can contribute. lc_impuestos1 is reused, and
            ' the second call recomputes its ISPT.
            If lc_Conceptos("31A").Reglamento = 86 Then
                ld_Exento = lc_Conceptos("31A").Total
                ld_AumentoAnual = ld_Exento / 365 * 30.4
                ld_AumentoMensual = ld_Sueldo + ld_AumentoAnual
                lc_impuestos1.CalculoReglamento113_(ld_AumentoMensual)
                ld_Suma = lc_impuestos1.ISPT - lc_impuestos.ISPT
                If ld_AumentoAnual <> 0 Then
                    ld_TasaEfectiva = ld_Suma / ld_AumentoAnual
                    ld_ISPT += ld_Exento * ld_TasaEfectiva
                Else
                    ld_ISPT += 0
                End If
            Else
                ld_ISPT += 0
            End If
            ' 51B is overwritten, not accumulated, and becomes 0 when neither concept is under
            ' Reglamento 86.
            lc_Conceptos("51B").Total = ld_ISPT
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes tax and subsidy directly from the table named by the period's Tabla_Ispt, using the
    ''' current PGR1 Total as the base with no projection or monthly accumulation. The tax goes to
    ''' IMP1, the subsidy to CRED, and their difference to 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lc_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim ldBaseGrabada As Double
        Dim ldImpuesto As Double
        Dim ldSubsidio As Double
        Dim ldDiferencia As Double
        Dim lc_Periodo As CLS_PERIODO
        Dim lc_trabajadores As CLS_TRABAJADORc
        lc_trabajadores = mTRABAJADOR
        Try
            lc_Conceptos = mCONCEPTOS
            lc_Periodo = mPERIODO
            ldBaseGrabada = lc_Conceptos("PGR1").Total
            ldImpuesto = 0
            ldSubsidio = 0
            ' A zero or negative base skips both lookups, so IMP1 and CRED are written as 0.
            If ldBaseGrabada > 0 Then
                ldImpuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, ldBaseGrabada)
                ldSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, ldBaseGrabada)
            End If
            lc_Conceptos("IMP1").Total = ldImpuesto
            lc_Conceptos("CRED").Total = ldSubsidio
            ' Example: IMP1 500 and CRED 700 give -200, which is stored in 51A as a negative value
            ' with 51 zeroed. A difference of exactly 0 matches neither branch below, so 51 and
            ' 51A keep whatever totals they had before.
            ldDiferencia = lc_Conceptos("IMP1").Total - lc_Conceptos("CRED").Total
            'Ajuste
            If ldDiferencia > 0 Then
                lc_Conceptos("51").Total = ldDiferencia
                lc_Conceptos("51A").Total = 0
            ElseIf ldDiferencia < 0 Then
                lc_Conceptos("51").Total = 0
                lc_Conceptos("51A").Total = ldDiferencia
            End If

            ' When 51 is captured, 51A is cleared and 51 takes the first nonzero Cap; if every Cap
            ' is zero, 51 keeps the computed value.
            If lc_Conceptos("51").Capturado = True Then
                lc_Conceptos("51A").Total = 0
                If lc_Conceptos("51").Cap1 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap1
                ElseIf lc_Conceptos("51").Cap2 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap2
                ElseIf lc_Conceptos("51").Cap3 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap3
                End If
            End If
            ' This block runs after the 51 block, so when both are captured 51A wins and 51 ends
            ' at 0.
            If lc_Conceptos("51A").Capturado = True Then
                lc_Conceptos("51").Total = 0
                If lc_Conceptos("51A").Cap1 <> 0 Then
                    lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap1
                ElseIf lc_Conceptos("51A").Cap2 <> 0 Then
                    lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap2
                ElseIf lc_Conceptos("51A").Cap3 <> 0 Then
                    lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap3
                End If
            End If
        Catch ex As Exception
            ' The worker's Clave is included so the failing employee can be identified from the
            ' message.
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SegunTabla (" & lc_trabajadores.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes tax on a monthly basis. Mid-month, the gross accumulated so far plus this period is
    ''' projected to a full month of DiasProyecta days, taxed with the bracket formula, and the tax
    ''' is prorated back to the days paid in this period. At month end the actual monthly gross is
    ''' taxed and the tax and credit already recorded in the month are subtracted, leaving what
    ''' remains to withhold now.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim lc_Conceptos_Acum As CLS_COLLECTION_CONCEPTOS
        Dim ldBaseGrabada As Double
        Dim lc_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim ldSueldo As Double
        Dim ldF1 As Double
        Dim ldF2 As Double
        Dim ldF3 As Double
        Dim ldImpuesto As Double
        Dim ldSubsidio As Double
        Dim ldCredito As Double
        Dim ldDiferencia As Double
        Dim dt As DataTable

        Dim iPeriodoActual As Integer
        Dim ldTotalDiasPagados As Double
        Dim ldDiasMes As Double
        Dim ldDiasPagadosAcumulados As Double
        Dim ldTotalIncapacidades As Double
        Dim lc_Impuestos As CLS_TABLAS_IMPUESTOS
        Dim lc_ImpuestosSubsidio As CLS_TABLAS_IMPUESTOS
        Dim lc_ImpuestosCredito As CLS_TABLAS_IMPUESTOS
        Dim lc_Periodo As CLS_PERIODO
        Dim ldLimiteInferior As Double
        Dim ldCuotaFija As Double
        Dim ldExedente As Double
        Dim ldAplicaSubsidio As Double
        Dim lc_trabajadores As CLS_TRABAJADORc
        lc_trabajadores = mTRABAJADOR
        Try
            lc_Conceptos = mCONCEPTOS
            lc_Periodo = mPERIODO
            lc_Conceptos_Acum = mANUALES
            ' The month length used both to project the base and to prorate tax, credit and 51A
            ' comes from the global parameter DiasProyecta.
            ldDiasMes = gPARAMS02.DiasProyecta
            ' Days paid in this period add up five day concepts; when they total 0, the base below
            ' becomes 0.
            ldTotalDiasPagados = lc_Conceptos("DVIG").Total + lc_Conceptos("DPEND").Total + lc_Conceptos("DVAC").Total + lc_Conceptos("DIASC").Total + lc_Conceptos("SEPD").Total
            ' Only DVIG, DPEND and DVAC are taken from the month accumulation. This sum is used
            ' to project the base mid-month and to prorate 51A at month end.
            ldTotalIncapacidades = lc_Conceptos_Acum("DVIG").AcumuladoMensual + lc_Conceptos_Acum("DPEND").AcumuladoMensual + lc_Conceptos_Acum("DVAC").AcumuladoMensual
            ' Days paid in the month including this period; this is the divisor for the mid-month
            ' projection.
            ldDiasPagadosAcumulados = ldTotalDiasPagados + ldTotalIncapacidades
            'Calculo ISPT
            If lc_Conceptos("PGR1").Total > 0 Then
                If lc_Periodo.IsMesFin Then
                    ' At month end the base is the actual monthly gross, the accumulated PGR1 plus
                    ' this period's PGR1.
                    ldBaseGrabada = IIf((ldTotalDiasPagados > 0), lc_Conceptos_Acum("PGR1").AcumuladoMensual + lc_Conceptos("PGR1").Total, 0)
                Else
                    ' Example: accumulated PGR1 0, current PGR1 7500, 15 days paid and no
                    ' accumulated days, DiasProyecta 30 gives 7500 / 15 * 30 = 15000. IIf
                    ' evaluates both branches, so with zero days the Double division gives
                    ' Infinity or NaN instead of throwing, and the 0 branch is returned.
                    ldBaseGrabada = IIf((ldTotalDiasPagados > 0), ((lc_Conceptos_Acum("PGR1").AcumuladoMensual + lc_Conceptos("PGR1").Total) / ldDiasPagadosAcumulados * ldDiasMes), 0)
                End If
                ' A nonzero captured PGR1 replaces both the Total and the base, and the base is
                ' then used as is, neither projected nor combined with the accumulation.
                If lc_Conceptos("PGR1").Cap1 <> 0 Then
                    lc_Conceptos("PGR1").Total = lc_Conceptos("PGR1").Cap1
                    ldBaseGrabada = lc_Conceptos("PGR1").Total
                ElseIf lc_Conceptos("PGR1").Cap2 <> 0 Then
                    lc_Conceptos("PGR1").Total = lc_Conceptos("PGR1").Cap2
                    ldBaseGrabada = lc_Conceptos("PGR1").Total
                ElseIf lc_Conceptos("PGR1").Cap3 <> 0 Then
                    lc_Conceptos("PGR1").Total = lc_Conceptos("PGR1").Cap3
                    ldBaseGrabada = lc_Conceptos("PGR1").Total
                End If
                ' The 113 row supplies LimiteInferior, CuotaFija and Excedente for the tax
                ' formula, and the 115 row supplies the CuotaFija used for CRED.
                lc_Impuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ldBaseGrabada)
                lc_ImpuestosSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ldBaseGrabada)
                lc_ImpuestosCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ldBaseGrabada)
                ldLimiteInferior = lc_Impuestos.LimiteInferior
                ldF1 = lc_Impuestos.CuotaFija
                ' Excedente is held as a percentage, so dividing by 100 turns it into a rate.
                ldExedente = lc_Impuestos.Excedente / 100
                ' Example: base 15000, LimiteInferior 10000, rate 0.20 and CuotaFija 1000 give
                ' (5000 * 0.20) + 1000 = 2000 as the monthly tax.
                ldImpuesto = ((ldBaseGrabada - ldLimiteInferior) * ldExedente) + ldF1
                If lc_Periodo.IsMesFin Then
                    ldImpuesto -= lc_Conceptos_Acum("IMP1").AcumuladoMensual
                Else
                    ' Mid-month the monthly tax is prorated to this period's days; for instance
                    ' 2000 / 30 * 15 = 1000.
                    ldImpuesto = ldImpuesto / ldDiasMes * ldTotalDiasPagados
                End If
                lc_Conceptos("IMP1").Total = ldImpuesto
                ' IMP1 caps apply only when the Capturado flag is set, while the CRED caps below
                ' apply whenever a Cap is nonzero.
                If lc_Conceptos("IMP1").Capturado = True Then
                    If lc_Conceptos("IMP1").Cap1 <> 0 Then
                        lc_Conceptos("IMP1").Total = lc_Conceptos("IMP1").Cap1
                    ElseIf lc_Conceptos("IMP1").Cap2 <> 0 Then
                        lc_Conceptos("IMP1").Total = lc_Conceptos("IMP1").Cap2
                    ElseIf lc_Conceptos("IMP1").Cap3 <> 0 Then
                        lc_Conceptos("IMP1").Total = lc_Conceptos("IMP1").Cap3
                    End If
                End If
                ' SUBS is zeroed so that the difference below reduces to IMP1 minus CRED.
                lc_Conceptos("SUBS").Total = 0
                ldF2 = lc_ImpuestosCredito.CuotaFija
                ' The credit follows the same month-end and mid-month rule as the tax: the
                ' remaining month amount at month end, or a day-prorated share mid-month.
                If lc_Periodo.IsMesFin Then
                    ldF2 -= lc_Conceptos_Acum("CRED").AcumuladoMensual
                Else
                    ldF2 = ldF2 / ldDiasMes * ldTotalDiasPagados
                End If
                lc_Conceptos("CRED").Total = ldF2
                If lc_Conceptos("CRED").Cap1 <> 0 Then
                    lc_Conceptos("CRED").Total = lc_Conceptos("CRED").Cap1
                ElseIf lc_Conceptos("CRED").Cap2 <> 0 Then
                    lc_Conceptos("CRED").Total = lc_Conceptos("CRED").Cap2
                ElseIf lc_Conceptos("CRED").Cap3 <> 0 Then
                    lc_Conceptos("CRED").Total = lc_Conceptos("CRED").Cap3
                End If
            Else
                ' With no gross all three are zeroed, so the difference is 0 and 51 and 51A keep
                ' their previous totals.
                lc_Conceptos("IMP1").Total = 0
                lc_Conceptos("SUBS").Total = 0
                lc_Conceptos("CRED").Total = 0
            End If
            ldDiferencia = lc_Conceptos("IMP1").Total - (lc_Conceptos("SUBS").Total + lc_Conceptos("CRED").Total)
            'Ajuste
            If ldDiferencia > 0 Then
                lc_Conceptos("51").Total = ldDiferencia
                lc_Conceptos("51A").Total = 0
            ElseIf ldDiferencia < 0 Then
                lc_Conceptos("51").Total = 0
                lc_Conceptos("51A").Total = ldDiferencia
            End If
            ' At month end a negative 51A is scaled by the days paid in the month over
            ' DiasProyecta; for example -300 with 15 of 30 days becomes -150.
            If lc_Periodo.IsMesFin And lc_Conceptos("51A").Total < 0 Then
                lc_Conceptos("51A").Total = lc_Conceptos("51A").Total / ldDiasMes * ldDiasPagadosAcumulados
            End If
            ' Captured overrides come last; 51 clears 51A, and the 51A block after it clears 51,
            ' so when both are captured 51A wins.
            If lc_Conceptos("51").Capturado = True Then
                lc_Conceptos("51A").Total = 0
                If lc_Conceptos("51").Cap1 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap1
                ElseIf lc_Conceptos("51").Cap2 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap2
                ElseIf lc_Conceptos("51").Cap3 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap3
                End If
            End If
            If lc_Conceptos("51A").Capturado = True Then
                lc_Conceptos("51").Total = 0
                If lc_Conceptos("51A").Cap1 <> 0 Then
                    lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap1
                ElseIf lc_Conceptos("51A").Cap2 <> 0 Then
                    lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap2
                ElseIf lc_Conceptos("51A").Cap3 <> 0 Then
                    lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap3
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISR_ (" & lc_trabajadores.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Spreads the monthly tax evenly over the periods still left in the month. The current gross
    ''' is assumed to repeat in each remaining period and is added to the accumulated gross to form
    ''' a projected monthly base; the monthly tax and credit minus what was already recorded are
    ''' divided by the number of remaining periods. Example: SecuenciasMes 4 and SecuenciaActual 2
    ''' give 3 periods; PGR1 2000 with 2000 accumulated gives a base of 8000; a tax of 800 less 200
    ''' already recorded leaves 600, so IMP1 is 200.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lc_Conceptos_Acum As CLS_COLLECTION_CONCEPTOS
        Dim ldBaseGrabada As Double
        Dim lc_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim ldF1 As Double
        Dim ldF2 As Double
        Dim ldF3 As Double
        Dim ldImpuesto As Double
        Dim ldSubsidio As Double
        Dim ldCredito As Double
        Dim ldDiferencia As Double
        Dim lc_Impuestos As CLS_TABLAS_IMPUESTOS
        Dim lc_ImpuestosSubsidio As CLS_TABLAS_IMPUESTOS
        Dim lc_ImpuestosCredito As CLS_TABLAS_IMPUESTOS
        Dim lc_Periodo As CLS_PERIODO
        Dim ldLimiteInferior As Double
        Dim ldCuotaFija As Double
        Dim ldExedente As Double
        Dim ldBaseGrabadaAcumulada As Double
        Dim iProyecta As Integer
        Dim lc_trabajadores As CLS_TRABAJADORc
        lc_trabajadores = mTRABAJADOR
        Try
            lc_Conceptos = mCONCEPTOS
            lc_Periodo = mPERIODO
            lc_Conceptos_Acum = mANUALES
            ' Counts the remaining periods, the current one included, and clamps the count to at
            ' least 1 so that the later division never divides by zero.
            iProyecta = CInt(lc_Periodo.SecuenciasMes - lc_Periodo.SecuenciaActual + 1)
            If iProyecta <= 0 Then iProyecta = 1
            ' A captured PGR1 always takes Cap1, even when Cap1 is 0; that amount becomes the base
            ' with no projection and no accumulation. A Cap1 of 0 then fails the gross check
            ' below, and IMP1 and CRED are zeroed.
            If lc_Conceptos("PGR1").Capturado = True Then
                lc_Conceptos("PGR1").Total = lc_Conceptos("PGR1").Cap1
                ldBaseGrabada = lc_Conceptos("PGR1").Total
            Else
                ldBaseGrabada = (lc_Conceptos("PGR1").Total * iProyecta) + lc_Conceptos_Acum("PGR1").AcumuladoMensual
            End If
            'Calculo ISPT
            If lc_Conceptos("PGR1").Total > 0 Then
                lc_Impuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ldBaseGrabada)
                lc_ImpuestosSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ldBaseGrabada)
                lc_ImpuestosCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ldBaseGrabada)
                ' Captured IMP1 and CRED take Cap1, but they are still divided by the number of
                ' remaining periods below, just like the computed values.
                If lc_Conceptos("IMP1").Capturado Then
                    lc_Conceptos("IMP1").Total = lc_Conceptos("IMP1").Cap1
                Else
                    ldLimiteInferior = lc_Impuestos.LimiteInferior
                    ldF1 = lc_Impuestos.CuotaFija
                    ldExedente = lc_Impuestos.Excedente / 100
                    ldImpuesto = ((ldBaseGrabada - ldLimiteInferior) * ldExedente) + ldF1
                    lc_Conceptos("IMP1").Total = ldImpuesto - lc_Conceptos_Acum("IMP1").AcumuladoMensual
                End If
                If lc_Conceptos("CRED").Capturado Then
                    lc_Conceptos("CRED").Total = lc_Conceptos("CRED").Cap1
                Else
                    ldF2 = lc_ImpuestosCredito.CuotaFija
                    lc_Conceptos("CRED").Total = ldF2 - lc_Conceptos_Acum("CRED").AcumuladoMensual
                End If
                'Dividir entre los periodos que se tienen que proyectar
                lc_Conceptos("IMP1").Total = lc_Conceptos("IMP1").Total / iProyecta
                lc_Conceptos("CRED").Total = lc_Conceptos("CRED").Total / iProyecta
            Else
                ' SUBS is zeroed only here; on the gross branch it is left untouched and plays no
                ' part in the difference below.
                lc_Conceptos("IMP1").Total = 0
                lc_Conceptos("CRED").Total = 0
                lc_Conceptos("SUBS").Total = 0
            End If
            ldDiferencia = lc_Conceptos("IMP1").Total - lc_Conceptos("CRED").Total
            'Ajuste
            If ldDiferencia > 0 Then
                lc_Conceptos("51").Total = ldDiferencia
                lc_Conceptos("51A").Total = 0
            ElseIf ldDiferencia < 0 Then
                lc_Conceptos("51").Total = 0
                lc_Conceptos("51A").Total = ldDiferencia
            End If

            ' Captured 51 takes the first nonzero Cap and then clears 51A; the later 51A block
            ' clears 51, so 51A wins when both are captured.
            If lc_Conceptos("51").Capturado = True Then
                If lc_Conceptos("51").Cap1 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap1
                ElseIf lc_Conceptos("51").Cap2 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap2
                ElseIf lc_Conceptos("51").Cap3 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap3
                End If
                lc_Conceptos("51A").Total = 0
            End If

            If lc_Conceptos("51A").Capturado = True Then
                If lc_Conceptos("51A").Cap1 <> 0 Then
                    lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap1
                ElseIf lc_Conceptos("51A").Cap2 <> 0 Then
                    lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap2
                ElseIf lc_Conceptos("51A").Cap3 <> 0 Then
                    lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap3
                End If
                lc_Conceptos("51").Total = 0
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_Proyecta (" & lc_trabajadores.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Projects the monthly base by adding the worker's daily salary for the days left in the
    ''' month, excluding the current period, to the current and accumulated gross. Mid-month, tax
    ''' and credit are prorated by this period's paid days over the projected days; at month end the
    ''' amounts already recorded are subtracted. A negative result mid-month is cancelled rather
    ''' than paid, and at month end it is prorated by the days worked.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lc_Conceptos_Acum As CLS_COLLECTION_CONCEPTOS
        Dim ldBaseGrabada As Double
        Dim lc_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim ldF1 As Double
        Dim ldF2 As Double
        Dim ldF3 As Double
        Dim ldImpuesto As Double
        Dim ldSubsidio As Double
        Dim ldCredito As Double
        Dim ldDiferencia As Double
        Dim lc_Impuestos As CLS_TABLAS_IMPUESTOS
        Dim lc_ImpuestosSubsidio As CLS_TABLAS_IMPUESTOS
        Dim lc_ImpuestosCredito As CLS_TABLAS_IMPUESTOS
        Dim lc_Periodo As CLS_PERIODO
        Dim ldLimiteInferior As Double
        Dim ldCuotaFija As Double
        Dim ldExedente As Double
        Dim ldBaseGrabadaAcumulada As Double
        Dim iProyecta As Double
        Dim lc_trabajadores As CLS_TRABAJADORc
        Dim iDiasPeriodo As Integer
        Dim iAcumuladoMensual As Integer
        Dim ldDiasPagados As Double
        Dim ldDiasPagadosMes As Double
        Dim ldDiasTranscurridos As Integer
        Dim ldDiasPagadosProyeccion As Double
        Dim ldSueldo As Double
        lc_trabajadores = mTRABAJADOR
        Try
            lc_Conceptos = mCONCEPTOS
            lc_Periodo = mPERIODO
            lc_Conceptos_Acum = mANUALES
            ' The remaining-period count, the current period included, is clamped to at least 1.
            iProyecta = CInt(lc_Periodo.SecuenciasMes - lc_Periodo.SecuenciaActual + 1)
            If iProyecta <= 0 Then iProyecta = 1
            ' Any category other than SEMANAL is treated as 15-day periods.
            iDiasPeriodo = IIf(lc_Periodo.Categoria = "SEMANAL", 7, 15)
            ' Example: SEMANAL with 4 sequences at sequence 2 gives 3 periods, or 21 days; the
            ' next line subtracts the current period, leaving 14 days of salary to project, while
            ' ldDiasPagadosMes stays 21. At month end both are 0.
            ldDiasPagados = IIf(lc_Periodo.IsMesFin, 0, iProyecta * iDiasPeriodo)
            If ldDiasPagados > 0 Then ldDiasPagados -= iDiasPeriodo 'Ajuste por Base Gravable IMSS
            ldDiasPagadosMes = IIf(lc_Periodo.IsMesFin, 0, iProyecta * iDiasPeriodo)
            ' Days in the month by sequence count, for example 4 * 7 = 28; this is used only when
            ' prorating a negative 51A at month end.
            ldDiasTranscurridos = lc_Periodo.SecuenciasMes * iDiasPeriodo
            ' Days paid in this period count DVIG, SEPD and DVAC; DPEND is not included here.
            ldDiasPagadosProyeccion = lc_Conceptos("DVIG").Total + lc_Conceptos("SEPD").Total + lc_Conceptos("DVAC").Total
            ' CInt rounds the month's paid days to an Integer. The zero checks below use this sum
            ' plus the current days, so with nonnegative day values a worker with no paid days in
            ' the month gets IMP1 and CRED of 0.
            iAcumuladoMensual = CInt(ldDiasPagadosProyeccion + lc_Conceptos_Acum("DVIG").AcumuladoMensual + lc_Conceptos_Acum("SEPD").AcumuladoMensual + lc_Conceptos_Acum("DVAC").AcumuladoMensual)
            If lc_Conceptos("PGR1").Capturado = True Then
                lc_Conceptos("PGR1").Total = lc_Conceptos("PGR1").Cap1
                ldBaseGrabada = lc_Conceptos("PGR1").Total
            Else
                ' Example: PGR1 1750, accumulated 3500, SueldoDiario 250 and 14 projected days
                ' give 1750 + 3500 + 3500 = 8750.
                ldBaseGrabada = lc_Conceptos("PGR1").Total + lc_Conceptos_Acum("PGR1").AcumuladoMensual + (lc_trabajadores.SueldoDiario * ldDiasPagados)
            End If
            'Calculo ISPT
            If lc_Conceptos("PGR1").Total > 0 Then
                lc_Impuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ldBaseGrabada)
                lc_ImpuestosSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ldBaseGrabada)
                lc_ImpuestosCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ldBaseGrabada)
                If lc_Conceptos("IMP1").Capturado Then
                    lc_Conceptos("IMP1").Total = lc_Conceptos("IMP1").Cap1
                Else
                    ldLimiteInferior = lc_Impuestos.LimiteInferior
                    ldF1 = lc_Impuestos.CuotaFija
                    ldExedente = lc_Impuestos.Excedente / 100
                    ldImpuesto = ((ldBaseGrabada - ldLimiteInferior) * ldExedente) + ldF1
                    ' SEMANAL mid-month subtracts the tax already recorded before prorating; for
                    ' example (900 - 300) / 21 * 7 = 200.
                    If lc_Periodo.Categoria = "SEMANAL" Then
                        If lc_Periodo.IsMesFin Then
                            If (iAcumuladoMensual + ldDiasPagadosProyeccion) = 0 Then
                                lc_Conceptos("IMP1").Total = 0
                            Else
                                lc_Conceptos("IMP1").Total = ldImpuesto - lc_Conceptos_Acum("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (iAcumuladoMensual + ldDiasPagadosProyeccion) = 0 Then
                                lc_Conceptos("IMP1").Total = 0
                            Else
                                lc_Conceptos("IMP1").Total = ((ldImpuesto - lc_Conceptos_Acum("IMP1").AcumuladoMensual) / ldDiasPagadosMes * ldDiasPagadosProyeccion)

                            End If
                        End If
                    End If
                    ' QUINCENAL mid-month prorates the full monthly tax without subtracting what
                    ' was already recorded, for example 900 / 30 * 15 = 450. For any other
                    ' category the tax is not written, and IMP1 keeps its previous Total.
                    If lc_Periodo.Categoria = "QUINCENAL" Then
                        If lc_Periodo.IsMesFin Then
                            If (iAcumuladoMensual + ldDiasPagadosProyeccion) = 0 Then
                                lc_Conceptos("IMP1").Total = 0
                            Else
                                lc_Conceptos("IMP1").Total = ldImpuesto - lc_Conceptos_Acum("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (iAcumuladoMensual + ldDiasPagadosProyeccion) = 0 Then
                                lc_Conceptos("IMP1").Total = 0
                            Else
                                lc_Conceptos("IMP1").Total = (ldImpuesto / ldDiasPagadosMes * ldDiasPagadosProyeccion)
                            End If
                        End If
                    End If
                End If
                If lc_Conceptos("CRED").Capturado Then
                    lc_Conceptos("CRED").Total = lc_Conceptos("CRED").Cap1
                Else
                    ldF2 = lc_ImpuestosCredito.CuotaFija
                    ' The credit follows the same category and month-end rules as the tax, but
                    ' only when the bracket's CuotaFija is positive.
                    If ldF2 > 0 Then
                        If lc_Periodo.Categoria = "SEMANAL" Then
                            If lc_Periodo.IsMesFin Then
                                If (iAcumuladoMensual + ldDiasPagadosProyeccion) = 0 Then
                                    lc_Conceptos("CRED").Total = 0
                                Else
                                    lc_Conceptos("CRED").Total = ldF2 - lc_Conceptos_Acum("CRED").AcumuladoMensual
                                End If
                            Else
                                If (iAcumuladoMensual + ldDiasPagadosProyeccion) = 0 Then
                                    lc_Conceptos("CRED").Total = 0
                                Else
                                    lc_Conceptos("CRED").Total = ((ldF2 - lc_Conceptos_Acum("CRED").AcumuladoMensual) / ldDiasPagadosMes * ldDiasPagadosProyeccion)
                                End If
                            End If

                        End If
                        If lc_Periodo.Categoria = "QUINCENAL" Then
                            If lc_Periodo.IsMesFin Then
                                If (iAcumuladoMensual + ldDiasPagadosProyeccion) = 0 Then
                                    lc_Conceptos("CRED").Total = 0
                                Else
                                    lc_Conceptos("CRED").Total = ldF2 - lc_Conceptos_Acum("CRED").AcumuladoMensual
                                End If
                            Else
                                If (iAcumuladoMensual + ldDiasPagadosProyeccion) = 0 Then
                                    lc_Conceptos("CRED").Total = 0
                                Else
                                    lc_Conceptos("CRED").Total = (ldF2 / ldDiasPagadosMes * ldDiasPagadosProyeccion)
                                End If
                            End If
                        End If
                    Else
                        ' With no positive credit, any credit already recorded in the month is
                        ' reversed; for example an accumulated 120 gives a CRED of -120.
                        lc_Conceptos("CRED").Total = 0
                        If lc_Conceptos_Acum("CRED").AcumuladoMensual > 0 Then
                            lc_Conceptos("CRED").Total = lc_Conceptos_Acum("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else
                lc_Conceptos("IMP1").Total = 0
                lc_Conceptos("CRED").Total = 0
            End If

            ldDiferencia = lc_Conceptos("IMP1").Total - lc_Conceptos("CRED").Total
            'Ajuste
            If ldDiferencia > 0 Then
                lc_Conceptos("51").Total = ldDiferencia
                lc_Conceptos("51A").Total = 0
            ElseIf ldDiferencia < 0 Then
                lc_Conceptos("51").Total = 0
                lc_Conceptos("51A").Total = ldDiferencia
            End If
            ' Mid-month a negative difference is not paid out: 51 and 51A are cleared and CRED is
            ' set equal to IMP1, so the two net to zero for this period.
            If lc_Periodo.IsMesFin = False And lc_Conceptos("51A").Total <> 0 Then
                lc_Conceptos("51").Total = 0
                lc_Conceptos("51A").Total = 0
                lc_Conceptos("CRED").Total = lc_Conceptos("IMP1").Total
            End If
            If lc_Periodo.IsMesFin And lc_Conceptos("51A").Total < 0 Then
                ' Example: -280 with 28 month days, 14 accumulated DVIG and SEPD days and 7
                ' current days gives -280 / 28 * 21 = -210. Accumulated DVAC is not counted here.
                lc_Conceptos("51A").Total = lc_Conceptos("51A").Total / ldDiasTranscurridos * (lc_Conceptos_Acum("DVIG").AcumuladoMensual + lc_Conceptos_Acum("SEPD").AcumuladoMensual + ldDiasPagadosProyeccion)
            End If

            ' Captured 51 clears 51A and captured 51A clears 51; the 51A block runs last, so it
            ' wins when both are captured.
            If lc_Conceptos("51").Capturado = True Then
                If lc_Conceptos("51").Cap1 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap1
                ElseIf lc_Conceptos("51").Cap2 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap2
                ElseIf lc_Conceptos("51").Cap3 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap3
                End If
                lc_Conceptos("51A").Total = 0
            End If
            If lc_Conceptos("51A").Capturado = True Then
                If lc_Conceptos("51A").Cap1 <> 0 Then
                    lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap1
                ElseIf lc_Conceptos("51A").Cap2 <> 0 Then
                    lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap2
                ElseIf lc_Conceptos("51A").Cap3 <> 0 Then
                    lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap3
                End If
                lc_Conceptos("51").Total = 0
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & lc_trabajadores.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Taxes one period in isolation, with no monthly accumulation. PGR1 is converted to a monthly
    ''' equivalent using the period's days, tax, subsidy and credit are computed on that monthly
    ''' base, and each is scaled back to the period's days. The subsidy is split into a granted part
    ''' (SUBS) and the remainder (SUBN) using gPARAMS02.FactorSubcidio.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim ldBaseGrabada As Double
        Dim lc_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim ldF1 As Double
        Dim ldF2 As Double
        Dim ldF3 As Double
        Dim ldImpuesto As Double
        Dim ldSubsidio As Double
        Dim ldCredito As Double
        Dim ldDiferencia As Double
        Dim dt As DataTable

        Dim ldDiasPeriodo As Double
        Dim ldDiasMes As Double
        Dim lc_Impuestos As CLS_TABLAS_IMPUESTOS
        Dim lc_ImpuestosSubsidio As CLS_TABLAS_IMPUESTOS
        Dim lc_ImpuestosCredito As CLS_TABLAS_IMPUESTOS
        Dim lc_Periodo As CLS_PERIODO
        Dim ldLimiteInferior As Double
        Dim ldLimiteInferiorSubsidio As Double
        Dim ldCuotaFija As Double
        Dim ldExedente As Double
        Dim ldExedenteSubsidio As Double
        Dim ldAplicaSubsidio As Double
        Dim ldDias As Double
        Dim lc_trabajadores As CLS_TRABAJADORc
        lc_trabajadores = mTRABAJADOR
        Try
            lc_Conceptos = mCONCEPTOS
            lc_Periodo = mPERIODO
            ' The DiasProyecta value read here is replaced on the next line, so the month length
            ' used in this method is always 30.4166.
            ldDiasMes = gPARAMS02.DiasProyecta
            ldDiasMes = 30.4166
            ' Period days are DNOM plus DPEND; if they sum to 0, the Double divisions below
            ' produce Infinity or NaN instead of an exception.
            ldDiasPeriodo = lc_Conceptos("DNOM").Total + lc_Conceptos("DPEND").Total
            'Calculo ISPT
            ldBaseGrabada = lc_Conceptos("PGR1").Total / ldDiasPeriodo * ldDiasMes
            ' Example: PGR1 3000 over 15 days gives a monthly base of 3000 / 15 * 30.4166 =
            ' 6083.32. A nonzero Cap replaces the Total and the base is recomputed from it.
            If lc_Conceptos("PGR1").Cap1 <> 0 Then
                lc_Conceptos("PGR1").Total = lc_Conceptos("PGR1").Cap1
                ldBaseGrabada = lc_Conceptos("PGR1").Total / ldDiasPeriodo * ldDiasMes
            ElseIf lc_Conceptos("PGR1").Cap2 <> 0 Then
                lc_Conceptos("PGR1").Total = lc_Conceptos("PGR1").Cap2
                ldBaseGrabada = lc_Conceptos("PGR1").Total / ldDiasPeriodo * ldDiasMes
            ElseIf lc_Conceptos("PGR1").Cap3 <> 0 Then
                lc_Conceptos("PGR1").Total = lc_Conceptos("PGR1").Cap3
                ldBaseGrabada = lc_Conceptos("PGR1").Total / ldDiasPeriodo * ldDiasMes
            End If
            lc_Impuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ldBaseGrabada)
            lc_ImpuestosSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ldBaseGrabada)
            lc_ImpuestosCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ldBaseGrabada)
            ldLimiteInferior = lc_Impuestos.LimiteInferior
            ldF1 = lc_Impuestos.CuotaFija
            ldExedente = lc_Impuestos.Excedente / 100
            ldImpuesto = ((ldBaseGrabada - ldLimiteInferior) * ldExedente) + ldF1
            ' The monthly tax is scaled back to the period; for example 600 / 30.4166 * 15 is
            ' about 295.89.
            lc_Conceptos("IMP1").Total = ldImpuesto / ldDiasMes * ldDiasPeriodo

            If lc_Conceptos("IMP1").Capturado = True Then
                If lc_Conceptos("IMP1").Cap1 <> 0 Then
                    lc_Conceptos("IMP1").Total = lc_Conceptos("IMP1").Cap1
                ElseIf lc_Conceptos("IMP1").Cap2 <> 0 Then
                    lc_Conceptos("IMP1").Total = lc_Conceptos("IMP1").Cap2
                ElseIf lc_Conceptos("IMP1").Cap3 <> 0 Then
                    lc_Conceptos("IMP1").Total = lc_Conceptos("IMP1").Cap3
                End If
            End If


            ldLimiteInferiorSubsidio = lc_ImpuestosSubsidio.LimiteInferior
            ldF2 = lc_ImpuestosSubsidio.CuotaFija
            ldExedenteSubsidio = lc_ImpuestosSubsidio.Excedente / 100
            ' The subsidy amount is the base above the subsidy row's LimiteInferior, times the tax
            ' rate from the 113 row and the subsidy row's rate, plus its CuotaFija, all multiplied
            ' by FactorSubcidio.
            ldSubsidio = (((ldBaseGrabada - ldLimiteInferiorSubsidio) * ldExedente * ldExedenteSubsidio) + ldF2) * gPARAMS02.FactorSubcidio
            lc_Conceptos("SUBS").Total = ldSubsidio / ldDiasMes * ldDiasPeriodo
            ' SUBN holds the part of the full subsidy amount not granted by the factor; for
            ' example a full 100 with a factor of 0.8 gives 80 for SUBS and 20 for SUBN before
            ' both are prorated to the period.
            lc_Conceptos("SUBN").Total = (((ldBaseGrabada - ldLimiteInferiorSubsidio) * ldExedente * ldExedenteSubsidio) + ldF2 - ldSubsidio) / ldDiasMes * ldDiasPeriodo

            ldF3 = lc_ImpuestosCredito.CuotaFija
            lc_Conceptos("CRED").Total = ldF3 / ldDiasMes * ldDiasPeriodo
            ' CRED caps apply whenever a Cap is nonzero, whether or not CRED is flagged as
            ' captured.
            If lc_Conceptos("CRED").Cap1 <> 0 Then
                lc_Conceptos("CRED").Total = lc_Conceptos("CRED").Cap1
            ElseIf lc_Conceptos("CRED").Cap2 <> 0 Then
                lc_Conceptos("CRED").Total = lc_Conceptos("CRED").Cap2
            ElseIf lc_Conceptos("CRED").Cap3 <> 0 Then
                lc_Conceptos("CRED").Total = lc_Conceptos("CRED").Cap3
            End If

            ldDiferencia = lc_Conceptos("IMP1").Total - (lc_Conceptos("SUBS").Total + lc_Conceptos("CRED").Total)

            'Ajuste
            If ldDiferencia > 0 Then
                lc_Conceptos("51").Total = ldDiferencia
                lc_Conceptos("51A").Total = 0
            Else
                lc_Conceptos("51").Total = 0
                lc_Conceptos("51A").Total = ldDiferencia
            End If

            If lc_Conceptos("51").Capturado = True Then
                If lc_Conceptos("51").Cap1 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap1
                ElseIf lc_Conceptos("51").Cap2 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap2
                ElseIf lc_Conceptos("51").Cap3 <> 0 Then
                    lc_Conceptos("51").Total = lc_Conceptos("51").Cap3
                End If
            End If

            ' 51A caps apply without checking Capturado, and neither override clears the other
            ' concept, so 51 and 51A can both end up nonzero.
            If lc_Conceptos("51A").Cap1 <> 0 Then
                lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap1
            ElseIf lc_Conceptos("51A").Cap2 <> 0 Then
                lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap2
            ElseIf lc_Conceptos("51A").Cap3 <> 0 Then
                lc_Conceptos("51A").Total = lc_Conceptos("51A").Cap3
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SA_ (" & lc_trabajadores.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
End Class
